' Reads command definitions from an INI configuration and a second IFC configuration file, with
' per-instrument overrides kept in sections named "section@instrumentType". Every key lookup goes
' through GetSetting or GetDefaultSetting, which merge the two files and then the instrument
' section. Range definitions of the form "TYPE p1 p2 …" (INT, INTLIST, REAL, SEQ, CINT, TIME) are
' parsed from those values, both to validate user arguments in VerifyArgument and to report
' min/max limits. Other values are used to expand command batches with variable substitution and
' to compute volumes from CALC formulas through ExpressionEvaluator. GetField, InString and
' StringToken are the shared splitters that all of this parsing relies on.
Imports Solrato.ConfigurationManagement.Configuration
Imports Solrato.S200.SharedModules
Imports Solrato.IO
Imports Solrato.Math.ExpressionEvaluator

Public Class CommandConfiguration
  Inherits IniConfiguration


#Region " Constants "

  ''' <summary>
  ''' Section names and key names used to look up values through GetSetting, GetDefaultSetting and
  ''' GetSection.
  ''' </summary>
  Public Const SENSOGRAM_COMMAND_SECTION As String = "Sensorgram Command"
  Public Const KEY_MAXPOINTS As String = "MaxPts"
  Public Const KEY_MAXHOURS As String = "MaxHours"
  Public Const CURVENAME_SECTION As String = "Curve Name"
  Public Const AXISTYPE_SECTION As String = "Axis Type"
  Public Const MAPPING_SECTION As String = "Fc,Spot Mapping"
  Public Const DIODEROW2FLOWCELL_MAPPING_SECTION As String = "DiodeRow to Flowcell Mapping"
  Public Const FLOWCELLS As String = "Flowcells"
  Public Const IFC_CONFIGURATION As String = "IFC Config"
  Public Const RACK_COMPARTMENT_TEMPERATURE_SECTION As String = "Rack Compartment Temp"
  Public Const DEGASSER_CONFIG_SECTION As String = "Degasser Config"
  Public Const DEGASSER_RESTART_COMMAND_KEY As String = "RestartCommand"
  Public Const DEGASSER_MAX_RESTARTS As String = "MaxRestarts"
  Public Const DEGASSER_OFF_COMMAND_KEY As String = "OffCommand"

  Public Const VACUUMUNIT_CONFIG_SECTION As String = "Vacuum Unit Config"
  Public Const VACUUMUNIT_RESTART_COMMAND_KEY As String = "RestartCommand"
  Public Const VACUUMUNIT_MAX_RESTARTS As String = "MaxRestarts"
  Public Const VACUUMUNIT_OFF_COMMAND_KEY As String = "OffCommand"
  Public Const VACUUMUNIT_ON_COMMAND_KEY As String = "OnCommand"
  Public Const VACUUMUNIT_GETSTATUS_COMMAND_KEY As String = "GetStatusCommand"

  Public Const ANALYSISTEMPERATURE_COMMAND As String = "TEMP"
  Public Const RACKTEMPERATURE_COMMAND As String = "TEMP_T"
  ''' <summary>
  ''' The analysis and rack temperature commands both keep their parameter under the same key, PRM1.
  ''' </summary>
  Public Const ANALYSISTEMPERATURE_PARAMETER_KEY As String = "PRM1"
  Public Const RACKTEMPERATURE_PARAMETER_KEY As String = "PRM1"

  Public Const INSTRUMENT_CONFIGURATION_SECTION As String = "Instrument Configuration"
  Public Const DEVSTATE_KEY As String = "DevstateCommand"
  Public Const PROCESSINGUNIT_KEY As String = "ProcessingUnit"

  Public Const SYSTEMPREPARATION_SECTION As String = "System Preparation"
  Public Const SYSTEMPREPARATION_PRIME_SECTION As String = "System Preparation Prime"
  Public Const SYSTEMPREPARATION_NORMALIZE_SECTION As String = "System Preparation Normalize"

  Public Const STANDBY_FORMULAS_SECTION As String = "Standby formulas"
  Public Const STANDBY_BUFFER_CONSUMPTION_PER_DAY As String = "BufferVolumePerDay"

  Public Const CUSTOMCOMMANDS_SECTION As String = "Custom Commands"

  Private Const _CONFIGURATION_NAME As String = "CMD.INI"
  ''' <summary>
  ''' Key prefix for overfill values; GetOverfill appends the inject index to it, so index 2 reads
  ''' "SampleOverhead2".
  ''' </summary>
  Private Const _SAMPLE_OVERHEAD_SETTING As String = "SampleOverhead"

#End Region

#Region " Member Variables "

  ''' <summary>
  ''' Main command INI path; GetSection reopens it on each call and reads it after the IFC file.
  ''' </summary>
  Private _filePath As String
  ''' <summary>
  ''' IFC INI path; GetSection reads it before the main file, so a section found here hides the main
  ''' file's section of the same name.
  ''' </summary>
  Private _cmdIfcIniFilePath As String
  Private _ifcConfiguration As CommandIfcConfiguration
  ''' <summary>
  ''' Instrument type that GetSetting and GetDefaultSetting splice into "section@type/key" to find
  ''' per-instrument overrides.
  ''' </summary>
  Private _instrumentType As String

