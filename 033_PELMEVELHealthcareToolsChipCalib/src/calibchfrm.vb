' Calibrates a chip insertion band by sending text commands to a device over several BComLnk links
' that all share one COM port. Step sizes, play correction, port and positions come from
' ChipCalibration.ini, and the band is then jogged near lDeliverPosition. It has two stages,
' switched by bSensorOffset through Next and Back: the dock position stage stores chipload_data
' and the sensor offset stage stores chipload_offset. Commands are queued and their replies arrive
' later as Stdout and Exitcode events, which are routed by Boolean flags set just before each
' command. The form is disabled while a reply is pending, and the handler that consumes that reply
' enables it again.
Imports AxBCOMLNKLib


Friend Class CalibChFrm
    Inherits System.Windows.Forms.Form

#Region "General Methods"

    ''' <summary>
    ''' Runs once from the Load handler, before any link is opened. Every INI read below gets a
    ''' fresh 1024-character buffer. A return of 0 means the key is absent or empty, because
    ''' sDefault is empty, and in that case the target variable keeps whatever value it already had.
    ''' </summary>
    Private Sub Initalize()

        ' Starts the dock routing flags at False, so the first DockBtn press sends the 0x0200
        ' command and the first Exitcode is not handled as a dock move.
        bPressedDockButton = False
        bOpticalUnit = False

        Call EnableUI(False)
        instructionsRchT.LoadFile(My.Application.Info.DirectoryPath & "\DockPositionCalibrationInstruction.rtf")

        'Get micro steps from file
        Const MAX_LENGTH As Integer = 1024
        Dim Outcome As Boolean = True

        Dim nSize As Integer
        Dim sApp As String
        Dim sFile As String
        Dim sKey As String
        Dim sDefault As String
        Dim sReturn As String
        Dim index As Integer


        sFile = My.Application.Info.DirectoryPath & "\ChipCalibration.ini"
        sApp = "MicroSteps"
        sKey = "Step"

        sDefault = ""

        ' Reads keys Step1, Step2 and so on in order, stopping at the first one that is missing.
        ' With Step1, Step2 and Step4 present, only two entries are added.
        index = 0
        Do While (Outcome)

            ' The buffer is refilled on each pass because RTrim shortened the previous one, and
            ' Len(sReturn) passes the buffer capacity to the API.
            sReturn = New String(CChar(" "), MAX_LENGTH)
            index = index + 1
            nSize = GetPrivateProfileString(sApp, sKey & CStr(index), sDefault, sReturn, Len(sReturn), sFile)
            If nSize = 0 Then ' if no reply then no more data -> finished
                Outcome = False
            Else
                sReturn = RTrim(sReturn)
                ' Each entry's text is later read with Val as the micro-step count for the In and
                ' Out jog buttons.
                microStepsCmb.Items.Add(sReturn)
            End If

        Loop

        ' The INI must hold at least Step1. With an empty list, setting index 0 raises an error.
        microStepsCmb.SelectedIndex = 0

        'Get playcorrection from file
        sApp = "PlayCorrection"
        sKey = "Correction"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            ' Unlike the reads below, this uses CInt on the raw text, so a non-numeric value
            ' raises an error. Val would return its leading number, or 0.
            lPlayCorrection = CInt(sReturn)
        End If

        'Get ComPort
        sApp = "ComPort"
        sKey = "Port"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            ' The port number is applied to all links later, in startTimerTmr_Tick.
            nComPort_gb = CShort(Val(sReturn))
        End If


        'Get interval
        sApp = "Positions"
        ' sApp stays "Positions" for the next three reads as well. lInterval is the half-width of
        ' the window around lDeliverPosition inside which jogging, display and saving are allowed.
        sKey = "Interval"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            lInterval = CInt(Val(sReturn))
        End If

        'Get maxposition
        sKey = "MaxPosition"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            lMaxPosition = CInt(Val(sReturn))
        End If

        'Get minposition
        sKey = "MinPosition"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            lMinPosition = CInt(Val(sReturn))
        End If

        'Get deliverposition
        sKey = "DeliverPosition"
        sReturn = New String(CChar(" "), MAX_LENGTH)
        nSize = GetPrivateProfileString(sApp, sKey, sDefault, sReturn, Len(sReturn), sFile)
        If nSize = 0 Then ' if no reply then no more data -> finished
        Else
            sReturn = RTrim(sReturn)
            ' lDeliverPosition is the reference that every displayed and saved offset is measured
            ' from.
            lDeliverPosition = CInt(Val(sReturn))
        End If
    End Sub

    ''' <summary>
    ''' Uses the separate chipSensorComLnk, so its reply goes to chipSensorComLnk_Stdout rather than
    ''' through the flag routing in BComLnk1_Stdout. Nothing is queued unless that link is
    ''' connected.
    ''' </summary>
    Private Sub GetChipSensorStatus()
        Call Check4Error("CalibChFrm.GetChipSensorStatus(in)")

        ' From here on, errors in this method are not raised. The closing Check4Error reports any
        ' error left in Err.
        On Error Resume Next

        If chipSensorComLnk.ConnectionState = lnkConnection.lnkOn Then
            chipSensorStatusLbl.Text = "Reading..."
            Text4.Text = "Reading..."
            chipSensorComLnk.QueueSpawn = "devstate y"
        End If

        Call Check4Error("CalibChFrm.GetChipSensorStatus(out)")
    End Sub

    ''' <summary>
    ''' Applies the layout for the stage chosen by bSensorOffset. It asks configComLnk for that
    ''' stage's stored value, which configComLnk_Stdout shows in Text1, then disables the jog
    ''' controls. Finally it starts an optical unit check, whose dU; or dD; reply enables the dock
    ''' and test buttons again.
    ''' </summary>
    Private Sub UpdateGUI()

        Call Check4Error("CalibChFrm.UpdateGUI(in)")

        On Error Resume Next


        If bSensorOffset Then

            'Rearrange buttons and set text
            opticalUnitControlFrame.Visible = False
            casetteSensorFrame.Visible = False
            chipSensorFrame.Visible = False
            chipSensorStatusLbl.Visible = True
            chipSensorLbl.Visible = True


            controlFrame.Text = "Sensor Offset"
            positionLbl.Text = "Offset:"
            bioconfValueLbl.Text = "Chipload_offset:"
            ' Only the caption changes between stages. In both stages OutBtn runs a cassette check
            ' followed by RunBandToDeliverPos.
            OutBtn.Text = "< Dock Po&s"
            nextBtn.Enabled = False
            backBtn.Enabled = True


            ExitBtn.Enabled = True
            If configComLnk.ConnectionState = lnkConnection.lnkOn Then
                configComLnk.QueueSpawn = "config chipload_offset"
            End If
            Call GetChipSensorStatus()

            instructionsRchT.LoadFile(My.Application.Info.DirectoryPath & "\ChipSensorCalibrationInstruction.rtf")
            Call EnableUI(False)
            ' OpticalUnitCheck sets bOpticalUnitCheck, so the next BComLnk1 Stdout line is read as
            ' the dock state.
            Call OpticalUnitCheck()


        Else

            'Change buttons and text back
            opticalUnitControlFrame.Visible = True
            chipPortControlFrame.Visible = True
            casetteSensorFrame.Visible = True
            chipSensorFrame.Visible = False
            chipSensorStatusLbl.Visible = False
            chipSensorLbl.Visible = False


            controlFrame.Text = "Band Control"
            positionLbl.Text = "Position:"
            bioconfValueLbl.Text = "Chipload_data:"
            OutBtn.Text = "< &Start Pos"
            nextBtn.Enabled = True
            backBtn.Enabled = False

            ExitBtn.Enabled = True

            If configComLnk.ConnectionState = lnkConnection.lnkOn Then
                configComLnk.QueueSpawn = "config chipload_data"
            End If


            instructionsRchT.LoadFile(My.Application.Info.DirectoryPath & "\DockPositionCalibrationInstruction.rtf")
            Call EnableUI(False)
            Call OpticalUnitCheck()
        End If

        Call Check4Error("CalibChFrm.UpdateGUI(out)")

    End Sub

    ''' <summary>
    ''' Called whenever Err is set after a QueueSpawn, and by connCheckTmr when the link has
    ''' dropped. It gives up the connection and closes the form.
    ''' </summary>
    Public Sub QueueSpawnErrorHandler()
        '10906  '
        '10907   Remarks:  All error checking in this procedure will be ignored. Errors
        '10908   '  are most likely associated with a Quit error, and the state of
        '10909   '  StdOut is inconsequential because the program terminated without exit
        '10910   '  information. In some cases, clearing the error object increases C++
        '10911   '  application performance because the exception will not retain return
        '10912   '  codes. For example, when a C++ program quits without exit or return
        '10913   '  status, an exception is thrown in Visual Basic). Clearing the error
        '10914   '  object prevents this exception from interrupting processes and
        '10915   '  increasing the number of control-to-control boundary crossings.
        '10916   '
        On Error Resume Next
        ' Setting ComPort to 0 is the same step timeOutTmr_Tick and the Connection handler use to
        ' release the link.
        BComLnk1.ComPort = 0

        bConnection_gb = False
        StatusBar1.Items(0).Image = ImageList1.Images(1)
        StatusBar1.Items(0).Text = "Not Connected"
        MsgBox("Connection lost!" & vbNewLine & "Closing down application.", MsgBoxStyle.Exclamation + _
               MsgBoxStyle.OkOnly, "Chip Insertion Band Calibration ")

        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' Err is cleared first so the following Check4Error does not show a second message for the
        ' error already reported.
        Err.Clear()
        Call Check4Error("chQueueSpawnErrorHandler(out)")

        Me.Close()

    End Sub

    ''' <summary>
    ''' If Err.Number treats any non-zero value as True. Because the error is cleared after
    ''' reporting, calling this at both entry and exit of a method attributes each error to the
    ''' nearest check. An "(in)" tag means the error was left over from code that ran before that
    ''' method.
    ''' </summary>
    Public Sub Check4Error(ByVal szFunc As String)
        '10768  ' For debug use only. Put this at the end of functions involving QueueSpawn
        '10769  ' also traps the error thrown by the QueueSpawnErrorHandler
        '10770  '
        If Err.Number Then
            MsgBox("Unexpected error in, " & szFunc & " : " & Err.Number & "  " & Err.Description, _
              MsgBoxStyle.Critical, "Chip Calibration")
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Shows the band position relative to the deliver position. In the sensor offset stage it also
    ''' subtracts the stored chipload_data value. Example: current 5100, deliver 5000, stored field
    ''' "30": the offset stage shows 70 and the dock stage shows 100.
    ''' </summary>
    Public Sub chShowText()

        Dim lActualPosition As Integer

        If bSensorOffset Then
            ' szVerifyPositionCalib(1) is the second comma-separated field of the chipload_data
            ' reply, so "0,120" gives 120. A config reply must have filled the array before this
            ' runs in the offset stage.
            lActualPosition = CInt(lCurrentPosition - lDeliverPosition - Val(szVerifyPositionCalib(1)))
        Else
            lActualPosition = CInt(lCurrentPosition - lDeliverPosition)
        End If

        ' The window is inclusive at both ends. With lInterval 50, offsets from -50 to 50 are
        ' shown and can be saved with updateBtn.
        If lActualPosition <= lInterval And lActualPosition >= -lInterval Then
            Text2.Text = CStr(lActualPosition)
            updateBtn.Enabled = True
        Else
            ' Outside the window the text reads HOME only when the tracked position equals
            ' lHOME_POSITION. In every out-of-window case updateBtn stays disabled.
            If lCurrentPosition = lHOME_POSITION Then
                Text2.Text = "HOME"
                updateBtn.Enabled = False
            Else
                Text2.Text = ""
                updateBtn.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The False branch disables updateBtn but the True branch does not enable it. Only chShowText
    ''' enables updateBtn, and only inside the window.
    ''' </summary>
    Public Sub EnableUI(ByVal UIenable As Boolean)
        Call Check4Error("EnableUI(in)")

        On Error Resume Next

        If UIenable = True Then

            InPosBtn.Enabled = True
            OutBtn.Enabled = True
            OutPosBtn.Enabled = True
            homeBtn.Enabled = True
            OpenBtn.Enabled = True
            DockBtn.Enabled = True
            testBtn.Enabled = True
            chipSensorBtn.Enabled = True
            VerifyBtn.Enabled = True

        ElseIf UIenable = False Then

            InPosBtn.Enabled = False
            OutBtn.Enabled = False
            OutPosBtn.Enabled = False
            updateBtn.Enabled = False
            homeBtn.Enabled = False
            OpenBtn.Enabled = False
            DockBtn.Enabled = False
            VerifyBtn.Enabled = False
            testBtn.Enabled = False
            chipSensorBtn.Enabled = False
            VerifyBtn.Enabled = False

        End If

        Call Check4Error("EnableUI(out)")

    End Sub

    ''' <summary>
    ''' Queues the cassette query. The lC; or lO; reply is routed in BComLnk1_Stdout by
    ''' bPressedTestBtn or bcassetteCheck, which the caller sets.
    ''' </summary>
    Public Sub CassetteCheck()
        BComLnk1.QueueSpawn = "devstate l"
        If Err.Number Then

            QueueSpawnErrorHandler()

        End If
    End Sub

    ''' <summary>
    ''' Only when BComLnk1 is connected. Text5 is cleared until the reply arrives, and
    ''' bOpticalUnitCheck is set only when the queue call left no error.
    ''' </summary>
    Public Sub OpticalUnitCheck()
        If BComLnk1.ConnectionState = lnkConnection.lnkOn Then
            Text5.Text = ""
            BComLnk1.QueueSpawn = "devstate d"
            If Err.Number Then
                QueueSpawnErrorHandler()
            Else
                bOpticalUnitCheck = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Queues the chip sensor query on BComLnk1 rather than on chipSensorComLnk, and sets no
    ''' routing flag.
    ''' </summary>
    Public Sub ChipSensorCheck()
        BComLnk1.QueueSpawn = "devstate y"
        If Err.Number Then
            QueueSpawnErrorHandler()
        End If
    End Sub

    ''' <summary>
    ''' Str puts a leading space before a non-negative number. For a value of 500, "0" &amp;
    ''' Str(500) gives "0 500". lCurrentPosition is set to home as soon as the command is queued,
    ''' not when the move completes.
    ''' </summary>
    Public Sub RunBandToHome()
        BComLnk1.QueueSpawn = "wr chipa 0x0002 0" & Str(lHOME_POSITION) & " 65000"
        lCurrentPosition = lHOME_POSITION
        If Err.Number Then

            QueueSpawnErrorHandler()
        Else
            ' BComLnk1_Stdout cleared bPressedHomeButton just before calling here. Setting it
            ' again lets BComLnk1_Exitcode enable the controls when the move ends.
            bPressedHomeButton = True
        End If

    End Sub

    ''' <summary>
    ''' Computes a move relative to lCurrentPosition toward the deliver position plus the stored
    ''' chipload_data field, 400 steps short in the dock stage. Example: deliver 5000, current 0,
    ''' field "120": the offset stage gives 5120 steps and the dock stage gives 4720.
    ''' </summary>
    Public Sub RunBandToDeliverPos()
        Dim lSteps As Integer

        If bSensorOffset Then
            lSteps = CInt(lDeliverPosition - lCurrentPosition + Val(szVerifyPositionCalib(1)))
        Else
            lSteps = CInt(lDeliverPosition - lCurrentPosition + Val(szVerifyPositionCalib(1)) - 400)
        End If
        'Check that we are not going beyond the deliverpos
        If lCurrentPosition <= lDeliverPosition Then
            'Disable buttons until configFlag is finished
            call EnableUI(false)
            ' "1 " & Trim(Str(4620)) becomes "1 4620", and a negative count keeps its separating space.
            BComLnk1.QueueSpawn = "wr chipa  0x0003 1 " & Trim(Str(lSteps)) & " 65000"
            'Calibrate
            lCurrentPosition = lSteps + lCurrentPosition
            ' lCurrentPosition now equals the target, so chShowText in the Exitcode handler shows
            ' the offset from the deliver position.
            Text2.Text = ""
        Else
            ' The tracked position is already beyond the deliver position, so no command is queued
            ' and lCurrentPosition is unchanged.
            Beep()
        End If

        If Err.Number Then
            QueueSpawnErrorHandler()
        Else
            ' bPressedOutBtn was cleared by BComLnk1_Stdout before this call. Setting it again
            ' makes BComLnk1_Exitcode enable the jog controls after the move.
            bPressedOutBtn = True
        End If

    End Sub

    ''' <summary>
    ''' The hatch commands are queued only when the tracked position is home; otherwise it only
    ''' beeps. Both commands are queued in this order. It also runs from BComLnk1_Stdout whenever a
    ''' cassette reply reads lO;.
    ''' </summary>
    Public Sub OpenHatch()
        If lCurrentPosition = lHOME_POSITION Then
            BComLnk1.QueueSpawn = "wr chipa 0x0008"
            BComLnk1.QueueSpawn = "wr chipa 0x0009"
            If Err.Number Then
                QueueSpawnErrorHandler()
            Else
                bPressedOpenBtn = True
            End If
        Else
            Beep()
        End If
    End Sub

