' A user control for editing the ordered, nested commands of one cycle, through a CycleAdapter
' that holds the model. PopulateCommandsTreeView rebuilds a tree from the adapter's flat list,
' using each item's depth. Selecting a node shows that command's editor in CommandPanel. Insert,
' remove and move all follow the same steps: set _uiUpdateInprogress, call the adapter, rebuild
' the tree, clear the flag, then reselect by command id. The flag is shared state that stops
' AfterSelect from loading editors while nodes are being replaced, so every path that sets it must
' clear it before the final reselect.
#Region "Imports"
Imports System.ComponentModel
Imports Solrato.Framework
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement

#End Region

Public Class CommandsInCycleDef
    Inherits System.Windows.Forms.UserControl

#Region "Private Members"
    ''' <summary>
    ''' Set by PopulateView. Until then it is Nothing, and PopulateCommandsTreeView leaves the tree
    ''' empty.
    ''' </summary>
    Private _cycleAdapter As CycleAdapter
    ''' <summary>
    ''' While True, AfterSelect ignores selection changes, and PopulateCommandsTreeView keeps the
    ''' controls in CommandPanel.
    ''' </summary>
    Private _uiUpdateInprogress As Boolean
    ''' <summary>
    ''' Id of the command whose editor was last shown. It survives tree rebuilds so the same command
    ''' can be reselected afterwards.
    ''' </summary>
    Private _currentCommandId As String
    ''' <summary>
    ''' The node found for _currentCommandId during the last rebuild, or Nothing if no node matched.
    ''' </summary>
    Private _currentCommandIdNode As SelectedCommandsTreeNode

    ''' <summary>The message configuration section name</summary>
    Private Const MESSAGE_COMMAND_IN_CYCLEDEF_SECTION As String = "commandsInCycleDefinitionViewMessages"

    ''' <summary>The message id used when condition insertion fails</summary>
    Private Const MESSAGE_CONDITON_INSERT_FAILED As String = "conditionInsertFailed"
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Lets outside code read or set the same suppression flag that the event handlers use.
    ''' </summary>
    Public Property uiUpdateInProgress() As Boolean
        Get
            Return _uiUpdateInprogress
        End Get
        Set(ByVal Value As Boolean)
            _uiUpdateInprogress = Value
        End Set
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Method to populate the contents of the view from a cycleAdapter object
    ''' </summary>
    ''' <param name="cycleAdapterItem">The cycleAdapter to be viewed/edited</param>
    ''' <param name="clearSelections">Should the current selection(s) be cleared when populating the view</param>
    Public Sub PopulateView(ByVal cycleAdapterItem As CycleAdapter, ByVal clearSelections As Boolean)
        _cycleAdapter = cycleAdapterItem

        If clearSelections Then
            _currentCommandId = Nothing
        End If

        ' Goes backwards because disposing a child control takes it out of the parent's
        ' collection, so counting down keeps the remaining indices valid.
        For index As Integer = CommandPanel.Controls.Count - 1 To 0 Step -1
            CommandPanel.Controls(index).Dispose()
        Next
        CommandPanel.Controls.Clear()
        ' The list of available commands is loaded once, on the first populate, and kept after
        ' that.
        If _availableCommandsComboBox.Items.Count = 0 Then
            PopulateAvailiableCommandsComboBox()
        End If

        ' While the flag is set, nodes added during the rebuild do not load editors.
        ' PopulateCommandsTreeView clears it briefly itself when it reselects the remembered
        ' command.
        _uiUpdateInprogress = True

        PopulateCommandsTreeView()

        _uiUpdateInprogress = False

        ' With clearSelections, _currentCommandId was reset, so no node was restored. Selecting
        ' the first root node now, with the flag cleared, raises AfterSelect and shows that
        ' command's editor.
        If (clearSelections) Then
            If (_commandSequenceTreeView.Nodes.Count > 0) Then
                _commandSequenceTreeView.SelectedNode = _commandSequenceTreeView.Nodes(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method to insert a new command.  The location to insert into is based on what is currently
    ''' selected.  If a command is currently not selected, the command is added to the cycle without
    ''' a reference command.  If a command is selected, the command is inserted relative to the
    ''' selected command.
    ''' </summary>
    ''' <param name="commandClassName">The class name of the command to be inserted</param>
    Public Sub InsertCommand(ByVal commandClassName As String)
        _uiUpdateInprogress = True

        Dim newCommandId As String
        ' Three cases: a condition node, a command node, or no selection. The new id is kept so
        ' the new node can be selected after the rebuild.
        If (Me._commandSequenceTreeView.SelectedNode IsNot Nothing) Then
            Dim node As SelectedCommandsTreeNode = DirectCast(Me._commandSequenceTreeView.SelectedNode, SelectedCommandsTreeNode)
            ' Condition nodes carry no CommandId. The insert is made relative to the parent
            ' command, and the condition node's text is passed as the third argument.
            If (node.commandInformation.CommandId Is Nothing) Then ' this is condition node 
                Dim parentNode As SelectedCommandsTreeNode = DirectCast(node.Parent, SelectedCommandsTreeNode)
                newCommandId = Me._cycleAdapter.InsertCommand(commandClassName, parentNode.commandInformation.CommandId, node.Text)
                ' A null or empty id from the adapter means the insert under the condition failed,
                ' and the configured message is shown to the user.
                If (String.IsNullOrEmpty(newCommandId)) Then
                    MessageManager.Instance.ShowDialog(Me.ParentForm, MESSAGE_COMMAND_IN_CYCLEDEF_SECTION, MESSAGE_CONDITON_INSERT_FAILED)
                End If
            Else
                newCommandId = Me._cycleAdapter.InsertCommand(commandClassName, node.commandInformation.CommandId, Nothing)
            End If
        Else
            ' With nothing selected, the adapter's overload without a reference command is used.
            newCommandId = Me._cycleAdapter.InsertCommand(commandClassName)
        End If

        ' The rebuild runs with the flag still set. The previous _currentCommandId is reselected
        ' here, and its editor is shown through the brief flag clear.
        Me.PopulateCommandsTreeView()

        Me._uiUpdateInprogress = False

        ' The flag is already cleared, so selecting the new node raises AfterSelect and loads the
        ' new command's editor.
        If Not newCommandId Is Nothing Then
            Me.SetSelectedCommandSequenceNode(newCommandId, Me._commandSequenceTreeView.Nodes)
        End If
    End Sub

