' Turns a begin package into the settings of a new curve. The string holds semicolon-separated
' tokens, each a one-letter code followed by a value, plus a comma-separated print-back section
' after ';P'. The constructor parses the print-back part, then the begin block, then fills in the
' default curve length. It maps the diode row to flow cell and spot by the cycle's sensorgram id
' type, picks a default colour if none was set, and builds the curve name from a template whose
' %code% placeholders come from the parameter table. GetCurveProperties copies the result, plus
' axis labels, into a CurveProperties object.
Imports System.Drawing
Imports log4net
Imports Solrato.S200.Control.InstrumentManagement.CommandConfiguration
Imports Solrato.Data.DataManagementBase
Imports Solrato.Data.ControlDataManagement
Namespace RunData

  Friend Class CurveBeginPackage
    Private _runCycle As CycleRunItem
    Private _curveId As Integer = -1
    Private _curveName As String = ""
    Private _curveCommandId As Integer = -1
    Private _curveClass As BDataCurveClass
    Private _curveDataType As BDataCurveType
    Private _windowId As Integer = -1
    ' Creating the curve name.
    Private _curveNameId As Integer = 0
    Private _xAxisTypeId As Integer = 0
    Private _yAxisTypeId As Integer = 0
    ' Properties of the curve.
    Private _deltaX As Integer = 0
    Private _samplingRate As Integer = 0
    Private _flowCell As String = ""
    Private _spot As String = ""
    Private _xOffset As Integer = 0
    Private _meanCalculation As Integer = 0
    Private _maxCurveLength As Integer = 0
    Private _maxQShifts As Integer = 0
    Private _qualityDataAvailable As Boolean = False
    Private _hidden As Boolean = False
    Private _methodInfo As String = ""
    ''' <summary>
    ''' -1 means no colour was chosen; the constructor then falls back to SetDefaultCurveColor.
    ''' </summary>
    Private _rgbColor As Integer = -1
    Private Shared _log As ILog
    Private _keywords As System.Collections.ArrayList = New ArrayList
    ''' <summary>
    ''' Maps each upper-case code letter to the last value seen for it; the curve name template
    ''' refers to these entries as %code%.
    ''' </summary>
    Private _parameters As Hashtable = New Hashtable
    Private _diodeRow As Integer = 0
    ''' <summary>
    ''' Zero means no filter. A non-zero value becomes the source of the sampling rate and replaces
    ''' DeltaX and xOffset in GetCurveProperties.
    ''' </summary>
    Private _filterTime As Integer = 0
    'Compressedformat.
    Private _compressedDataFormat As Boolean = False
    Private _compressedNumberOfDecimals As Integer

    Public ReadOnly Property XAxisTypeId() As Integer
      Get
        Return _xAxisTypeId
      End Get
    End Property

    Public ReadOnly Property YAxisTypeId() As Integer
      Get
        Return _yAxisTypeId
      End Get
    End Property

    Public ReadOnly Property RunCycle() As CycleRunItem
      Get
        Return _runCycle
      End Get
    End Property

    Public ReadOnly Property CurveId() As Integer
      Get
        Return _curveId
      End Get
    End Property

    Public ReadOnly Property CurveNameId() As Integer
      Get
        Return _curveNameId
      End Get
    End Property

    Public ReadOnly Property CurveCommandId() As Integer
      Get
        Return _curveCommandId
      End Get
    End Property

    Public ReadOnly Property CurveClass() As BDataCurveClass
      Get
        Return _curveClass
      End Get
    End Property

    Public ReadOnly Property CurveDataType() As BDataCurveType
      Get
        Return _curveDataType
      End Get
    End Property

    Public ReadOnly Property WindowId() As Integer
      Get
        Return _windowId
      End Get
    End Property

    Public ReadOnly Property FlowCell() As String
      Get
        Return _flowCell
      End Get
    End Property

    Public ReadOnly Property Spot() As String
      Get
        Return _spot
      End Get
    End Property

    Public ReadOnly Property MeanCalculation() As Integer
      Get
        Return _meanCalculation
      End Get
    End Property

    Public ReadOnly Property XOffset() As Integer
      Get
        Return _xOffset
      End Get
    End Property

    Public ReadOnly Property DiodeRow() As Integer
      Get
        Return _diodeRow
      End Get
    End Property

    Public ReadOnly Property DeltaX() As Integer
      Get
        Return _deltaX
      End Get
    End Property

    Public ReadOnly Property SamplingRate() As Integer
      Get
        Return _samplingRate
      End Get
    End Property

    Public ReadOnly Property MaxQShifts() As Integer
      Get
        Return _maxQShifts
      End Get
    End Property

    Public ReadOnly Property QualityDataAvailable() As Boolean
      Get
        Return _qualityDataAvailable
      End Get
    End Property

    Friend ReadOnly Property Keywords() As ArrayList
      Get
        Return _keywords
      End Get
    End Property

    Public ReadOnly Property MaxCurveLength() As Integer
      Get
        Return _maxCurveLength
      End Get
    End Property

    Public ReadOnly Property FilterRequested() As Boolean
      Get
        If _filterTime = 0 Then
          Return False
        Else
          Return True
        End If
      End Get
    End Property
    Public ReadOnly Property FilterTime() As Integer
      Get
        Return _filterTime
      End Get
    End Property

    Public ReadOnly Property CompressedDataFormat() As Boolean
      Get
        Return _compressedDataFormat
      End Get
    End Property
    Public ReadOnly Property CompressedNumberOfDecimals() As Integer
      Get
        Return _compressedNumberOfDecimals
      End Get
    End Property

    'Constructor
    Public Sub New(ByVal runCycle As CycleRunItem, ByVal data As String)
      _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
      _runCycle = runCycle
      ' Print-back parsing must run first. It sets the filter time that the begin-block 'S' case
      ' checks before deriving the sampling rate, and the begin block then overwrites any
      ' same-letter parameters it added.
      ParsePrintBackInformation(data)
      ParseBeginBlockInformation(data)
      Dim methodControl As MethodControl = InstrumentManager.Instance.MethodControlItem
      ' ParsePrintBackInformation presets this value. If it still holds that preset, whether
      ' untouched or set to the same value by 'L', the length becomes the method's default for
      ' this DeltaX.
      If _maxCurveLength = 1966 Then
        _maxCurveLength = methodControl.GetCurveDefaultLength(_deltaX)
      End If
      ' The mappings run after parsing so they can use the diode row from 'R'. Other id types keep
      ' the flow cell and spot from the 'C' and 'D' codes.
      Select Case runCycle.SensorgramIdType
        Case BMETHLNKLib.MethodSensIdTypes.mSensId_DiodeRow2FcSpot
          DiodeRow2FcAndSpot()
        Case BMETHLNKLib.MethodSensIdTypes.mSensId_FlowCell
          DiodeRow2Flowcell()
      End Select
      If _rgbColor = -1 Then
        SetDefaultCurveColor()
      End If
      ' Name creation comes last because it substitutes parameters, including the 'C' and 'D'
      ' entries the mappings above may have replaced.
      CreateCurveName()
    End Sub
    'StaticVariable
    Public Shared Function IsBeginPackage(ByVal data As String) As Boolean
      ' Checks the first character without regard to case; data must be non-empty or Substring
      ' throws.
      If data.Substring(0, 1).ToUpper.Equals("B") Then
        Return True
      Else
        Return False
      End If
    End Function
    Public Sub SetDefaultCurveColor()
      ' With no spot, the colour follows the flow cell: the listed single cells and differences
      ' get fixed colours, any other hyphenated value gets black, and anything else gets one
      ' fallback colour. With a spot, the same pattern applies to the spot value.
      If _spot = "" Then
        Select Case _flowCell
          Case "1"
            _rgbColor = QBColor(12)
          Case "2"
            _rgbColor = QBColor(2)
          Case "3"
            _rgbColor = QBColor(9)
          Case "4"
            _rgbColor = QBColor(13)
          Case "2-1"
            _rgbColor = ColorTranslator.ToWin32(Color.SaddleBrown)
          Case "4-3"
            _rgbColor = ColorTranslator.ToWin32(Color.DarkOliveGreen)
          Case "3-1"
            _rgbColor = ColorTranslator.ToWin32(Color.DarkSlateBlue)
          Case "4-1"
            _rgbColor = ColorTranslator.ToWin32(Color.Purple)
          Case Else
            If InStr(_flowCell, "-") > 0 Then
              _rgbColor = ColorTranslator.ToWin32(Color.Black)
            Else
              _rgbColor = QBColor(8)
            End If
        End Select
      Else
        Select Case _spot.ToUpper
          Case "1"
            _rgbColor = QBColor(12)
          Case "2"
            _rgbColor = QBColor(2)
          Case "R"
            _rgbColor = QBColor(9)
          Case Else
            If InStr(_spot, "-") > 0 Then
              _rgbColor = ColorTranslator.ToWin32(Color.Black)
            Else
              _rgbColor = QBColor(8)
            End If
        End Select
      End If
    End Sub

    Private Sub ParseBeginBlockInformation(ByVal data As String)
      Dim code As String, value As String
      ' Each token's first character, upper-cased, is its code and the rest is its value, so an
      ' empty token would make Substring throw. The print-back section is split here too, giving a
      ' token starting with 'P' that carries the print-back text.
      Dim dataArray As String() = data.Split(";".ToCharArray)
      For Each str As String In dataArray
        code = str.Substring(0, 1).ToUpper
        value = str.Substring(1)
        Select Case code
          Case "B"
            If value.Length > 0 Then
              ' An empty 'B' value leaves the id at -1, which is reported below as an invalid
              ' curve id.
              _curveId = CType(value, Integer)
            End If
          Case "C"
            _flowCell = value
          Case "D"
            _spot = value
          Case "M"
            _meanCalculation = CType(value, Integer)
          Case "O"
            _xOffset = CType(value, Integer)
          Case "R"
            _diodeRow = CType(value, Integer)
          Case "S" ' DeltaX.
            _deltaX = CType(value, Integer)
            ' When a filter is requested, the sampling rate was already set from FilterTime, so
            ' DeltaX only sets it when no filter is active. Example: DeltaX 100 gives 1 / 0.1 =
            ' 10; DeltaX 300 gives 3.33, which the conversion rounds to 3.
            If Not FilterRequested AndAlso _deltaX <> 0 Then
              _samplingRate = CType(1 / (_deltaX / 1000), Integer)
            End If
          Case "T"
          Case "Q"
            _maxQShifts = 1000
            _qualityDataAvailable = True
          Case "E"
            _compressedDataFormat = True
            _compressedNumberOfDecimals = CType(value, Integer)
          Case "X"
        End Select
        ' Runs for every token, including codes ignored above, so any code can serve as a name
        ' placeholder. A letter also used in print-back, such as M, O, R, T or X, replaces that
        ' earlier value.
        AddParameter(code, value)
      Next
      If _deltaX = 0 Then
        _curveDataType = BDataCurveType.bcUnEvenlySpaced
      Else
        _curveDataType = BDataCurveType.bcEvenlySpaced
      End If
      If Me.CurveId < 0 Then
        ' The invalid id is only logged; construction carries on.
        _log.Fatal(New CycleDataException(CycleDataExceptionType.InvalidBeginPackageCurveId, New String() {data}))
      End If
      If _log.IsDebugEnabled Then
        _log.Debug("ParseBeginBlockInformation: QualityDataAvaiable=" & _qualityDataAvailable)
      End If
    End Sub

    Private Sub AddParameter(ByVal key As String, ByVal value As String)
      ' Hashtable.Add throws on an existing key, so the old entry is removed first and the latest
      ' value wins.
      If _parameters.Contains(key) Then
        _parameters.Remove(key)
      End If
      _parameters.Add(key, value)
    End Sub

    Private Sub DiodeRow2FcAndSpot()
      _flowCell = ""
      _spot = ""
      ' diodeRowToFcAndSpot
      Dim settings As String
      Dim response As String()
      ' The mapping for this diode row is read as 'flowcell,spot', defaulting to '0'. Example:
      ' '2,R' gives flow cell 2 and spot R. '0' gives flow cell 0 and no spot, because reading the
      ' missing second part throws and the catch clears the spot.
      settings = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting("Fc,Spot Mapping", _diodeRow.ToString, "0", True)
      response = settings.Split(","c)
      Try
        _flowCell = response(0)
        AddParameter("C", _flowCell)
      Catch ex As Exception
        _flowCell = ""
        _spot = ""
        Return
      End Try
      Try
        _spot = response(1)
        AddParameter("D", _spot)
      Catch ex As Exception
        _spot = ""
      End Try
    End Sub

    Private Sub DiodeRow2Flowcell()
      _spot = ""
      ' A flow cell given by the 'C' code is kept. Only an empty one is looked up from the diode
      ' row, using '0' when the lookup yields Nothing.
      If Me._flowCell = "" Then
        _flowCell = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting("DiodeRow to Flowcell Mapping", Me._diodeRow.ToString, "0", True)
        If _flowCell Is Nothing Then
          _flowCell = "0"
        End If
      End If
      ' Added again so the 'C' placeholder holds the flow cell actually in use.
      AddParameter("C", _flowCell)
    End Sub

    ''' <summary>
    ''' Looks up the name template for _curveNameId, appends the method info, then replaces %code%
    ''' placeholders with parameter values, ignoring case. Example: template 'Fc %C%', C=2 and
    ''' method info 'Run' give 'Fc 2 Run'. If a %...% pair still remains, the variant keys 'id(2)',
    ''' 'id(3)' and so on are tried. When a variant has no entry, the last substituted text becomes
    ''' the name.
    ''' </summary>
    Private Sub CreateCurveName()
      Dim settings As String
      Dim counter As Integer
      Dim idStr As String
      Dim compareStr As String = Nothing
      counter = 1
      idStr = _curveNameId.ToString
      While True
        settings = ""
        settings = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting("Curve Name", idStr, settings, True)
        If settings = "" And compareStr <> "" Then
          _curveName = compareStr
          Exit While
        Else
          compareStr = settings
        End If
        If _methodInfo.Length > 0 Then
          If compareStr.Length > 0 Then
            compareStr &= " " & _methodInfo
          Else
            compareStr = _methodInfo
          End If
        End If
        If compareStr.Length = 0 Then
          compareStr = "#Unknown"
        End If
        Dim param As DictionaryEntry
        For Each param In _parameters
          compareStr = Replace(compareStr, "%" & param.Key.ToString & "%", param.Value.ToString, 1, -1, CompareMethod.Text)
        Next
        ' InStr is 1-based and returns 0 when nothing is found, so this looks for a second % at
        ' least two characters after the first. With no % at all, it searches from position 2 and
        ' finds none.
        If InStr(InStr(compareStr, "%") + 2, compareStr, "%") = 0 Then
          Exit While
        Else
          counter = counter + 1
          idStr = _curveNameId.ToString & "(" & counter.ToString & ")"
        End If
      End While
      ' A leading '~' in the template hides the curve, and the marker is removed from the name.
      If Left(compareStr, 1) = "~" Then
        compareStr = Mid(compareStr, 2)
        _hidden = True
      End If
      ' An empty result, such as a template made only of '~', gets a fixed placeholder name.
      If compareStr = "" Then
        compareStr = "#Missing definition in cmd.ini"
      End If
      _curveName = compareStr
    End Sub

    Public Function GetCurveProperties() As CurveProperties
      Dim curveProperty As CurveProperties
      curveProperty = New CurveProperties
      curveProperty.CurveType = _curveDataType
      curveProperty.CurveClass = _curveClass
      ' With a filter, FilterTime serves as both the x spacing and the x offset of the curve.
      If FilterRequested Then
        curveProperty.DeltaX = FilterTime
        curveProperty.xOffset = FilterTime
      Else
        curveProperty.DeltaX = _deltaX
        curveProperty.xOffset = _xOffset
      End If
      curveProperty.DiodeRow = _diodeRow
      curveProperty.FlowCell = _flowCell
      curveProperty.MaxCurveLength = _maxCurveLength
      curveProperty.MaxQShifts = _maxQShifts
      curveProperty.MeanCalculation = _meanCalculation
      curveProperty.QualityDataAvailable = _qualityDataAvailable
      curveProperty.SamplingRate = _samplingRate
      curveProperty.Spot = _spot
      curveProperty.WindowId = _windowId

      Dim result() As String
      With InstrumentManager.Instance.CommandConfiguration
        ' Axis Type entries hold 'label|unit'. An entry without '|' sets only the label and leaves
        ' the unit untouched.
        result = .GetDefaultSetting("Axis Type", _xAxisTypeId.ToString, "", False).Split("|"c)
        If result.Length >= 2 Then
          curveProperty.xAxisLabel = result(0)
          curveProperty.xAxisUnit = result(1)
        Else
          curveProperty.xAxisLabel = result(0)
        End If

        result = .GetDefaultSetting("Axis Type", _yAxisTypeId.ToString, "", False).Split("|"c)
        If result.Length >= 2 Then
          curveProperty.yAxisLabel = result(0)
          curveProperty.yAxisUnit = result(1)
        Else
          curveProperty.yAxisLabel = result(0)
        End If
      End With
      curveProperty.Hidden = _hidden
      curveProperty.CurveName = _curveName
      curveProperty.rgbColor = _rgbColor
      Return curveProperty
    End Function

    Private Sub ParsePrintBackInformation(ByVal data As String)
      ' The print-back section starts after ';P' or ';p'. A position of 0 counts as not found,
      ' since the marker has to follow an earlier token.
      Dim printBackHeader As Integer = data.IndexOf(";P")
      If printBackHeader <= 0 Then
        printBackHeader = data.IndexOf(";p")
        If printBackHeader <= 0 Then
          _log.Fatal(New CycleDataException(CycleDataExceptionType.InvalidBeginPackagePrintBack, New String() {data}))
        End If
      End If

      Dim printBack As String = data.Substring(printBackHeader + 2)
      If _log.IsDebugEnabled Then
        _log.Debug("ParsePrintBackInformation: " & printBack)
      End If
      ' The constructor replaces this preset with the method's default length unless an 'L' code
      ' sets a different value.
      _maxCurveLength = 1966
      Dim code As String
      Dim value As String
      Dim characters() As Char = {","c}
      Dim dataArray As String() = printBack.Split(characters)
      For Each str As String In dataArray
        code = str.Substring(0, 1).ToUpper
        value = str.Substring(1)
        Select Case code
          Case "L" ' Maximum curve length definition.
            _maxCurveLength = CType(value, Integer)
          Case "M"
            _methodInfo = value
          Case "N"
            _curveNameId = CType(value, Integer)
          Case "O"
          Case "P"
            ' Print-back colour codes map to QBColor palette entries. Any value without a case
            ' leaves -1, so a default colour is chosen later.
            Select Case CType(value, Integer)
              Case 0
                _rgbColor = QBColor(0)
              Case 1
                _rgbColor = QBColor(4)
              Case 3
                _rgbColor = QBColor(1)
              Case 4
                _rgbColor = QBColor(5)
              Case 5
                _rgbColor = QBColor(4)
              Case 6
                _rgbColor = QBColor(2)
              Case 7
                _rgbColor = QBColor(6)
              Case 8
                _rgbColor = QBColor(1)
              Case 9
                _rgbColor = QBColor(5)
              Case 10
                _rgbColor = QBColor(3)
              Case 11
                _rgbColor = QBColor(7)
              Case 12
                _rgbColor = QBColor(8)
              Case 13
                _rgbColor = QBColor(12)
              Case 14
                _rgbColor = QBColor(10)
              Case 15
                _rgbColor = QBColor(14)
              Case 16
                _rgbColor = QBColor(9)
              Case 17
                _rgbColor = QBColor(13)
              Case 18
                _rgbColor = QBColor(11)
              Case 19
                _rgbColor = QBColor(15)
              Case Else
                _rgbColor = -1
            End Select
          Case "R"
            _curveCommandId = CType(value, Integer)
          Case "T"
            ' The numeric value is cast directly to the curve class enumeration.
            _curveClass = CType(CType(value, Integer), BDataCurveClass)
          Case "W"
            _windowId = CType(value, Integer)
          Case "X"
            _xAxisTypeId = CType(value, Integer)
          Case "Y"
            _yAxisTypeId = CType(value, Integer)
          Case "F"
            _filterTime = CType(value, Integer)
            ' Example: a filter time of 50 gives a sampling rate of 1 / 0.05 = 20.
            If FilterRequested Then
              _samplingRate = CType(1 / (_filterTime / 1000), Integer)
            End If
        End Select
        AddParameter(code, value)
      Next
      ' 'W' is required. Without it the window id stays -1, and this is logged as an invalid
      ' sensorgram id.
      If _windowId = -1 Then
        _log.Fatal(New CycleDataException(CycleDataExceptionType.InvalidBeginPackageSensogramId, New String() {data}))
      End If
    End Sub

  End Class
End Namespace
