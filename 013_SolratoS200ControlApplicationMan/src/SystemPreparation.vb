' Holds the system-preparation options for a method run (prime, normalize, analysis and rack
' temperatures, initial buffer position) and turns them into instrument method text. Settings move
' to and from a wizard property bag through BagIO, and ShowWizardStep shows the matching wizard
' page. At run time VerifyAndPrepareForRun must come first: it checks both temperatures and
' rebuilds three sub-methods on the MDLMethod from command-configuration sections.
' PrepareMethodLinesAfterPositioning then reads those sub-methods' position values, fills every
' placeholder, and marks MethodLines valid. Any setter that affects the generated text clears that
' validity flag again.
Imports System.Text
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

Public Class SystemPreparation

#Region " Declarations "

    ''' <summary>
    ''' Passed unchanged through ShowWizardStep to SystemPreparationWizardStep.DoModal.
    ''' </summary>
    Public Delegate Sub DelagateShowCycleRunList(ByVal ownerForm As Form, ByVal wizardService As WizardService)

#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Declarations "

    ''' <summary>
    ''' Sentinel meaning "resolve from the instrument". The constructor sets both temperatures to
    ''' -1, and BagIO compares against this value before reading the bag.
    ''' </summary>
    Public USE_DEFAULT_TEMPERATURE As Integer = -1


    '--------------------------------------------------------------------------------------------------------
    'Constants
    '--------------------------------------------------------------------------------------------------------
    Private Const _SYSTEM_PREPARATIONS_BAG As String = "_SystemPreparations"
    ''' <summary>
    ''' Names of the three sub-methods VerifyAndPrepareForRun removes and recreates on each call.
    ''' PrepareMethodLinesAfterPositioning later looks them up by the same names.
    ''' </summary>
    Private Const _SYSTEMPREPARATION_SUBMETHOD As String = "_SystemPreparation"
    Private Const _PRIME_SUBMETHOD As String = "_SystemPreparationPrime"
    Private Const _NORMALIZE_SUBMETHOD As String = "_SystemPreparationNormalize"


    ''' <summary>
    ''' Placeholder names, written as $(Name) in section text and matched case-insensitively. The
    ''' bag stores the analysis temperature under "AnalTemp", not under this "Temp" placeholder
    ''' name, so the two keys are not interchangeable.
    ''' </summary>
    Private Const _PRIME_VARIABLE As String = "PrimeLines"
    Private Const _PRIME_BUFFER_POS As String = "BufferPos"
    Private Const _PRIME_STATUS_MSG As String = "PrimingStatusMsg"
    Private Const _NORMALIZE_VARIABLE As String = "NormalizeLines"
    Private Const _ANALYSISTEMPERATURE_VARIABLE As String = "Temp"
    Private Const _RACKTEMPERATURE_VARIABLE As String = "RackTemp"
    Private Const _METHPREP_LINES_VARIABLE As String = "MethPrepLines"
    Private Const _METHPREP_HIGH_LINES_VARIABLE As String = "MethPrepHighLines"


    '--------------------------------------------------------------------------------------------------------
    'Member variables
    '--------------------------------------------------------------------------------------------------------
    Private _enabled As Boolean
    ''' <summary>
    ''' Unlike Enabled and TemperatureInputEnabled, these fields feed the generated method text, so
    ''' their setters clear _methodLinesValid.
    ''' </summary>
    Private _prime As Boolean
    Private _normalize As Boolean
    Private _analysisTemperature As Integer
    Private _rackTemperature As Integer
    Private _temperatureInputEnabled As Boolean

    ''' <summary>
    ''' Set to True in ShowWizardStep just before the page opens, and never reset here.
    ''' </summary>
    Private _wizardStepAlreadyDisplayed As Boolean = False

    ''' <summary>
    ''' Any position other than A forces the prime section into the method even when _prime is
    ''' False, and changes the priming status message.
    ''' </summary>
    Private _initialBufferPosition As BufferPosition = BufferPosition.A

    ''' <summary>
    ''' False until PrepareMethodLinesAfterPositioning completes. It is cleared by relevant setters,
    ''' by BagIO when reading, and by VerifyAndPrepareForRun.
    ''' </summary>
    Private _methodLinesValid As Boolean
    Private _methodLines As String


#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Member Properties "


    '--------------------------------------------------------------------------------------------------------
    Public Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public Property Prime() As Boolean
        Get
            Return _prime
        End Get
        Set(ByVal value As Boolean)
            _prime = value
            ' The cached text embeds this setting, so it must be rebuilt before MethodLines is
            ' read again.
            _methodLinesValid = False
        End Set
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public Property Normalize() As Boolean
        Get
            Return _normalize
        End Get
        Set(ByVal value As Boolean)
            _normalize = value
            _methodLinesValid = False
        End Set
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public Property AnalysisTemperature() As Integer
        Get
            Return _analysisTemperature
        End Get
        Set(ByVal value As Integer)
            _analysisTemperature = value
            _methodLinesValid = False
        End Set
    End Property

    Public Property RackTemperature() As Integer
        Get
            Return _rackTemperature
        End Get
        Set(ByVal value As Integer)
            _rackTemperature = value
            _methodLinesValid = False
        End Set
    End Property

    '--------------------------------------------------------------------------------------------------------
    Public Property TemperatureInputEnabled() As Boolean
        Get
            Return _temperatureInputEnabled
        End Get
        Set(ByVal value As Boolean)
            _temperatureInputEnabled = value
        End Set
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public ReadOnly Property MethodLines() As String
        Get
            ' Guards against returning text built from older settings or before positions were
            ' resolved. Callers can test IsMethodLinesValid first to avoid the exception.
            If Not _methodLinesValid Then
                Throw New ApplicationManagementException(ApplicationManagementExceptionType.MethodLinesaveNotBeenPreparedWithPositions)
            End If
            Return _methodLines
        End Get
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public ReadOnly Property IsMethodLinesValid() As Boolean
        Get
            Return _methodLinesValid
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------
    Public ReadOnly Property WizardStepAlreadyDisplayed() As Boolean
        Get
            Return _wizardStepAlreadyDisplayed
        End Get
    End Property


    '--------------------------------------------------------------------------------------------------------
    Public Property InitialBufferPos() As BufferPosition
        Get
            Return _initialBufferPosition
        End Get
        Set(ByVal value As BufferPosition)
            _initialBufferPosition = value
            ' The buffer position is substituted into the prime lines and decides whether priming
            ' is included at all, so the cache is stale.
            _methodLinesValid = False
        End Set
    End Property

#End Region


    '--------------------------------------------------------------------------------------------------------
#Region " Constructor "

    '--------------------------------------------------------------------------------------------------------
    Friend Sub New()
        _enabled = True
        _prime = True
        _normalize = False
        ' -1 equals USE_DEFAULT_TEMPERATURE, so the first FromBag load resolves these from the
        ' instrument or falls back to 25.
        _analysisTemperature = -1
        _rackTemperature = -1
        _temperatureInputEnabled = True
        _methodLinesValid = False
    End Sub


#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Methods Wizard "

    '--------------------------------------------------------------------------------------------------------
    Public Function BagIO(ByVal wizardService As WizardService, ByVal direction As BagIODirection) As Boolean

        ' Evaluated before GetOrCreateXmlBag, so the return value reports whether the bag existed
        ' before this call.
        Dim dataBeenLoaded As Boolean = wizardService.PropertyBags.ContainsBag(_SYSTEM_PREPARATIONS_BAG)
        Dim xmlSystemPreparationsBag As XmlBag = wizardService.PropertyBags.GetOrCreateXmlBag(_SYSTEM_PREPARATIONS_BAG)
        If direction = BagIODirection.FromBag Then
            Dim currentInstrumentManager As InstrumentManager = InstrumentManager.Instance

            ' The current field value is passed as the second argument, so settings made before
            ' loading are what the lookup receives when the key is absent.
            _prime = xmlSystemPreparationsBag.GetBoolean("Prime", _prime)
            _normalize = xmlSystemPreparationsBag.GetBoolean("Normalize", _normalize)

            ' A default is only computed while the field still holds the sentinel. The bag value
            ' read afterwards is then given that default. Example: instrument online with
            ' reference 24.6 rounds to 25. If offline, the field stays -1, fails the <=0 test, and
            ' becomes 25.
            If _analysisTemperature = USE_DEFAULT_TEMPERATURE Then
                If currentInstrumentManager.InstrumentState.InstrumentOnline Then
                    ' Math.Round returns a Double, which is narrowed to Integer on assignment.
                    _analysisTemperature = System.Math.Round(currentInstrumentManager.InstrumentState.ReferenceTemperature)
                End If
                If _analysisTemperature <= 0 Then
                    _analysisTemperature = 25
                End If
            End If
            _analysisTemperature = xmlSystemPreparationsBag.GetInteger("AnalTemp", _analysisTemperature)


            If _rackTemperature = USE_DEFAULT_TEMPERATURE Then
                If currentInstrumentManager.InstrumentState.InstrumentOnline Then
                    ' Same resolution as the analysis temperature, but the rack reference value is
                    ' assigned without rounding.
                    _rackTemperature = currentInstrumentManager.InstrumentState.ReferenceRackTemperature
                End If
                If _rackTemperature <= 0 Then
                    _rackTemperature = 25
                End If
            End If
            _rackTemperature = xmlSystemPreparationsBag.GetInteger(_RACKTEMPERATURE_VARIABLE, _rackTemperature)

            ' Fields are written directly here instead of through the setters, so the cache must
            ' be invalidated explicitly.
            _methodLinesValid = False
        Else
            ' ToBag writes the current values without touching _methodLinesValid, since nothing
            ' that feeds the method text changes.
            xmlSystemPreparationsBag.SetBoolean("Prime", _prime)
            xmlSystemPreparationsBag.SetBoolean("Normalize", _normalize)
            xmlSystemPreparationsBag.SetInteger("AnalTemp", _analysisTemperature)
            xmlSystemPreparationsBag.SetInteger(_RACKTEMPERATURE_VARIABLE, _rackTemperature)
        End If
        Return dataBeenLoaded
    End Function


    '--------------------------------------------------------------------------------------------------------
    Public Function VerifyAnalysisTemperature(ByVal analysisTemperatureText As String, ByRef returnedAnalysisTemperature As Integer, ByRef returnedErrorMessage As String) As Boolean

        Dim analTemp As Integer
        Dim parsedTemp As Double
        ' NumberStyles.Integer allows surrounding white space and a leading sign but no decimal
        ' point. So " 30 " parses to 30, while "25.5" or "" fail. A failure maps to
        ' Integer.MaxValue, so it is rejected by the range check unless the configured maximum is
        ' Integer.MaxValue itself.
        If Not Double.TryParse(analysisTemperatureText, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.CurrentInfo, parsedTemp) Then
            analTemp = Integer.MaxValue
        Else
            ' Parsing as Double and clamping prevents an overflow on CInt. Example: "99999999999"
            ' becomes Integer.MaxValue and then fails the range test instead of throwing.
            analTemp = CInt(System.Math.Min(Integer.MaxValue, System.Math.Max(Integer.MinValue, parsedTemp)))
        End If

        Dim minTempLimit As Integer
        Dim maxTempLimit As Integer
        Dim currentInstrumentManager As InstrumentManager = InstrumentManager.Instance
        ' Limits come from the "PRM1" parameter range of the "TEMP" command in the instrument
        ' command configuration. The error text embeds both limits.
        currentInstrumentManager.CommandConfiguration.GetIntegerRange("TEMP", "PRM1", minTempLimit, maxTempLimit)
        If analTemp < minTempLimit OrElse analTemp > maxTempLimit Then
            returnedErrorMessage = StringTable.GetString(TwoParameterStringResourceId.InvalidAnalysisTemperature, minTempLimit, maxTempLimit)
            Return False
        End If

        ' The output value is written only on success, so callers keep their previous value when
        ' False is returned.
        returnedAnalysisTemperature = analTemp
        Return True
    End Function

    Public Function VerifyRackTemperature(ByVal rackTemperatureText As String, ByRef returnedRackTemperature As Integer, ByRef returnedErrorMessage As String) As Boolean

        Dim rackTemp As Integer
        Dim parsedTemp As Double
        ' Same parsing and clamping as VerifyAnalysisTemperature, but limits come from the
        ' "TEMP_T" command.
        If Not Double.TryParse(rackTemperatureText, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.CurrentInfo, parsedTemp) Then
            rackTemp = Integer.MaxValue
        Else
            rackTemp = CInt(System.Math.Min(Integer.MaxValue, System.Math.Max(Integer.MinValue, parsedTemp)))
        End If

        Dim minRackTempLimit As Integer
        Dim maxRackTempLimit As Integer
        Dim currentInstrumentManager As InstrumentManager = InstrumentManager.Instance
        currentInstrumentManager.CommandConfiguration.GetIntegerRange("TEMP_T", "PRM1", minRackTempLimit, maxRackTempLimit)
        If rackTemp < minRackTempLimit OrElse rackTemp > maxRackTempLimit Then
            returnedErrorMessage = StringTable.GetString(TwoParameterStringResourceId.InvalidRackTemperature, minRackTempLimit, maxRackTempLimit)
            Return False
        End If

        returnedRackTemperature = rackTemp
        Return True
    End Function


    '--------------------------------------------------------------------------------------------------------
    'to be called from the method related code
    'has to be called after cycleruns, but before apply bindings, reverse bindings and contact sampes
    Friend Function VerifyAndPrepareForRun(ByVal mdlMethod As MDLMethod, _
                    ByRef returnedErrorMessage As String) As Boolean

        Dim currentInstrumentManager As InstrumentManager = InstrumentManager.Instance


        'verify temperature
        Dim dummy As Integer
        ' Stored values are re-validated as text because the command-configuration limits may
        ' differ from those in force when they were entered. Only the error message is used, so
        ' the parsed value goes to a throwaway variable.
        If Not VerifyAnalysisTemperature(_analysisTemperature.ToString, dummy, returnedErrorMessage) Then
            Return False
        End If
        If Not VerifyRackTemperature(_rackTemperature.ToString, dummy, returnedErrorMessage) Then
            Return False
        End If

        'priming part
        'delete previously prepared priming
        If (mdlMethod.ContainsSubMethod(_PRIME_SUBMETHOD)) Then
            ' Removing and recreating each sub-method keeps repeated calls from accumulating
            ' position variables from earlier preparations.
            mdlMethod.RemoveSubMethod(_PRIME_SUBMETHOD)
        End If
        ' The prime sub-method is always created, even empty, so the later GetSubMethod lookup
        ' finds it by name.
        Dim submethod As MDLSubMethod = mdlMethod.CreateSubMethod(_PRIME_SUBMETHOD, "")
        'add priming if requested
        If _prime Or _initialBufferPosition <> BufferPosition.A Then
            Dim section As New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation Prime"))
            section.SubstituteVariables(True)
            For Each variable As MDLSectionPositionVariable In section.Positions
                submethod.AddPositionVariable(variable)
            Next
        End If

        'normalize part
        'delete previously prepared normalizing
        If (mdlMethod.ContainsSubMethod(_NORMALIZE_SUBMETHOD)) Then
            mdlMethod.RemoveSubMethod(_NORMALIZE_SUBMETHOD)
        End If
        submethod = mdlMethod.CreateSubMethod(_NORMALIZE_SUBMETHOD, "")
        'add normalizing if requested
        If _normalize Then
            Dim section As New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation Normalize"))
            section.SubstituteVariables(True)
            For Each variable As MDLSectionPositionVariable In section.Positions
                submethod.AddPositionVariable(variable)
                ' Only normalize positions also get a position region on the method when none is
                ' defined yet.
                mdlMethod.CreatePositionRegionIfItIsntDefined(variable)
            Next
        End If

        'delete previously prepared systempreparation
        If (mdlMethod.ContainsSubMethod(_SYSTEMPREPARATION_SUBMETHOD)) Then
            mdlMethod.RemoveSubMethod(_SYSTEMPREPARATION_SUBMETHOD)
        End If
        submethod = mdlMethod.CreateSubMethod(_SYSTEMPREPARATION_SUBMETHOD, "")
        'add the rest of system preparations
        Dim mdlSystemPreparationSection As New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation"))
        mdlSystemPreparationSection.SubstituteVariables(True)
        For Each variable As MDLSectionPositionVariable In mdlSystemPreparationSection.Positions
            submethod.AddPositionVariable(variable)
        Next

        ' Positions are not yet assigned at this point, so any previously built text is invalid
        ' until PrepareMethodLinesAfterPositioning runs.
        _methodLinesValid = False

        VerifyAndPrepareForRun = True
    End Function


    '--------------------------------------------------------------------------------------------------------
    Public Sub PrepareMethodLinesAfterPositioning(ByVal mdlMethod As MDLMethod, _
                            ByVal requiresHighDataSamplingRate As Boolean)

        Dim currentInstrumentManager As InstrumentManager = InstrumentManager.Instance


        'prepare priming lines
        Dim primeLines As String = ""
        Dim section As MDLSection
        ' Depends on VerifyAndPrepareForRun having created the sub-methods and on their positions
        ' having been assigned in between.
        Dim subMethod As MDLSubMethod = mdlMethod.GetSubMethod(_PRIME_SUBMETHOD)
        If _prime Or _initialBufferPosition <> BufferPosition.A Then
            section = New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation Prime"))
            section.SubstituteVariables(True)
            ' The leading line feed makes the inserted block start on its own line when it
            ' replaces $(PrimeLines). Surplus blank lines are collapsed later.
            primeLines = vbLf & section.MethodLines
            ' The enum name is inserted, so position B yields the text "B" in place of
            ' $(BufferPos).
            primeLines = Replace(primeLines, "$(" & _PRIME_BUFFER_POS & ")", _initialBufferPosition.ToString, , , CompareMethod.Text)

            Dim statusMessage As String
            If _initialBufferPosition = BufferPosition.A Then
                statusMessage = "Priming system#"
            Else
                statusMessage = "Priming system with new buffer#"
            End If
            primeLines = Replace(primeLines, "$(" & _PRIME_STATUS_MSG & ")", statusMessage, , , CompareMethod.Text)

            For Each mdlPositionVariable As MDLSectionPositionVariable In section.Positions
                ' Each $(name) of a prime position is replaced with the value resolved on the
                ' prime sub-method. Replacement is case-insensitive.
                primeLines = Replace(primeLines, "$(" & mdlPositionVariable.Name & ")", subMethod.GetPositionValue(mdlPositionVariable.Name), , , CompareMethod.Text)
            Next
        End If

        'prepare normalizing lines
        Dim normalizeLines As String
        subMethod = mdlMethod.GetSubMethod(_NORMALIZE_SUBMETHOD)
        If _normalize Then
            section = New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation Normalize"))
            section.SubstituteVariables(True)
            normalizeLines = vbLf & section.MethodLines
            For Each mdlPositionVariable As MDLSectionPositionVariable In section.Positions
                normalizeLines = Replace(normalizeLines, "$(" & mdlPositionVariable.Name & ")", subMethod.GetPositionValue(mdlPositionVariable.Name), , , CompareMethod.Text)
            Next
        Else
            ' An empty string leaves a blank line where $(NormalizeLines) stood, which the
            ' collapsing loop below removes.
            normalizeLines = ""
        End If

        Dim methPrepLines As String
        Dim methPrepHighLines As String
        ' Exactly one of the two placeholders receives text: "MethPrepHigh" for high sampling
        ' rate, otherwise "MethPrep". The other becomes empty.
        If requiresHighDataSamplingRate Then
            methPrepLines = ""
            methPrepHighLines = "MethPrepHigh"
        Else
            methPrepLines = "MethPrep"
            methPrepHighLines = ""
        End If

        'prepare system preparation lines
        subMethod = mdlMethod.GetSubMethod(_SYSTEMPREPARATION_SUBMETHOD)
        section = New MDLSection(currentInstrumentManager.CommandConfiguration.GetSection("System Preparation"))
        section.SubstituteVariables(True)
        _methodLines = vbLf & section.MethodLines
        For Each mdlPositionVariable As MDLSectionPositionVariable In section.Positions
            ' Positions of the main section are added here and resolved immediately, unlike the
            ' other two sections whose positions were added in VerifyAndPrepareForRun.
            subMethod.AddPositionVariable(mdlPositionVariable)
            _methodLines = Replace(_methodLines, "$(" & mdlPositionVariable.Name & ")", subMethod.GetPositionValue(mdlPositionVariable.Name), , , CompareMethod.Text)
        Next
        ' Prime and normalize blocks are inserted only after the position loop, so their
        ' placeholders must already be resolved above. The main section's positions are not
        ' applied to them.
        _methodLines = Replace(_methodLines, "$(" & _PRIME_VARIABLE & ")", primeLines, , , CompareMethod.Text)
        _methodLines = Replace(_methodLines, "$(" & _NORMALIZE_VARIABLE & ")", normalizeLines, , , CompareMethod.Text)
        _methodLines = Replace(_methodLines, "$(" & _ANALYSISTEMPERATURE_VARIABLE & ")", _analysisTemperature.ToString, , , CompareMethod.Text)
        _methodLines = Replace(_methodLines, "$(" & _RACKTEMPERATURE_VARIABLE & ")", _rackTemperature.ToString, , , CompareMethod.Text)
        _methodLines = Replace(_methodLines, "$(" & _METHPREP_LINES_VARIABLE & ")", methPrepLines, , , CompareMethod.Text)
        _methodLines = Replace(_methodLines, "$(" & _METHPREP_HIGH_LINES_VARIABLE & ")", methPrepHighLines, , , CompareMethod.Text)

        Dim builder As New StringBuilder(_methodLines)
        ' Line endings are unified to LF first so the collapsing loop only has one separator to
        ' handle.
        builder.Replace(ControlChars.CrLf, vbLf)
        builder.Replace(ControlChars.Cr, ControlChars.Lf)
        Dim length As Integer = 0
        ' One Replace pass only halves a run of line feeds, so it repeats until the length stops
        ' changing. Example: four LFs become two, then one, then the third pass changes nothing
        ' and ends the loop.
        While length <> builder.Length
            length = builder.Length
            builder.Replace(vbLf & vbLf, vbLf)
        End While

        ' After collapsing, the text still starts with a single line break from the leading vbLf.
        builder.Replace(vbLf, Environment.NewLine)
        _methodLines = builder.ToString()

        _methodLinesValid = True
    End Sub


    '--------------------------------------------------------------------------------------------------------
    Public Function ShowWizardStep(ByVal wizardService As WizardService, _
                ByVal mdlMethod As MDLMethod, Optional ByVal runSettings As RunSettings = Nothing, Optional ByVal showCyclerunListDelegate As DelagateShowCycleRunList = Nothing) As WizardReturnValue

        If (runSettings Is Nothing) Then
            runSettings = wizardService.RunSettings
        End If

        _wizardStepAlreadyDisplayed = True
        ' Only Back and Close are passed through. Every other result from the dialog is treated as
        ' Next.
        Select Case SystemPreparationWizardStep.DoModal(wizardService, runSettings, mdlMethod, showCyclerunListDelegate)
            Case WizardReturnValue.Back
                ShowWizardStep = WizardReturnValue.Back
            Case WizardReturnValue.Close
                ShowWizardStep = WizardReturnValue.Close
            Case Else
                ShowWizardStep = WizardReturnValue.Next
        End Select

    End Function

#End Region


    '--------------------------------------------------------------------------------------------------------
#Region " Events "

    Public Event ShowCyclerunList()

#End Region


    '--------------------------------------------------------------------------------------------------------
#Region " Method printout "

    '--------------------------------------------------------------------------------------------------------
    Public Function GetPrintoutHTML() As String
        ' Despite the name, this builds plain text separated by line feeds, not HTML markup.
        Dim builder As New StringBuilder
        builder.Append(ControlChars.Lf)
        builder.Append(StringTable.GetString(StringResourceId.PrintSystemPreparationsHeadline))
        builder.Append(ControlChars.Lf)
        ' The underline is a row of macron characters with the same length as the headline text.
        Dim underline As String = StrDup(StringTable.GetString(StringResourceId.PrintSystemPreparationsHeadline).Length, "¯")
        builder.Append(underline)
        builder.Append(ControlChars.Lf)

        If _prime OrElse _normalize Then
            If _prime Then
                builder.Append(StringTable.GetString(StringResourceId.PrintPrimeBeforeRun))
                builder.Append(ControlChars.Lf)
            End If
            If _normalize Then
                builder.Append(StringTable.GetString(StringResourceId.PrintNormalize))
                builder.Append(ControlChars.Lf)
            End If
        End If

        If _temperatureInputEnabled Then
            ' A blank separator line is added only when a prime or normalize line was printed
            ' above.
            If _prime OrElse _normalize Then
                builder.Append(ControlChars.Lf)
            End If
            builder.AppendFormat("{0} {1} (°C)", StringTable.GetString(StringResourceId.PrintAnalysisTemperature), _analysisTemperature)
            builder.Append(ControlChars.Lf)
            builder.AppendFormat("{0} {1} (°C)", StringTable.GetString(StringResourceId.PrintSampleCompartmentTemperature), _rackTemperature)
            ' This last line ends with CR+LF, while the preceding lines use a bare LF.
            builder.Append(ControlChars.CrLf)
        End If

        ' The "no settings" text appears only when priming, normalizing and temperature input are
        ' all off. Enabled and the buffer position do not affect the printout.
        If Not _prime AndAlso Not _normalize AndAlso Not _temperatureInputEnabled Then
            builder.AppendFormat("{0}", StringTable.GetString(StringResourceId.PrintSystemPreparationsNoSettings))
        End If
        Return builder.ToString
    End Function


#End Region


    '--------------------------------------------------------------------------------------------------------
#Region " Helper Metods "

    ''' <summary>
    ''' Performs the same existence check as BagIO's return value, but without the GetOrCreateXmlBag
    ''' call that follows it there.
    ''' </summary>
    Friend Function IsDefined(ByVal wizardService As WizardService) As Boolean
        Return wizardService.PropertyBags.ContainsBag(_SYSTEM_PREPARATIONS_BAG)
    End Function

#End Region


End Class