#End Region

#Region " Properties "

  Public ReadOnly Property CommandIfcConfiguration() As CommandIfcConfiguration
    Get
      Return _ifcConfiguration
    End Get
  End Property

#End Region

#Region " Constructors "

  Friend Sub New(ByVal cmdIniFilePath As String, ByVal cmdIfcIniFilePath As String, ByVal instrumentType As String)
    MyBase.New("CmdInfConfiguration", cmdIniFilePath, True)
    _ifcConfiguration = New CommandIfcConfiguration(cmdIfcIniFilePath)
    _instrumentType = instrumentType
    _filePath = cmdIniFilePath
    _cmdIfcIniFilePath = cmdIfcIniFilePath
  End Sub

#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Precedence, lowest to highest: defaultValue, then the main file's "section/key", then the IFC
  ''' file's "section/key", then, when instrumentSpecific is True, the main file's
  ''' "section@instrumentType/key". Each later layer is read with the earlier result as its default,
  ''' so each layer replaces the earlier ones only where it defines the key.
  ''' </summary>
  Public Overloads Function GetDefaultSetting(ByVal section As String, ByVal key As String, ByVal defaultValue As String, Optional ByVal instrumentSpecific As Boolean = True) As String
    Dim sectionAndKey As String = section & "/" & key
    Dim value As String = MyBase.GetDefaultSetting(sectionAndKey, defaultValue)
    value = _ifcConfiguration.GetDefaultSetting(sectionAndKey, value)
    If instrumentSpecific Then
     Return MyBase.GetDefaultSetting(section & "@" & _instrumentType & "/" & key, value)
    Else
      Return value
    End If
  End Function

  ''' <summary>
  ''' Precedence differs from GetDefaultSetting: the main file wins here, and the IFC file is read
  ''' only when the main file has no value (Nothing). The instrument section can still override
  ''' either, and the result stays Nothing when no layer defines the key.
  ''' </summary>
  Public Overloads Function GetSetting(ByVal section As String, ByVal key As String, Optional ByVal instrumentSpecific As Boolean = True) As String
    Dim sectionAndKey As String = section & "/" & key
    Dim value As String = MyBase.GetSetting(sectionAndKey)
    If value Is Nothing Then value = _ifcConfiguration.GetSetting(sectionAndKey)
    If instrumentSpecific Then
      Return MyBase.GetDefaultSetting(section & "@" & _instrumentType & "/" & key, value)
    Else
      Return value
    End If
  End Function

  ''' <summary>
  ''' Whole sections are not merged: if the IFC file has the section, the main file's copy is
  ''' ignored. The result is Nothing only when neither file has the section, and each call opens
  ''' both files again.
  ''' </summary>
  Public Overloads Function GetSection(ByVal section As String) As String
    Dim inf As IniFile = New IniFile(_cmdIfcIniFilePath, False)
    Dim res As String = inf.GetSection(section)
    If res Is Nothing Then
      res = New IniFile(_filePath, False).GetSection(section)
    End If
    Return res
  End Function

  ''' <summary>
  ''' Checks szArg against the definition stored at [szSection] szKey, for example "INT 0 100".
  ''' szArg is passed ByRef and is left trimmed and uppercased for the caller. On failure it returns
  ''' False and puts a message in szErr.
  ''' </summary>
  Friend Function VerifyArgument(ByRef szArg As String, ByVal szSection As String, ByVal szKey As String, ByRef szErr As String) As Boolean
    Dim szValdef As String
    Dim szPrmType As String
    Dim szPosName As String
    Dim szListNext As String
    Dim szRangeErr As String = Nothing
    Dim bIsValid As Boolean
    Dim nMin As Integer
    Dim nMax As Integer
    Dim nNext As Integer
    Dim nCount As Integer
    Dim nItems As Integer
    Dim nPos As Integer
    Dim nVal As Integer
    Dim nVal1 As Integer
    Dim fVal As Single
    Dim fVal1 As Single
    Dim fVal2 As Single
    Dim szArgTokens As String
    Dim szToken As String

    VerifyArgument = False
    szArg = UCase(Trim(szArg))
    ' An empty default is used so that a missing definition can be told apart by the empty-string
    ' check below.
    szValdef = UCase(GetDefaultSetting(szSection, szKey, ""))

    ' Conversion failures (CInt, String2Single) do not throw under this setting; they set
    ' Err.Number and leave the target variable as it was. Each type check below therefore tests
    ' Err.Number along with the range.
    On Error Resume Next
    Err.Number = 0

    If szValdef = "" Then
      szErr = "Fatal error, missing [" & szSection & "]" & szKey & " definition"
      Exit Function
    End If

    ' Values of keys that start with FLAG have one leading word before the type. That word is cut
    ' off, so "X INT 0 5" becomes "INT 0 5". A FLAG definition with no space is rejected.
    If UCase(Left(szKey, 4)) = "FLAG" Then
      nPos = InStr(szValdef, " ")
      If nPos = 0 Then
        szErr = "Fatal error, invalid [" & szSection & "]" & szKey & " definition"
        Exit Function
      End If
      szValdef = Mid(szValdef, nPos + 1)
    End If

    ' Tabs become spaces, and runs of spaces then collapse to one. GetField counts single-space
    ' delimiters, so "INT  0   10" must become "INT 0 10" or field 1 would read as empty.
    nPos = InStr(szValdef, vbTab)
    Do While nPos > 0
      szValdef = Left(szValdef, nPos - 1) & " " & Mid(szValdef, nPos + 1)
      nPos = InStr(szValdef, vbTab)
    Loop
    szValdef = Trim(szValdef)
    nPos = 1
    Do While nPos < Len(szValdef)
      If Mid(szValdef, nPos, 1) = " " Then
        Do While Mid(szValdef, nPos + 1, 1) = " " Or Mid(szValdef, nPos, 1) = vbTab
          szValdef = Left(szValdef, nPos) & Mid(szValdef, nPos + 2)
        Loop
        szValdef = Left(szValdef, nPos - 1) & " " & Mid(szValdef, nPos + 1)
      End If
      nPos = nPos + 1
    Loop
    szValdef = Trim(szValdef)
    szPrmType = GetField(szValdef, " ", 0)

    ' The result starts as valid, and each case below sets it to False only on the failure it
    ' detects.
    VerifyArgument = True
    Select Case UCase(szPrmType)
      ' Position argument types are recognized but always rejected here.
      Case "POS"
        szErr = "FATAL:Position (POS) argument types not allowed."
        VerifyArgument = False
      Case "CPOS"
        szErr = "FATAL:Position (CPOS) argument types not allowed."
        VerifyArgument = False
      ' REAL accepts the value when min <= value <= max, with both bounds included. Any conversion
      ' error, including an unparsable bound in the definition, also fails the check.
      Case "REAL"
        fVal = NumberConverter.String2Single(szArg, True)
        fVal1 = NumberConverter.String2Single(GetField(szValdef, " ", 1), False)
        fVal2 = NumberConverter.String2Single(GetField(szValdef, " ", 2), False)
        If (Err.Number <> 0) Or (fVal > fVal2) Or (fVal < fVal1) Then
          szErr = "Expecting a value (range " & fVal1 & " - " & fVal2 & ")."
          VerifyArgument = False
        End If
      ' CInt rounds, so a round trip through Str is used to reject text that did not convert
      ' exactly. "5.6" gives 6 and "05" gives 5; neither string matches its input, so both fail,
      ' while "5" passes when it lies within min..max.
      Case "INT"
        nVal = CInt(szArg)
        nMin = CInt(GetField(szValdef, " ", 1))
        nMax = CInt(GetField(szValdef, " ", 2))
        If (Err.Number <> 0) Or (Trim(Str(nVal)) <> Trim(szArg)) Or (nVal > nMax) Or (nVal < nMin) Then
          szErr = "Expecting integer value (range " & nMin & " - " & nMax & ")."
          VerifyArgument = False
        End If
      ' The definition's fields after the type are read as min, max, a field that is never used,
      ' the maximum item count, and an order operator (<, <=, >, >=) that is compared between
      ' neighbouring items. For example, "INTLIST 0 10 1 3 <" accepts "1,3,5" but rejects "3,1"
      ' and "1,2,3,4".
      Case "INTLIST"
        nMin = CInt(GetField(szValdef, " ", 1))
        nMax = CInt(GetField(szValdef, " ", 2))
        nNext = CInt(GetField(szValdef, " ", 3))
        nCount = CInt(GetField(szValdef, " ", 4))
        szListNext = Trim(GetField(szValdef, " ", 5))
        bIsValid = True
        nItems = 0
        ' Splits off the first comma-separated token. An empty first token such as ",5" marks the
        ' list invalid at once.
        nPos = InStr(szArg, ",")
        If nPos > 0 Then
          szToken = Left(szArg, nPos - 1)
          szArgTokens = Mid(szArg, nPos + 1)
        Else
          szToken = szArg
          szArgTokens = ""
        End If
        If szToken = "" Then
          bIsValid = False
        End If

        ' The order phrase is appended to the error message only when an order operator is
        ' present.
        If szListNext = "<" Or szListNext = "<=" Then
          szRangeErr = " in increasing order"
        ElseIf szListNext = ">" Or szListNext = ">=" Then
          szRangeErr = " in decreasing order"
        End If

        ' Each pass checks the current token against min/max and, when it passes, keeps its value
        ' in nVal1. It then takes the next token and compares that token's value with nVal1 using
        ' the order operator. The loop ends when the tokens run out, a check fails, or a
        ' conversion sets Err.Number.
        Do While Err.Number = 0 And (szToken <> "" Or szArgTokens <> "")
          nVal = CInt(szToken)
                    ' The 2nd condition is to prevent entries like "5xyz".
          If (Trim(Str(nVal)) <> Trim(szToken)) Or (nVal > nMax) Or (nVal < nMin) Then
            bIsValid = False
            Exit Do
          End If
          nVal1 = nVal
          nItems = nItems + 1
          nPos = InStr(szArgTokens, ",")
          If nPos > 0 Then
            szToken = Left(szArgTokens, nPos - 1)
            szArgTokens = Mid(szArgTokens, nPos + 1)
          Else
            szToken = szArgTokens
            szArgTokens = ""
          End If
          If Err.Number = 0 And (szToken <> "" Or szArgTokens <> "") Then
            nVal = CInt(szToken)
            Select Case szListNext
              Case "<"
                If nVal1 >= nVal Then
                  bIsValid = False
                  Exit Do
                End If
              Case "<="
                If nVal1 > nVal Then
                  bIsValid = False
                  Exit Do
                End If
              Case ">"
                If nVal1 <= nVal Then
                  bIsValid = False
                  Exit Do
                End If
              Case ">="
                If nVal1 < nVal Then
                  bIsValid = False
                  Exit Do
                End If
            End Select
          End If
        Loop
        ' Besides conversion, range and order failures, the list also fails when it has more items
        ' than the count field allows, or when unread text left over after the loop contains a
        ' space.
        If (Err.Number <> 0) Or (Not bIsValid) Or nItems > nCount Or InStr(szArgTokens, " ") > 0 Then
          szErr = "Expecting list of integer values (range " & nMin & " - " & nMax & ")" & szRangeErr & "."
          VerifyArgument = False
        End If
      ' SEQ accepts the argument when it equals any space-separated word of the definition. Both
      ' sides are uppercased, so the match ignores case. StringToken stops at the first empty
      ' word, which is why the spaces were collapsed above.
      Case "SEQ"
        szPosName = szValdef
        bIsValid = False
        szArg = UCase(Trim(szArg))
        szToken = StringToken(szPosName, " ")
        Do Until szToken = "" Or bIsValid
          If UCase(Trim(szToken)) = szArg Then
            bIsValid = True
          End If
          szToken = StringToken(szPosName, " ")
        Loop
        If Not bIsValid Then
          szErr = "Expecting one of the following values: " & szValdef & " ."
          VerifyArgument = False
        End If
      ' Types other than those above, such as CINT or TIME that GetIntegerRange accepts, are
      ' reported as unsupported here.
      Case Else
        szErr = "Fatal error, unsupported type in [" & szSection & "]" & szKey & " definition"
        VerifyArgument = False
    End Select
    ' Err is cleared so that a conversion error handled inside this function does not stay visible
    ' to the caller.
    Err.Number = 0
  End Function

#End Region

#Region " Private Methods "

  ''' <summary>
  ''' Builds the command text for a section. Lines of the form "name=expression" are evaluated and
  ''' stored as variables, and every later line has "$(name)" replaced, ignoring case, by that
  ''' variable's string. Example: "N=5" followed by "INJ $(N)" yields "INJ 5". Assignment lines and
  ''' blank lines are left out of the result, and a missing or empty section returns Nothing.
  ''' </summary>
  Public Function GetCommandBatch(ByVal szSection As String, ByVal szVarLst As String) As String
    Dim szCmds As String
    Dim strVarAr() As String
    Dim nIndx As Integer
    Dim nEqual As Integer
    Dim nSpace As Integer
    Dim szVarName As String
    Dim tokenLine As String
    Dim evaluator As New ExpressionEvaluator()
    Dim theToken As Token
    On Error Resume Next
    '---------------------------------------------------------------------------*
    '   PROCEDURE:  GetCommandBatch
    '
    '   Description:
    '     Get command batch from [_szSection] and option [szVarLst] variable
    '     definitions.
    '     The arguments in [szVarLst] can be separated by \n or ;.
    '
    ' Arguments:
    '   Input:  szSection	- Section name to get the commands from.
    '           szVarLst	- Optional variable list to evaluate or empty
    '                       string to read no variables from [szVarLst].
    '                       The variables are separated by ; or \n.
    '   Returns: The command batch.
    '---------------------------------------------------------------------------*
    szCmds = GetSection(szSection)
    If szCmds = "" Then
      Return Nothing
    Else
      If Not szVarLst = "" Then
        ' Caller variables may be separated by ";" or line feeds. They are placed before the
        ' section text, so they are defined before any command line that uses them.
        szVarLst = Replace(szVarLst, ";", vbLf, 1, -1, vbTextCompare)
        szCmds = szVarLst & vbLf & szCmds
      End If
      strVarAr = Split(szCmds, vbLf)
      For nIndx = LBound(strVarAr) To UBound(strVarAr)
        nEqual = InStr(strVarAr(nIndx), "=")
        nSpace = InStr(strVarAr(nIndx), " ")
        ' A line counts as an assignment only when "=" comes before the first space, or when there
        ' is no space at all. "CMD A=B" is therefore kept as a command line rather than evaluated.
        If (nEqual > 0) And ((nEqual < nSpace) Or (nSpace <= 0)) Then
          theToken = evaluator.Evaluate(Trim(Mid(strVarAr(nIndx), nEqual + 1)))
          If Err.Number <> 0 Then
            Dim calcError As New CommandConfigurationException(CommandConfigurationExceptionType.FailedToCalculateCommandSequenceVariableValue, New String() {"[" & szSection & "]", strVarAr(nIndx), Err.Number.ToString, Err.Description})
            ' Resume Next is switched off before throwing; otherwise the Throw itself would be
            ' swallowed and execution would carry on to the next line.
            On Error GoTo 0
            Throw calcError
            Exit Function
          End If

          szVarName = Left(strVarAr(nIndx), nEqual - 1)
          evaluator.Variables.SetVariableValue(szVarName, theToken)
          If Err.Number <> 0 Then
            Dim setError As New CommandConfigurationException(CommandConfigurationExceptionType.FailedToSetCommandSequenceVariableValue, New String() {"[" & szSection & "]", strVarAr(nIndx), Err.Number.ToString, Err.Description})
            On Error GoTo 0
            Throw setError
          End If
        ElseIf Trim(strVarAr(nIndx)) <> "" Then
          ' Only variables assigned on earlier lines exist at this point, so a reference that
          ' comes before its assignment stays as literal "$(name)" text.
          For Each szVarName In evaluator.Variables.Names
            If evaluator.Variables.GetVariableValue(szVarName, theToken) Then
              strVarAr(nIndx) = Replace(strVarAr(nIndx), "$(" & szVarName & ")", theToken.GetString(Nothing), 1, -1, vbTextCompare)
            End If
          Next
          tokenLine = tokenLine & strVarAr(nIndx) & vbLf
        End If
      Next
      ' Trailing line feeds are removed, so the batch never ends with an empty line.
      Do While Right(tokenLine, 1) = vbLf
        tokenLine = Left(tokenLine, Len(tokenLine) - 1)
      Loop
      Return tokenLine
    End If
  End Function

  Public Function GetOverfill(ByVal commandName As String) As Integer
    Return GetOverfill(commandName, 1)
  End Function

  ''' <summary>
  ''' Reads "SampleOverhead&lt;injectIndex&gt;" from the command's section. A missing key throws
  ''' OverfillMissing, and a value that is present but not numeric gives 0. CInt rounds half to
  ''' even, so "2.5" gives 2.
  ''' </summary>
  Public Function GetOverfill(ByVal commandName As String, ByVal injectIndex As Integer) As Integer
    Dim overfillString As String = GetSetting(commandName, _SAMPLE_OVERHEAD_SETTING & injectIndex)
    If Not overfillString Is Nothing Then
      If IsNumeric(overfillString) Then
        Return CInt(overfillString)
      End If
      Return 0 'NOTE: Return 0 as default if it is not numeric.
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.OverfillMissing, commandName, _SAMPLE_OVERHEAD_SETTING & injectIndex)
    End If
  End Function

  ''' <summary>
  ''' Scans define1, define2, … in order and stops at the first one that is missing, so a gap in the
  ''' numbering hides any later entries. Each entry is "ID name", split at the first space or tab.
  ''' It returns the ID whose name matches without regard to case; for example "PRM2 Volume" gives
  ''' "PRM2" for "volume".
  ''' </summary>
  Public Function GetDefinedParameterId(ByVal commandName As String, ByVal definedParameterName As String, ByVal defaultValue As String) As String
    Dim definitionKey As String
    Dim definit As String

    Dim counter As Integer = 1
    Do
      definitionKey = "define" & counter.ToString
      definit = Trim(GetDefaultSetting(commandName, definitionKey, ""))
      If definit.Equals("") Then
        Return defaultValue
      End If

      ' An entry with no name part after the ID throws InvalidDefineMissingParameter rather than
      ' being skipped.
      Dim assignment() As String = definit.Split(New Char() {" "c, Chr(9)}, 2)
      If assignment.Length <> 2 Then
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidDefineMissingParameter, "[" & commandName & "]", definitionKey & "=" & definit)
      End If
      If [String].Compare(assignment(1).Trim, definedParameterName, True) = 0 Then
        Return assignment(0).Trim
      End If
      counter += 1
    Loop
  End Function

  ''' <summary>
  ''' Same lookup, but an unknown parameter name throws MissingParameterNameDefinition instead of
  ''' returning a default.
  ''' </summary>
  Public Function GetDefinedParameterId(ByVal commandName As String, ByVal definedParameterName As String) As String
    Dim definedParameter As String = GetDefinedParameterId(commandName, definedParameterName, Nothing)
    If definedParameter Is Nothing Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.MissingParameterNameDefinition, "[" & commandName & "]", definedParameterName)
    End If
    Return definedParameter
  End Function

  ''' <summary>
  ''' Returns only the first bound of an "INT min max" definition; "INT 5 20" gives 5. A missing
  ''' key, fewer than two fields, a type other than INT, or an unparsable bound each throws its own
  ''' exception type.
  ''' </summary>
  Public Function GetIntegerValue( _
   ByVal commandName As String, _
   ByVal key As String) As Integer

    Dim valueFromConfig As String = Trim(GetDefaultSetting(commandName, key, ""))
    Dim valueRange As String()
    Dim minimumValue As Integer
    If Not String.IsNullOrEmpty(valueFromConfig) Then
      valueRange = valueFromConfig.Split(" ".ToCharArray)
      If valueRange.Length < 2 Then
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRange2FewValues, commandName, key, valueFromConfig)
      ElseIf valueRange(0).ToUpper.Equals("INT") Then
        Try
          minimumValue = CInt(valueRange(1))
        Catch ex As Exception
          Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeValues, commandName, key, valueFromConfig)
        End Try
      Else
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeType, commandName, key, valueFromConfig)
      End If
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, key)
    End If
    Return minimumValue
  End Function

  Public Sub GetIntegerRange( _
   ByVal commandName As String, _
   ByVal key As String, _
   ByRef min As Integer, _
   ByRef max As Integer)

    ' The ByRef outputs are set to 10 and 100 before any check, so a caller's variables already
    ' hold these values if a later step throws.
    min = 10
    max = 100
    Dim formula As String = Trim(GetDefaultSetting(commandName, key, "", True))
    If formula.Equals("") Then
      'NOTE: No default value specified in the ini file
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, key)
    End If

    ' At least three fields are required: a type and two bounds.
    Dim valueRange As String() = formula.Split(" ".ToCharArray)
    If valueRange.Length < 3 Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRange2FewValues, commandName, key, formula)
    End If
    Dim valueType As String = valueRange(0).ToUpper
    ' For INT, INTLIST and TIME, min is the second field and max is the last field, so "INT 0 500"
    ' gives 0..500. An INTLIST definition that ends with an order operator fails to convert here
    ' and throws InvalidRangeValues.
    If valueType.Equals("INT") OrElse valueType.Equals("INTLIST") OrElse _
      valueType.Equals("TIME") _
    Then
      Try
        min = CInt(valueRange(1))
        max = CInt(valueRange(valueRange.Length - 1))
      Catch ex As Exception
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeValues, commandName, key, formula)
      End Try
    ElseIf valueType.Equals("CINT") Then
      Try
        min = CInt(valueRange(1))
        max = CInt(valueRange(valueRange.Length - 2))
      Catch ex As Exception
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeValues, commandName, key, formula)
      End Try
    ElseIf valueType.Equals("REAL") Then
      Try
        min = CInt(System.Math.Ceiling(CDbl(valueRange(1))))
        max = CInt(System.Math.Floor(CDbl(valueRange(2))))
      Catch ex As Exception
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeValues, commandName, key, formula)
      End Try
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeType, commandName, key, formula)
    End If
  End Sub

  Public Sub GetDefinedParameterIntegerRange( _
   ByVal commandName As String, _
   ByVal definedParameterName As String, _
   ByRef min As Integer, _
   ByRef max As Integer)

    Dim definedParameter As String = GetDefinedParameterId(commandName, definedParameterName)
    GetIntegerRange(commandName, definedParameter, min, max)
  End Sub

  ''' <summary>
  ''' Single-precision counterpart of GetIntegerRange. Only REAL is accepted; min is the second
  ''' field and max the last, so "REAL 0.5 9.7" gives 0.5..9.7.
  ''' </summary>
  Public Sub GetSingleRange( _
   ByVal commandName As String, _
   ByVal key As String, _
   ByRef min As Single, _
   ByRef max As Single)

    min = 10
    max = 100
    Dim formula As String = Trim(GetDefaultSetting(commandName, key, "", True))
    If formula.Equals("") Then
      'NOTE: No default value specified in the ini file
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, key)
    End If

    Dim valueRange As String() = formula.Split(" ".ToCharArray)
    If valueRange.Length < 3 Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRange2FewValues, commandName, key, formula)
    End If
    If valueRange(0).ToUpper.Equals("REAL") Then
      Try
        min = CSng(valueRange(1))
        max = CSng(valueRange(valueRange.Length - 1))
      Catch ex As Exception
        Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeValues, commandName, key, formula)
      End Try
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidRangeType, commandName, key, formula)
    End If
  End Sub

  Public Sub GetDefinedParameterSingleRange( _
   ByVal commandName As String, _
   ByVal definedParameterName As String, _
   ByRef min As Single, _
   ByRef max As Single)

    Dim definedParameter As String = GetDefinedParameterId(commandName, definedParameterName)
    GetSingleRange(commandName, definedParameter, min, max)
  End Sub

  Public Sub GetVolumeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer)
    GetVolumeRange(commandName, min, max, 1)
  End Sub

  ''' <summary>
  ''' Reads "Vol&lt;volumeIndex&gt;". A value starting with PRM names the key that holds the range,
  ''' so Vol1="PRM2" with PRM2="INT 10 500" gives 10..500. Any other value is parsed as the range
  ''' itself.
  ''' </summary>
  Public Sub GetVolumeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer, ByVal volumeIndex As Integer)
    Dim definedVolumeParameter As String = "Vol" & volumeIndex
    Dim formula As String = Trim(GetDefaultSetting(commandName, definedVolumeParameter, "", True))
    Dim handled As Boolean
    If Not formula.Equals("") Then
      'NOTE: Commands like FLO use parameter to specify volume. In this case is not possible
      'to specify min and max allowed volume in the ini file. Therefor it is specified as an integer.
      If UCase(Left(formula, 3)) = "PRM" Then
        definedVolumeParameter = formula
      End If

      ' When the value cannot be parsed as a range, it falls back to a plain integer that fixes
      ' both limits. Vol1="50" fails as a range (too few fields), then parses as 50 and gives
      ' 50..50. This fallback reads without the instrument override.
      Try
        GetIntegerRange(commandName, definedVolumeParameter, min, max)
      Catch
        formula = GetSetting(commandName, definedVolumeParameter, False)
        If Integer.TryParse(formula, min) Then
          max = min
        Else
          handled = True
        End If
      End Try

      'Handled indicates if the exception should be thrown from the catch block above.
      'True indicates that the exception should be thrown, False indicates that the exception is already handled.
      If Not handled Then Exit Sub
    Else
      handled = True
    End If


    'NOTE: If an exception is thrown in the try block above, the exception should be handled or thrown.
    If handled Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, definedVolumeParameter)
    End If
   End Sub

  ''' <summary>
  ''' DissTime always holds the name of another key, and the integer range is read from that key;
  ''' for example DissTime="PRM3" gives the range stored at PRM3.
  ''' </summary>
  Public Sub GetDissasociationTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer)
    Dim definedTimeParameter As String = "DissTime"
    Dim formula As String = Trim(GetDefaultSetting(commandName, definedTimeParameter, "", True))
    If Not formula.Equals("") Then
      'NOTE: SEQ command use parameter to specify disstime. In this case is not possible
      'to specify min and max allowed disstime in the ini file. Therefor it is specified as an integer.
      definedTimeParameter = formula
      GetIntegerRange(commandName, definedTimeParameter, min, max)
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, definedTimeParameter)
    End If
  End Sub

  Public Sub GetTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer)
    GetTimeRange(commandName, min, max, 1)
  End Sub

  ''' <summary>
  ''' Same indirection as GetDissasociationTimeRange, through the key "TimePrm&lt;timeIndex&gt;".
  ''' </summary>
  Public Sub GetTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer, ByVal timeIndex As Integer)
    Dim definedTimeParameter As String = "TimePrm" & timeIndex
    Dim formula As String = Trim(GetDefaultSetting(commandName, definedTimeParameter, "", True))
    If Not formula.Equals("") Then
      'NOTE: CWU and other commands use parameter to specify time. In this case is not possible
      'to specify min and max allowed time in the ini file. Therefor it is specified as an integer.
      definedTimeParameter = formula
      GetIntegerRange(commandName, definedTimeParameter, min, max)
    Else
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.RangeMissing, commandName, definedTimeParameter)
    End If
  End Sub

  ''' <summary>
  ''' The flow limits are always taken from the PRM1 definition of the FLOW section.
  ''' </summary>
  Public Sub GetFlowRange(ByRef min As Integer, ByRef max As Integer)
    GetIntegerRange("FLOW", "PRM1", min, max)
  End Sub

  ''' <summary>
  ''' Vol&lt;n&gt; must name a key starting with CALC. That key's value is "&lt;word&gt;
  ''' &lt;expression&gt;": the first word is dropped and every "%" is removed from the expression.
  ''' The result is evaluated with the caller's variables and rounded. Example: a variableList of
  ''' "Volume=12.5", define1 "PRM1 Volume" and an expression "PRM1*2" give 25.
  ''' </summary>
  Public Function GetCalculatedVolume(ByVal commandName As String, ByVal volumeIndex As Integer, ByVal variableList As String) As Integer
    Dim definedVolumeParameter As String = "Vol" & volumeIndex
    Dim formula As String = Trim(GetDefaultSetting(commandName, definedVolumeParameter, "", True))
    If formula.Equals("") Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.MissingVolumeKey, commandName, definedVolumeParameter)
    End If
    Dim valueRange As String()
    Dim value As Double
    Dim variables As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    Dim calcKey As String = formula.Trim()
    If Not calcKey.ToUpper.StartsWith("CALC") Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidCalcKeySpecifiedInVolumeDefinition, "[" & commandName & "]", definedVolumeParameter, formula)
    End If

    Dim formulaString As String = GetSetting(commandName, calcKey, False)
    If formulaString Is Nothing Then
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidCalcKeySpecifiedInVolumeDefinition, "[" & commandName & "]", definedVolumeParameter, formula)
    End If
    formulaString = formulaString.Trim
    ' Splits only at the first space or tab, so the expression can contain spaces of its own.
    valueRange = formulaString.Split(New Char() {" "c, ControlChars.Tab}, 2)
    If valueRange.Length <> 2 Then Throw New CommandConfigurationException(CommandConfigurationExceptionType.InvalidCalcKeyValue, "[" & commandName & "]", calcKey, formulaString)
    formulaString = valueRange(1).Replace("%", "")

    Dim defineIndex As Integer = 1
    Do
      Dim defineString As String
      defineString = GetSetting(commandName, "Define" & defineIndex.ToString, True)
      ' Comparing with vbNullString matches both Nothing and "", so the scan ends at the first
      ' defineN that is missing or empty.
      If defineString = vbNullString Then Exit Do
      defineIndex += 1
      valueRange = defineString.Trim.Split(New Char() {" "c, ControlChars.Tab}, 2)
      ' The table maps parameter ID to parameter name and ignores case. Two define entries with
      ' the same ID make Add throw.
      variables.Add(valueRange(0).Trim, valueRange(1).Trim)
    Loop

    Try
      Dim Evaluator As New ExpressionEvaluator
      ' Rows may be separated by line feeds, ";" or ",", so a decimal comma cannot be used. Values
      ' are parsed with the invariant culture, meaning "12.5". Rows whose value does not parse are
      ' skipped, and a row without "=" raises an error that ends up as FailedToCalculateVolume.
      Dim variableRows() As String = variableList.Split(New Char() {vbLf, ";"c, ","c})
      Dim theToken As Token = Nothing
      Dim de As DictionaryEntry

      For Each variableRow As String In variableRows
        If variableRow.Trim <> vbNullString Then
          valueRange = variableRow.Split("=".ToCharArray, 2)
          If [Double].TryParse(valueRange(1), Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, value) Then
            Evaluator.SetVariableValue(valueRange(0).Trim, value)
          End If
        End If
      Next

      ' Each defined ID becomes an alias holding a copy of its named variable's value, so a
      ' formula can refer to either name. A variable the caller already set under the ID itself is
      ' not overwritten.
      For Each de In variables
        If Evaluator.Variables.ContainsVariable(de.Value) AndAlso _
          Not Evaluator.Variables.ContainsVariable(de.Key) AndAlso _
          Evaluator.Variables.GetVariableValue(de.Value, theToken) _
        Then
          Evaluator.SetVariableValue(de.Key, theToken.Clone)
        End If
      Next
      value = Evaluator.EvaluateNumber(formulaString)
    Catch ex As Exception
      Throw New CommandConfigurationException(CommandConfigurationExceptionType.FailedToCalculateVolume, New String() {commandName, definedVolumeParameter, formulaString, variableList}, ex)
    End Try
    ' Math.Round rounds half to even, so 2.5 gives 2 and 3.5 gives 4.
    Return CInt(System.Math.Round(value))
  End Function

  ''' <summary>
  ''' Returns the zero-based field nItem of szStr, cutting at the nItem-th delimiter and then at the
  ''' next one. GetField("INT 0 10", " ", 2) gives "10", while field 3 gives "" because there is no
  ''' third delimiter.
  ''' </summary>
  Friend Shared Function GetField(ByVal szStr As String, ByVal szDelim As String, ByVal nItem As Long) As String
    Dim nPos As Integer
    On Error Resume Next
    Err.Number = 0
    If nItem > 0 Then
      nPos = InString(szStr, szDelim, nItem)
      If nPos = 0 Then
        Return ""
      End If
      szStr = Right(szStr, Len(szStr) - nPos)
    End If
    nPos = InString(szStr, szDelim, 1)
    If nPos > 0 Then szStr = Left(szStr, nPos - 1)
    Return szStr
  End Function

  ''' <summary>
  ''' Returns the 1-based position of the nNum-th occurrence of szPattern, or 0 when there are fewer
  ''' occurrences. It finds the first occurrence and recurses on the text after it. InString("a b
  ''' c", " ", 2) finds position 2, then position 2 within "b c", and returns 4. Values of nNum up
  ''' to 1 give the first occurrence.
  ''' </summary>
  Friend Shared Function InString(ByVal szStr As String, ByVal szPattern As String, ByVal nNum As Long) As Integer
    Dim nPos As Integer
    Dim nNext As Integer
    '---------------------------------------------------------------------------*
    '
    '   PROCEDURE:  InString
    '
    '   Decription:
    '
    '     This band aid routine replacing the almost indentical library
    '     function.  For some reason, the I-O library is not working at
    '     at this time. Since many of the routine uses InString, so rather
    '     then losing all the code, i quickly wrote the band aid.
    '---------------------------------------------------------------------------*
    On Error Resume Next
    Err.Number = 0
    If nNum > 1 Then
      nPos = InStr(szStr, szPattern)
      If nPos > 0 Then
        nNext = InString(Right(szStr, Len(szStr) - nPos), szPattern, nNum - 1)
        If nNext > 0 Then
          Return nPos + nNext
        Else
          Return 0
        End If
      Else
        Return 0
      End If
    Else
      Return InStr(szStr, szPattern)
    End If
  End Function

  Friend Shared Function StringToken(ByRef tokenString As String, ByVal delimiter As String) As String
    '-----------------------------------------------------------------------------
    'PURPOSE:	parse string token using delimiter.  Again, this function is a
    '   quick fix version that may or may not be permanent.  The idea is obvious
    '   what this function does!
    '
    'ARGUMENTS:
    '   Input:  tokenString  - string to parse, cannot be empty
    '           delimiter    - delimiter string to use, cannot be empty
    '   Output: tokenString  - string updated, 1st token
    '   Return: token parsed
    '-----------------------------------------------------------------------------
    Dim splitArray() As String
    Dim returnToken As String
    Dim index As Integer

    If tokenString = "" Or delimiter = "" Then
      Return ""
    End If
    ' Every character of the delimiter splits on its own. The first piece is returned and the rest
    ' is joined back with the full delimiter, so "A B C" returns "A" and leaves "B C" in
    ' tokenString. Adjacent delimiters produce an empty token.
    splitArray = tokenString.Split(delimiter.ToCharArray)
    returnToken = splitArray(0)
    If splitArray.Length < 2 Then
      tokenString = ""
    Else
      tokenString = ""  'init the returned string
      For index = 1 To splitArray.GetUpperBound(0) - 1
        tokenString = tokenString & splitArray(index) & delimiter
      Next
      tokenString = tokenString & splitArray(splitArray.GetUpperBound(0))
    End If
    Return returnToken
  End Function

#End Region


End Class