#End Region

    Private Sub CalibChFrm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Chip Insertion Band Calibration 1.1.1"
        ' Initalize must run first: it fills the micro-step list and the port that
        ' startTimerTmr_Tick applies when it opens the links.
        Call Initalize()

        ' Puts backBtn directly to the left of nextBtn. UpdateGUI enables only one of them at a
        ' time.
        backBtn.Left = nextBtn.Left - backBtn.Width

        ' The form starts in the dock position stage.
        bSensorOffset = False
        Call UpdateGUI()
    End Sub


    ''' <summary>
    ''' yI; maps to LOADED and yO; to NOT LOADED. Any other line leaves the Reading... text in
    ''' place. The form is enabled on every line, which ends the wait started by
    ''' chipSensorBtn_Click.
    ''' </summary>
    Private Sub chipSensorComLnk_Stdout(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles chipSensorComLnk.Stdout

        Call Check4Error("CalibChFrm.chipSensorComLnk_Stdout(in)")

        On Error Resume Next

        If eventArgs.szLine = "yI;" Then
            chipSensorStatusLbl.Text = "LOADED"
            Text4.Text = "LOADED"

        ElseIf eventArgs.szLine = "yO;" Then
            chipSensorStatusLbl.Text = "NOT LOADED"
            Text4.Text = "NOT LOADED"
        End If
        Me.Enabled = True
        Call Check4Error("CalibChFrm.chipSensorComLnk_Stdout(out)")

    End Sub

    ''' <summary>
    ''' Replies have the form name=value. For "chipload_data=0,120", Text1 shows "0,120" and
    ''' szVerifyPositionCalib becomes {"0","120"}. The offset value is kept as one string. Lines
    ''' containing "End of parameter" are ignored, and any other line shows Not Found.
    ''' </summary>
    Private Sub configComLnk_Stdout(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles configComLnk.Stdout

        Call Check4Error("CalibChFrm.configComLnk_Stdout(in)")

        On Error Resume Next

        ' Check if this is a status report. If so put it in the textbox
        Dim szResultArray() As String

        Select Case True
            Case eventArgs.szLine Like "*chipload_data*"
                szResultArray = Split(eventArgs.szLine, "=")
                szVerifyPositionCalib = Split(szResultArray(1), ",")
                Text1.Text = szResultArray(1)
            Case eventArgs.szLine Like "*chipload_offset*"
                szResultArray = Split(eventArgs.szLine, "=")
                szVerifyPositionOffset = szResultArray(1)
                Text1.Text = szResultArray(1)


            Case eventArgs.szLine Like "*End of parameter*"
            Case Else
                Text1.Text = "Not Found"
        End Select

        Call Check4Error("CalibChFrm.configComLnk_Stdout(out)")

    End Sub

    ''' <summary>
    ''' Switches to the sensor offset stage. Back returns to the dock stage, and UpdateGUI reloads
    ''' the matching config value.
    ''' </summary>
    Private Sub nextBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nextBtn.Click

        Call Check4Error("CalibChFrm.nextBtn(in)")

        On Error Resume Next
        bSensorOffset = True
        Call UpdateGUI()

        Call Check4Error("CalibChFrm.nextBtn(out)")

    End Sub

    Private Sub backBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles backBtn.Click

        Call Check4Error("CalibChFrm.backBtn(in)")

        On Error Resume Next
        bSensorOffset = False
        Call UpdateGUI()

        Call Check4Error("CalibChFrm.backBtn(out)")

    End Sub

    ''' <summary>
    ''' Enabled when startTimerTmr_Tick starts connecting, and disabled by Connection states 2 and
    ''' 3. If it fires first, the attempt is abandoned and the form closes.
    ''' </summary>
    Private Sub timeOutTmr_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles timeOutTmr.Tick

        Call Check4Error("Me.timeOutTmr_Timer(in)")

        On Error Resume Next
        BComLnk1.ComPort = 0
        MsgBox("Could not connect!" & vbNewLine & "Closing down application.", MsgBoxStyle.Critical, "Chip Insertion Band Calibration ")
        timeOutTmr.Enabled = False
        StatusBar1.Items(0).Image = ImageList1.Images(0)
        StatusBar1.Items(0).Text = "Not Connected"

        Call Check4Error("Me.timeOutTmr_Timer(out)")

        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs after Connection state 3 enables it, and watches bConnection_gb, which states 0 and 1
    ''' clear. It disables itself before calling the handler so it acts only once.
    ''' </summary>
    Private Sub connCheckTmr_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles connCheckTmr.Tick

        Call Check4Error("Me.connCheckTmr_Timer(in)")

        On Error Resume Next

        If bConnection_gb = False Then
            connCheckTmr.Enabled = False
            QueueSpawnErrorHandler()
        End If
        Call Check4Error("Me.connCheckTmr_Timer(out)")

    End Sub


    ''' <summary>
    ''' A one-shot timer that disables itself, then puts every link on the INI port from
    ''' nComPort_gb. Connection progress for BComLnk1 arrives in BComLnk1_Connection, while
    ''' timeOutTmr bounds the wait.
    ''' </summary>
    Private Sub startTimerTmr_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles startTimerTmr.Tick

        startTimerTmr.Enabled = False
        StatusBar1.Items(0).Image = ImageList1.Images(1)
        StatusBar1.Items(0).Text = "Not Connected"
        BComLnk1.AppRootDir = My.Application.Info.DirectoryPath
        BComLnk1.ComPort = nComPort_gb
        BComLnk1.ComPort = nComPort_gb
        AbortHLnk.ComPort = nComPort_gb
        ResetLnk.ComPort = nComPort_gb
        chipSensorComLnk.ComPort = nComPort_gb
        configComLnk.ComPort = nComPort_gb
        timeOutTmr.Enabled = True
        StatusBar1.Items(0).Image = ImageList1.Images(0)
        StatusBar1.Items(0).Text = "Connecting..."

    End Sub

    ''' <summary>
    ''' Alternates between the two dock commands, with bOpticalUnit recording which one was sent
    ''' last. The form stays disabled until BComLnk1_Exitcode sees bPressedDockButton and runs
    ''' OpticalUnitCheck, whose dU; or dD; reply enables it again.
    ''' </summary>
    Private Sub DockBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DockBtn.Click

        Me.Enabled = False

        If bOpticalUnit = False Then
            BComLnk1.QueueSpawn = "wr dock 0x0010 0x0200"
            bOpticalUnit = True
        ElseIf bOpticalUnit = True Then
            BComLnk1.QueueSpawn = "wr dock 0x0010 0x0100"
            bOpticalUnit = False
        End If

        If Err.Number Then
            QueueSpawnErrorHandler()
        Else
            bPressedDockButton = True
        End If

    End Sub

    Private Sub ExitBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitBtn.Click
        Me.Close()
    End Sub

    Private Sub helpBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpBtn.Click
        ' Uses the default instance of helpFrm and shows it modally over this form.
        helpFrm.helpRch.LoadFile(My.Application.Info.DirectoryPath & "\ChipCalibrationHelp.rtf")
        helpFrm.ShowDialog(Me)
    End Sub

    Private Sub chipSensorBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chipSensorBtn.Click
        ' The form stays disabled until chipSensorComLnk_Stdout receives a reply line.
        Me.Enabled = False
        Call GetChipSensorStatus()

    End Sub

    Private Sub testBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles testBtn.Click
        Me.Enabled = False

        Call CassetteCheck()
        ' This flag makes BComLnk1_Stdout show the cassette reply in Text3 without moving the
        ' band, and sets bStatusCheck so Exitcode keeps the text.
        bPressedTestBtn = True

    End Sub


    ''' <summary>
    ''' Moving home is deferred: the band is sent home only if the cassette reply is lC;. A reply of
    ''' lO; runs OpenHatch instead.
    ''' </summary>
    Private Sub homeBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles homeBtn.Click
        Text2.Text = ""
        bPressedHomeButton = True
        bcassetteCheck = True
        CassetteCheck()
        Call EnableUI(False)
    End Sub

    ''' <summary>
    ''' Sends the band home, then moves it to the deliver position plus the stored chipload_data
    ''' field, plus the stored offset in the offset stage. Example: deliver 5000, field "120",
    ''' offset "-15": the target is 5105 in the offset stage and 5120 in the dock stage.
    ''' </summary>
    Private Sub VerifyBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VerifyBtn.Click
        Dim lSteps As Integer


        Call EnableUI(False)
        Text2.Text = ""
        If bSensorOffset Then
            lSteps = CInt(Val(szVerifyPositionCalib(1)) + Val(szVerifyPositionOffset))
            BComLnk1.QueueSpawn = "wr chipa 0x0002 0" & Str(lHOME_POSITION) & " 65000"
            BComLnk1.QueueSpawn = "wr chipa  0x0003 1" & Str(lDeliverPosition + lSteps) & " 65000"
        Else
            lSteps = CInt(Val(szVerifyPositionCalib(1)))
            BComLnk1.QueueSpawn = "wr chipa 0x0002 0" & Str(lHOME_POSITION) & " 65000"
            BComLnk1.QueueSpawn = "wr chipa  0x0003 1" & Str(lDeliverPosition + lSteps) & " 65000"
        End If
        If Err.Number Then
            QueueSpawnErrorHandler()
        Else
            ' The tracked position is updated only when queuing raised no error, and it is set to
            ' the commanded absolute target.
            lCurrentPosition = lDeliverPosition + lSteps
            bPressedVerifyBtn = True

        End If

    End Sub

    ''' <summary>
    ''' Moves back by the selected micro-step count, but only if the new position stays within
    ''' lInterval of the deliver position. Example: current 5050, step "10", deliver 5000, interval
    ''' 50 gives 5040, which is allowed. The same step from 4955 would give 4945 and only beep.
    ''' </summary>
    Private Sub InPosBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InPosBtn.Click
        Dim lNewPosition As Integer = CInt(lCurrentPosition - Val(microStepsCmb.Text))
        If Math.Abs(lNewPosition - lDeliverPosition) <= lInterval Then
            ' Open and Dock stay disabled while the band is away from home. OpenHatch would refuse
            ' anyway, since it requires the home position.
            OpenBtn.Enabled = False
            DockBtn.Enabled = False


            BComLnk1.QueueSpawn = "wr chipa 0x0003 0 " & Str(lPlayCorrection) & " 65000"
            ' Both commands include lPlayCorrection from the INI. With a correction of 40 and a
            ' step of "10", the second command carries 30.
            BComLnk1.QueueSpawn = "wr chipa  0x0003 1 " & Str(lPlayCorrection - Val(microStepsCmb.Text)) & " 65000"
            lCurrentPosition = lNewPosition
            Call chShowText()


        Else
            Beep()
        End If

        If Err.Number Then
            QueueSpawnErrorHandler()
        End If
    End Sub


    Private Sub OpenBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OpenBtn.Click
        OpenHatch()

    End Sub

    Private Sub OutBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OutBtn.Click

        bPressedOutBtn = True
        bcassetteCheck = True
        CassetteCheck()

    End Sub

    ''' <summary>
    ''' For integers, "&lt; lInterval + 1" is the same as "&lt;= lInterval", so this window matches
    ''' the one in InPosBtn_Click.
    ''' </summary>
    Private Sub OutPosBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OutPosBtn.Click

        Dim lNewPosition As Integer = CInt(lCurrentPosition + Val(microStepsCmb.Text))

        If Math.Abs(lNewPosition - lDeliverPosition) < lInterval + 1 Then
            OpenBtn.Enabled = False
            DockBtn.Enabled = False

            BComLnk1.QueueSpawn = "wr chipa 0x0003 0 " & Str(lPlayCorrection) & " 65000"
            ' Adding a String to a Double converts the text to a number, so a correction of 40
            ' plus "10" gives 50, not "4010".
            BComLnk1.QueueSpawn = "wr chipa  0x0003 1 " & Str(CDbl(lPlayCorrection) + microStepsCmb.Text) & " 65000"
            lCurrentPosition = lNewPosition
            Call chShowText()
        Else
            Beep()
        End If

        If Err.Number Then
            QueueSpawnErrorHandler()
        End If
    End Sub

    ''' <summary>
    ''' States 0 and 1 clear bConnection_gb, and state 1 also releases the port if it was connected.
    ''' State 2 only stops the timeout. State 3 marks the form connected, starts connCheckTmr, then
    ''' queues the chipload_data read and an optical check.
    ''' </summary>
    Private Sub BComLnk1_Connection(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_ConnectionEvent) Handles BComLnk1.Connection

        Call Check4Error("Me.BComLnk1_Connection(in)")

        On Error Resume Next

        Select Case eventArgs.connection
            Case 0
                bConnection_gb = False
            Case 1
                If bConnection_gb = True Then
                    BComLnk1.ComPort = 0
                    bConnection_gb = False
                End If
            Case 2
                timeOutTmr.Enabled = False
                'just wait
            Case 3
                bConnection_gb = True
                StatusBar1.Items(0).Image = ImageList1.Images(2)
                StatusBar1.Items(0).Text = "Connected"
                DockBtn.Enabled = True
                timeOutTmr.Enabled = False

                connCheckTmr.Enabled = True

                Me.Cursor = System.Windows.Forms.Cursors.Default


                BComLnk1.QueueSpawn = "config chipload_data"
                Call OpticalUnitCheck()
                ' bConfigFlag makes the first reply line go to the config branches of
                ' BComLnk1_Stdout. That line also clears the flag, so the optical check reply that
                ' follows goes to its own branch.
                bConfigFlag = True
                If Err.Number Then

                    QueueSpawnErrorHandler()
                    ' QueueSpawnErrorHandler has already cleared Err and closed the form, so the
                    ' closing check is skipped.
                    Exit Sub
                End If
            Case 4

        End Select
        Call Check4Error("Me.BComLnk1_Connection(out)")
    End Sub

    '
    ' Activates when there is data on stdout
    '
    Private Sub BComLnk1_Stdout(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles BComLnk1.Stdout

        ' Handles every reply line from BComLnk1, sending each to one branch by the flags set
        ' before the matching command.
        Call Check4Error("Me.BComLnk1_Stdout(in)")

        On Error Resume Next

        ' An empty line is still shown in a message box, and the form is enabled again.
        If Len(eventArgs.szLine) Then
            ' Check if this is a status report. If so put it in the textbox
            Dim szResultArray() As String
            ' Select Case True takes the first true branch, so the order matters. While
            ' bConfigFlag is set, lines go to the config branches; the config reply clears the flag,
            ' and so does a first line that matches neither, which is then not shown.
            Select Case True
                Case (eventArgs.szLine Like "*chipload_data*") And bConfigFlag
                    szResultArray = Split(eventArgs.szLine, "=")
                    szVerifyPositionCalib = Split(szResultArray(1), ",")
                    Text1.Text = szResultArray(1)
                    Me.Enabled = True
                    bConfigFlag = False
                Case (eventArgs.szLine Like "*chipload_offset*") And bConfigFlag
                    szResultArray = Split(eventArgs.szLine, "=")
                    szVerifyPositionOffset = szResultArray(1)
                    Text1.Text = szResultArray(1)
                    Me.Enabled = True
                    bConfigFlag = False
                Case bConfigFlag

                    bConfigFlag = False
                Case bOpticalUnitCheck
                    ' Only dU; enables homeBtn, so this reply path allows sending the band home
                    ' only while the dock reads RAISED. Any other line leaves the buttons as they
                    ' are.
                    If eventArgs.szLine = "dU;" Then
                        Text5.Text = "RAISED"

                        DockBtn.Text = "&Down"
                        homeBtn.Enabled = True

                        DockBtn.Enabled = True
                        testBtn.Enabled = True
                        chipSensorBtn.Enabled = True
                        bPressedDockButton = False
                        Me.Enabled = True

                    ElseIf eventArgs.szLine = "dD;" Then
                        Text5.Text = "LOWERED"

                        DockBtn.Text = "&Up"
                        DockBtn.Enabled = True

                        testBtn.Enabled = True
                        chipSensorBtn.Enabled = True

                        bPressedDockButton = False
                        Me.Enabled = True

                    End If
                    ' Cleared for any line, so only the first line after the check is read as the
                    ' dock state.
                    bOpticalUnitCheck = False

                Case bPressedChipSensorBtn
                    ' bStatusCheck tells the next Exitcode to keep Text3 and Text4 instead of
                    ' blanking them.
                    bStatusCheck = True
                    If eventArgs.szLine = "yI;" Then
                        Text4.Text = "LOADED"

                    ElseIf eventArgs.szLine = "yO;" Then
                        Text4.Text = "NOT LOADED"

                    End If
                    Me.Enabled = True
                    bPressedChipSensorBtn = False

                Case bPressedTestBtn
                    bStatusCheck = True
                    If eventArgs.szLine = "lC;" Then
                        Text3.Text = "LOADED"

                    ElseIf eventArgs.szLine = "lO;" Then
                        Text3.Text = "NOT LOADED"

                    End If
                    Me.Enabled = True
                    bPressedTestBtn = False

                ' Runs only for the reply that follows a home or out request. A home request takes
                ' priority over an out request when both flags are set.
                Case (eventArgs.szLine = "lC;" And bcassetteCheck)
                    If bPressedHomeButton Then
                        bPressedHomeButton = False
                        Text3.Text = "LOADED"

                        Call RunBandToHome()
                    Else
                        If bPressedOutBtn Then
                            bPressedOutBtn = False
                            Text3.Text = "LOADED"

                            Call RunBandToDeliverPos()
                        End If
                    End If
                ' Not gated by any flag: an lO; reply that no branch above claims runs OpenHatch,
                ' which opens only at the home position and beeps elsewhere.
                Case eventArgs.szLine = "lO;"
                    OpenHatch()
                    Text3.Text = "NOT LOADED"

            End Select
            ' Cleared after every non-empty line, so only the first line after a home or out
            ' cassette check can start a move.
            bcassetteCheck = False
        Else
            Call MsgBox(eventArgs.szLine, MsgBoxStyle.OkOnly, "From BlueBox stdout")
            Me.Enabled = True

        End If
        Call Check4Error("Me.BComLnk1_Stdout(out)")
    End Sub

    '
    '
    Private Sub BComLnk1_Exitcode(ByVal eventSender As System.Object, ByVal eventArgs As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles BComLnk1.Exitcode

        ' Runs when a queued command exits. The pressed flags are tested in order (dock, home,
        ' out, verify) and the first one set decides which controls come back. Every exit then
        ' triggers a fresh chip sensor query on chipSensorComLnk, and a non-zero exit code is
        ' shown.
        Call Check4Error("Me.BComLnk1_Exitcode(in)")

        On Error Resume Next
        If bPressedDockButton And bOpticalUnit Then
            ' Dock moves keep the controls disabled. bPressedDockButton is cleared later by the
            ' dU; or dD; reply, not here.
            Call EnableUI(False)
            'OpticalunitCheck
            Call OpticalUnitCheck()
        ElseIf bPressedDockButton And Not bOpticalUnit Then
            Call EnableUI(False)
            'OpticalunitCheck
            Call OpticalUnitCheck()
        ElseIf bPressedHomeButton Then
            DockBtn.Enabled = True
            OpenBtn.Enabled = True
            OutBtn.Enabled = True
            testBtn.Enabled = True
            chipSensorBtn.Enabled = True
            VerifyBtn.Enabled = True
            homeBtn.Enabled = True
            ' chShowText decides whether updateBtn is enabled, from the tracked position.
            Call chShowText()
            bPressedHomeButton = False
        ElseIf bPressedOutBtn Then

            'Enable UI
            Call EnableUI(True)
            OpenBtn.Enabled = False
            DockBtn.Enabled = False
            Call chShowText()
            bPressedOutBtn = False

        ElseIf bPressedVerifyBtn Then
            Call EnableUI(True)
            OpenBtn.Enabled = False
            DockBtn.Enabled = False
            Call chShowText()
            bPressedVerifyBtn = False

        End If

        ' Text3 and Text4 are blanked unless this command was a cassette or sensor status query.
        If Not bStatusCheck Then
            Text3.Text = ""
            Text4.Text = ""
        End If
        bStatusCheck = False

        Call GetChipSensorStatus()
        '
        '
        If eventArgs.exitcode Then

            Call MsgBox(eventArgs.exitcode, MsgBoxStyle.OkOnly, "From BlueBox exitcode")
            Me.Enabled = True
        End If
        Call Check4Error("Me.BComLnk1_Exitcode(out)")

    End Sub


    ''' <summary>
    ''' Stores the current offset from the deliver position and then reads it back. bConfigFlag
    ''' sends the read reply to the config branches of BComLnk1_Stdout, which refresh Text1 and the
    ''' stored value and enable the form.
    ''' </summary>
    Private Sub updateBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles updateBtn.Click

        'Save Current position as deliver position.

        Me.Enabled = False
        If bSensorOffset Then

            ' The offset stage stores the offset minus the stored chipload_data field. Example:
            ' current 5105, deliver 5000, field "120" gives "chipload_offset=-15". Trim removes
            ' the leading space Str adds.
            BComLnk1.QueueSpawn = "config chipload_offset=" & Trim(Str(CDbl(lCurrentPosition - lDeliverPosition) - Val(szVerifyPositionCalib(1)))) & " -i"
            BComLnk1.QueueSpawn = "config chipload_offset"
            bConfigFlag = True
        Else
            ' The dock stage stores "0," followed by the offset. Current 5120 with deliver 5000
            ' gives "chipload_data=0,120", whose second field RunBandToDeliverPos and VerifyBtn
            ' use afterwards.
            BComLnk1.QueueSpawn = "config chipload_data=0," & Trim(Str(CDbl(lCurrentPosition - lDeliverPosition))) & " -i"
            BComLnk1.QueueSpawn = "config chipload_data"
            bConfigFlag = True

        End If
        If Err.Number Then
            QueueSpawnErrorHandler()
        Else

            ' Verify becomes available once a value has been queued, so the saved calibration can
            ' be driven to and checked.
            VerifyBtn.Enabled = True

        End If

    End Sub
End Class
