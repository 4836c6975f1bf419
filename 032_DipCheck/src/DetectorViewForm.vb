' Reads detector values from the instrument through link controls, writes the parsed rows into the
' detector grid, and draws row and pixel curves from the grid. A read runs in steps.
' ReadDetectorValues resets the grid and calls StartInstrumentCommands, which fills _commandon and
' sends the first command. After that, each Exitcode event parses the captured output and sends
' the next command, until the queue is empty and the page is finished. _settingsOrginal drives the
' command list, the row mapping and the selection modes. _openSettings holds the settings of an
' opened .det file and stays set until the next read. The grid separator is switched to a tab for
' files and the clipboard and set back to ";", which the chart callbacks split on.
Imports System.Text
Imports System.Threading

Partial Class DetectorViewForm

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init hands the designer's grid, charts,
    ''' tooltip and link controls to the settings and helper objects.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
    End Sub

    ''' <summary>
    ''' Settings used for live reads; declared WithEvents so the StateChanged handler can update the
    ''' status panel and enable state. The command list, the physical-to-logical row mapping and the
    ''' selection modes all come from here.
    ''' </summary>
    Private WithEvents _settingsOrginal As DipSettings
    ''' <summary>
    ''' Both chart managers are built in Init with a callback (GetPixelData or GetRowData) that they
    ''' call with a 1-based number to fetch curve values from the grid.
    ''' </summary>
    Private _currentPixelCurves As ChartManager
    Private _currentRowCurves As ChartManager
    ''' <summary>
    ''' Commands still to be sent for the current read. StartInstrumentCommands fills it and sends
    ''' the first one; each successful exit code removes and sends the next, so an empty list means
    ''' the read has finished.
    ''' </summary>
    Private _commandon As ArrayList
    ''' <summary>
    ''' Kept between clicks so the light dialog is reused rather than opened twice.
    ''' </summary>
    Private _lightForm As LightIntensityDialog
    ''' <summary>
    ''' The two slots each hold a cloned settings object plus every grid row's text, and they are
    ''' the inputs to the subtract command.
    ''' </summary>
    Private _slot1 As Slot
    Private _slot2 As Slot
    ''' <summary>
    ''' Serialises DipLink_Exitcode through Monitor, because both link controls raise that event
    ''' into the same handler and share _commandon.
    ''' </summary>
    Private _dipLinkExitCodeLockObject As Object
    Private _detectorRowsDisplayer As DetectorRowsDisplayer
    ''' <summary>
    ''' Settings rebuilt from an opened file. While set, SaveToFile writes these instead of the live
    ''' ones; ReadDetectorValues sets it back to Nothing.
    ''' </summary>
    Private _openSettings As DipSettings = Nothing