#End Region

#Region "Private Methods"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Hides the root lines, so top-level commands appear without connecting lines.
        _commandSequenceTreeView.ShowRootLines = False

        _buttonToolTip.SetToolTip(Me._moveUpButton, My.Resources.MoveUpTooltipText)
        _buttonToolTip.SetToolTip(Me._moveDownButton, My.Resources.MoveDownTooltipText)
    End Sub

    ''' <summary>
    ''' Expands each root node and all of its descendants, so nested commands and their conditions
    ''' are always visible.
    ''' </summary>
    Private Sub ExpandAllCommands()
        For Each node As TreeNode In _commandSequenceTreeView.Nodes
            node.ExpandAll()
        Next

    End Sub

    Private Sub PopulateAvailiableCommandsComboBox()
        _availableCommandsComboBox.Items.Clear()
        ' The combo shows visibleData (the command name). itemData keeps the class name that the
        ' insert button passes to InsertCommand.
        _availableCommandsComboBox.DisplayMember = "visibleData"
        Dim commandArray As ArrayList

        commandArray = MethodManager.GetAvailableCommands()

        Dim commandInfo As AvailableCommandInformation

        For Counter As Integer = 0 To commandArray.Count - 1
            commandInfo = DirectCast(commandArray(Counter), AvailableCommandInformation)
            Dim commandData As ComboBoxItemData = New ComboBoxItemData()
            commandData.itemData = commandInfo.CommandClassName
            commandData.visibleData = commandInfo.CommandName
            _availableCommandsComboBox.Items.Add(commandData)
            ' This is set on every pass, so the first item ends up selected. With no available
            ' commands the loop does not run and nothing is selected.
            _availableCommandsComboBox.SelectedIndex = 0
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds every node from the adapter and restores the remembered selection. Old node
    ''' references become invalid after this, which is why callers reselect by id.
    ''' </summary>
    Private Sub PopulateCommandsTreeView()

        _commandSequenceTreeView.Nodes.Clear()
        _currentCommandIdNode = Nothing

        ' When called outside an update, the old editor is removed because the node it belonged to
        ' no longer exists.
        If Not _uiUpdateInprogress Then
            CommandPanel.Controls.Clear()
        End If

        If Not _cycleAdapter Is Nothing Then

            Dim commandArray As ArrayList = _cycleAdapter.GetListOfCommandInformation()

            Dim commandInfo As CommandInformation
            Dim displayNode As SelectedCommandsTreeNode
            ' Holds the most recent node at each depth, so index d is the current parent for items
            ' at depth d+1. Example with depths 0,1,1,0,1: A goes to the root; B and C go under A,
            ' with C replacing B at index 1; D replaces A at index 0; E goes under D. The list is
            ' expected in tree order, with each depth at most one deeper than the item before it.
            Dim commandNodes As New ArrayList()
            Dim parentNode As TreeNode

            Dim displayNodeIndex As Integer

            For counter As Integer = 0 To commandArray.Count - 1
                commandInfo = DirectCast(commandArray(counter), CommandInformation)
                displayNode = New SelectedCommandsTreeNode(commandInfo)
                ' Condition items have no CommandId, so the check guards against calling Equals on
                ' Nothing.
                If (Not commandInfo.CommandId Is Nothing AndAlso commandInfo.CommandId.Equals(_currentCommandId)) Then
                    _currentCommandIdNode = displayNode
                End If
                If commandInfo.Depth = 0 Then
                    displayNodeIndex = _commandSequenceTreeView.Nodes.Add(displayNode)
                    If commandNodes.Count > 0 Then
                        commandNodes(0) = _commandSequenceTreeView.Nodes(displayNodeIndex)
                    Else
                        commandNodes.Add(_commandSequenceTreeView.Nodes(displayNodeIndex))
                    End If
                Else
                    ' Uses the most recent node one level up as the parent. Entries at deeper
                    ' indexes may be stale, but they are overwritten before they are needed.
                    parentNode = DirectCast(commandNodes(commandInfo.Depth - 1), TreeNode)
                    displayNodeIndex = parentNode.Nodes.Add(displayNode)
                    If commandNodes.Count > commandInfo.Depth Then
                        commandNodes(commandInfo.Depth) = parentNode.Nodes(displayNodeIndex)
                    Else
                        commandNodes.Add(parentNode.Nodes(displayNodeIndex))
                    End If

                End If
            Next

            ExpandAllCommands()

            ' Clears the flag for this one selection so that AfterSelect shows the remembered
            ' command's editor, then restores the caller's flag value.
            If Not _currentCommandIdNode Is Nothing Then
                Dim cachedUpdateState As Boolean = _uiUpdateInprogress
                _uiUpdateInprogress = False
                _commandSequenceTreeView.SelectedNode = _currentCommandIdNode
                _uiUpdateInprogress = cachedUpdateState
            End If
        End If

    End Sub

    ''' <summary>
    ''' Depth-first search for the node whose CommandId matches. The first match is selected, and
    ''' True is returned up through the recursion to stop the search.
    ''' </summary>
    Private Function SetSelectedCommandSequenceNode(ByVal commandId As String, ByVal Nodes As TreeNodeCollection) As Boolean
        If (Nodes Is Nothing) Then
            Return False
        End If

        For Each childNode As TreeNode In Nodes

            Dim sequenceCommandsNode As SelectedCommandsTreeNode = DirectCast(childNode, SelectedCommandsTreeNode)
            ' String.Compare returns 0 for equal strings. A miss descends into this node's
            ' children before moving on to the next sibling.
            If (0 = String.Compare(commandId, sequenceCommandsNode.commandInformation.CommandId)) Then
                _commandSequenceTreeView.SelectedNode = childNode
                Return True
            Else
                If (Me.SetSelectedCommandSequenceNode(commandId, childNode.Nodes)) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Climbs from a selected condition node to the nearest ancestor with a CommandId, so that
    ''' remove acts on a real command. Returns Nothing when nothing is selected.
    ''' </summary>
    Private Function GetMarkedCommand() As SelectedCommandsTreeNode
        Dim node As SelectedCommandsTreeNode = DirectCast(Me._commandSequenceTreeView.SelectedNode, SelectedCommandsTreeNode)
        If Not node Is Nothing Then
            Do While (node.commandInformation.CommandId Is Nothing)
                node = DirectCast(node.Parent, SelectedCommandsTreeNode)
            Loop
        End If
        Return node

    End Function
