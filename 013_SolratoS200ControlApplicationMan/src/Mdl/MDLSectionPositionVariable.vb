' Holds one position variable defined in a section and works out its volumes from a
' semicolon-separated definition and the command configuration. ParsePositionDefinition reads
' keyword entries (VOL=, ExactVol, REGION=, POS=, CYCLECONTEXT=, MIXVOL=, CONTENT=) and
' command,index pairs. For each pair it looks up the command's overfill and then a constant
' volume, a CALC expression with Define aliases, or a volume range that UpdateMinMax merges. The
' value -1 in _volume and _overfill means "not yet defined", and Volume, Overfill, UsedVolume,
' IsComplete and the add methods each read that marker their own way. CalculateVolume later
' evaluates the stored expression with caller-supplied values and adds the result to the constant
' volume. The list class upper-cases names in Add, Item and ContainsVariable, so lookups through
' those members ignore case.
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.Exceptions
Imports Solrato.Windows.Forms.RackTray
Imports log4net

Namespace Mdl

#Region "MDLSectionPositionVariable  ****************************************************"

    ''' <summary>
    ''' MDLSectionPositionVariable stores position variable used in a main sub method section.
    ''' This allows for inspection of which positions are used in an assay prior to instantiation by the user
    ''' </summary>
    Public Class MDLSectionPositionVariable
        Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        ''' <summary>
        ''' The command name and volume index of the first command,index pair met by
        ''' ParsePositionDefinition; later pairs do not overwrite them.
        ''' </summary>
        Private _commandName As String
        Private _volumeIndex As Integer

        ''' <summary>
        ''' The allowed volume range, narrowed across commands by UpdateMinMax; _minMaxValid stays
        ''' False until the first range is adopted.
        ''' </summary>
        Private _minVolume As Integer
        Private _maxVolume As Integer
        Private _minMaxValid As Boolean

        ''' <summary>
        ''' -1 until a command pair is parsed; after that, the sum of the overfill of every command
        ''' pair in the definition.
        ''' </summary>
        Private _overfill As Integer
        Private _pool As Boolean
        Private _locked As Boolean
        Private _full As Boolean
        Private _exact As Boolean

        Private _name As String
        Private _cycleContext As String
        Private _regionName As String
        Private _content As String
        ''' <summary>
        ''' -1 means no volume defined yet; the first volume added replaces the marker instead of
        ''' being added to it.
        ''' </summary>
        Private _volume As Integer

        ''' <summary>
        ''' Set only when a command's volume setting starts with CALC; _definedParameterNames then
        ''' maps alias names (Key) to the source variable names (Value) whose values CalculateVolume
        ''' copies.
        ''' </summary>
        Private _calculatedVolumeExpression As String = Nothing
        Private _definedParameterNames As Hashtable = Nothing

        Private _mixPosition As Boolean
        Private _mixVolume As Integer

        Private _needsEvaluation As Boolean

        Private _definition As String

        ''' <summary>
        ''' Candidate positions from POS= entries or the DefaultPosition setter;
        ''' _defaultPositionIndex picks one of them, wrapped by Mod in the getter.
        ''' </summary>
        Private _defaultPositions As ArrayList = New ArrayList
        Private _defaultPositionIndex As Integer
#Region "Properties  ***************************************************"
        Public Property CalculatedVolumeExpression() As String
            Get
                Return Me._calculatedVolumeExpression
            End Get
            Set(ByVal value As String)
                Me._calculatedVolumeExpression = value
            End Set
        End Property

        Public Property DefinedParameterNames() As Hashtable
            Get
                Return Me._definedParameterNames
            End Get
            Set(ByVal value As Hashtable)
                Me._definedParameterNames = value
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property CycleContext() As String
            Get
                Return _cycleContext
            End Get
        End Property

        Public ReadOnly Property RegionName() As String
            Get
                Return Me._regionName
            End Get
        End Property

        Public ReadOnly Property Content() As String
            Get
                Return Me._content
            End Get
        End Property

        Public ReadOnly Property Pool() As Boolean
            Get
                Return Me._pool
            End Get
        End Property

        Public ReadOnly Property Full() As Boolean
            Get
                Return Me._full
            End Get
        End Property

        Public ReadOnly Property Exact() As Boolean
            Get
                Return Me._exact
            End Get
        End Property

        Public ReadOnly Property MixPosition() As Boolean
            Get
                Return Me._mixPosition
            End Get
        End Property

        Public ReadOnly Property Locked() As Boolean
            Get
                Return Me._locked
            End Get
        End Property

        ''' <summary>
        ''' Used only as a copy constructor for MDLMethodPositionVariable
        ''' </summary>
        ''' <value>The mdl section position's definition as specified in the MDL Main Lines input for Pos=value. </value>
        Friend ReadOnly Property Definition() As String
            Get
                Return _definition
            End Get
        End Property

        Public Property NeedsEvaluation() As Boolean
            Get
                Return Me._needsEvaluation
            End Get
            Set(ByVal value As Boolean)
                Me._needsEvaluation = value
            End Set
        End Property


        Public ReadOnly Property IsInformationComplete() As Boolean
            Get
                ' True only after a min/max range has been set and at least one command pair has
                ' raised overfill from -1 to 0 or more.
                Return (Me._minMaxValid And Me._overfill >= 0)
            End Get
        End Property

        Public ReadOnly Property IsComplete() As Boolean
            Get

                ' The constructor sets content to an empty string, not Nothing, so a position
                ' passes once any volume has replaced the -1 marker.
                If (Me._volume = -1 OrElse Me._content Is Nothing) Then
                    Return False
                End If
                Return True
            End Get
        End Property

        Public ReadOnly Property MinVolume() As Integer
            Get
                Return Me._minVolume
            End Get
        End Property

        Public ReadOnly Property MaxVolume() As Integer
            Get
                Return Me._maxVolume
            End Get
        End Property

        Public ReadOnly Property UsedVolume() As Integer
            Get
                ' -1 is passed on so callers can reject an undefined volume; an undefined overfill
                ' counts as none, e.g. volume 100 with overfill 20 gives 120, and with overfill -1
                ' gives 100.
                If Me._volume = -1 Then
                    Return -1
                ElseIf Me._overfill = -1 Then
                    Return Me._volume
                Else
                    Return Me._volume + Me._overfill
                End If
            End Get
        End Property

        Public Property Volume() As Integer
            Get
                ' Hides the -1 marker as 0; the setter stores the raw value, so assigning -1 makes
                ' the volume undefined again.
                If Me._volume < 0 Then
                    Return 0
                End If

                Return Me._volume
            End Get
            Set(ByVal value As Integer)
                Me._volume = value
            End Set
        End Property

        Public ReadOnly Property MixVolume() As Integer
            Get
                ' A mix volume exists only after a MIXVOL= entry; otherwise this throws rather
                ' than returning 0.
                If Me._mixPosition = False Then
                    Throw New MDLException(MDLExceptionType.MixVolumeNotAvailable)
                End If
                Return Me._mixVolume
            End Get
        End Property

        Public ReadOnly Property Overfill() As Integer
            Get
                ' Hides the -1 "undefined" marker as 0; UsedVolume reads the raw field instead.
                If Me._overfill < 0 Then
                    Return 0
                End If

                Return Me._overfill
            End Get
        End Property

#End Region

#Region "Public/Friend Methods  ********************************************"
        ''' <summary>
        ''' Creates a new sub method position variable, with specified name and definition
        ''' </summary>
        ''' <param name="name">name of the section position variable, used in multipurpose variables in MDL as [name]</param>
        ''' <param name="definition">definition used to define this section position variable. This is only a local copy for reference</param>
        ''' <remarks>
        ''' By default, volume and overfill are undefined, pool and lock are false
        ''' </remarks>
        Friend Sub New(ByVal name As String, ByVal definition As String, needles As NeedlesConfiguration)
            Me._name = name
            Me._definition = definition

            ' Defaults before parsing: Reagent region, undefined volume and overfill, empty
            ' content, no valid range and not pooled.
            Me._regionName = DefaultRegions.Reagent.ToString
            Me._volume = -1
            Me._overfill = -1
            Me._content = ""
            Me._minVolume = 0
            Me._maxVolume = 0
            Me._minMaxValid = False
            Me._defaultPositionIndex = 0

            Me._needsEvaluation = True

            Me._pool = False
            Me._locked = False
            Me._full = False
            Me._exact = False

            Me._mixPosition = False
            Me._mixVolume = 0

        End Sub

        Public Function CalculateVolume(ByVal variableList As String) As Integer
            ' Without a CALC expression the raw field is returned, which can still be -1 when no
            ' volume was defined.
            If (_calculatedVolumeExpression Is Nothing) Then
                Return (_volume)
            End If

            Dim result As Double
            Try
                Dim evaluator As New ExpressionEvaluator
                'variableList can be an input to the method, and should replace matching defined parameters
                Dim lines() As String = variableList.Split(New Char() {ChrW(10), ";", ","})
                Dim variableDefinition() As String
                For Each varDefinition As String In lines
                    If (varDefinition.Trim <> "") Then
                        ' A limit of 2 splits only at the first '=', so the value part may itself
                        ' contain '='.
                        variableDefinition = varDefinition.Split("=".ToCharArray(), 2)
                        If (Double.TryParse(variableDefinition(1), Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, result)) Then
                            evaluator.SetVariableValue(variableDefinition(0).Trim, result)
                        End If
                    End If
                Next
                ' An alias receives a clone of its source variable's value only if the caller
                ' supplied the source and not the alias itself, so explicit caller values always
                ' win.
                If (_definedParameterNames IsNot Nothing) Then
                    Dim tokenValue As Token = Nothing
                    For Each nameDefinition As DictionaryEntry In _definedParameterNames
                        If (
                            evaluator.Variables.ContainsVariable(nameDefinition.Value) _
                            AndAlso _
                            Not evaluator.Variables.ContainsVariable(nameDefinition.Key) _
                            AndAlso _
                            evaluator.Variables.GetVariableValue(nameDefinition.Value, tokenValue)
                        ) Then
                            evaluator.SetVariableValue(nameDefinition.Key, tokenValue.Clone())
                        End If
                    Next
                End If

                ' The expression result is added to the constant volume gathered from other
                ' command pairs; a -1 marker is first turned into 0, and this change stays in the
                ' field.
                result = evaluator.EvaluateNumber(Me._calculatedVolumeExpression)
                If (_volume < 0) Then
                    _volume = 0
                End If
                ' CInt rounds half to even, e.g. _volume 50 and an expression result of 30.5 gives
                ' 50 + 30 = 80.
                Return _volume + CInt(result)

            Catch ex As Exception
                ' Any failure, from parsing or evaluation, is rethrown with the position name, the
                ' expression and the raw variable list.
                Throw New MDLException(MDLExceptionType.FailedToCalculateVolume, New String() {_name, _calculatedVolumeExpression, variableList}, ex)
            End Try

        End Function

        Friend Property DefaultPosition() As String
            Get
                ' The index wraps with Mod, e.g. for positions "A1,A2" an index of 3 returns "A2";
                ' an empty list returns "".
                If _defaultPositions.Count > 0 Then
                    Return CStr(_defaultPositions(_defaultPositionIndex Mod _defaultPositions.Count))
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                ' Replaces any earlier candidates and resets the selection to the first one;
                ' unlike AddPosition, the split entries are not trimmed, and an empty value still
                ' adds one empty entry.
                _defaultPositions = New ArrayList
                _defaultPositionIndex = 0
                _defaultPositions.AddRange(value.Split(","c))
            End Set
        End Property

        Friend Function IsDefaultPositionAvailable() As Boolean
            Return _defaultPositions.Count > 0
        End Function

        ''' <summary>
        ''' Returns the stored index without the Mod wrap that the DefaultPosition getter applies.
        ''' </summary>
        Friend ReadOnly Property GetDefaultPositionIndex() As Integer
            Get
                Return Me._defaultPositionIndex
            End Get
        End Property

        Public Sub AddToPosition(ByVal volume As Integer)
            ' The first added volume replaces the -1 marker; later ones accumulate.
            If Me._volume < 0 Then
                Me._volume = volume
            Else
                Me._volume = Me._volume + volume
            End If
        End Sub

        Friend Sub AddPosition(ByVal position As String)
            ' Trims each position, so "A1, B2" from a POS= list is stored as "A1" and "B2".
            _defaultPositions.Add(Trim(position))
        End Sub

        Friend Sub UseDefaultPosition(ByVal index As Integer)
            ' With zero or one candidate the index is forced to 0; otherwise values from 0 to
            ' Count pass the check, and Count itself wraps to the first entry in the getter.
            If _defaultPositions.Count > 1 Then
                If index > _defaultPositions.Count Or index < 0 Then
                    Throw New InvalidArgumentException(InvalidArgumentExceptionType.ArgumentOutOfRange, New String() {"index", "0", _defaultPositions.Count.ToString})
                End If

                _defaultPositionIndex = index
            Else
                _defaultPositionIndex = 0
            End If
        End Sub

        ''' <summary>
        ''' Parses the specified definition for a sub procedure position:
        ''' use any of vol, region, cycleContext, pos, mixvol and content definitions to parse the specified string
        ''' </summary>
        ''' <param name="definition">The definition is in the user kit and in auto sip as sub method positions are defined
        ''' in a section. Volume is defined as VOL=val1,val2</param>
        ''' <returns>Currently always False</returns>
        Friend Function ParsePositionDefinition(ByVal definition As String, cmdConfiguration As Control.InstrumentManagement.CommandConfiguration, needles As NeedlesConfiguration) As Boolean
            'split definition by command (semicolon separated)
            Me._definition = definition
            ' Each parse resets the index and makes the position pooled and not exact, while
            ' volume, overfill and positions keep accumulating across calls.
            Me._volumeIndex = -1
            Me._pool = True
            Me._exact = False
            Dim constantVolumeFound As Boolean = False
            ' Entries are trimmed and matched by case-insensitive prefix; each length test keeps
            ' Substring within the entry before the prefix is compared.
            Dim definitionLines As String() = definition.Split(";"c)
            Dim definitionLength As Integer
            For Each singleLine As String In definitionLines
                singleLine = singleLine.Trim
                definitionLength = singleLine.Length
                ' VOL= takes a comma list; numbers are summed into the volume and FULL sets the
                ' full flag, e.g. "VOL=20,30,FULL" gives volume 50 and full; a non-numeric token
                ' makes CInt throw.
                If definitionLength > 4 AndAlso String.Compare(singleLine.Substring(0, 4), "VOL=", True) = 0 Then
                    singleLine = singleLine.Substring(4).Trim

                    'support Vol=xx,y,z
                    For Each volumeDefinition As String In singleLine.Split(","c)
                        If StrComp(volumeDefinition, "FULL", CompareMethod.Text) = 0 Then
                            Me._full = True
                        Else
                            If Me._volume < 0 Then
                                Me._volume = CInt(UCase(volumeDefinition))
                            Else
                                Me._volume = Me._volume + CInt(UCase(volumeDefinition))
                            End If
                        End If
                    Next
                    ' A FULL position with no positive volume gets 1, so it counts as defined for
                    ' UsedVolume and IsComplete.
                    If Me._full AndAlso Me._volume <= 0 Then
                        Me._volume = 1
                    End If

                ElseIf definitionLength = 8 AndAlso String.Compare(singleLine.Substring(0, 8), "ExactVol", True) = 0 Then
                    ' Matches only when the entry is exactly "ExactVol", ignoring case.
                    Me._exact = True

                ElseIf definitionLength > 7 AndAlso String.Compare(singleLine.Substring(0, 7), "REGION=", True) = 0 Then
                    ' Takes the rest of the entry unchanged as the region name, replacing the
                    ' Reagent default.
                    Me._regionName = singleLine.Substring(7)

                ElseIf definitionLength > 4 AndAlso String.Compare(singleLine.Substring(0, 4), "POS=", True) = 0 Then
                    ' The value is a comma list where LOCK or LOCKED, POOL and UNIQUE are flags
                    ' and any other token is added as a candidate position, e.g. "POS=A1,B2,LOCK"
                    ' gives candidates A1 and B2 and sets locked.
                    singleLine = singleLine.Substring(4).Trim

                    'Test if pos could be a comma separated list of pos:
                    For Each posDefinition As String In singleLine.Split(","c)
                        If String.Compare(posDefinition, "LOCKED", True) = 0 OrElse String.Compare(posDefinition, "LOCK", True) = 0 Then
                            Me._locked = True
                        ElseIf String.Compare(posDefinition, "POOL", True) = 0 Then
                            Me._pool = True
                        ElseIf String.Compare(posDefinition, "UNIQUE", True) = 0 Then
                            Me._pool = False
                        Else
                            Me.AddPosition(posDefinition)
                        End If
                    Next

                ElseIf definitionLength > 12 AndAlso String.Compare(singleLine.Substring(0, 13), "CYCLECONTEXT=", True) = 0 Then
                    ' The keyword is 13 characters long, so the context is everything after
                    ' "CYCLECONTEXT=".
                    Me._cycleContext = singleLine.Substring(13)

                ElseIf definitionLength > 7 AndAlso String.Compare(singleLine.Substring(0, 7), "MIXVOL=", True) = 0 Then
                    ' Clears pool and full, but only those set by earlier entries; a POS=POOL or
                    ' VOL=FULL entry after MIXVOL= sets them again.
                    Me._mixPosition = True
                    Me._mixVolume = CInt(singleLine.Substring(7))
                    'Mix position disables pool and full
                    Me._pool = False
                    Me._full = False

                ElseIf definitionLength > 8 AndAlso String.Compare(singleLine.Substring(0, 8), "CONTENT=", True) = 0 Then
                    ' Content is trimmed, so "CONTENT= Buffer " stores "Buffer".
                    Me._content = singleLine.Substring(8).Trim

                Else
                    'check if part of a command definition
                    Dim part As String() = singleLine.Split(","c)

                    If part.Length = 2 Then
                        Dim commandName As String = part(0)
                        Dim numVol As Integer = part(1)
                        ' Only the first command pair records its command name and volume index.
                        If Me._volumeIndex = -1 Then
                            Me._volumeIndex = numVol
                            Me._commandName = commandName
                        End If
                        ' Overfill starts from 0 on the first pair and sums over all pairs, e.g.
                        ' overfills 10 and 5 give 15.
                        If Me._overfill = -1 Then
                            Me._overfill = 0
                        End If
                        Me._overfill = Me._overfill + cmdConfiguration.GetOverfill(commandName, numVol)
                        'Assume constant volume if possible, else calculated volume parameters must be defined
                        Dim volumeValue As String = cmdConfiguration.GetSetting(commandName, "Vol" & numVol, True)
                        Dim constantVol As Double
                        ' NumberStyles.Integer accepts "50" but rejects "50.5", which then goes to
                        ' the CALC test or to the range branch.
                        If volumeValue IsNot Nothing AndAlso Double.TryParse(volumeValue, Globalization.NumberStyles.Integer, System.Globalization.NumberFormatInfo.InvariantInfo, constantVol) Then
                            'processing a constant volume value
                            If Me._volume < 0 Then
                                Me._volume = CInt(constantVol)
                            Else
                                Me._volume = Me._volume + CInt(constantVol)
                            End If
                            constantVolumeFound = True
                            Continue For
                        ElseIf volumeValue IsNot Nothing AndAlso volumeValue.Trim.ToUpper.StartsWith("CALC") Then
                            'processing a calculated volume value
                            If Me._volume < 0 Then
                                Me._volume = 0
                            End If
                            ' The Vol setting names another key of the command, and that key's
                            ' value holds the expression; a missing key throws. The volume becomes
                            ' 0 so the calculated amount adds onto it and the position counts as
                            ' complete.
                            Me._calculatedVolumeExpression = cmdConfiguration.GetSetting(commandName, volumeValue.Trim, False)
                            If (Me._calculatedVolumeExpression Is Nothing) Then
                                Throw New Control.InstrumentManagement.CommandConfigurationException(Control.InstrumentManagement.CommandConfigurationExceptionType.InvalidCalcKeySpecifiedInVolumeDefinition, New String() {"[" & commandName & "]", volumeValue})
                            End If
                            Me._calculatedVolumeExpression = Me._calculatedVolumeExpression.Trim
                            ' The first space- or tab-separated token is dropped and '%'
                            ' characters are removed from the rest, e.g. "f %A%*2" gives the
                            ' expression "A*2"; a value without whitespace throws. A later CALC
                            ' pair replaces both the expression and the alias table.
                            Dim cmds() As String = Me._calculatedVolumeExpression.Split(New Char() {ChrW(32), ChrW(9)}, 2)
                            If cmds.Length <> 2 Then
                                Throw New Control.InstrumentManagement.CommandConfigurationException(Control.InstrumentManagement.CommandConfigurationExceptionType.InvalidCalcKeyValue, New String() {"[" & commandName & "]", volumeValue, Me._calculatedVolumeExpression})
                            End If
                            Me._calculatedVolumeExpression = cmds(1).Replace("%", "")
                            'stop here, as value is calculated upon input...
                            Me._definedParameterNames = New Hashtable(StringComparer.InvariantCultureIgnoreCase)

                            Dim defIndex As Integer = 1
                            Do
                                Dim defineSetting As String = cmdConfiguration.GetSetting(commandName, "Define" & defIndex.ToString, True)
                                ' Define1, Define2 and so on are read until the first one missing;
                                ' comparing a String with Nothing is also True for "", so an empty
                                ' Define ends the loop too. Each entry is "alias source", a value
                                ' with no whitespace fails the index, and a repeated alias makes
                                ' Hashtable.Add throw.
                                If (defineSetting = Nothing) Then
                                    Exit Do
                                End If
                                cmds = defineSetting.Trim.Split(New Char() {ChrW(32), ChrW(9)}, 2)
                                Me._definedParameterNames.Add(cmds(0).Trim, cmds(1).Trim)
                                defIndex += 1
                            Loop

                            Continue For
                        Else
                            ' No constant and no CALC setting: the command's range for this index
                            ' is intersected with the current range.
                            Dim rangeMin As Integer
                            Dim rangeMax As Integer
                            cmdConfiguration.GetVolumeRange(commandName, rangeMin, rangeMax, numVol)
                            ' Handle the MinMax values and cannot but check the return value
                            Dim result As Boolean = UpdateMinMax(rangeMin, rangeMax)
                        End If

                    End If

                End If

            Next
            ' A constant volume with no merged range collapses the range to the summed volume,
            ' e.g. constants 40 and 60 give min = max = 100. The function itself returns the
            ' default False.
            If (Not Me._minMaxValid And constantVolumeFound) Then 'volume definition provided, but min-max unknown - set these values to defined Volume
                ' Handle the MinMax values and cannot but check the return value
                Dim result As Boolean = UpdateMinMax(Me.Volume, Me.Volume)
            End If
        End Function

        ''' <summary>
        ''' Merges the specified volume range with the range defined before.
        ''' </summary>
        ''' <param name="newMin">minimum in current command</param>
        ''' <param name="newMax">maximum in current command</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function UpdateMinMax(ByVal newMin As Integer, ByVal newMax As Integer) As Boolean
            ' The first call adopts the range and later calls intersect it; the result is always
            ' False, and failure is signalled only by an exception.
            UpdateMinMax = False
            If Not Me._minMaxValid Then
                Me._minVolume = newMin
                Me._maxVolume = newMax
                Me._minMaxValid = True
            Else
                ' Merge previous min max range which is from previous command
                If newMin > Me._minVolume Then
                    If newMin >= Me._maxVolume Then
                        Throw New InvalidArgumentException(InvalidArgumentExceptionType.InvalidValue, New String() {"newMin>=maxVolume"})
                    Else
                        Me._minVolume = newMin
                    End If
                End If

                ' Lowering the maximum, e.g. [50,200] merged with [0,120] gives [50,120]; a new
                ' maximum below the current minimum throws, while one equal to it is accepted.
                If newMax < Me._maxVolume Then
                    If newMax < Me._minVolume Then
                        Throw New InvalidArgumentException(InvalidArgumentExceptionType.InvalidValue, New String() {"newMax < minVolume"})
                    Else
                        Me._maxVolume = newMax
                    End If
                End If
            End If
        End Function

