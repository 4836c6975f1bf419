Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' The control panel of a running manual run: the queue of manual run commands. The commands run
''' one at a time, in order; finished commands stay in the list. A failed command halts the queue
''' until Continue. Each cycle of the method ends with the custom command CycleCustomCommand, which
''' keeps the cycle running until a New Cycle command or End Run ends it; the next cycle's lines are
''' then handed to the method server through AppendLines.
''' </summary>
Public Class ManualRunControl
    Inherits UserControl

    ''' <summary>The custom command that closes every manual run cycle in the method template.</summary>
    Public Const CycleCustomCommand As String = "MANUALRUNCYCLE"

    Private Shared _instance_st As ManualRunControl

    Friend _imageList As New ImageList()
    Private WithEvents _commandListBox As New ListBox()
    Private WithEvents _commandTextBox As New TextBox()
    Private _buttonsPanel As New FlowLayoutPanel()
    Private WithEvents _insertButton As New Button()
    Private WithEvents _editButton As New Button()
    Private WithEvents _removeButton As New Button()
    Private WithEvents _pauseButton As New Button()
    Private WithEvents _continueButton As New Button()
    Private WithEvents _stopButton As New Button()
    Private WithEvents _endRunButton As New Button()
    Private _menuStrip As New MenuStrip()
    Private WithEvents _insertMenuItem As New ToolStripMenuItem("&Insert Command...")
    Private WithEvents _pauseMenuItem As New ToolStripMenuItem("&Pause")
    Private WithEvents _continueMenuItem As New ToolStripMenuItem("&Continue")
    Private WithEvents _stopInjectMenuItem As New ToolStripMenuItem("Stop &Inject")
    Private WithEvents _stopRegenerationMenuItem As New ToolStripMenuItem("Stop &Regeneration")
    Private WithEvents _stopWaitMenuItem As New ToolStripMenuItem("Stop &Wait")
    Private WithEvents _endRunMenuItem As New ToolStripMenuItem("&End Run")

    Private WithEvents _instrumentManager As InstrumentManager
    Private _cycleCommand As CustomCommand
    Private _endCycleRequested As Boolean
    Private _endRun As Boolean
    Private _running As CommandBase
    Private _stopped As Boolean
    Private _starting As Boolean
    Private _stopEnabled As New Hashtable()

