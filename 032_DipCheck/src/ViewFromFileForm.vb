' Shows dip curves in a chart window, loaded either from a .DMP text dump or from an INI-style
' file with NORM and RAW sections. LoadFile picks the parser by file extension, and both parsers
' feed an AddCurve overload. Each overload builds an XYCurve, stores it in _curveHashtable under
' its chart curve id, and lists it in _dipComboBox. Chart curve activation and combo box selection
' each update the other, and _currentCurve remembers which curve carries the x markers. The filter
' button hides or shows the stored curves by matching text in their names and rebuilds the combo
' list.
Imports System.Text.RegularExpressions
Imports System.Text
Imports Solrato.ExceptionManagement
Imports Solrato.ConfigurationManagement
Imports DipCheck.Global

Public Class ViewFromFileForm
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Holds curves keyed by chart curve id. Its Count is also used to number each new curve and to
  ''' pick its colour.
  ''' </summary>
  Private _curveHashtable As New Hashtable
  ''' <summary>
  ''' Holds the curve whose markers are on, so they can be cleared when another curve becomes
  ''' current.
  ''' </summary>
  Private _currentCurve As XYCurve
  Private _colors As Hashtable

  Public Sub LoadFile(ByVal filePath As String, Optional ByVal runName As String = "")
    Dim f As New System.IO.FileInfo(filePath)
    Dim config As Configuration.IniConfiguration
    ' The extension test ignores case. Dump curves get names with no RAW, NORM, Fc or Spot text,
    ' so the filter group is disabled for them.
    If String.Compare(f.Extension, ".DMP", True) = 0 Then
      _filterGroupBox.Enabled = False
      Using reader As System.IO.StreamReader = f.OpenText
        ReadDMPfile(reader.ReadToEnd)
      End Using
      Me.Text &= " - " & filePath
    Else
      config = New Configuration.IniConfiguration("Foo", filePath, True)
      ReadFile(config)
      ' A given run name marks the file as temporary. It is deleted after reading, and any failure
      ' to delete is ignored.
      If runName.Length > 0 Then
        Me.Text = "Dips From Run - " & runName
        Try
          System.IO.File.Delete(filePath)
        Catch ex As Exception

        End Try
      Else
        Me.Text &= " - " & filePath
      End If
    End If
  End Sub
  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    InitForm()

    'Add any initialization after the InitializeComponent() call
  End Sub

  ''' <summary>
  ''' Chart labels are set by choosing a LabelId and then assigning LabelText. AutoRedraw stays off
  ''' until setup is finished, so the chart repaints once at the end.
  ''' </summary>
  Private Sub InitForm()
    With _dipChart
      .AutoZoom = True
      .AllowPopupMenu = True
      .DlgGridlines = 1
      .DlgLabels = 1
      .DlgLegend = 1
      .DlgScale = 3
      .DoAutoActivateCrv = True
      .AutoRedraw = False
      .LabelId = 1
      .LabelText = "Dip Check"
      .LabelId = 3
      .LabelText = "Reflectance"
      .LabelId = 6
      .LabelText = "Pixels"
      .AxisId = BChartAxisId.Y
      .AxisMin = 0
      .AxisMax = YAxisMax
      .AutoRedraw = True
      .Refresh()
    End With

    _colors = New Hashtable
    _colors.Add("1", KnownColor.DarkRed)
    _colors.Add("r", KnownColor.DarkGoldenrod)
    _colors.Add("2", KnownColor.DarkBlue)
    _colors.Add("3", KnownColor.DarkOrange)
    _colors.Add("4", KnownColor.DarkCyan)
    _colors.Add("5", KnownColor.DarkMagenta)
    _colors.Add("fc1", KnownColor.Red)
    _colors.Add("fc2", KnownColor.DarkGreen)
    _colors.Add("fc3", KnownColor.Blue)
    _colors.Add("fc4", KnownColor.Magenta)

  End Sub
  ''' <summary>
  ''' Reads Index/Count entries. For entry i, Index/Timestamp i holds an OLE Automation date, and
  ''' sections NORM i and RAW i hold keys 1, 2, 3 and so on. Each value has the form
  ''' "x,fc[,spot];v1,v2,...". For example, "a,2,7;0.9,0.8" gives a curve named "Norm Fc=2 Spot=7
  ''' ..." with cmd "7". The value "a,2;0.9" gives cmd "fc2".
  ''' </summary>
  Private Sub ReadFile(ByVal configReader As Configuration.IniConfiguration)


    Dim dataStr, spotNumber, flowCell, cmd As String
    Dim splitData(), flCell() As String
    Dim splitSubStr() As String
    Dim drTime As DateTime
    Dim dataTime As Double
    Dim i, j As Integer


    Dim entryCnt As Integer = CInt(configReader.GetSetting("Index/Count"))

    For i = 1 To entryCnt
      ' Val returns 0 for text it cannot parse, and FromOADate then yields the OLE base date.
      dataTime = Val(configReader.GetSetting("Index/Timestamp" & i))
      drTime = DateTime.FromOADate(dataTime)
      ' Keys must run in sequence from 1. The first missing key ends the section.
      For j = 1 To 9999
        If configReader.ContainsSetting("NORM" & i & "/" & j) Then
          dataStr = configReader.GetSetting("NORM" & i & "/" & j)

          splitData = dataStr.Split(";")

          flCell = splitData(0).Split(",")
          flowCell = flCell(1)
          If flCell.GetUpperBound(0) >= 2 Then
            spotNumber = " Spot=" & flCell(2)
            cmd = flCell(2)
          Else
            cmd = "fc" & flowCell.Trim
            spotNumber = ""
          End If

          splitSubStr = splitData(1).Split(",")

          AddCurve("Norm Fc=" & flowCell & spotNumber & "  Time=" & Format(drTime, "General Date"), cmd, splitSubStr)
        Else
          Exit For
        End If
      Next
      For j = 1 To 9999
        If configReader.ContainsSetting("RAW" & i & "/" & j) Then
          dataStr = configReader.GetSetting("RAW" & i & "/" & j)

          splitData = dataStr.Split(";")

          flCell = splitData(0).Split(",")
          flowCell = flCell(1)

          If flCell.GetUpperBound(0) >= 2 Then
            spotNumber = " Spot=" & flCell(2)
            cmd = flCell(2)
          Else
            spotNumber = ""
            cmd = "fc" & flowCell.Trim
          End If

          splitSubStr = splitData(1).Split(",")

          AddCurve("RAW Fc=" & flowCell & spotNumber & "  Time=" & Format(drTime, "General Date"), cmd, splitSubStr)
        Else
          Exit For
        End If
      Next


    Next
    Dim retVal As Integer
    ' A nonzero return from the scale adjustment is reported as a chart error code.
    retVal = BChart5.cAxisAdjustScale(_dipChart.lChart, 0, 18)
    If retVal Then
      MsgBox("Chart error BCE=" & retVal)
    End If
    _dipChart.Refresh()

    ' Makes the curve stored under key 1 the chart's active curve.
    If _curveHashtable.Count > 0 Then
      Dim curve As XYCurve = DirectCast(_curveHashtable.Item(1), XYCurve)
      _dipChart.ActiveCrv = curve.CurveId
    End If
  End Sub

  ''' <summary>
  ''' Point x values are 1-based pixel numbers, and y values come from CDbl, which throws on
  ''' non-numeric text. The colour index is count+1 mod the length of Colors, so colours repeat in a
  ''' cycle.
  ''' </summary>
  Private Sub AddCurve(ByVal curveName As String, ByVal spotNumber As String, ByVal curveData() As String)

    Dim xyCurve As XYCurve


    Dim index As Integer = _curveHashtable.Count + 1

    xyCurve = New XYCurve(_dipChart.lChart, curveName, BChartLineStyles.InsideFrame, 0, Colors(index Mod Colors.GetLength(0)))
    _curveHashtable.Add(xyCurve.CurveId, xyCurve)

    Dim pixelIndex As Integer
    For pixelIndex = 0 To curveData.GetUpperBound(0)
      xyCurve.AddXY(pixelIndex + 1, CDbl(curveData(pixelIndex)))
    Next

    _dipChart.Refresh()
    _dipComboBox.Items.Add(xyCurve)
  End Sub

  ''' <summary>
  ''' Splits the text on LF. A line that contains the pattern digits,[-]digits=digits;digits; starts
  ''' a new row and flushes the previous one to AddCurve. A later line is appended only if every
  ''' ;-separated part is numeric. Because IsNumeric("") is False, a data line ending in ";" is
  ''' skipped. For example, "3,-12=5;6;" followed by "7;8" builds "3,-12=5;6;;7;8".
  ''' </summary>
  Private Sub ReadDMPfile(ByVal result As String)
    Dim rowStr As String = ""
    Dim regEx As New System.Text.RegularExpressions.Regex("\d+\,\-?\d+\=\d+\;\d+\;")
    Dim mcRes As System.Text.RegularExpressions.Match
    Dim strElems(), dataElem() As String
    Dim isDataString As Boolean
    Dim elem As String

    strElems = result.Split(ControlChars.Lf)

    For Each strElem As String In strElems
      mcRes = regEx.Match(strElem)
      If mcRes.Success Then
        ' Row value string
        If rowStr.Length > 0 Then AddCurve(rowStr)
        rowStr = strElem
      Else
        If strElem.IndexOf(";") <> -1 Then
          isDataString = True
          dataElem = strElem.Split(";")
          For Each elem In dataElem
            If Not IsNumeric(elem) Then
              isDataString = False
              Exit For
            End If
          Next
          If isDataString Then rowStr &= ";" & strElem
        End If

      End If
    Next

    ' Flushes the last row, since no following header line triggers it.
    If rowStr.Length > 0 Then AddCurve(rowStr)

  End Sub

  ''' <summary>
  ''' The text before "=" supplies row and time as its first two comma fields. The values after "="
  ''' are split on ";" with empty entries dropped, so the doubled ";" added in ReadDMPfile is
  ''' harmless. For example, "3,-12=5;6;;7;8" as the first curve gives the name "1 Row=3 Time=-12"
  ''' and the points (1,5), (2,6), (3,7), (4,8).
  ''' </summary>
  Private Sub AddCurve(ByVal dataString As String)
    Dim xyCurve As XYCurve
    Dim newStr As String
    Dim i, retVal As Integer
    Dim arrayString(), tempStr() As String
    Dim dipsString() As String

    tempStr = dataString.Split("=")
    arrayString = tempStr(0).Split(",")
    dipsString = tempStr(1).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

    Dim index As Integer = _curveHashtable.Count + 1

    newStr = index & " Row=" & arrayString(0) & " Time=" & arrayString(1)
    xyCurve = New XYCurve(_dipChart.lChart, newStr, BChartLineStyles.InsideFrame, 0, Colors(index Mod Colors.GetLength(0)))
    _curveHashtable.Add(xyCurve.CurveId, xyCurve)

    For i = 0 To dipsString.GetUpperBound(0)
      xyCurve.AddXY(i + 1, CDbl(dipsString(i)))
    Next
    _dipComboBox.Items.Add(xyCurve)
    _dipChart.ActiveCrv = xyCurve.CurveId
    retVal = BChart5.cAxisAdjustScale(_dipChart.lChart, 0, 18)
    If retVal Then
      MsgBox("Chart error BCE=" & retVal)
    End If
    _dipChart.Refresh()
  End Sub

  ''' <summary>
  ''' Moves the x markers from the previous current curve to the activated one and selects that
  ''' curve in the combo box. Exceptions go to the exception dialog.
  ''' </summary>
  Private Sub _dipChart_ActivateCrv(ByVal sender As Object, ByVal e As AxBchartLib._DBchartEvents_ActivateCrvEvent) Handles _dipChart.ActivateCrv
    Try
      Dim curve As XYCurve = DirectCast(_curveHashtable.Item(e.nCrvId), XYCurve)
      If Not _currentCurve Is Nothing Then
        _currentCurve.MarkerStyle = BChartMarkerStyles.None
      End If
      curve.MarkerStyle = BChartMarkerStyles.x
      _currentCurve = curve
      _dipComboBox.SelectedItem = curve
    Catch ex As Exception
      ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub

  Private Sub _dipComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _dipComboBox.SelectedIndexChanged
    Try
      If Not _dipComboBox.SelectedItem Is Nothing Then
        ' Makes the chosen combo entry the chart's active curve.
        _dipChart.ActiveCrv = DirectCast(_dipComboBox.SelectedItem, XYCurve).CurveId
      End If
    Catch ex As Exception
      Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub

  ''' <summary>
  ''' With only Raw checked, names containing RAW are shown. With only Norm checked, names
  ''' containing NORM are shown. With both checked, either match is shown, and with neither checked,
  ''' every curve passes. The Spot and Fc text boxes then also require "SPOT=" or "FC=" plus their
  ''' text within the upper-cased name. Hidden curves stay in _curveHashtable.
  ''' </summary>
  Private Sub _filterApplayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _filterApplayButton.Click

    Dim valid As Boolean = False

    Try
      ' clean up
      If Not _currentCurve Is Nothing Then
        _currentCurve.MarkerStyle = BChartMarkerStyles.None
      End If
      _currentCurve = Nothing
      ' The list is rebuilt below with only the curves that pass the filter.
      _dipComboBox.Items.Clear()
      Dim showCurve As Boolean

      For Each curve As XYCurve In _curveHashtable.Values()
        showCurve = True
        Dim showRaw As Boolean = _rawDipsCheckBox.Checked
        Dim showNorm As Boolean = _normDipsCheckBox.Checked

        If showRaw Then
          If curve.Name.ToUpper.IndexOf("RAW") <> -1 Then
            showCurve = True
          Else
            showCurve = False
          End If
        End If

        If showNorm Then
          If curve.Name.ToUpper.IndexOf("NORM") <> -1 Then
            showCurve = True
          Else
            If showRaw Then
              showCurve = showCurve Or valid
            Else
              showCurve = False
            End If

          End If
        End If

        If _spotNumberTextBox.Text.Length > 0 AndAlso curve.Name.ToUpper.IndexOf("SPOT=" & _spotNumberTextBox.Text) = -1 Then
          showCurve = False
        End If

        If _flowCellTextBox.Text.Length > 0 AndAlso curve.Name.ToUpper.IndexOf("FC=" & _flowCellTextBox.Text) = -1 Then
          showCurve = False
        End If

        If showCurve Then
          _dipComboBox.Items.Add(curve)
          curve.Visible = True
        Else
          curve.Visible = False
        End If
        _dipChart.Refresh()
      Next
    Catch ex As Exception
      Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
    End Try
  End Sub
End Class
