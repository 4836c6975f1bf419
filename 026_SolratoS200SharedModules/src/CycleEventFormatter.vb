''' <summary>
''' Turns instrument cycle events, each given as a numeric event id plus a packed parameter string,
''' into localized display text, and decides whether an event is shown at all. FormatEvent first
''' splits the parameter string into typed fields with defaults. It then picks a resource text by
''' event id, sometimes with a suffix for a variant, and fills its placeholders from those fields.
''' All texts come from a ResourceManager named after this class through GetResourceString, which
''' reports a missing key and returns a placeholder-free marker instead. One shared
''' EventFormatSettings instance, reachable and editable through Settings, controls decimal counts,
''' service-mode visibility and whether inject ids are appended, and changes to it affect every
''' later call.
''' </summary>
Public Class CycleEventFormatter
    ''' <summary>
    ''' Base name is the full type name and the assembly is the one declaring this class, so the
    ''' resources must be embedded there under that name; lookups follow the current UI culture.
    ''' </summary>
    Private Shared ReadOnly _resourceManager_st As New Resources.ResourceManager(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString, _
                                                                                 System.Reflection.Assembly.GetAssembly(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType))
   
    ''' <summary>
    ''' Default for several parsed fields, compared against later to tell whether a field was
    ''' supplied; it needs _resourceManager_st above to be initialized first, which the declaration
    ''' order ensures.
    ''' </summary>
    Private Shared ReadOnly _notAvailable_st As String = GetResourceString("NA")
    Private Shared _log_st As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    'Event formatting
    Private Shared _settings As New CycleEventFormatter.EventFormatSettings

    ''' <summary>
    ''' Plain holder of public fields; nothing validates them, so any integer level or decimal count
    ''' is accepted.
    ''' </summary>
    Public Class EventFormatSettings
        Public NumberOfActualTemperatureDecimals As Integer = 2
        Public NumberOfSetTemperatureDecimals As Integer = 0
        ''' <summary>
        ''' Service modes are thresholds on this level: 3 or more enables service mode, 4 or more
        ''' also internal mode, so level 4 counts as both and level 2 as neither.
        ''' </summary>
        Public ServiceModeLevel As Integer = 0
        ''' <summary>
        ''' When True, inject ids are appended to inject and external-inject texts even below
        ''' internal service mode.
        ''' </summary>
        Public EvaluationSoftware As Boolean = False

        Public Function IsInternalServiceModeActive() As Boolean
            Return Me.ServiceModeLevel >= 4
        End Function

        Public Function IsServiceServiceModeActive() As Boolean
            Return Me.ServiceModeLevel >= 3
        End Function

        ''' <summary>
        ''' Friend, so code outside this assembly cannot create its own settings and must use the
        ''' shared instance from Settings.
        ''' </summary>
        Friend Sub New()
        End Sub
    End Class

    Public Shared ReadOnly Property Settings() As EventFormatSettings
        Get
            Return CycleEventFormatter._settings
        End Get
    End Property

    ''' <summary>
    ''' Compressor start and ready events are hidden below service level 3 and debug events below
    ''' level 4; any other id is always visible, including ids FormatEvent has no branch for.
    ''' </summary>
    Public Shared Function IsEventVisible(ByVal eventId As Integer) As Boolean
        Select Case eventId
            Case EV_COMPRESSOR_START
                Return _settings.IsServiceServiceModeActive()
            Case EV_COMPRESSOR_READY
                Return _settings.IsServiceServiceModeActive()
            Case EV_DEBUG
                Return _settings.IsInternalServiceModeActive()
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Example: for EV_DATAQUALITY with "xA1;q0", rackPosition is "A1" and element is 0, so the key
    ''' is the id followed by "x", formatted with "A1". Parse errors from CInt or Double.Parse reach
    ''' the caller, and each resource text may only use placeholder indexes its branch supplies, or
    ''' String.Format throws FormatException.
    ''' </summary>
    Public Shared Function FormatEvent(eventId As Integer, eventParameters As String) As String
        ' Translate the event parameters string into the individual fields
        Dim eventDateTime As DateTime 'd

        ' Parameters
        Dim concentration As String = _notAvailable_st 'c
        Dim exitCode As Integer = 0 'e
        Dim activeSolution As String = _notAvailable_st 'p
        Dim activeSolution2 As String = _notAvailable_st 'p
        Dim activeSolution3 As String = _notAvailable_st 'p
        Dim actualValue As Boolean = False 'l
        ' -1 stays when no t field arrives and is then formatted as a temperature like any other
        ' value.
        Dim setTemperature As Single = -1 't
        Dim rackPosition As String = "" 'x
        Dim missingSolutionNames As String = _notAvailable_st 'v
        Dim injectId As String = "" 'i
        Dim volumeInNanoLiter As Double = -1 'f
        Dim serviceChannel As Integer = -1 '%
        Dim distance As Double = -1 'z
        Dim element As Integer = 0
        Dim solutionNames As String = ""

        ' An empty string skips parsing and keeps every default. Otherwise fields are split on
        ' semicolons (Chr(59)); each is one key character, matched case-insensitively, followed by
        ' its value, so "C5" and "c5" both set concentration to "5". Each field needs at least one
        ' character, since Substring(1) throws on an empty one such as after a trailing separator.
        ' Unknown keys are ignored and a repeated key overwrites the earlier value, except for p.
        If eventParameters.Length > 0 Then
            For Each singleParameter As String In eventParameters.Split(Chr(59))
                Dim value As String = singleParameter.Substring(1)
                Select Case singleParameter.Substring(0, 1).ToLower()
                    Case "c" ' Solution concentration 
                        concentration = value
                    Case "b" 'Solution names
                        solutionNames = value

                    Case "d" ' Date time
                        ' The value is an OLE Automation date number parsed with the invariant
                        ' culture, so its decimal separator is always a dot; without a d field
                        ' eventDateTime keeps DateTime's default.
                        eventDateTime = Date.FromOADate(System.Double.Parse(value, System.Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo))
                    Case "e"
                        ' The exit code, packed as module id * 256 + code; see event 22.
                        exitCode = CInt(value)
                    Case "f"
                        volumeInNanoLiter = System.Double.Parse(value, System.Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo)
                    Case "i"
                        injectId = value
                    Case "l"
                        ' Only "0" after trimming means False; any other text, even an empty
                        ' value, means True.
                        If value.Trim = "0" Then
                            actualValue = False
                        Else
                            actualValue = True
                        End If
                    Case "p" ' Solution position
                        ' The first p field may carry up to three comma-separated solutions, with
                        ' parts past the third dropped; each later p field fills the second slot
                        ' if still unset, otherwise overwrites the third. Example: "pA,B;pC;pD"
                        ' gives A, B, then D.
                        If activeSolution = _notAvailable_st Then
                            Dim parts As String() = value.Split(Chr(44))
                            activeSolution = parts(0)
                            ' Continue For stops once the split runs out of parts, so a single
                            ' value leaves the second and third slots at the not-available text
                            ' instead of indexing past the array.
                            If UBound(parts) < 1 Then
                                Continue For
                            End If
                            activeSolution2 = parts(1)
                            If UBound(parts) < 2 Then
                                Continue For
                            End If
                            activeSolution3 = parts(2)
                        Else
                            If activeSolution2 = _notAvailable_st Then
                                activeSolution2 = value
                            Else
                                activeSolution3 = value
                            End If

                        End If

                    Case "q" ' Element Id
                        element = CInt(value)
                    Case "s"
                        Dim i As Integer = CInt(value)
                    Case "t" ' Value
                        ' Parsed as Double with the invariant culture and narrowed to Single; this
                        ' one field serves the actual, set and rack temperature events.
                        setTemperature = CSng(System.Double.Parse(value, System.Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo))
                    Case "v"
                        ' Commas become the current culture's list separator, so "A,B" shows as
                        ' "A;B" where that separator is a semicolon.
                        missingSolutionNames = value.Replace(Chr(44), Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                    Case "x"
                        rackPosition = value
                    Case "z"
                        distance = System.Double.Parse(value, System.Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo)

                    Case "%" 'Servicechannelnumber
                        serviceChannel = CInt(value)
                End Select
            Next
        End If

        Dim s As String

        ' Resource keys are the event id as text, optionally followed by a variant suffix; each
        ' branch passes only the fields its text uses.
        Select Case eventId
            Case EV_TIMESTAMP
                s = GetResourceString(CStr(eventId))
                ' Short date and long time both follow the current culture.
                Return System.String.Format(s, eventDateTime.ToShortDateString & " " & eventDateTime.ToLongTimeString)

            Case EV_DETECTION
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_TEMPERATURE
                s = GetResourceString(CStr(eventId))
                ' Both temperature events format the same t value and differ only in which decimal
                ' setting applies: actual defaults to 2, set to 0.
                Return System.String.Format(s, NumberFormatter.FormatDecimals(setTemperature, _settings.NumberOfActualTemperatureDecimals, Nothing))

            Case EV_SETTEMP
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, NumberFormatter.FormatDecimals(setTemperature, _settings.NumberOfSetTemperatureDecimals, Nothing))

            Case EV_DATACOLLECTION
                ' With a rack position the x variant gets it as {0} and the distance as {1};
                ' without one the distance is {0}.
                If rackPosition.Length > 0 Then
                    s = GetResourceString(CStr(eventId) & "x")
                    Return System.String.Format(s, rackPosition, NumberFormatter.FormatToMaxDigits(distance, 3, Nothing))
                Else
                    s = GetResourceString(CStr(eventId))
                    Return System.String.Format(s, NumberFormatter.FormatToMaxDigits(distance, 3, Nothing))
                End If

            Case EV_DATAREDUCTION
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_DATAQUALITY
                ' Four keys from two tests: element 0 or nonzero picks no suffix or q, and a rack
                ' position adds x; texts without a rack position receive the concentration
                ' instead.
                If element = 0 Then
                    If rackPosition.Length <> 0 Then
                        s = GetResourceString(CStr(eventId) & "x")
                        s = System.String.Format(s, rackPosition)
                    Else
                        s = GetResourceString(CStr(eventId))
                        s = System.String.Format(s, concentration)
                    End If
                ElseIf rackPosition.Length <> 0 Then
                    s = GetResourceString(CStr(eventId) & "qx")
                    s = System.String.Format(s, rackPosition)
                Else
                    s = GetResourceString(CStr(eventId) & "q")
                    s = System.String.Format(s, concentration)
                End If
                ' In service mode (level 3 or more) the element id is appended through the Service
                ' text.
                If _settings.IsServiceServiceModeActive Then
                    Dim serviceText As String = ""
                    serviceText = GetResourceString(CStr(eventId) & "Service")
                    serviceText = System.String.Format(serviceText, element)
                    Return s & serviceText
                Else
                    Return s
                End If

            Case EV_EXITCODE
                ' Splits the packed exit code back out: 770 gives module 3 (770 \ 256) and code 2
                ' (770 - 768), shown as "003:002".
                Dim moduleId As Integer = exitCode \ 256
                Dim moduleCode As Integer = exitCode - (moduleId * 256)
                Dim exitCodeText As String = String.Format("{0:000}:{1:000}", moduleId, moduleCode)
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, exitCodeText, rackPosition)

            Case EV_ERROR
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_FLOWPATH
                ' A comma in the c value means several flow paths and selects the multi text; both
                ' texts receive the same value.
                If concentration.IndexOf(","c) >= 0 Then
                    s = GetResourceString(CStr(eventId) & "multi")
                    Return System.String.Format(s, concentration)
                Else
                    s = GetResourceString(CStr(eventId))
                    Return System.String.Format(s, concentration)
                End If

            Case EV_FLOW
                s = GetResourceString(CStr(eventId))
                ' The volume goes in as a Double, so the resource placeholder and the current
                ' culture decide its formatting; -1 appears when no f field was given.
                Return System.String.Format(s, volumeInNanoLiter)

            Case EV_START, EV_READY
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_INJECT_START
                ' Order matters: no p field gives the bare text with no arguments; two solutions
                ' use pp and ignore concentration; one solution uses cp when a c field came, else
                ' p.
                If activeSolution = _notAvailable_st Then
                    s = GetResourceString(CStr(eventId))
                ElseIf activeSolution2 <> _notAvailable_st Then
                    s = GetResourceString(CStr(eventId) & "pp")
                    s = System.String.Format(s, activeSolution, activeSolution2)
                Else
                    If concentration <> _notAvailable_st Then
                        s = GetResourceString(CStr(eventId) & "cp")
                        s = System.String.Format(s, concentration, activeSolution)
                    Else
                        s = GetResourceString(CStr(eventId) & "p")
                        s = System.String.Format(s, activeSolution)
                    End If
                End If
                ' Inject ids are appended only in internal service mode (level 4 or more) or for
                ' evaluation software; the same rule repeats for the ready, stop, dissociation and
                ' external inject events.
                If (injectId <> "") Then
                    If _settings.IsInternalServiceModeActive OrElse _settings.EvaluationSoftware Then
                        Dim act As String = GetResourceString("InternalInjectId")
                        s += System.String.Format(act, injectId)
                    End If
                End If
                Return s

            Case EV_INJECT_READY, EV_INJECT_STOP
                s = GetResourceString(CStr(eventId))
                s = System.String.Format(s, missingSolutionNames)
                If (injectId <> "") Then
                    If _settings.IsInternalServiceModeActive OrElse _settings.EvaluationSoftware Then
                        Dim act As String = GetResourceString("InternalInjectId")
                        s += System.String.Format(act, injectId)
                    End If
                End If
                Return s

            Case EV_FRACTION_READY
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, activeSolution)

            Case EV_DISSOC_READY
                s = GetResourceString(CStr(eventId))
                If (injectId <> "") Then
                    If _settings.IsInternalServiceModeActive OrElse _settings.EvaluationSoftware Then
                        Dim act As String = GetResourceString("InternalInjectId")
                        s += System.String.Format(act, injectId)
                    End If
                End If
                Return s

            Case EV_TRANSFER_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames, activeSolution, activeSolution2)

            Case EV_MIX_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames, activeSolution)

            Case EV_DILUTE_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, serviceChannel, activeSolution, activeSolution2, activeSolution3)

            Case EV_LOADLOOP_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames, activeSolution)

            Case EV_ACC_VOLUME
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames)

            Case EV_WASHR_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, activeSolution)

            Case EV_INFO
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_RECOVER_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames, activeSolution)

            Case EV_WASH_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_RACK1, EV_RACK2, EV_RACKR

                s = GetResourceString(CStr(eventId))
                ' An empty rack position is replaced by the NoRack text before formatting.
                If rackPosition = "" Then
                    rackPosition = GetResourceString("NoRack")
                End If
                Return System.String.Format(s, rackPosition)

            Case EV_EXTINJ_START
                s = GetResourceString(CStr(eventId))
                If (injectId <> "") Then
                    If _settings.IsInternalServiceModeActive OrElse _settings.EvaluationSoftware Then
                        Dim act As String = GetResourceString("InternalInjectId")
                        s += System.String.Format(act, injectId)
                    End If
                End If
                Return s

            Case EV_EXTINJ_STOP, EV_EXTINJ_READY
                s = GetResourceString(CStr(eventId))
                If (injectId <> "") Then
                    If _settings.IsInternalServiceModeActive OrElse _settings.EvaluationSoftware Then
                        Dim act As String = GetResourceString("InternalInjectId")
                        s += System.String.Format(act, injectId)
                    End If
                End If
                Return s

            Case EV_PRESSURE
                s = GetResourceString(CStr(eventId))
                Dim pressure As String
                ' The sign of the q value picks the key: 0 gives PressureOkValue, -3 gives
                ' PressureLowValue, any positive value PressureHighValue.
                If element = 0 Then
                    pressure = "Ok"
                ElseIf element < 0 Then
                    pressure = "Low"
                Else
                    pressure = "High"
                End If
                pressure = GetResourceString(System.String.Format("Pressure{0}Value", pressure))
                Return System.String.Format(s, pressure)

            Case EV_BIFODIL_START, EV_QDILMIX_START
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, activeSolution, activeSolution2, activeSolution3)

            Case EV_DETECTIONSPOT
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_PREDIP, EV_WASHPOS_START, EV_POSTDIP
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, activeSolution)

            Case EV_DEBUG
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_RACKTEMP, EV_RACKTEMP_ACTUAL
                s = GetResourceString(CStr(eventId))
                ' CInt rounds to the nearest integer with ties to even, so 36.5 shows as 36 and
                ' 37.5 as 38.
                Return System.String.Format(s, CInt(setTemperature))

            Case EV_USE_BUFFER
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, solutionNames, rackPosition)

            Case EV_IFTHEN
                Dim testResult As String
                ' The l field chooses between the True and False texts, which fill {1} next to the
                ' rack position.
                If actualValue Then
                    testResult = GetResourceString(CStr(eventId) & "True")
                Else
                    testResult = GetResourceString(CStr(eventId) & "False")
                End If
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition, testResult)

            Case EV_AIMFOR_PRECONC_VALID
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, missingSolutionNames)

            Case EV_INCUBATION_START, EV_INCUBATION_READY
                s = GetResourceString(CStr(eventId))
                Return System.String.Format(s, rackPosition)

            Case EV_FLANKING_SOLUTION_START
                If activeSolution = _notAvailable_st Then
                    s = GetResourceString(CStr(eventId))
                Else
                    s = GetResourceString(CStr(eventId) & "p")
                    s = System.String.Format(s, activeSolution)
                End If
                Return s

            Case Else
                ' Looked up directly rather than through GetResourceString, so an id without its
                ' own text falls back quietly instead of raising the missing-resource error; a
                ' text that is found is returned unformatted, and only the UnknownEvent fallback
                ' receives the id and raw parameter string.
                Dim resultString As String = _resourceManager_st.GetString(CStr(eventId))
                If resultString Is Nothing Then
                    resultString = GetResourceString("UnknownEvent")
                    resultString = System.String.Format(resultString, eventId, eventParameters)
                End If
                Return resultString

        End Select
    End Function

    ''' <summary>
    ''' A missing key is logged as fatal and shown in a modal message box on the calling thread,
    ''' which blocks until dismissed; the returned "#" plus key has no placeholders, so the callers'
    ''' String.Format passes it through unchanged and formatting goes on.
    ''' </summary>
    Private Shared Function GetResourceString(ByVal name As String) As String
        Dim result As String = _resourceManager_st.GetString(name)
        If result Is Nothing Then
            Dim errorText As String = "Missing resource id '" & name & "' in " & _resourceManager_st.BaseName
            _log_st.Fatal(errorText)
            System.Windows.Forms.MessageBox.Show(errorText, _
            System.Windows.Forms.Application.ProductName, _
            System.Windows.Forms.MessageBoxButtons.OK, _
            System.Windows.Forms.MessageBoxIcon.Error)
            result = "#" & name
        End If
        Return result
    End Function
End Class