#Region "Init"
    ''' <summary>
    ''' Builds the live settings and both chart managers, derives the initial enable state,
    ''' configures the links, then creates the row displayer over the grid and fits the grid into
    ''' its panel.
    ''' </summary>
    Private Sub Init()
        Me._settingsOrginal = _
               New DipSettings( _
                   Me._spotMapLink, _
                   Me._detectorTypeComLink, _
                   Me, _
                   InitMode.DetectorMode _
            )
        ' [Global].YAxisMax is the fixed Y range handed to the manager; the callback lets it read
        ' pixel columns straight from the grid.
        Me._currentPixelCurves = _
                  New PixelChartManager( _
                        Me._pixelChart, _
                        Me._toolTip, _
                        [Global].YAxisMax, _
                        New ChartManager.GetXYCurveData(AddressOf GetPixelData))
        Me._currentRowCurves = _
                  New RowChartManager( _
                        Me._rowChart, _
                        Me._toolTip, _
                        [Global].YAxisMax, _
                        New ChartManager.GetXYCurveData(AddressOf GetRowData))

        ' This runs before DipLinkInit, so it sees the links' state as the designer left them; the
        ' Connection event re-derives the state once a link comes online.
        SetEnableStateOnGUI()
        DipLinkInit()
        '
        Me._detectorRowsDisplayer = New DetectorRowsDisplayer(Me.detectorViewControl)
        InitDetectorViewerGridControl()
    End Sub
#End Region
#Region "Init/create/Read Functions"
    ''' <summary>
    ''' Resets the grid for the given settings: first the separator is set to ";" so row text
    ''' matches the format the displayer and the chart callbacks use, then the grid is cleared and
    ''' the gridline, tooltip and status-panel values are applied.
    ''' </summary>
    Private Sub InitDetector(ByVal settings As DipSettings)
        Me.detectorViewControl.Separator = ";"

        Me._detectorRowsDisplayer.Clear(settings)

        Me.detectorViewControl.UseGridLines = Me._optionsShowGridlinesMenu.Checked
        Me._toolTip.Active = Me._optionsShowtooltipsMenu.Checked

        Me._rowsPanel.Text = "Rows: " & settings.LogicalRowMax
        Me._pixelsPanel.Text = "Pixels: " & settings.Pixels
    End Sub

    ''' <summary>
    ''' Splits the captured stdout on LF. A line containing "=" starts a new record, and a line
    ''' without one is appended to the pending record after a ";". END_OF_DATA flushes the pending
    ''' record. Example: "3,0=10;11", "12", "END_OF_DATA" gives AddToDetector("3,0=10;11;12"). A
    ''' record not followed by END_OF_DATA or another header is not added when the loop ends.
    ''' </summary>
    Private Sub ParseAndAddResultToDetectorChart(ByVal result As String)
        Dim spotResult As String
        Dim s() As String
        spotResult = ""
        s = result.Split(vbLf.ToCharArray)
        For Each res As String In s
            If (res.IndexOf("END_OF_DATA") <> -1) Then
                If spotResult.Length > 0 Then
                    Me.AddToDetector(spotResult)
                    spotResult = ""
                End If
            ElseIf (res.IndexOf("=") <> -1) Then
                ' The previous record is complete once a new header appears, so it is flushed
                ' before the new one replaces it.
                If spotResult.Length > 0 Then Me.AddToDetector(spotResult)
                spotResult = res
            Else
                spotResult = spotResult & ";" & res
            End If
        Next
    End Sub
    ''' <summary>
    ''' The first comma field of the header is the physical row. It is mapped through the settings
    ''' to a 1-based logical row, and 1 is subtracted for the zero-based grid. Example: "17,2=..."
    ''' with GetLogicalRow(17) = 5 goes to grid row 4. A mapping result of 0 or less makes row
    ''' negative, and the record is dropped.
    ''' </summary>
    Private Sub AddToDetector(ByVal spotResult As String)
        With spotResult
            Dim headerInfo(), dataInfo() As String
            Dim row As Int16
            dataInfo = .Split("=".ToCharArray)
            headerInfo = dataInfo(0).Split(",".ToCharArray)
            row = Me._settingsOrginal.GetLogicalRow(CInt(headerInfo(0))) - 1
            If (row < 0) Then Exit Sub

            ' Only the text between the first and any second "=" is passed on as the row's values.
            Me._detectorRowsDisplayer.DisplayRow(row, dataInfo(1))
        End With
    End Sub

    ''' <summary>
    ''' Checking service mode sets amplification from bits 4 and 8 of SetFPGA, which the mask 12
    ''' tests together. SetFPGA = 13 gives 13 And 12 = 12, so amplification 3; SetFPGA = 4 gives 4.
    ''' It also forces raw format, all rows and binning 1. Unchecking sets amplification to -1 and
    ''' binning back to AdRowWidth, but leaves read format and mode as they are.
    ''' </summary>
    Private Sub ServiceButtonChange()
        If _serviceCheckBox.Checked Then
            'Change settings
            If (Me._settingsOrginal.SetFPGA And 12) = 12 Then
                Me._settingsOrginal.Amplification = 3
            Else
                Me._settingsOrginal.Amplification = 4
            End If
            Me._settingsOrginal.ReadFormat = ReadFormat.Raw
            Me._settingsOrginal.ReadMode = ReadMode.AllRows
            Me._settingsOrginal.ChangeBinning(1)
        Else
            'Change settings
            Me._settingsOrginal.Amplification = -1
            Me._settingsOrginal.ChangeBinning(_settingsOrginal.AdRowWidth)
        End If
    End Sub

    ''' <summary>
    ''' Re-derives every control's enable state from the link state and the settings' fetch state.
    ''' This gives three cases: not connected, busy or initiating, and idle. It is called from
    ''' Finally blocks and event handlers, so those handlers do not set these controls themselves.
    ''' </summary>
    Private Sub SetEnableStateOnGUI()

        If (Me.DipLinkNotConnected()) Then
            Me._ReadButton.Enabled = False

            Me._toolsReadDetectorMenu.Enabled = False

            Me._toolsStoreSlot1Menu.Enabled = False
            Me._toolsStoreSlot2Menu.Enabled = False
            Me._toolsSubtractSlotsMenu.Enabled = False

            Me._repeatReadingCheckBox.Enabled = False
            Me._serviceCheckBox.Enabled = False
        Else
            ' Legends are shown only in multi-selection mode, where several curves are drawn at
            ' once.
            Me._rowChart.LegendVisible = Not Me._settingsOrginal.SingleRowSelection
            Me._pixelChart.LegendVisible = Not Me._settingsOrginal.SinglePixelSelection
            Me._repeatReadingCheckBox.Enabled = (Me._settingsOrginal.FetchStateOnData = FetchState.Finished)
            Me._autoScaleRowCheckBox.Enabled = True
            If (Me.DipLinkBusy() Or Me._settingsOrginal.FetchStateOnData <> FetchState.Finished) Then
                ' While repeat reading is on, the cursor is left unchanged during each cycle.
                If Me._repeatReadingCheckBox.Checked = False Then Me.Cursor = Cursors.WaitCursor
                Me._ReadButton.Enabled = False
                Me._toolsReadDetectorMenu.Enabled = False

                Me._toolsStoreSlot1Menu.Enabled = False
                Me._toolsStoreSlot2Menu.Enabled = False
                Me._toolsSubtractSlotsMenu.Enabled = False
            Else
                ' In repeat mode the Exitcode handler starts each new read, so the Read button
                ' stays disabled while the box is checked.
                Me._ReadButton.Enabled = Not Me._repeatReadingCheckBox.Checked
                Me._toolsReadDetectorMenu.Enabled = True

                Me._toolsStoreSlot1Menu.Enabled = True
                Me._toolsStoreSlot2Menu.Enabled = True
                Me._toolsSubtractSlotsMenu.Enabled = True
                Me._serviceCheckBox.Enabled = True
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' The header line is a tab followed by pixel numbers 1..N; with 3 pixels it is "\t1\t2\t3".
    ''' Each data line begins with its 1-based row number. The separator is set to a tab so
    ''' GetRowData returns tab-joined values, then set back to ";".
    ''' </summary>
    Private Sub ExportToFile(ByVal filePath As String)
        Dim sw As New System.IO.StreamWriter(filePath)
        'add header
        For i As Integer = 1 To Me.detectorViewControl.NumberOfPixels
            sw.Write(ControlChars.Tab)
            sw.Write(i)
        Next
        sw.Write(vbCrLf)

        Me.detectorViewControl.Separator = vbTab
        For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
            sw.WriteLine(i + 1 & vbTab & Me.detectorViewControl.GetRowData(CShort(i)))
        Next
        sw.Close()
        Me.detectorViewControl.Separator = ";"
    End Sub
    ''' <summary>
    ''' Loads a .det file in the layout SaveToFile writes: a DETECTOR VIEWER INI section and then
    ''' raw data lines. Without that section nothing changes. FirstRow, LastRow, Pixels and Rows are
    ''' converted with CInt without a presence check, while the other keys are applied only when
    ''' present.
    ''' </summary>
    Private Sub OpenfromFile(ByVal filePath As String)
        Dim iniConf As New Solrato.ConfigurationManagement.Configuration.IniConfiguration("Foo", filePath, True)
        If Not iniConf.ContainsSection("DETECTOR VIEWER") Then Exit Sub


        ' The settings are built in a local and stored only once complete, so a value that fails
        ' to convert leaves the earlier settings in place for Save As.
        Dim openSettings As DipSettings = New DipSettings( _
            Me._spotMapLink, _
            Me._detectorTypeComLink, _
            Me, _
            InitMode.DetectorMode)
        openSettings.DetectorRowMin = CInt(iniConf.GetSetting("DETECTOR VIEWER/FirstRow"))
        openSettings.DetectorRowMax = CInt(iniConf.GetSetting("DETECTOR VIEWER/LastRow"))
        openSettings.Pixels = CInt(iniConf.GetSetting("DETECTOR VIEWER/Pixels"))
        ' A saved file carries the logical row range as FirstRow/LastRow, so here the logical
        ' range is the same as the detector range.
        openSettings.LogicalRowMin = openSettings.DetectorRowMin
        openSettings.LogicalRowMax = openSettings.DetectorRowMax

        Dim rowString As String
        rowString = iniConf.GetSetting("DETECTOR VIEWER/Rows")
        ' Rows is the comma list SaveToFile builds from spot-map entries with FlowCell > 0, for
        ' example "3,5".
        Dim rowarray() As String = rowString.Split(",".ToCharArray)
        openSettings.AddBobSpotMapRows(rowarray, openSettings.DetectorRowMin, openSettings.DetectorRowMax)

        ' In Visual Basic a string compared with <> Nothing is compared as an empty string, so
        ' both a missing key and an empty value skip the assignment.
        If iniConf.GetSetting("DETECTOR VIEWER/AdScans") <> Nothing Then
            openSettings.AdScans = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdScans"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/AdRowWidth") <> Nothing Then
            openSettings.AdRowWidth = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdRowWidth"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/AdCount") <> Nothing Then
            ' The file key AdCount holds the AdConverters value, the same pairing SaveToFile
            ' writes.
            openSettings.AdConverters = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdCount"))
        End If

        If iniConf.GetSetting("DETECTOR VIEWER/AdCycle") <> Nothing Then
            openSettings.AdCycle = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdCycle"))
        End If

        If iniConf.GetSetting("DETECTOR VIEWER/AdCutLimit") <> Nothing Then
            openSettings.AdCutLimit = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdCutLimit"))
        End If

        If iniConf.GetSetting("DETECTOR VIEWER/LedLastCurrent") <> Nothing Then
            openSettings.LedLastCurrent = CInt(iniConf.GetSetting("DETECTOR VIEWER/LedLastCurrent"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/DefaultLedLastCurrent") <> Nothing Then
            openSettings.DefaultLedLastCurrent = CInt(iniConf.GetSetting("DETECTOR VIEWER/DefaultLedLastCurrent"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/AdExpTime") <> Nothing Then
            openSettings.AdExpTime = CInt(iniConf.GetSetting("DETECTOR VIEWER/AdExpTime"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/GainSelect") <> Nothing Then
            openSettings.GainSelect = CInt(iniConf.GetSetting("DETECTOR VIEWER/GainSelect"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/SampleAndHoldDisable") <> Nothing Then
            ' The SampleAndHoldDisable key holds the SampleAndHold property, matching the name
            ' SaveToFile writes.
            openSettings.SampleAndHold = CInt(iniConf.GetSetting("DETECTOR VIEWER/SampleAndHoldDisable"))
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/SubRows") <> Nothing Then
            openSettings.SubRows = iniConf.GetSetting("DETECTOR VIEWER/SubRows")
        End If
        If iniConf.GetSetting("DETECTOR VIEWER/SetFpga") <> Nothing Then
            openSettings.SetFPGA = CInt(iniConf.GetSetting("DETECTOR VIEWER/SetFpga"))
        End If
        ' The settings are assigned only here, after every CInt above has succeeded, and the grid
        ' is then reset with them.
        Me._openSettings = openSettings
        Me.InitDetector(Me._openSettings)
        Me.detectorViewControl.RemoveGraphMarks()
        ' Data lines were written tab-joined, so the grid must parse tabs while they are loaded.
        Me.detectorViewControl.Separator = vbTab
        Dim st As System.IO.StreamReader = New System.IO.StreamReader(filePath)
        Dim i As Integer = 0
        Dim content As String
        Try
        ' Key=value lines and the two section headers are skipped; every other non-empty line
        ' becomes the next grid row, counting from 0. Blank lines do not advance the row index.
        While st.Peek() <> -1
            content = st.ReadLine()
            If (content.IndexOf("=") <> -1) Or _
               (content.IndexOf("[DETECTOR VIEWER]") <> -1) Or _
               (content.IndexOf("[DATA]") <> -1) Then
                'do nothing
            ElseIf content.Length > 0 Then
                Me.detectorViewControl.SetRowData(CShort(i), content)
                i = i + 1
            End If
        End While
        Finally
        ' Finally sets the separator back to ";" and closes the reader even if SetRowData throws
        ' partway through the file.
        Me.detectorViewControl.Separator = ";"
        st.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the opened file's settings if one is loaded, otherwise the live ones, so saving an
    ''' opened file again keeps its own header. The AD block is written only when AdExpTime is not
    ''' -1; OpenfromFile then leaves those values as the new settings object sets them. Data lines
    ''' have no row-number prefix, unlike ExportToFile, because OpenfromFile assigns rows by their
    ''' order.
    ''' </summary>
    Private Sub SaveToFile(ByVal filePath As String)
        Dim sw As New System.IO.StreamWriter(filePath)
        Dim settings As DipSettings = Me._settingsOrginal
        Dim builder As StringBuilder = New StringBuilder
        Dim rowData As RowData
        If Not Me._openSettings Is Nothing Then
            settings = Me._openSettings
        End If
        sw.WriteLine("[DETECTOR VIEWER]")
        sw.WriteLine("FirstRow=" & settings.LogicalRowMin)
        sw.WriteLine("LastRow=" & settings.LogicalRowMax)
        ' Only spot-map rows with FlowCell > 0 are listed, comma-joined with no trailing comma;
        ' rows 3 and 5 give "Rows=3,5".
        For Each rowData In settings.SpotMapTable
            If (rowData.FlowCell > 0) Then
                If builder.Length > 0 Then builder.Append(",")
                builder.Append(rowData.Row.ToString)
            End If
        Next
        sw.WriteLine("Rows=" & builder.ToString)
        sw.WriteLine("AdCount=" & settings.AdConverters)
        If settings.AdExpTime <> -1 Then
            sw.WriteLine("AdExpTime=" & settings.AdExpTime)
            sw.WriteLine("AdCycle=" & settings.AdCycle)
            sw.WriteLine("AdScans=" & settings.AdScans)
            sw.WriteLine("AdRowWidth=" & settings.AdRowWidth)
            sw.WriteLine("AdCutLimit=" & settings.AdCutLimit)
            sw.WriteLine("LedLastCurrent=" & settings.LedLastCurrent)
            sw.WriteLine("DefaultLedLastCurrent=" & settings.DefaultLedLastCurrent)
            sw.WriteLine("GainSelect=" & settings.GainSelect)
            sw.WriteLine("SampleAndHoldDisable=" & settings.SampleAndHold)
            sw.WriteLine("SetFpga=" & settings.SetFPGA)
        End If
        sw.WriteLine("SubRows=" & settings.SubRows)
        sw.WriteLine("Pixels=" & settings.Pixels)


        sw.WriteLine("[DATA]")
        ' The separator is switched to a tab for the data lines and back to ";" after the writer
        ' is closed.
        Me.detectorViewControl.Separator = vbTab
        For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
            sw.WriteLine(Me.detectorViewControl.GetRowData(CShort(i)))
        Next
        sw.Close()
        Me.detectorViewControl.Separator = ";"
    End Sub

    ''' <summary>
    ''' Starts one read cycle. It opens a display page, takes a fresh command list from the settings
    ''' and shows the progress mark only when repeating with more than one command. It then sends
    ''' the first command on each link in allLinks. When offline it shows a message and clears
    ''' repeat mode instead. Finally re-derives the enable state so Read is disabled while the link
    ''' is busy.
    ''' </summary>
    Private Sub StartInstrumentCommands()
        Try
            Dim link As AxBCOMLNKLib.AxBComLnk
            Dim commando As String
            ' The array holds only _dipLink, so one command starts here; the Exitcode handler
            ' sends the rest on whichever link reported.
            Dim allLinks() As AxBCOMLNKLib.AxBComLnk = {Me._dipLink}
            Me._detectorRowsDisplayer.BeginPage()
            Me._commandon = Me._settingsOrginal.GetCommando(True)
            If (Me._repeatReadingCheckBox.Checked And Me._commandon.Count > 1) Then
                Me.detectorViewControl.ShowProgressMark = True
            Else
                Me.detectorViewControl.ShowProgressMark = False
            End If
            If (Me._settingsOrginal.FetchStateOnData = FetchState.OffLine) Then
                MessageBox.Show("There is no connection with the instrument.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.SetEnableStateOnGUI()
                Me._repeatReadingCheckBox.Checked = False
            Else
                For Each link In allLinks
                    If Me._commandon.Count > 0 Then
                        commando = CStr(Me._commandon.Item(0))
                        ' Captured output is cleared before queuing, so the Exitcode handler
                        ' parses only this command's output.
                        link.CapturedStdout = ""
                        link.QueueSpawn = commando
                        ' ArrayList.Remove drops the first equal string, which is the item just
                        ' taken from index 0, even if the list holds duplicates.
                        Me._commandon.Remove(commando)
                    End If
                Next
            End If
        Catch ex As Exception
            Me._repeatReadingCheckBox.Checked = False
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            SetEnableStateOnGUI()
        End Try
    End Sub
    ''' <summary>
    ''' Prepares and starts a live read. It refuses when either link is down and clears
    ''' _openSettings so a later Save writes live settings. A LED current picked earlier is applied,
    ''' where -1 means none was picked. It then clears both charts, resets the title and grid for
    ''' the live settings and starts the commands.
    ''' </summary>
    Private Sub ReadDetectorValues()

        If (Me.DipLinkNotConnected()) Then
            Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
            Exit Sub
        End If
        Me._openSettings = Nothing
        If Me._settingsOrginal.TemporaryLedLastCurrent <> -1 Then
            Me._settingsOrginal.LedLastCurrent = Me._settingsOrginal.TemporaryLedLastCurrent
        End If
        Me.Cursor = Cursors.WaitCursor

        Me._currentRowCurves.Clear()
        Me._currentPixelCurves.Clear()

        Me.detectorViewControl.Refresh()
        Me.Text = "Detector View"
        Me.InitDetector(Me._settingsOrginal)
        Me.InitDetectorViewerGridControl()
        Me.detectorViewControl.Refresh()

        Me.StartInstrumentCommands()
    End Sub
#End Region
#Region "Resize/Init UserGridView"
    ''' <summary>
    ''' The grid resizes itself to fit the panel with equal spot sizes and is then centred. With
    ''' panel width 500 and grid width 481, (500-481)/2 = 9.5, and CInt rounds this to the even
    ''' value 10.
    ''' </summary>
    Private Sub InitDetectorViewerGridControl()
        Me.detectorViewControl.ResizeToGetSameSpotSizes(Me.detectorViewPanel.Width, Me.detectorViewPanel.Height)
        Me.detectorViewControl.Left = CInt((Me.detectorViewPanel.Width - Me.detectorViewControl.Width) / 2)
        Me.detectorViewControl.Top = CInt((Me.detectorViewPanel.Height - Me.detectorViewControl.Height) / 2)

    End Sub
#End Region
#Region "changes in DipSetting (swtiches to new state = eg Mode/Started)"
    ''' <summary>
    ''' Shows the new fetch state by its enum name. On Finished, the enable state is re-derived so
    ''' Read becomes available once initiating ends.
    ''' </summary>
    Private Sub _settingsOrginal_StateChanged(ByVal state As FetchState) Handles _settingsOrginal.StateChanged
        Try
            Me._initiatingPanel.Text = "Initiating: " & [Enum].GetName(GetType(FetchState), state)
            If (state = FetchState.Finished) Then

                If String.Compare(Me._settingsOrginal.ProcessingUnit, "SPRAC", True) <> 0 Then
                End If
                Me.SetEnableStateOnGUI()
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region
#Region "Handels (dipLink/Initiating)"
    ''' <summary>
    ''' Shared by both links, so the panel shows whichever link reported last. Only CONNECTED
    ''' re-derives the enable state; DipLinkNotConnected still requires both links to be connected.
    ''' </summary>
    Private Sub DipLink_Connection(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ConnectionEvent) Handles _dipLink.Connection, _dipLink2.Connection
        Try
            Dim mText As String
            mText = "Connection state: "
            Select Case e.connection
                Case AxBCOMLNKLib._DBComLnkEvents.connectionDISCONNECTED
                    Me._informationPanel.Text = mText & "Off-line"
                Case AxBCOMLNKLib._DBComLnkEvents.connectionNEGOTIATING
                    Me._informationPanel.Text = mText & "Initiate"
                Case AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED
                    Me._informationPanel.Text = mText & "Online"
                    Me.SetEnableStateOnGUI()
                Case AxBCOMLNKLib._DBComLnkEvents.connectionFAILED
                    Me._informationPanel.Text = mText & "Initiating Fail"
            End Select
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Both links capture stdout and use the COM port from [Global]. The exit-code lock object is
    ''' created here, so this must run before any exit-code event arrives.
    ''' </summary>
    Private Sub DipLinkInit()
        Me._dipLink.CapturedStdout = ""
        Me._dipLink.CtlCapture = True
        Me._dipLink.ComPort = [Global].ComPort

        Me._dipLink2.CapturedStdout = ""
        Me._dipLink2.CtlCapture = True
        Me._dipLink2.ComPort = [Global].ComPort
        'add exit code lockObject
        Me._dipLinkExitCodeLockObject = New Object
    End Sub
    ''' <summary>
    ''' True when either link is not connected; every read-related control depends on both links.
    ''' </summary>
    Private Function DipLinkNotConnected() As Boolean
        Return ((Me._dipLink.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED) Or _
                (Me._dipLink2.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED))
    End Function
    ''' <summary>
    ''' True while either link still runs a command.
    ''' </summary>
    Private Function DipLinkBusy() As Boolean
        Return (Me._dipLink.Busy Or Me._dipLink2.Busy)
    End Function
    ''' <summary>
    ''' Handles the end of each command. On exit code 0 it parses the sender's output into the grid
    ''' and sends the next queued command on the same link. When the queue is empty and no link is
    ''' busy, it ends the page, redraws multi-selection curves and, in repeat mode, posts the next
    ''' cycle. A non-zero code stops repeat mode and reports the code converted by
    ''' [Global].ConvertOS9Exitcode.
    ''' </summary>
    Private Sub DipLink_Exitcode(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles _dipLink.Exitcode, _dipLink2.Exitcode
        Try
            Monitor.Enter(Me._dipLinkExitCodeLockObject)
            Try
                If e.exitcode = 0 Then
                    'Do maincommandos and (errorhandel)
                    Dim CommandonToStart As String
                    Dim instrumentLink As AxBCOMLNKLib.AxBComLnk = CType(sender, AxBCOMLNKLib.AxBComLnk)
                    Me.ParseAndAddResultToDetectorChart(instrumentLink.CapturedStdout)
                    'For the "rest" of the Commandon
                    If Me._commandon.Count > 0 Then
                        CommandonToStart = CStr(Me._commandon.Item(0))
                        instrumentLink.CapturedStdout = ""
                        instrumentLink.QueueSpawn = CommandonToStart
                        Me._commandon.Remove(CommandonToStart)
                    Else
                        'Start another fetch
                        If Me.DipLinkBusy Then
                            ' Exit Sub inside the Try still runs the Finally, so the lock is
                            ' released and the enable state is updated.
                            Exit Sub
                        End If
                        ' The page ends only when every queued command has returned and both links
                        ' are idle.
                        Me._detectorRowsDisplayer.EndPage()

                        'Draw curve
                        If Me._settingsOrginal.SingleRowSelection = False Then
                            Me._currentRowCurves.UpdateMultiple(Me._settingsOrginal.CurrentRowSelections, Me._autoScaleRowCheckBox.Checked)
                        End If
                        If Me._settingsOrginal.SinglePixelSelection = False Then
                            Me._currentPixelCurves.UpdateMultiple(Me._settingsOrginal.PixelSelections, Me._autoScalePixelCheckBox.Checked)
                        End If
                        'end drawing curve
                        Me._detectPanel.Refresh()
                        If Me._repeatReadingCheckBox.Checked Then
                            ' BeginInvoke posts the next cycle to the message loop, so it starts
                            ' after this handler has released the lock and returned.
                            Me.BeginInvoke(New InvokeCommandsDelegate(AddressOf Me.StartInstrumentCommands))
                        End If
                    End If
                Else
                    Me._repeatReadingCheckBox.Checked = False
                    Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, _
                                                        "DipCheckMessages", _
                                                        "InstrumentError", _
                                                        New String() {[Global].ConvertOS9Exitcode(e.exitcode)})
                End If
            Catch ex As Exception
                Me._repeatReadingCheckBox.Checked = False
                Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
            Finally
                'can start another fetch 
                SetEnableStateOnGUI()
                Monitor.Exit(Me._dipLinkExitCodeLockObject)
            End Try
        Catch ex As Exception
            Me._repeatReadingCheckBox.Checked = False
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region
#Region "Data for the Charts"
    ''' <summary>
    ''' Chart callback taking a 1-based pixel number; out-of-range numbers return Nothing. Pixel 1
    ''' reads grid column 0. The split on ";" relies on the separator having been set back to ";"
    ''' after file or clipboard work.
    ''' </summary>
    Private Function GetPixelData(ByVal pixelNumber As Integer) As String()
        Dim pixel As Short
        If pixelNumber < 1 Or pixelNumber > Me.detectorViewControl.NumberOfPixels Then Return Nothing

        pixel = CShort(pixelNumber - 1)
        Return Me.detectorViewControl.GetPixelData(pixel).Split(";".ToCharArray)
    End Function

    ''' <summary>
    ''' Same as GetPixelData for rows: row 1 is grid row 0, and numbers outside 1..NumberOfRows
    ''' return Nothing.
    ''' </summary>
    Private Function GetRowData(ByVal rowNumber As Integer) As String()
        Dim row As Short
        If rowNumber < 1 Or rowNumber > Me.detectorViewControl.NumberOfRows Then Return Nothing
        row = CShort(rowNumber - 1)
        Return Me.detectorViewControl.GetRowData(row).Split(";".ToCharArray)
    End Function
#End Region
#Region "detectorViewControl_RightBarClick/BottomBarClick/CellClick"

    ''' <summary>
    ''' In single-row mode the clicked row's curve is drawn; the +1 gives the callback the 1-based
    ''' number it expects. In multi mode the grid selection is cleared because the curves come from
    ''' the settings' selection list.
    ''' </summary>
    Private Sub detectorViewControl_RightBarClick(ByVal sender As Object, ByVal e As DipCheck.BarClickEventArgs) Handles detectorViewControl.RightBarClick
        Try
            If Me._settingsOrginal.SingleRowSelection = True Then
                Me._currentRowCurves.UpdateSingle(e.Row + 1, Me._autoScaleRowCheckBox.Checked)
            Else
                Me.detectorViewControl.SelectedRow = -1
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pixel counterpart of the row-bar click: single-pixel mode draws the clicked pixel, and multi
    ''' mode clears the grid's pixel selection.
    ''' </summary>
    Private Sub detectorViewControl_BottomBarClick(ByVal sender As Object, ByVal e As DipCheck.BarClickEventArgs) Handles detectorViewControl.BottomBarClick
        Try
            If Me._settingsOrginal.SinglePixelSelection = True Then
                Me._currentPixelCurves.UpdateSingle(e.Pixel + 1, _autoScalePixelCheckBox.Checked)
            Else
                Me.detectorViewControl.SelectedPixel = -1
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' A cell click applies both the row rule and the pixel rule on their own, since row and pixel
    ''' selection modes are set separately.
    ''' </summary>
    Private Sub detectorViewControl_CellClick(ByVal sender As Object, ByVal e As DipCheck.BarClickEventArgs) Handles detectorViewControl.CellClick
        Try
            If Me._settingsOrginal.SingleRowSelection = True Then
                Me._currentRowCurves.UpdateSingle(e.Row + 1, Me._autoScaleRowCheckBox.Checked)
            Else
                Me.detectorViewControl.SelectedRow = -1
            End If
            If Me._settingsOrginal.SinglePixelSelection = True Then
                Me._currentPixelCurves.UpdateSingle(e.Pixel + 1, _autoScalePixelCheckBox.Checked)
            Else
                Me.detectorViewControl.SelectedPixel = -1
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region
#Region "HandlesToolBar/Buttons"


    ''' <summary>
    ''' Needs a connected spot-map link and finished initiating. The Exit Sub branches still run the
    ''' Finally that resets the cursor. After OK, the curves are rebuilt to match the selection
    ''' modes. Normalized format, or any mode other than all rows, turns service mode off, and
    ''' ServiceButtonChange resets amplification and binning.
    ''' </summary>
    Private Sub _settingsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _settingsButton.Click, _toolsDetectorRowsMenu.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If Me._settingsOrginal.SpotMapLink Is Nothing Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            If Me._settingsOrginal.SpotMapLink.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            If Me._settingsOrginal.FetchStateOnData <> FetchState.Finished Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "InitiatingNotFinished")
                Exit Sub
            End If
            Dim rowForm As ReadOptionsDialog
            Dim result As DialogResult
            rowForm = New ReadOptionsDialog(Me._settingsOrginal)
            result = rowForm.ShowDialog()
            rowForm.Dispose()
            If result = DialogResult.OK Then
                Me.detectorViewControl.RemoveGraphMarks()
                If Me._settingsOrginal.SinglePixelSelection Then
                    Me._currentPixelCurves.Clear()
                Else
                    Me._currentPixelCurves.UpdateMultiple(Me._settingsOrginal.PixelSelections, Me._autoScalePixelCheckBox.Checked)
                End If
                If Me._settingsOrginal.SingleRowSelection Then
                    Me._currentRowCurves.Clear()
                Else
                    Me._currentRowCurves.UpdateMultiple(Me._settingsOrginal.CurrentRowSelections, Me._autoScaleRowCheckBox.Checked)
                End If
                If (Me._settingsOrginal.ReadFormat = ReadFormat.Normalized) Or Me._settingsOrginal.ReadMode <> ReadMode.AllRows Then
                    'down-scale mode will be lost
                    Me._serviceCheckBox.Checked = False
                    Me.ServiceButtonChange()
                End If
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
            SetEnableStateOnGUI()
        End Try

    End Sub

    ''' <summary>
    ''' Needs a connected spot-map link before the light dialog is shown.
    ''' </summary>
    Private Sub _lightButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _lightButton.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If Me._settingsOrginal.SpotMapLink Is Nothing Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            If Me._settingsOrginal.SpotMapLink.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            ' One instance is created and kept. It is owned by this form, and later clicks show
            ' the same instance again until it is closed.
            If Me._lightForm Is Nothing OrElse Me._lightForm.IsDisposed Then
                ' A closed dialog has been disposed, so a new one is built with the current
                ' processing unit.
                Me._lightForm = New LightIntensityDialog(Me._settingsOrginal.ProcessingUnit)
                Me.AddOwnedForm(Me._lightForm)
                Me._lightForm.Show()
            Else
                Me._lightForm.Show()
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' The dialog's value is stored as TemporaryLedLastCurrent whatever button closed it;
    ''' ReadDetectorValues applies it on the next read unless it is -1.
    ''' </summary>
    Private Sub _ledLastCurrentButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ledLastCurrentButton.Click
        Try
            If Me._settingsOrginal.SpotMapLink Is Nothing Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            If Me._settingsOrginal.SpotMapLink.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            Dim ledLastCurrentForm As LedLastCurrentDialog
            ledLastCurrentForm = New LedLastCurrentDialog(Me._settingsOrginal.ProcessingUnit)
            ledLastCurrentForm.ShowDialog()
            Me._settingsOrginal.TemporaryLedLastCurrent = ledLastCurrentForm.GetLedLastCurrent()
            ledLastCurrentForm.Dispose()
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Shows the commands a read would send, one per line, without sending them; each is prefixed
    ''' with CRLF, so the text begins with an empty line.
    ''' </summary>
    Private Sub _testButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _testButton.Click
        Try
            If Me._settingsOrginal.SpotMapLink Is Nothing Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            If Me._settingsOrginal.SpotMapLink.ConnectionState <> AxBCOMLNKLib._DBComLnkEvents.connectionCONNECTED Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            Dim builder As StringBuilder = New StringBuilder
            Dim commandon As String
            For Each commandon In Me._settingsOrginal.GetCommando(True)
                builder.Append(vbCrLf & commandon)
            Next
            MessageBox.Show(builder.ToString)
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' If the read fails to start, repeat mode is cleared and the enable state re-derived so the
    ''' user can read again.
    ''' </summary>
    Private Sub _ReadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ReadButton.Click
        Try
            Me.ReadDetectorValues()
        Catch ex As Exception
            Me._repeatReadingCheckBox.Checked = False
            Me.SetEnableStateOnGUI()
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region
#Region "Other Handels"
    ''' <summary>
    ''' Checking the box while the links are idle starts a read through the Read button, and the
    ''' Exitcode handler then repeats it. If a read is already running, the box stays checked, so
    ''' that read's last Exitcode call starts the next cycle. Unchecking, including the programmatic
    ''' unchecks on errors, only stops the next cycle.
    ''' </summary>
    Private Sub _repeatReadingCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _repeatReadingCheckBox.CheckedChanged
        Try
            If Me._repeatReadingCheckBox.Checked Then
                If Me.DipLinkBusy() Then
                    Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "AlreadyReading")
                Else
                    Me.InvokeOnClick(Me._ReadButton, e)
                End If
            End If
            Me.SetEnableStateOnGUI()
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _optionsShowGridlinesMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _optionsShowGridlinesMenu.Click
        Try
            ' The menu item's check mark is toggled here and then applied to the grid.
            Me._optionsShowGridlinesMenu.Checked = Not Me._optionsShowGridlinesMenu.Checked
            Me.detectorViewControl.UseGridLines = Me._optionsShowGridlinesMenu.Checked
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _optionsShowtooltipsMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _optionsShowtooltipsMenu.Click
        Try
            Me._optionsShowtooltipsMenu.Checked = Not Me._optionsShowtooltipsMenu.Checked
            ' This sets the grid's own tooltip, while InitDetector uses the same check mark for
            ' the form's tooltip component.
            Me.detectorViewControl.ShowToolTip = Me._optionsShowtooltipsMenu.Checked
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub _aboutMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _aboutMenuItem.Click
        Try
            Dim aboutFrom As AboutForm
            aboutFrom = New AboutForm()
            aboutFrom.ShowDialog()
            aboutFrom.Dispose()
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _editCopyMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _editCopyMenu.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Copies the grid's bitmap image to the clipboard.
            System.Windows.Forms.Clipboard.SetDataObject(Me.detectorViewControl.Bitmap)
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same tab-separated text as ExportToFile, with pixel-number header and 1-based row
    ''' numbers, and copies it to the clipboard. The outer Finally resets the cursor even when the
    ''' inner Catch has shown an error.
    ''' </summary>
    Private Sub _editCopyAsTextMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _editCopyAsTextMenu.Click
        Try
            Dim builder As StringBuilder
            Try
                builder = New StringBuilder
                Me.Cursor = Cursors.WaitCursor
                'add header
                For i As Integer = 1 To Me.detectorViewControl.NumberOfPixels
                    builder.Append(ControlChars.Tab)
                    builder.Append(i.ToString)
                Next
                builder.Append(vbCrLf)

                Me.detectorViewControl.Separator = vbTab
                For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
                    builder.Append(i + 1 & vbTab & Me.detectorViewControl.GetRowData(CShort(i)) & vbCrLf)
                Next
                Me.detectorViewControl.Separator = ";"
                System.Windows.Forms.Clipboard.SetDataObject(builder.ToString)
            Catch ex As Exception
                Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub _fileExportMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _fileExportMenu.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.Filter = "Export file (*.txt)|*.txt|All files (*.*)|*.*"
            saveFileDialog1.FilterIndex = 1
            If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                Me.ExportToFile(saveFileDialog1.FileName)
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _fileOpenMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _fileOpenMenu.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Detector view files (*.det)|*.det|All files (*.*)|*.*"
            openFileDialog.FilterIndex = 1
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Me.OpenfromFile(openFileDialog.FileName)
                ' The title carries the opened file's name; ReadDetectorValues and the subtract
                ' command set it back.
                Me.Text = "Detector View - " & openFileDialog.FileName
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _fileSaveAsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _fileSaveAsMenu.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Using saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.Filter = "Detector view files (*.det)|*.det|All files (*.*)|*.*"
                saveFileDialog1.FilterIndex = 1
                If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                    Me.SaveToFile(saveFileDialog1.FileName)
                End If
            End Using
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub _toolsReadDetectorMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _toolsReadDetectorMenu.Click
        Try
            ' ReadDetectorValues sets the wait cursor; the Finally sets it back to the default
            ' once the commands have been queued.
            Me.ReadDetectorValues()

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Replaces slot 1 with a clone of the live settings and every grid row's text keyed by its
    ''' zero-based index. The separator is ";" at this point, so the stored text is
    ''' semicolon-joined.
    ''' </summary>
    Private Sub _toolsStoreSlot1Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _toolsStoreSlot1Menu.Click
        Try
            Me._slot1 = New Slot
            Me._slot1.DipSettings = CType(Me._settingsOrginal.Clone(), DipSettings)
            For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
                Me._slot1.RowdataTable.Add(i, Me.detectorViewControl.GetRowData(CShort(i)))
            Next
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _toolsStoreSlot2Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _toolsStoreSlot2Menu.Click
        Try
            ' Same snapshot as slot 1, stored in slot 2.
            Me._slot2 = New Slot
            Me._slot2.DipSettings = CType(Me._settingsOrginal.Clone(), DipSettings)
            For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
                Me._slot2.RowdataTable.Add(i, Me.detectorViewControl.GetRowData(CShort(i)))
            Next
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Needs both slots, with settings that EqualsTo reports equal. The grid is reset with slot 1's
    ''' settings. Each row is then replaced by [Global].CalculateAbsValueOnRow of the two stored row
    ''' texts, matched by index.
    ''' </summary>
    Private Sub _toolsSubtractSlotsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _toolsSubtractSlotsMenu.Click
        Try
            If (Me._slot1 Is Nothing Or Me._slot2 Is Nothing) Then
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoImageSlot")
            Else
                If Not Me._slot1.DipSettings.EqualsTo(Me._slot2.DipSettings) Then
                    Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "ImageSlotNotSameSettings")
                Else
                    Me.detectorViewControl.RemoveGraphMarks()
                    Me.detectorViewControl.Refresh()
                    Me.Text = "Detector View"
                    Me.InitDetector(Me._slot1.DipSettings)
                    For i As Integer = 0 To Me.detectorViewControl.NumberOfRows - 1
                        Me.detectorViewControl.SetRowData(CShort(i), _
                        [Global].CalculateAbsValueOnRow(CStr(Me._slot1.RowdataTable(i)), CStr(Me._slot2.RowdataTable(i))))
                    Next
                End If
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Arrow keys move the single selection only while Alt, Shift or Control is held, and only
    ''' within 0..N-1. With SelectedRow 0, Up leaves it at 0.
    ''' </summary>
    Private Sub DetectorViewForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            Me.Cursor = Cursors.WaitCursor
            If e.Alt Or e.Shift Or e.Control Then
                Select Case e.KeyCode
                    Case Keys.Down
                        If Me._settingsOrginal.SingleRowSelection Then
                            If Me.detectorViewControl.SelectedRow < Me.detectorViewControl.NumberOfRows - 1 Then
                                Me.detectorViewControl.SelectedRow = CShort(Me.detectorViewControl.SelectedRow + 1)
                            End If
                        End If
                    Case Keys.Up
                        If Me._settingsOrginal.SingleRowSelection Then
                            If Me.detectorViewControl.SelectedRow > 0 Then
                                Me.detectorViewControl.SelectedRow = CShort(Me.detectorViewControl.SelectedRow - 1)
                            End If
                        End If
                    Case Keys.Left
                        If Me._settingsOrginal.SinglePixelSelection Then
                            If Me.detectorViewControl.SelectedPixel > 0 Then
                                Me.detectorViewControl.SelectedPixel = CShort(Me.detectorViewControl.SelectedPixel - 1)
                            End If
                        End If
                    Case Keys.Right
                        If Me._settingsOrginal.SinglePixelSelection Then
                            If Me.detectorViewControl.SelectedPixel < Me.detectorViewControl.NumberOfPixels - 1 Then
                                Me.detectorViewControl.SelectedPixel = CShort(Me.detectorViewControl.SelectedPixel + 1)
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Checked fits the pixel chart's Y axis to its data; unchecked calls ResetYScale.
    ''' </summary>
    Private Sub _autoScalePixelCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _autoScalePixelCheckBox.CheckedChanged
        Try
            If Me._autoScalePixelCheckBox.Checked Then
                Me._currentPixelCurves.AdjustScale()
            Else
                Me._currentPixelCurves.ResetYScale()
            End If
        Catch ex As Exception
            Me._repeatReadingCheckBox.Checked = False
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.SetEnableStateOnGUI()
        End Try
    End Sub

    ''' <summary>
    ''' Same for the row chart.
    ''' </summary>
    Private Sub _autoScaleRowCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _autoScaleRowCheckBox.CheckedChanged
        Try
            If Me._autoScaleRowCheckBox.Checked Then
                Me._currentRowCurves.AdjustScale()
            Else
                Me._currentRowCurves.ResetYScale()
            End If
        Catch ex As Exception
            Me._repeatReadingCheckBox.Checked = False
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.SetEnableStateOnGUI()
        End Try
    End Sub
#End Region
#Region "Eventshandel detectorPanel and it's usercontrolers"

    ''' <summary>
    ''' The grid is refitted and centred each time the panel's size changes.
    ''' </summary>
    Private Sub detectorViewPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles detectorViewPanel.Resize
        Me.InitDetectorViewerGridControl()
    End Sub

    ''' <summary>
    ''' Bound to Click rather than CheckedChanged, so only a user click applies the service
    ''' settings; code that unchecks the box calls ServiceButtonChange itself.
    ''' </summary>
    Private Sub serviceCheckBoxClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles _serviceCheckBox.Click
        Me.ServiceButtonChange()
    End Sub
#End Region
#Region "DelegatOject"
    ''' <summary>
    ''' Matches StartInstrumentCommands, so the Exitcode handler can post the next cycle with
    ''' BeginInvoke.
    ''' </summary>
    Private Delegate Sub InvokeCommandsDelegate()
#End Region
End Class
