' Drives chip docking and undocking, and the exchange of the chip information file with the
' instrument, over two communication links: one for dock sequences and one for file transfers and
' single commands. Dock and Undock queue sequences, then poll with DoEvents and Sleep until the
' link goes idle, the instrument reports the expected chip state, or a deadline passes. The dock
' link's exit-code handler records the code and sets _workDone and _checkExitCode, which those
' loops read. Dock then turns a flagged code into a specific exception through CheckExitCode.
' StartChipInfoUpload comes before FinishChipInfoUpload, which calls it itself when no temp file
' exists yet.
Option Strict On
Option Explicit On

Imports Solrato.Physical.Instrument
Imports Solrato.Data.DataManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.LogManagement
Imports Log = log4net.ILog
Imports Solrato.IO

Friend Class ChipControl

#Region "Memeber variables"

    ''' <summary>
    ''' Set by the dock link's exit-code handler; Dock spins until it becomes True, with no timeout.
    ''' </summary>
    Private _workDone As Boolean
    ''' <summary>
    ''' Last exit code from the dock link, read by CheckExitCode and by Undock's failure path.
    ''' </summary>
    Private _exitCode As Integer
    ''' <summary>
    ''' True when the dock link ended outside shutdown with a non-zero code other than 2 or 3; Dock
    ''' and Undock reset it before queuing work.
    ''' </summary>
    Private _checkExitCode As Boolean
    Private Const CHIP_INFO_FILE As String = "Chip.ini"

    ''' <summary>
    ''' Holds the temp file for the upload or download in progress; FinishChipInfoUpload treats
    ''' Nothing as an upload that was never started.
    ''' </summary>
    Private _chipTempFile As TempFile
    Private _currentChipInfo As ChipInformation

    ''' <summary>
    ''' Shared by all instances but reassigned by each constructor.
    ''' </summary>
    Private Shared _log As Log

    Friend WithEvents dockCommunicationLink As New BCommunicationLink
    Friend WithEvents commandCommunicationLink As New BCommunicationLink
#End Region


#Region "Public properties"

    Public ReadOnly Property CurrentChip() As ChipInformation
        Get
            Return _currentChipInfo
        End Get
    End Property

#End Region

#Region "Friend methods"

    Friend Sub New()
        _log = LogManager.GetLogger( _
                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    ''' <summary>Prepare to part system initiation.</summary>
    Friend Sub PrepareToDockChip()
        dockCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        ' Queues the preparation sequence without waiting for it; CheckExitCode also calls this
        ' after a failed dock so another attempt can follow.
        dockCommunicationLink.QueueSpawn = "sequence -q dockprep.seq"
    End Sub

    ''' <summary>Dock chip.</summary>
    Friend Sub Dock(ByVal chipInfo As ChipInformation)
        dockCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort

        _workDone = False
        _checkExitCode = False

        'Wait until connection is up and running
        Do
            ' No timeout: waits until the dock link is connected.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop While dockCommunicationLink.ConnectionState <> BCommunicationLinkConnectionState.Connected

        ' Stored before docking so DownloadChipInfo has data to send; it is cleared again if the
        ' sequence aborted or left the error tag.
        _currentChipInfo = chipInfo

        'Start dock-close
        dockCommunicationLink.QueueSpawn = "DOCK D"

        'Start dock-primdock
        dockCommunicationLink.QueueSpawn = "sequence -q dockprim.seq"

        ' The dock sequence may keep the link busy for up to ten minutes before this wait gives
        ' up.
        Dim tmoSpan As New TimeSpan(0, 10, 0)

        Dim tmoTime As Date = Now.Add(tmoSpan)
        Do While (InstrumentManager.IsBusy(dockCommunicationLink)) And Now < tmoTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop


        ' Only when the sequence neither aborted nor left the E tag does the code wait up to 20
        ' more seconds for DOCKED, stopping early if the handler flagged a failing exit code.
        If Not InstrumentManager.IsAborted(dockCommunicationLink) And dockCommunicationLink.ComLinkTag <> "E" Then
            'look for updateevent that shows the chip is docked then quit
            tmoSpan = New TimeSpan(0, 0, 20)
            tmoTime = Now.Add(tmoSpan)

            Do Until InstrumentManager.Instance.State.ChipState = ChipState.DOCKED Or Now >= tmoTime Or _checkExitCode
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(50)
            Loop
            UsageLog.LogUsage("Chip:" & chipInfo.InternalChipName, LogClass.USAGE, LogType.COUNT Or LogType.TIMINGSTART Or LogType.PERSISTANT_TIMING)
            UsageLog.LogUsage("Dock", LogClass.USAGE, LogType.COUNT Or LogType.TIME)
        Else
            _currentChipInfo = Nothing
        End If

        ' DownloadChipInfo returns at once when the chip was cleared above, and it passes its own
        ' errors to RaiseUnhandledExceptionsEvent rather than rethrowing them.
        Try
            'Download chipinfo
            DownloadChipInfo()
        Catch ex As Exception
            _currentChipInfo = Nothing
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToDockChip, ex)
        End Try

        ' Waits with no timeout until the dock link's exit-code event sets _workDone.
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While _workDone = False

        ' CheckExitCode always throws, so a flagged failure ends Dock with an exception.
        If _checkExitCode Then
            CheckExitCode()
        End If

    End Sub

    Friend Sub Undock()
        Dim tmoSpan As TimeSpan
        Dim tmoTime As Date
        ' Placeholder name used in the usage log when no current chip is known.
        Dim chipName As String = "#NA"

        dockCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort

        _workDone = False
        _checkExitCode = False

        If _currentChipInfo IsNot Nothing Then
            chipName = _currentChipInfo.InternalChipName
        End If
        'Wait until connection is up and running
        Do
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop While dockCommunicationLink.ConnectionState <> BCommunicationLinkConnectionState.Connected

        'Start dock-primundock
        dockCommunicationLink.QueueSpawn = "sequence -q undock.seq"


        ' Waits up to two minutes for the UNDOCKED state, stopping early on abort.
        If Not InstrumentManager.Instance.Aborted Then
            'look for updateevent that shows the chip is undocked then quit
            tmoSpan = New TimeSpan(0, 2, 0)
            tmoTime = Now.Add(tmoSpan)

            Do Until InstrumentManager.Instance.State.ChipState = ChipState.UNDOCKED Or InstrumentManager.Instance.Aborted Or tmoTime <= Now
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            Loop
        End If

        tmoTime = Now.Add(tmoSpan)
        Do While dockCommunicationLink.Busy And tmoTime > Now
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop


        ' On abort, both links are closed by setting port 0, and the method returns without
        ' logging usage or throwing.
        If InstrumentManager.Instance.Aborted Then
            dockCommunicationLink.ComPort = 0
            commandCommunicationLink.ComPort = 0
            Return
        End If

        UsageLog.LogUsage("Chip:" & chipName, LogClass.USAGE, LogType.TIMINGEND Or LogType.TIMINGEND_MAXTIME Or LogType.PERSISTANT_TIMING)
        UsageLog.LogUsage("Undock", LogClass.USAGE, LogType.COUNT Or LogType.TIME)

        ' On failure the current chip is kept; the exception wraps the recorded exit code only
        ' when the handler flagged one.
        If InstrumentManager.Instance.State.ChipState <> ChipState.UNDOCKED Then
            dockCommunicationLink.ComPort = 0
            commandCommunicationLink.ComPort = 0
            If _checkExitCode Then
                Dim instrumentEx As InstrumentException = New InstrumentException(_exitCode)

                Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToUndockChip, instrumentEx)
            Else
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToUndockChip)
            End If
        End If

        _currentChipInfo = Nothing

    End Sub


    Friend Sub SetCurrentChip(ByVal newChip As ChipInformation)

        _currentChipInfo = newChip

        'Download chip information
        DownloadChipInfo()
    End Sub

    Friend Sub StartChipInfoUpload()
        commandCommunicationLink.ComPort = 0
        ' Setting the port to 0 and then back to the instrument port resets the command link
        ' before the upload starts.
        commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort

        _chipTempFile = New TempFile("bchu")

        commandCommunicationLink.Priority = True
        ' Copies the instrument's Chip.ini into the local temp file, which FinishChipInfoUpload
        ' parses later.
        commandCommunicationLink.UploadText(CHIP_INFO_FILE, _chipTempFile.TempFileName, False)
    End Sub

    Friend Sub FinishChipInfoUpload()
        Dim checkingForDockedChip As Boolean = False
        If _chipTempFile Is Nothing Then

            StartChipInfoUpload()
        End If

        ' Allows one minute for the upload to leave the link busy.
        Dim tmoTime As Date = Now.Add(New TimeSpan(0, 1, 0))

        Do While (commandCommunicationLink.Busy) And tmoTime > Now
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop

        If InstrumentManager.Instance.Aborted Then
            commandCommunicationLink.ComPort = 0
            Return
        End If

        ' A reached deadline means the transfer stalled; it is killed, and the error is queued on
        ' system initiation instead of being thrown.
        If tmoTime <= Now Then
            commandCommunicationLink.Kill()
            InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ChipInfoUploadTimeout))
            Return
        ElseIf commandCommunicationLink.LastExitcode = 18183 Then
            ' ok...we will check later if we are either DOCKED or UNDOCKED
            checkingForDockedChip = True
        ElseIf commandCommunicationLink.LastExitcode <> 0 Then
            InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ChipInfoUploadExitCode, commandCommunicationLink.LastExitcode))
            Return
        End If

        'Wait for the state change event...it might come now or it might be on the way.
        tmoTime = Now.Add(New TimeSpan(0, 0, 30))

        ' Waits up to 30 seconds for the chip state to leave UNDEF. The event may arrive
        ' before or after the upload finishes.
        While InstrumentManager.Instance.State.ChipState = ChipState.UNDEF AndAlso Date.Now < tmoTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        End While

        Try
            ' A docked chip with a parsable file becomes current. A docked chip whose upload ended
            ' with 18183, or whose file fails to parse, is recorded as an initiation error and
            ' undocked. UNDOCKED clears the chip. Any other state, including UNDEF after the
            ' 30-second wait, is undocked as invalid.
            Select Case InstrumentManager.Instance.State.ChipState
                Case ChipState.DOCKED
                    If checkingForDockedChip Then
                        InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ChipInfoIsMissing))
                        Undock()
                        Exit Select
                    End If

                    _currentChipInfo = ChipInformation.LoadInstrumentChipFile(_chipTempFile.TempFileName)
                    If _currentChipInfo Is Nothing Then
                        InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ChipInfoUploadParse))
                        Undock()
                        Exit Select
                    End If
                Case ChipState.UNDOCKED
                    _currentChipInfo = Nothing
                Case Else
                    InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InvalidChipState))
                    Undock()
            End Select
        Catch ex As Exception
            ' A parse or undock exception returns early, leaving _chipTempFile set and the command
            ' link port open.
            InstrumentManager.Instance.systemInitiation.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ChipInfoUploadParse, ex))
            Return
        End Try

        ' Clearing the reference lets a later FinishChipInfoUpload start a fresh upload.
        _chipTempFile = Nothing
        commandCommunicationLink.ComPort = 0
    End Sub

#End Region


#Region "Private functions"

    ''' <summary>Download the chip information to the instrument.</summary>
    Private Sub DownloadChipInfo()
        Try
            If _currentChipInfo Is Nothing Then
                Return
            End If
            _chipTempFile = New TempFile("bchd")
            _currentChipInfo.SaveInstrumentChipFile(_chipTempFile.TempFileName)

            ' The file is sent only when the instrument state is INIT or later; otherwise it is
            ' written locally and not transferred.
            If InstrumentManager.Instance.State.InstrumentState >= ConnectionState.INIT Then
                commandCommunicationLink.ComPort = InstrumentManager.Instance.comPort

                'No callback function = Blocking transfer
                commandCommunicationLink.DownloadText(_chipTempFile.TempFileName, CHIP_INFO_FILE, False)
            End If
        Catch ex As Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always ends by throwing. Codes 20993 and 20994 clear the chip, prepare the dock again and
    ''' throw cassette- or chip-specific exceptions. Any other code sends DOCK U on the command link
    ''' and throws FailedToDockChip wrapping the code.
    ''' </summary>
    Private Sub CheckExitCode()
        'Check if we need to throw any specific exception
        If _log.IsDebugEnabled Then
            _log.Debug("Checking exitcode")
        End If

        If _exitCode = 20993 Then
            _currentChipInfo = Nothing
            ' Only this case unlocks the dock link before preparing again.
            dockCommunicationLink.Unlock()
            PrepareToDockChip()
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.NoCassetteInChipCompartment)

        End If
        If _exitCode = 20994 Then
            _currentChipInfo = Nothing
            PrepareToDockChip()
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.NoChipInCassette)
        End If

        'No, give the generic message
        _currentChipInfo = Nothing
        Dim instrumentEx As InstrumentException = New InstrumentException(_exitCode)

        commandCommunicationLink.Spawn = "DOCK U"
        Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToDockChip, instrumentEx)
    End Sub

#End Region

#Region "Event handlers"
    Private Sub dockCommunicationLink_ExitcodeEvent(ByVal exitcode As Integer, ByVal shutdown As Boolean) Handles dockCommunicationLink.ExitcodeEvent
        ' Every exit code, zero included, completes the wait in Dock.
        _exitCode = exitcode
        _workDone = True
        If shutdown OrElse _exitCode <> 0 Then
            'If tag is empty then write Error is what failed else keep tag to know what failed
            If dockCommunicationLink.Tag Is "" Then
                ' Sets E only when the tag is empty, so an existing tag that names the failing
                ' step is kept.
                dockCommunicationLink.Tag = "E"
            End If

            'Dont log aborts or com disconnected error(COMPORT don't exist anymore)
            If Not shutdown AndAlso _exitCode <> 2 AndAlso _exitCode <> 3 Then
                UsageLog.LogOS9Exitcode(exitcode)

                _checkExitCode = True
            End If
        End If
    End Sub

#End Region

End Class
