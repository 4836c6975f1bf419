Option Strict On
Option Explicit On 

Imports System.Text
Imports Solrato.ConfigurationManagement.Configuration
Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement


''' <summary>
''' Reads dip curves from the instrument or from a file into the chart. It keeps the curve
''' hashtable, the combobox and the active-curve marker in step.
''' </summary>
Public Class ReadDipsFromInstrumentForm

    ''' <summary>
    ''' Keyed by the chart's CurveId. The same XYCurve objects are held as combobox items.
    ''' </summary>
    Private _curveHashtable As New Hashtable()
    ''' <summary>
    ''' This is the curve that currently carries the x marker.
    ''' </summary>
    Private _currentCurve As XYCurve
    Private WithEvents _dipSettings As DipSettings
    ''' <summary>
    ''' Commands still to be spawned. The first is removed as it is started.
    ''' </summary>
    Private _commandon As ArrayList
    ''' <summary>
    ''' One light dialog is created and then reused by later clicks.
    ''' </summary>
    Dim _lightForm As LightIntensityDialog

    Public Sub LoadFile(ByVal filePath As String)
        ' Curves from the file are added to whatever is already on the chart, and the path is
        ' appended to the current title.
        Dim iniReader As New IniConfiguration("Foo", filePath, True)
        ReadFile(iniReader)
        Me.Text = Me.Text & " - " & filePath
    End Sub

    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

        InitForm()
    End Sub

    Private Sub InitForm()

        ' This must be created before SetEnableStateOnGUI, which reads FetchStateOnData.
        _dipSettings = New DipSettings(_spotMapLink, _detectorTypeComLink, Me, InitMode.DipMode)

        SetEnableStateOnGUI()

        _dipLink.CapturedStdout = ""
        ' With capture on, the instrument output collects in CapturedStdout, which the Exitcode
        ' handler parses.
        _dipLink.CtlCapture = True
        _dipLink.ComPort = [Global].ComPort

        With _dipChart
            .AutoZoom = True
            .AllowPopupMenu = True
            .DlgGridlines = 1
            .DlgLabels = 1
            .DlgLegend = 1
            .DlgScale = 3
            .DoAutoActivateCrv = True
            ' Redraw is off while the chart is configured and back on before the single Refresh.
            .AutoRedraw = False

            'Set label id for the chart.
            .LabelId = 1
            .LabelText = "Dip Check"

            .LabelId = 3
            .LabelText = "Reflectance"

            .LabelId = 6
            .LabelText = "Pixels"

            ' AxisId selects the axis that the following AxisMin and AxisMax apply to.
            .AxisId = 2
            .AxisMin = 0
            .AxisMax = CSng([Global].YAxisMax)
            .AutoRedraw = True
            .Refresh()
        End With
    End Sub


    ' When reading a zipped chipkarte we make use of entries. The result from bchart is then a char string of binary data.
    ' what follows is the version used in the original DipCheck program
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=n;Data^1;1.4;15.4625;;*"
    ' With comma as deciamle separator.
    ' As data stream for example is something like this. (two chart entries here.)
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=1;Data^1;1.4;15.4625;;*Sunet=1;Delta Time=10;Tmen_Y=23;Spot=2;Data^1;1.1;15.5;;*"
    ' Inside the chart "Spot=n" has been changed into "Spot=n,row"
    '
    ' We want to change it into the following ( space after ';' to improve readablity an not part of the string)
    ' "1=1,1; 1.4,15.4625"
    ' Meaning that for example the following entry
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=2,1;Data^1;1.4;15.4625;;*"
    ' would be readed as
    ' "Curve id 1 is for row 1 and spot 2"
    '
    ' This function adds the curve to the chart.
    Private Sub AddCurve(ByVal dataString As String)
        Dim curve As XYCurve
        Dim curveName As String
        Dim curveNumber As Integer
        Dim normString As String
        Dim temp As String()
        Dim spotData, normData As String()

        ' The text after the first "=" is split on ";" and every piece goes through CDbl with the
        ' current culture, so each piece must be numeric. Only the first piece before "=" is used,
        ' as the physical row handed to GetLogicalRow.
        temp = dataString.Split(New Char() {"="c})
        spotData = temp(0).Split(New Char() {","c})
        normData = temp(1).Split(New Char() {";"c})
        ' The curve number is the count at the time of adding. It only feeds the name and the
        ' colour, while the hashtable and the combobox use the chart's CurveId.
        curveNumber = _curveHashtable.Count() + 1
        If _dipSettings.ReadFormat = ReadFormat.Normalized Then
            normString = " Normalized"
        Else
            normString = " Raw"
        End If
        ' CurvesName as a string: 2 Row=1 Row Normalized execept inc row.
        curveName = curveNumber & " Row=" & _dipSettings.GetLogicalRow(CInt(spotData(0))).ToString & normString
        ' Colours cycle by curveNumber Mod the palette length. With 8 colours, curve 8 gets
        ' Colors(0) and curve 9 gets Colors(1).
        curve = New XYCurve(_dipChart.lChart, curveName, BChartLineStyles.InsideFrame, 0, [Global].Colors(curveNumber Mod ([Global].Colors.GetLength(0))))

        _curveHashtable.Add(curve.CurveId, curve)

        For i As Integer = 0 To normData.GetUpperBound(0)
            ' X values start at 1, so the first sample sits at pixel 1 on the "Pixels" axis.
            curve.AddXY(i + 1, CDbl(normData(i)))
        Next
        ' This must run after all points are added. The formatted minimum is kept in Tag and shown
        ' in the status bar when the curve is activated.
        curve.Tag = Format([Global].FindXCenterOfGravity(_dipChart.lChart, curve.CurveId, _dipSettings), "0.0000")

        'add curve to combobox
        _dipComboBox.Items.Add(curve)
        _dipChart.ActiveCrv = curve.CurveId

        Dim err As Integer
        err = BChart5.cAxisAdjustScale(_dipChart.lChart, 0, 18)
        If err <> 0 Then
            MsgBox("Chart error BCE=" & err)
        End If
        _dipChart.Refresh()
    End Sub
    ' End of AddCurve implementation

    ' When reading a zipped chipkarte we make use of entries. The result from bchart is then a char string of binary data.
    ' what follows is the version used in the original DipCheck program
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=n;Data^1;1.4;15.4625;;*"
    ' With comma as deciamle separator.
    ' As data stream for example is something like this. (two chart entries here.)
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=1;Data^1;1.4;15.4625;;*Sunet=1;Delta Time=10;Tmen_Y=23;Spot=2;Data^1;1.1;15.5;;*"
    ' Inside the chart "Spot=n" has been changed into "Spot=n,row"
    '
    ' We want to change it into the following (space after ';' to improve readability and not part of the string)
    ' "1=1,1; 1.4,15.4625"
    ' Meaning that for example the following entry
    ' "Sunet=1;Delta Time=10;Tmen_Y=22;Spot=2,1;Data^1;1.4;15.4625;;*"
    ' would be read as
    ' "Curve id 1 is for row 1 and spot 2"
    '
    Private Sub ParseDipsResult(ByVal result As String)
        ' A line containing "=" starts a new curve and flushes the previous one. Other non-empty lines
        ' are appended with ";". "END_OF_DATA" flushes without starting a new curve.
        Dim dataString As String = ""
        ' Splitting is on line feed only.
        Dim lines() As String = result.Split(Microsoft.VisualBasic.ChrW(10))
        For Each line As String In lines
            If line.IndexOf("END_OF_DATA") <> -1 Then
                If dataString.Length > 0 Then
                    AddCurve(dataString)
                    dataString = ""
                End If
            ElseIf line.IndexOf("=") <> -1 Then
                If dataString.Length > 0 Then
                    AddCurve(dataString)
                End If
                dataString = line
            ElseIf line.Length > 0 Then
                dataString = dataString & ";" & line
            End If
        Next
        ' This flushes the last curve when the output does not end with "END_OF_DATA".
        If dataString.Length > 0 Then
            AddCurve(dataString)
        End If
    End Sub ' ParseDipsResult implementation

    Private Sub SetEnableStateOnGUI()

        ' There might be better ways..
        If _dipLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
            _readFromInstrumentButton.Enabled = False
        ElseIf _dipLink.Busy Or _dipSettings.FetchStateOnData <> FetchState.Finished Then
            Me.Cursor = Cursors.WaitCursor
            _readFromInstrumentButton.Enabled = False
            _dipComboBox.Enabled = False
            _dipChart.Enabled = False
        Else
            _readFromInstrumentButton.Enabled = True
            _dipComboBox.Enabled = True
            _dipChart.Enabled = True
            Me.Cursor = Cursors.Default
        End If
    End Sub ' SetEnableStateOnGUI implementation

    Private Sub ReadFile(ByVal configReader As IniConfiguration)
        Dim dipCount As Integer
        dipCount = CInt(configReader.GetSetting("Index/Count"))

        For i As Integer = 1 To dipCount
            Dim time As Date
            Dim setting As String
            Dim temp As String()
            Dim values() As String
            Dim fc, spotNumber As String
            ' Val gives 0 for a missing entry. The stamp is an OLE Automation date.
            Dim timestamp As Double = Val(configReader.GetSetting("Index/Timestamp" + CStr(i)))

            time = Date.FromOADate(timestamp)
            For k As Integer = 1 To 9999
                ' Keys are read from 1 upward and stop at the first missing one, so a gap in the
                ' numbering hides every later entry.
                If Not configReader.ContainsSetting("NORM" & i & "/" & k) Then
                    Exit For
                End If
                setting = configReader.GetSetting("NORM" & i & "/" & k)
                ' Expected form: "x,fc,spot;v1,v2,...". The second and third fields before ";" are
                ' fc and spot, and the part after ";" holds the samples.
                temp = setting.Split(";"c)
                values = temp(0).Split(","c)
                fc = values(1)
                spotNumber = values(2)
                values = temp(1).Split(","c)
                AddCurveCurveFromfile("Norm Fc=" & fc & " Spot=" & spotNumber & "  Time=" & Format(time, "General Date"), spotNumber, values)
            Next
            ' RAW curves are added after the NORM curves of the same dip, so they get the later
            ' ids and colours.
            For k As Integer = 1 To 9999
                If Not configReader.ContainsSetting("RAW" & i & "/" & k) Then
                    Exit For
                End If
                setting = configReader.GetSetting("RAW" & i & "/" & k)
                temp = setting.Split(";"c)
                values = temp(0).Split(","c)
                fc = values(1)
                spotNumber = values(2)
                values = temp(1).Split(","c)
                AddCurveCurveFromfile("RAW Fc=" & fc & " Spot=" & spotNumber & "  Time=" & Format(time, "General Date"), spotNumber, values)
            Next
        Next
        Dim err As Integer
        ' Scaling runs once after all file curves are loaded rather than once per curve.
        err = BChart5.cAxisAdjustScale(_dipChart.lChart, 0, 18)
        If err <> 0 Then
            MsgBox("Chart error BCE=" & err)
        End If
        _dipChart.Refresh()
        'make chart active
        If _curveHashtable.Count > 0 Then
            ' This picks the curve whose chart CurveId is 1. The hashtable is keyed by CurveId,
            ' not by position.
            Dim curve As XYCurve = CType(_curveHashtable(1), XYCurve)
            _dipChart.ActiveCrv = curve.CurveId
        End If
    End Sub ' ReadFile implementation


    Private Sub AddCurveCurveFromfile(ByVal curveName As String, ByVal spotNumber As String, ByVal curveData As String())
        ' Same colour scheme as AddCurve. Tag is not set here, so activating a file curve leaves
        ' the dip-min panel unchanged.
        Dim curve As New XYCurve(_dipChart.lChart, curveName, BChartLineStyles.InsideFrame, 0, [Global].Colors((_curveHashtable.Count + 1) Mod ([Global].Colors.GetLength(0))))
        _curveHashtable.Add(curve.CurveId, curve)
        For i As Integer = 0 To curveData.GetUpperBound(0)
            curve.AddXY(i + 1, CDbl(curveData(i)))
        Next
        _dipChart.Refresh()

        _dipComboBox.Items.Add(curve)
    End Sub ' AddCurveCurveFromfile implementation

    '*********** Events *************
    Private Sub _dipLink_Connection(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ConnectionEvent) Handles _dipLink.Connection
        Try
            Dim state As String = "Connection state: "
            Select Case e.connection
                Case 1
                    _connectionStatePanel.Text = state & "Off-line"
                Case 2
                    _connectionStatePanel.Text = state & "Initiate"
                ' Only the online state re-evaluates the controls. Other states change only the
                ' status text.
                Case 3
                    _connectionStatePanel.Text = state & "Online"
                    SetEnableStateOnGUI()
                Case 4
                    _connectionStatePanel.Text = state & "Initiating Fail"
            End Select
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipLink_Connection handler

    'Both the Read Dip and the Add Dips Button.
    Private Sub _dipLink_Exitcode(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles _dipLink.Exitcode
        Try
            If e.exitcode = 0 Then
                Dim result As String = _dipLink.CapturedStdout
                ParseDipsResult(result)
                ' Clearing CapturedStdout before the next spawn keeps each command's output
                ' separate, so ParseDipsResult never sees the same curves twice. Commands run one
                ' at a time, each started from the previous one's exit.
                If _commandon.Count > 0 Then
                    Dim cmd As String = CStr(_commandon(0))
                    _dipLink.CapturedStdout = ""
                    _dipLink.QueueSpawn = cmd
                    _commandon.Remove(cmd)
                End If
            Else
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "InstrumentError", [Global].ConvertOS9Exitcode(e.exitcode))
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            ' This runs on success and on failure, so the controls are released even when parsing
            ' throws.
            SetEnableStateOnGUI()
        End Try
    End Sub ' _dipLink_Exitcode handler

    Private Sub _dipChart_ActivateCrv(ByVal sender As Object, ByVal e As AxBchartLib._DBchartEvents_ActivateCrvEvent) Handles _dipChart.ActivateCrv
        Try
            ' -1 : A curve is hit but no curve has been activated.
            '  0 : No curves are hit.
            ' >0 : A curve is hit and the lChartCrvId of the activated curve is returned.
            If e.nCrvId > 0 Then
                ' The combobox selection set below raises SelectedIndexChanged, which makes this
                ' curve visible even when overlay is off.
                Dim curve As XYCurve = CType(_curveHashtable.Item(e.nCrvId), XYCurve)
                ' A curve is hit. The chart has automtically activated the hit curve. Mark active curve in chart.
                If _currentCurve IsNot Nothing Then
                    ' We have a previous curve that we have to remove the marker style from.
                    _currentCurve.MarkerStyle = BChartMarkerStyles.None
                End If
                curve.MarkerStyle = BChartMarkerStyles.x
                _currentCurve = curve

                _dipComboBox.SelectedItem = curve
                If curve.Tag IsNot Nothing Then
                    _dipminPanel.Text = "Dip min: " & CStr(curve.Tag)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, New DipCheckException(ex))
        End Try
    End Sub ' _dipChart_ActivateCrv handler

    Private Sub _dipComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dipComboBox.SelectedIndexChanged
        Try
            If _dipComboBox.SelectedItem IsNot Nothing Then
                ' With overlay off, every curve is hidden first so that only the selection remains
                ' visible.
                If Not _overlayCheckBox.Checked Then
                    For Each value As XYCurve In _curveHashtable.Values
                        value.Visible = False
                    Next
                End If
                CType(_dipComboBox.SelectedItem, XYCurve).Visible = True
                _dipChart.ActiveCrv = CType(_dipComboBox.SelectedItem, XYCurve).CurveId
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipComboBox_SelectedIndexChanged handler

    Private Sub Overlay_CheckChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _overlayCheckBox.CheckedChanged, _dipOverlayDisplayModeMenu.Click
        Try
            ' The sender's type tells the checkbox from the menu item. Setting the checkbox in the
            ' menu branch raises CheckedChanged again, which re-enters through the first branch
            ' with both controls already equal.
            If sender.GetType().Equals(_overlayCheckBox.GetType()) Then
                _dipOverlayDisplayModeMenu.Checked = _overlayCheckBox.Checked
            Else
                _dipOverlayDisplayModeMenu.Checked = Not _dipOverlayDisplayModeMenu.Checked
                _overlayCheckBox.Checked = _dipOverlayDisplayModeMenu.Checked
            End If
            For Each value As XYCurve In _curveHashtable.Values
                If _overlayCheckBox.Checked Then
                    value.Visible = True
                Else
                    value.Visible = False
                End If
            Next
            ' With overlay off, the selected curve stays visible.
            If Not _overlayCheckBox.Checked AndAlso _dipComboBox.SelectedItem IsNot Nothing Then
                CType(_dipComboBox.SelectedItem, XYCurve).Visible = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
    ' End of Overlay_CheckChanged implementation

    'Removes current marker on chart from selection of the currentcurve.
    Private Sub _removeActiveCurveMarkerMenu_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _removeActiveCurveMarkerMenu.Click
        Try
            If _currentCurve IsNot Nothing Then
                _currentCurve.MarkerStyle = BChartMarkerStyles.None
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _removeActiveCurveMarkerMenu_click implementation

    ' Both the Read Dip and the Add Dips Button.
    Private Sub _readFromInstrumentButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _readFromInstrumentButton.Click
        Try
            If _dipLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            Else
                ' Without "Add dips", the chart is emptied before the new read. With it checked,
                ' new curves are appended and numbering continues from the current count.
                If Not _addDipsCheckBox.Checked Then
                    If _currentCurve IsNot Nothing Then
                        _currentCurve.Dispose()
                        _currentCurve = Nothing
                    End If

                    For Each value As XYCurve In _curveHashtable.Values
                        value.Dispose()
                        value = Nothing
                    Next
                    ' Clear the hashtable and the combobox
                    _curveHashtable.Clear()
                    _dipComboBox.Items.Clear()
                End If

                'Commandon contains "sets of commands" for Read Dips and Acquire Dips
                '(Dips for every other spot on, and acquire dips for every other spot again)
                'Parameter reflects a selection between read dip if true and acquire dips if false.

                _commandon = _dipSettings.GetCommando(False)

                ' Only the first command is spawned here, and the rest are started from
                ' _dipLink_Exitcode. With an empty list nothing is sent and the controls stay as
                ' they are.
                If _commandon.Count > 0 Then
                    ' command queue initiated
                    Dim KommandoString As String = CStr(_commandon(0))
                    _dipLink.CapturedStdout = ""
                    _dipLink.QueueSpawn = KommandoString
                    _commandon.Remove(KommandoString)
                    SetEnableStateOnGUI()
                End If
            End If
        Catch ex As Exception
            SetEnableStateOnGUI()
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _readFromInstrumentButton_Click handler

    Private Sub _testButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _testButton.Click
        Try
            If _dipSettings.SpotMapLink Is Nothing OrElse _dipSettings.SpotMapLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            Else
                Dim texten As StringBuilder = New StringBuilder()
                ' This only lists the commands a read would use, and sends nothing.
                For Each command As String In _dipSettings.GetCommando(False)
                    texten.Append(vbCrLf)
                    texten.Append(command)
                Next command
                MessageBox.Show(texten.ToString())
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _testButton_Click handler

    Private Sub _settingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _settingsButton.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If _dipSettings.SpotMapLink Is Nothing OrElse _dipSettings.SpotMapLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            ElseIf _dipSettings.FetchStateOnData <> FetchState.Finished Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "InitiatingNotFinished")
            Else
                Dim SD As DetectorRowDialog = New DetectorRowDialog(_dipSettings)
                SD.ShowDialog()
                SD.Dispose()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub ' _settingsButton_Click handler

    Private Sub _lightButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _lightButton.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If _dipSettings.SpotMapLink Is Nothing OrElse _dipSettings.SpotMapLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            Else
                If _lightForm Is Nothing OrElse _lightForm.IsDisposed Then
                    _lightForm = New LightIntensityDialog(_dipSettings.ProcessingUnit)
                    ' As an owned form, the dialog stays above this form and is minimized and
                    ' closed with it.
                    Me.AddOwnedForm(_lightForm)
                    _lightForm.Show()
                Else
                    _lightForm.Show()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub ' _lightButton_Click handler

    Private Sub _ledLastCurrentButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ledLastCurrentButton.Click
        Try
            If _dipSettings.SpotMapLink Is Nothing OrElse _dipSettings.SpotMapLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            Else
                Dim f1 As LedLastCurrentDialog = New LedLastCurrentDialog(_dipSettings.ProcessingUnit)
                f1.ShowDialog()
                ' This takes the value after the dialog closes, whatever button closed it.
                _dipSettings.TemporaryLedLastCurrent = f1.GetLedLastCurrent()
                f1.Dispose()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' Checkbox as well as menu item.
    Private Sub AddDips_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _addDipsCheckBox.CheckedChanged, _dipAddDipMenu.Click
        Try
            If sender.GetType().Equals(_addDipsCheckBox.GetType()) Then
                _dipAddDipMenu.Checked = _addDipsCheckBox.Checked
            Else
                _dipAddDipMenu.Checked = Not _dipAddDipMenu.Checked
                _addDipsCheckBox.Checked = _dipAddDipMenu.Checked
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' AddDips_CheckedChanged implementation

    ' Remove Dip Menu Item
    Private Sub _dipRemoveDipMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dipRemoveDipMenu.Click
        Try
            If _currentCurve Is Nothing Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoSelectedCurve")
            Else
                ' The id is taken before Dispose so that the neighbour can still be found
                ' afterwards.
                Dim id As Integer = _currentCurve.CurveId

                _curveHashtable.Remove(_currentCurve.CurveId)
                _dipComboBox.Items.Remove(_currentCurve)
                _currentCurve.Dispose()
                _currentCurve = Nothing

                'Change active selected item in both combobox and curve hashtable.
                If _curveHashtable.ContainsKey(id + 1) Then
                    _dipComboBox.SelectedItem = _curveHashtable(id + 1)
                ElseIf _curveHashtable.ContainsKey(id - 1) Then
                    _dipComboBox.SelectedItem = _curveHashtable(id - 1)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipRemoveDipMenu_Click

    Private Sub _dipRemoveAllDipsMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dipRemoveAllDipsMenu.Click
        Try
            ' An empty chart shows a message instead of clearing.
            If _curveHashtable.Count = 0 Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoCurvesInChart")
            Else

                If _currentCurve IsNot Nothing Then
                    _currentCurve.Dispose()
                    _currentCurve = Nothing
                End If

                For Each value As XYCurve In _curveHashtable.Values
                    value.Dispose()
                    value = Nothing
                Next
                ' Clear the hashtable and the combobox
                _curveHashtable.Clear()
                _dipComboBox.Items.Clear()

            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipRemoveAllDipsMenu_Click

    ' Read Dip Menu
    Private Sub _dipReadDipMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dipReadDipMenu.Click
        Try
            ' The button handler catches its own exceptions. This wrapper only guards the call
            ' itself.
            _readFromInstrumentButton_Click(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipReadDipMenu_Click

    ' Set Light Menu
    Private Sub _dipSetLightMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dipSetLightMenu.Click
        Try
            _lightButton_Click(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipSetLightMenu_Click

    ' Detector Rows Menu Item
    Private Sub _dipDetectorRowsMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dipDetectorRowsMenu.Click
        Try
            _settingsButton_Click(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipDetectorRowsMenu_Click

    Private Sub _aboutMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _aboutMenuItem.Click
        Try
            Dim about As New AboutForm()
            about.ShowDialog()
            about.Dispose()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _aboutMenuItem_Click

    Private Sub _dipSettings_StateChanged(ByVal state As FetchState) Handles _dipSettings.StateChanged
        Try
            _initiatingPanel.Text = "Initiating: " & [Enum].GetName(GetType(FetchState), state)

            ' Controls are re-enabled only on Finished. Other states update just the label.
            If state = FetchState.Finished Then
                SetEnableStateOnGUI()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub ' _dipSettings_StateChanged
End Class