#Region " Instance "

    Public Shared ReadOnly Property Instance() As ManualRunControl
        Get
            If _instance_st Is Nothing Then
                _instance_st = New ManualRunControl()
            End If
            Return _instance_st
        End Get
    End Property

    ''' <summary>
    ''' Removes the panel and its menus from the main form and releases the instance.
    ''' </summary>
    Public Shared Sub Close()
        If _instance_st Is Nothing Then Return
        Dim control As ManualRunControl = _instance_st
        _instance_st = Nothing
        control._instrumentManager = Nothing
        If control.Parent IsNot Nothing Then
            ControlSoftware.RemoveTransferredMainMenuItems()
            ControlSoftware.RemoveWizardControlPanel()
        End If
        control.Dispose()
    End Sub

    Private Sub New()
        For i As Integer = 0 To CommandStates.VerificationFailed
            _imageList.Images.Add(New Bitmap(16, 16))
        Next

        _commandListBox.Dock = DockStyle.Fill
        _commandListBox.DrawMode = DrawMode.OwnerDrawFixed
        _commandListBox.ItemHeight = _imageList.ImageSize.Height + 2
        _commandListBox.IntegralHeight = False
        _commandTextBox.Dock = DockStyle.Top
        _buttonsPanel.Dock = DockStyle.Bottom
        _buttonsPanel.AutoSize = True
        Dim buttons() As Button = {_insertButton, _editButton, _removeButton, _pauseButton, _continueButton, _stopButton, _endRunButton}
        Dim texts() As String = {"&Insert...", "&Edit...", "Re&move", "&Pause", "&Continue", "&Stop", "&End Run"}
        For i As Integer = 0 To buttons.Length - 1
            buttons(i).Text = texts(i)
            buttons(i).Width = 80
            _buttonsPanel.Controls.Add(buttons(i))
        Next
        Controls.Add(_commandListBox)
        Controls.Add(_commandTextBox)
        Controls.Add(_buttonsPanel)
        Width = 180

        Dim menu As New ToolStripMenuItem("&Manual Run")
        menu.DropDownItems.AddRange(New ToolStripItem() {_insertMenuItem, _pauseMenuItem, _continueMenuItem, _
            New ToolStripSeparator(), _stopInjectMenuItem, _stopRegenerationMenuItem, _stopWaitMenuItem, _
            New ToolStripSeparator(), _endRunMenuItem})
        _menuStrip.Items.Add(menu)
        For Each stopType As StopCommandTypes In [Enum].GetValues(GetType(StopCommandTypes))
            _stopEnabled(stopType) = False
        Next
        UpdateUserInterface()
    End Sub

    Public Sub AddMenusToMainForm()
        ControlSoftware.TransferMenuItemsToMainMenu(_menuStrip)
    End Sub

#End Region

#Region " Queue "

    ''' <summary>
    ''' The commands of the queue in order, finished ones first.
    ''' </summary>
    Public ReadOnly Property Commands() As ListBox.ObjectCollection
        Get
            Return _commandListBox.Items
        End Get
    End Property

    ''' <summary>
    ''' Queues the command that stands for the first cycle, which the method template starts
    ''' itself; it is shown as done. From now on the control follows the instrument.
    ''' </summary>
    Public Sub AddFakedFirstCycleCommandToQueue(ByVal detectionMode As String, ByVal flow As Integer)
        _instrumentManager = InstrumentManager.Instance
        Dim command As New NewCycleCommand(detectionMode, flow)
        _commandListBox.Items.Add(command)
        command.State = CommandStates.Ready
    End Sub

    ''' <summary>
    ''' Adds a command before the queued command at index, or at the end for -1, and starts the
    ''' queue if it is idle.
    ''' </summary>
    Public Sub InsertCommand(ByVal index As Integer, ByVal command As CommandBase)
        If index < 0 OrElse index > _commandListBox.Items.Count Then
            _commandListBox.Items.Add(command)
        Else
            _commandListBox.Items.Insert(index, command)
        End If
        StartNextCommand()
    End Sub

    Public Sub RemoveCommand(ByVal command As CommandBase)
        If command Is _running Then Return
        _commandListBox.Items.Remove(command)
        StartNextCommand()
    End Sub

    ''' <summary>
    ''' Ends a pause or a halt after a failed command and goes on with the queue.
    ''' </summary>
    Public Sub [Continue]()
        For Each command As CommandBase In _commandListBox.Items
            If command.State = CommandStates.Stopped Then
                command.State = CommandStates.Ready
                command.UpdateCommandText()
            End If
        Next
        _stopped = False
        StartNextCommand()
    End Sub

    ''' <summary>
    ''' Adds a pause in front of the queued commands.
    ''' </summary>
    Public Sub Pause()
        Dim index As Integer = -1
        For i As Integer = 0 To _commandListBox.Items.Count - 1
            If CType(_commandListBox.Items(i), CommandBase).State = CommandStates.Queued Then
                index = i
                Exit For
            End If
        Next
        InsertCommand(index, New PauseCommand())
    End Sub

    Public Sub Abort()
        _stopped = True
        If _running IsNot Nothing Then
            _running.Abort()
        End If
        UpdateUserInterface()
    End Sub

    ''' <summary>
    ''' Parses a command line such as "Inject R2A1 60" and adds it to the end of the queue.
    ''' </summary>
    Public Function AddCommandText(ByVal text As String, ByRef errorMessage As String) As Boolean
        Dim placeholders() As CommandBase = {NewCycleCommand.CreatePlaceholderObject(), FlowpathCommand.CreatePlaceholderObject(), _
            FlowCommand.CreatePlaceholderObject(), InjectCommand.CreatePlaceholderObject(), RegenerationCommand.CreatePlaceholderObject(), _
            WaitCommand.CreatePlaceholderObject(), New PauseCommand()}
        errorMessage = Nothing
        ' Each command tests its keyword at the start of the line, so an indented line is trimmed first.
        text = text.Trim()
        For Each placeholder As CommandBase In placeholders
            Dim command As CommandBase = Nothing
            If placeholder.TryParseCommandText(text, command, errorMessage) Then
                If command Is Nothing Then Return False
                InsertCommand(-1, command)
                Return True
            End If
        Next
        errorMessage = "Unknown command: " & text
        Return False
    End Function

    Private Function NextQueuedCommand() As CommandBase
        For Each command As CommandBase In _commandListBox.Items
            If command.State = CommandStates.Queued OrElse command.State = CommandStates.VerificationFailed Then
                Return command
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts queued commands until one is running, the queue is empty or halted. A pause halts
    ''' it (shown as Paused), a command being edited or failing its verification waits.
    ''' </summary>
    Private Sub StartNextCommand()
        If _starting Then Return
        _starting = True
        Try
            While _running Is Nothing AndAlso Not _stopped AndAlso Not _endRun
                Dim command As CommandBase = NextQueuedCommand()
                If command Is Nothing OrElse command.State = CommandStates.VerificationFailed Then Exit While
                If command.CommandType = CommandTypes.Pause Then
                    _stopped = True
                    command.State = CommandStates.Stopped
                    command.UpdateCommandText()
                    Exit While
                End If
                If command.Freeze Then Exit While
                If Not command.VerifyBeforeStart() Then
                    command.State = CommandStates.VerificationFailed
                    Exit While
                End If
                _running = command
                command.Start()
            End While
        Finally
            _starting = False
        End Try
        UpdateUserInterface()
    End Sub

    ''' <summary>
    ''' Called by every command whose state changed; a running command that is done or failed
    ''' frees the queue.
    ''' </summary>
    Friend Shared Sub OnCommandStateChanged(ByVal command As CommandBase)
        If _instance_st IsNot Nothing Then
            _instance_st.MyOnCommandStateChanged(command)
        End If
    End Sub

    Private Sub MyOnCommandStateChanged(ByVal command As CommandBase)
        If command Is _running AndAlso (command.State = CommandStates.Ready OrElse command.State = CommandStates.Bomb) Then
            _running = Nothing
            If command.State = CommandStates.Bomb Then _stopped = True
            StartNextCommand()
        ElseIf command.State = CommandStates.Queued Then
            StartNextCommand()
        End If
        _commandListBox.Invalidate()
    End Sub

#End Region

#Region " Run "

    ''' <summary>
    ''' Ends the running cycle; the New Cycle command that called this is done when the next cycle
    ''' starts.
    ''' </summary>
    Public Sub StopCycle()
        If _cycleCommand IsNot Nothing AndAlso _cycleCommand.IsRunning Then
            _cycleCommand.Terminate(CustomCommandExitAction.ExitAProg)
            _cycleCommand = Nothing
        Else
            _endCycleRequested = True
        End If
    End Sub

    ''' <summary>
    ''' Ends the run after the running cycle.
    ''' </summary>
    Public Sub EndRun()
        _endRun = True
        If _running IsNot Nothing Then _running.Abort()
        StopCycle()
        UpdateUserInterface()
    End Sub

    ''' <summary>
    ''' Called when the method asks for its next lines: the next cycle of a New Cycle command, or
    ''' nothing to end the run.
    ''' </summary>
    Public Sub AppendLines(ByRef lines As String)
        Dim newCycle As NewCycleCommand = TryCast(_running, NewCycleCommand)
        If newCycle IsNot Nothing AndAlso Not _endRun Then
            lines = newCycle.MethodLinesToStartNextCycle
        Else
            lines = ""
        End If
    End Sub

    Private Sub _instrumentManager_CustomCommandStart(ByVal sender As Object, ByRef e As CustomCommandEventArgs) Handles _instrumentManager.CustomCommandStart
        Try
            If String.Compare(e.CustomCommand.Command, CycleCustomCommand, True) <> 0 Then Return
            If _endCycleRequested OrElse _endRun Then
                _endCycleRequested = False
                e.CustomCommand.Terminate(CustomCommandExitAction.ExitAProg)
            Else
                e.CustomCommand.KeepRunning = True
                _cycleCommand = e.CustomCommand
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_CycleStart(ByVal sender As Object, ByVal e As CycleEventArgs) Handles _instrumentManager.CycleStart
        Try
            If _running IsNot Nothing AndAlso _running.CommandType = CommandTypes.NewCycle Then
                _running.State = CommandStates.Ready
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The sub-sequence of the running Flow, Flowpath, Inject or Regeneration command is done.
    ''' </summary>
    Private Sub _instrumentManager_SubSequenceReady(ByVal sender As Object, ByVal e As SubSequenceReadyEventArgs) Handles _instrumentManager.SubSequenceReady
        Try
            If _running Is Nothing OrElse _running.State <> CommandStates.Running Then Return
            Select Case _running.CommandType
                Case CommandTypes.Flow, CommandTypes.Flowpath, CommandTypes.Inject, CommandTypes.Regeneration
                    If e.ErrorCode = SubSequenceErrorType.Ok Then
                        _running.State = CommandStates.Ready
                    Else
                        _running.State = CommandStates.Bomb
                    End If
            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region

#Region " Flow and detection of a queue position "

    ''' <summary>
    ''' The flow in force when the command at index runs (-1: at the end of the queue): that of the
    ''' nearest Flow or New Cycle command before it, else the current flow.
    ''' </summary>
    Public Function GetFlowForCommand(ByVal index As Integer) As Integer
        If index < 0 OrElse index > _commandListBox.Items.Count Then index = _commandListBox.Items.Count
        For i As Integer = index - 1 To 0 Step -1
            Dim command As Object = _commandListBox.Items(i)
            If TypeOf command Is FlowCommand Then Return CType(command, FlowCommand).Flow
            If TypeOf command Is NewCycleCommand Then Return CType(command, NewCycleCommand).Flow
        Next
        Return CurrentStatus.Flow
    End Function

    Public Function GetFlowForCommand(ByVal command As CommandBase) As Integer
        Return GetFlowForCommand(_commandListBox.Items.IndexOf(command))
    End Function

    ''' <summary>
    ''' The detection mode of the cycle in which the command at index runs (-1: at the end).
    ''' </summary>
    Public Function GetDetectionModeForCommand(ByVal index As Integer) As String
        If index < 0 OrElse index > _commandListBox.Items.Count Then index = _commandListBox.Items.Count
        For i As Integer = index - 1 To 0 Step -1
            Dim command As Object = _commandListBox.Items(i)
            If TypeOf command Is NewCycleCommand Then Return CType(command, NewCycleCommand).DetectionMode
        Next
        Return CurrentStatus.DetectionMode
    End Function

    Public Function GetDetectionModeForCommand(ByVal command As CommandBase) As String
        Return GetDetectionModeForCommand(_commandListBox.Items.IndexOf(command))
    End Function