#End Region
    End Class

#End Region

#Region "MDLSectionPositionVariableList ****************************************************"

    ''' <summary>
    ''' MDLSectionPositionVariableList stores MDLSectionPositionVariables
    ''' </summary>
    ''' <remarks>
    ''' Inherits from OrderedCollection, so items can be accessed through either
    ''' position index or name
    ''' </remarks>
    Public Class MDLSectionPositionVariableList
        Inherits OrderedCollection

#Region "Public Methods  ***************************************************"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Sub Add(ByVal position As MDLSectionPositionVariable)
            ' The key is the upper-cased name, which Item(name) and ContainsVariable match by
            ' upper-casing their argument too.
            Me.Add(position.Name.ToUpper, position)
        End Sub

        Public Overloads Sub Remove(ByVal name As String)
            ' The name is passed on without upper-casing, unlike Add, Item and ContainsVariable.
            MyBase.Remove(name)
        End Sub

        Public Overloads Sub Remove(ByVal index As Integer)
            MyBase.Remove(index)
        End Sub

        Public Overloads Function Item(ByVal name As String) As MDLSectionPositionVariable
            ' The name is upper-cased to match the key stored by Add, then the result is cast back
            ' to the position type.
            Return CType(MyBase.Item(CObj(name.ToUpper)), MDLSectionPositionVariable)
        End Function

        Public Overloads Function Item(ByVal index As Integer) As MDLSectionPositionVariable
            Return CType(MyBase.Item(index), MDLSectionPositionVariable)
        End Function

        Public Function ContainsVariable(ByVal name As String) As Boolean
            ' Upper-cased like the key stored by Add, so the check ignores the case of the name.
            Return Me.ContainsKey(name.ToUpper)
        End Function

#End Region

    End Class

#End Region

End Namespace