#End Region

#Region "Event Handlers"

    Private Sub CommandsInCycleDef_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ExpandAllCommands()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' The neighbour to select is chosen before removal, preferring the previous sibling and then
    ''' the next. Only its id is used afterwards, because the rebuild replaces every node.
    ''' </summary>
    Private Sub _removeCommandButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _removeCommandButton.Click

        Dim tempCmdInfo As SelectedCommandsTreeNode
        Dim nodeToSelect As SelectedCommandsTreeNode = Nothing

        Try
            _uiUpdateInprogress = True
            If Not _commandSequenceTreeView.SelectedNode Is Nothing Then
                tempCmdInfo = GetMarkedCommand()
                If Not tempCmdInfo.PrevNode Is Nothing Then
                    nodeToSelect = DirectCast(tempCmdInfo.PrevNode, SelectedCommandsTreeNode)
                ElseIf Not tempCmdInfo.NextNode Is Nothing Then
                    nodeToSelect = DirectCast(tempCmdInfo.NextNode, SelectedCommandsTreeNode)
                Else
                    nodeToSelect = Nothing
                End If

                _cycleAdapter.RemoveCommand(tempCmdInfo.commandInformation.CommandId)
                _currentCommandIdNode = Nothing

                PopulateCommandsTreeView()

            End If
            _uiUpdateInprogress = False

            ' With no sibling left, nothing will be selected, so the removed command's editor is
            ' cleared from the panel.
            If nodeToSelect Is Nothing Then
                CommandPanel.Controls.Clear()
            Else
                SetSelectedCommandSequenceNode(nodeToSelect.commandInformation.CommandId, _commandSequenceTreeView.Nodes)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the selected node past its previous sibling by calling the adapter with True, where
    ''' moving down passes False. At the first sibling no move happens, but the tree is still
    ''' rebuilt and reselected.
    ''' </summary>
    Private Sub MoveUpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _moveUpButton.Click

        Try
            _uiUpdateInprogress = True
            Dim tempCmdInfo As SelectedCommandsTreeNode
            tempCmdInfo = DirectCast(_commandSequenceTreeView.SelectedNode, SelectedCommandsTreeNode)

            If Not tempCmdInfo Is Nothing Then

                Dim newCmdInfo As SelectedCommandsTreeNode
                newCmdInfo = DirectCast(_commandSequenceTreeView.SelectedNode.PrevNode, SelectedCommandsTreeNode)

                If Not newCmdInfo Is Nothing Then

                    _cycleAdapter.MoveCommand(tempCmdInfo.commandInformation.CommandId, newCmdInfo.commandInformation.CommandId, Nothing, True)

                End If

                PopulateCommandsTreeView()

                ' Cleared before reselecting, so AfterSelect shows the moved command's editor.
                _uiUpdateInprogress = False
                SetSelectedCommandSequenceNode(tempCmdInfo.commandInformation.CommandId, _commandSequenceTreeView.Nodes)
            End If
            _uiUpdateInprogress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    Private Sub moveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _moveDownButton.Click

        Try
            _uiUpdateInprogress = True

            Dim tempCmdInfo As SelectedCommandsTreeNode

            tempCmdInfo = DirectCast(_commandSequenceTreeView.SelectedNode, SelectedCommandsTreeNode)

            If Not tempCmdInfo Is Nothing Then

                Dim newCmdInfo As SelectedCommandsTreeNode
                newCmdInfo = DirectCast(_commandSequenceTreeView.SelectedNode.NextNode, SelectedCommandsTreeNode)

                If Not newCmdInfo Is Nothing Then

                    _cycleAdapter.MoveCommand(tempCmdInfo.commandInformation.CommandId, newCmdInfo.commandInformation.CommandId, Nothing, False)

                End If

                PopulateCommandsTreeView()

                _uiUpdateInprogress = False
                SetSelectedCommandSequenceNode(tempCmdInfo.commandInformation.CommandId, _commandSequenceTreeView.Nodes)
            End If
            _uiUpdateInprogress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _commandSequenceTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _commandSequenceTreeView.AfterSelect

        If Not _uiUpdateInprogress Then

            Try
                _instructionsTextBox.Hide()
                _instructionsTextBox.Enabled = False
                ' Disposes the old editor controls in reverse order, for the same reason as in
                ' PopulateView.
                For index As Integer = CommandPanel.Controls.Count - 1 To 0 Step -1
                    CommandPanel.Controls(index).Dispose()
                Next
                CommandPanel.Controls.Clear()
                Dim sequenceCommandsNode As SelectedCommandsTreeNode = DirectCast(_commandSequenceTreeView.SelectedNode, SelectedCommandsTreeNode)
                Dim command As BaseCommand
                ' When the adapter returns no command, as for a condition node, the parent
                ' command's editor is shown instead and its id is remembered.
                command = _cycleAdapter.GetCommand(sequenceCommandsNode.commandInformation.CommandId)
                If Not command Is Nothing Then
                    command.ShowCommand(CommandPanel)
                    _currentCommandId = sequenceCommandsNode.commandInformation.CommandId
                Else
                    command = _cycleAdapter.GetCommand(DirectCast(sequenceCommandsNode.Parent, SelectedCommandsTreeNode).commandInformation.CommandId)
                    If Not command Is Nothing Then
                        command.ShowCommand(CommandPanel)
                        _currentCommandId = DirectCast(sequenceCommandsNode.Parent, SelectedCommandsTreeNode).commandInformation.CommandId
                    End If
                End If

            Catch ex As Exception
                ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
            End Try

        End If
    End Sub

    Private Sub _insertCommandButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _insertCommandButton.Click

        Try
            ' Nothing happens if no command type is selected in the combo.
            If _availableCommandsComboBox.SelectedIndex > -1 Then
                Dim itemData As ComboBoxItemData = DirectCast(_availableCommandsComboBox.SelectedItem, ComboBoxItemData)
                InsertCommand(CStr(itemData.itemData))
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _commandSequenceTreeView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _commandSequenceTreeView.DoubleClick
        Try
            ' Clearing the selection makes the next InsertCommand add the command without a
            ' reference command.
            _commandSequenceTreeView.SelectedNode = Nothing
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

#End Region

End Class