#End Region

#Region " User interface "

    Public Sub EnableStopCommand(ByVal stopCommand As StopCommandTypes, ByVal enable As Boolean)
        _stopEnabled(stopCommand) = enable
        UpdateUserInterface()
    End Sub

    Private Sub UpdateUserInterface()
        _stopInjectMenuItem.Enabled = CBool(_stopEnabled(StopCommandTypes.StopInject))
        _stopRegenerationMenuItem.Enabled = CBool(_stopEnabled(StopCommandTypes.StopRegeneration))
        _stopWaitMenuItem.Enabled = CBool(_stopEnabled(StopCommandTypes.StopWait))
        _stopButton.Enabled = _stopInjectMenuItem.Enabled OrElse _stopRegenerationMenuItem.Enabled OrElse _stopWaitMenuItem.Enabled
        _continueButton.Enabled = _stopped AndAlso Not _endRun
        _continueMenuItem.Enabled = _continueButton.Enabled
        _insertButton.Enabled = Not _endRun
        _insertMenuItem.Enabled = Not _endRun
        _pauseButton.Enabled = Not _endRun
        _pauseMenuItem.Enabled = Not _endRun
        _endRunButton.Enabled = Not _endRun
        _endRunMenuItem.Enabled = Not _endRun
        _commandListBox.Invalidate()
    End Sub

    Private ReadOnly Property SelectedCommand() As CommandBase
        Get
            Return CType(_commandListBox.SelectedItem, CommandBase)
        End Get
    End Property

    Private Sub InsertNewCommand()
        Dim index As Integer = -1
        If SelectedCommand IsNot Nothing AndAlso SelectedCommand.State = CommandStates.Queued Then
            index = _commandListBox.SelectedIndex
        End If
        Dim command As CommandBase
        Select Case InsertCommandDialogBox.DoModal(FindForm())
            Case CommandTypes.None
                Return
            Case CommandTypes.Flow
                command = FlowDialogBox.CreateNewCommand(FindForm())
            Case CommandTypes.Flowpath
                command = FlowpathDialogBox.CreateNewCommand(FindForm(), index)
            Case CommandTypes.Inject
                command = InjectDialogBox.CreateNewCommand(FindForm(), index)
            Case CommandTypes.Regeneration
                command = RegenerationDialogBox.CreateNewCommand(FindForm(), index)
            Case CommandTypes.NewCycle
                command = NewCycleDialogBox.CreateNewCommand(FindForm())
            Case CommandTypes.Wait
                command = WaitDialogBox.CreateNewCommand(FindForm())
            Case Else
                Throw New ManualRunException(ManualRunExceptionType.InsertForCommandTypeNotImplemented)
        End Select
        If command IsNot Nothing Then InsertCommand(index, command)
    End Sub

    Private Sub StopRunningCommand()
        If TypeOf _running Is InjectCommand Then
            CType(_running, InjectCommand).StopCommand()
        ElseIf TypeOf _running Is RegenerationCommand Then
            CType(_running, RegenerationCommand).StopCommand()
        ElseIf TypeOf _running Is WaitCommand Then
            CType(_running, WaitCommand).StopCommand()
        End If
    End Sub

    Private Sub _commandListBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles _commandListBox.DrawItem
        e.DrawBackground()
        If e.Index >= 0 AndAlso e.Index < _commandListBox.Items.Count Then
            CType(_commandListBox.Items(e.Index), CommandBase).DrawItem(e.Graphics, e.ForeColor, e.Bounds, True)
        End If
        e.DrawFocusRectangle()
    End Sub

    Private Sub _commandListBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _commandListBox.DoubleClick, _editButton.Click
        Try
            If SelectedCommand Is Nothing OrElse SelectedCommand Is _running Then Return
            If SelectedCommand.EditCommand(FindForm()) Then _commandListBox.Invalidate()
            StartNextCommand()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _commandTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _commandTextBox.KeyDown
        Try
            If e.KeyCode <> Keys.Enter OrElse _commandTextBox.Text.Trim() = "" Then Return
            e.SuppressKeyPress = True
            Dim errorMessage As String = Nothing
            If AddCommandText(_commandTextBox.Text, errorMessage) Then
                _commandTextBox.Clear()
            Else
                ControlSoftware.MessageBox(FindForm(), errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub Insert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _insertButton.Click, _insertMenuItem.Click
        Try
            InsertNewCommand()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _removeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _removeButton.Click
        Try
            If SelectedCommand IsNot Nothing AndAlso SelectedCommand.State = CommandStates.Queued Then RemoveCommand(SelectedCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub Pause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _pauseButton.Click, _pauseMenuItem.Click
        Try
            Pause()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub Continue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _continueButton.Click, _continueMenuItem.Click
        Try
            [Continue]()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub Stop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _stopButton.Click, _stopInjectMenuItem.Click, _stopRegenerationMenuItem.Click, _stopWaitMenuItem.Click
        Try
            StopRunningCommand()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub EndRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _endRunButton.Click, _endRunMenuItem.Click
        Try
            EndRun()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region

End Class
