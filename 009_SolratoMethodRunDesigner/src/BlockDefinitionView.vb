' Implements the block-editing panel of the method designer. A layout control lists the method's
' blocks, and the selected one is held as a BlockAdapter in _selectedBlock; its properties are
' shown in the detail controls and written back from them. UpdateBlockDetails copies the adapter
' into the controls. The event handlers copy user edits back into the adapter, or call
' MethodManager.Instance for structural changes (insert, copy, remove, move, cycle links,
' reoccurrence), and most then call RefreshAll to reload the cached lists and redraw the layout
' control. The instance flag _UIUpdateInProgress must be True whenever code, not the user, sets
' control values, because most handlers skip their write-back while it is set. Key-press handlers
' filter input as it is typed, and Validating/Validated on the name box enforce a non-empty, legal
' and unique name.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports log4net

''' <summary>
''' Every event handler in this class catches exceptions and passes them to ExceptionManager's
''' dialog with the parent form as owner, so a failing manager call is reported in a dialog instead
''' of leaving the handler.
''' </summary>
Public Class BlockDefinitionView

#Region " Constants "

    ''' <summary>
    ''' Prefixes for the error log entries written when UpdateBlockDetails meets a run order or
    ''' interval setting it does not recognise; the offending value is appended to the prefix.
    ''' </summary>
    Private Const UNKNOWN_RUN_ORDER_ENCOUNTERED As String = "An unknown run order was encountered: "
    Private Const UNKNOWN_REOCCURING_TYPE_ENCOUNTERED As String = "An unknown reoccurring type was encountered: "
    Private Const UNKNOWN_SENDER_IN As String = "Unknown/unexpected sender encountered in "

    ''' <summary>
    ''' Section name and message keys, passed in pairs to MessageManager.ShowDialog for the
    ''' validation and refusal messages this view shows.
    ''' </summary>
    Private Const _MESSAGE_SECTION As String = "enterVariablesViewMessages"
    Private Const _INVALID_VALUE_MESSAGE As String = "wrongDataFormat"
    Private Const _BLOCK_NAME_ALREADY_EXISTS_MESSAGE As String = "blockNameAlreadyExists"
    Private Const _ILLEGAL_CHARACTERS_MESSAGE As String = "illegalCharacters"
    Private Const _BLOCK_NAME_EMPTY As String = "blockNameEmpty"
    Private Const _UNABLE_TO_REMOVE_BLOCK_MESSAGE As String = "unableToRemoveBlock"
    Private Const _FAILED_CHANGING_REOCCURING_IN_MESSAGE As String = "failedChangingReoccuringIn"
    Private Const _NO_NESTED_REOCCURING_ALLOWED_MESSAGE As String = "noNestedReoccuringAllowed"
    Private Const _NO_REOCCURING_WHEN_HAVING_ONLY_ONE_BLOCK_MESSAGE As String = "noReoccuringWhenHavingOnlyOneBlock"

    ''' <summary>
    ''' Upper limit for the frequency ('every') spinner, applied in Initialize together with a
    ''' minimum of 1; NumericUpDown_ValueChanged rejects values outside these bounds before storing
    ''' them.
    ''' </summary>
    Private Const _MAX_REPEAT_EVERY_VALUE As Integer = 400

    Private Enum imageIndex
        Blank
        ReoccurringBlock
        NextBlock
    End Enum

#End Region

#Region " Variabels "

    ''' <summary>
    ''' Shared by all instances and reassigned by each instance's Initialize.
    ''' </summary>
    Private Shared _log As ILog

    ''' <summary>
    ''' Block id to block name, as the duplicate-name check shows: Key is compared with BlockId and
    ''' Value with the typed name. It is only as current as the last RefreshBlockIds, which runs in
    ''' RefreshAll and RefreshReoccurringInList.
    ''' </summary>
    Private _blockIds As KeyValueList
    ''' <summary>
    ''' Block types from the manager; their Values are the strings placed in the block type combo
    ''' box, and a block's BlockType is matched against those strings.
    ''' </summary>
    Private _blockTypes As SortedList
    ''' <summary>
    ''' The block being edited. It is Nothing until a block is selected, and most handlers check for
    ''' Nothing before touching it.
    ''' </summary>
    Private _selectedBlock As BlockAdapter

    Private Const HIDDEN_ROW_INFO_BLANK = "Blank"
    Private Const HIDDEN_COLUMN = 1
    Private Const FIRST_COLUMN_TO_USE As Int32 = 3
    ''' <summary>
    ''' Sentinel stored as itemData of the 'Not Connected' entry at index 0 of the cycle combo;
    ''' ConnectBlockToCycle treats it as 'disconnect only'.
    ''' </summary>
    Private Const CYCLE_NOT_CONNECTED = "NOT_CONNECTED"

#End Region

#Region " Components "

    ''' <summary>
    ''' Guard flag, True while code is setting control values. Handlers that write back to
    ''' _selectedBlock do nothing while it is set, so code that changes a control programmatically
    ''' wraps the change in True/False; this keeps the change from being saved or from starting
    ''' another manager call.
    ''' </summary>
    Private _UIUpdateInProgress As Boolean

    ''' <summary>
    ''' Gives the layout grid the focus so its selection becomes active, then hands focus back to
    ''' the control that had it, so the user's cursor is not moved.
    ''' </summary>
    Public Sub SetFocusInGridControl()
        Dim active As Control = MyBase.ActiveControl
        _blockLayoutControl.Focus()
        _blockLayoutControl.SetFocusInGrid()
        'Restore the active control
        If Not active Is Nothing Then
            active.Focus()
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because it fills and configures the controls that call
        ' creates.
        Initialize()
    End Sub

#End Region

#Region " Public Methods "

#End Region

#Region " Private Methods "

    Private Sub Initialize()
        ' Kept True for the whole setup so that control changes made here (spinner limits, cycle
        ' combo index, selection of the first block) are not treated as user edits.
        _UIUpdateInProgress = True

        ' The details panel stays disabled until UpdateBlockDetails shows a block.
        BlockDetailsState(False)

        _log = Solrato.LogManagement.LogManager.GetLogger([GetType])
        ' _blockTypes is reloaded on every RefreshAll, but the combo box items are filled only
        ' here.
        _blockTypes = MethodManager.Instance.GetBlockTypes()
        Dim blockType As DictionaryEntry

        ' Only the Values of the SortedList go into the combo box, in the list's key order;
        ' UpdateBlockDetails later finds a block's type by matching these strings.
        For Each blockType In _blockTypes
            _blockTypesComboBox.Items.Add(CType(blockType.Value, String))
        Next

        _blockLayoutControl.Initialize()
        ' The name length limit comes from the manager, so the text box accepts no longer name
        ' than that limit.
        _blockNameTextBox.MaxLength = MethodManager.Instance.MaxBlockNameLength
        ' Minimum 1 on all three spinners and a maximum of 400 on the frequency spinner;
        ' NumericUpDown_ValueChanged repeats the same range check before storing a value.
        _timesNumericUpDown.Minimum = 1
        _frequencyNumericUpDown.Minimum = 1
        _distributionNumericUpDown.Minimum = 1
        _frequencyNumericUpDown.Maximum = _MAX_REPEAT_EVERY_VALUE
        ' Must run before any block is shown, because UpdateBlockDetails selects index 0 of the
        ' cycle combo to mean 'Not Connected'.
        PrepareConnectedCycleComboBox()

        RefreshAll()

        'Fetch the block adapter for the first block if any exists
        Dim blocks As KeyValueList = MethodManager.Instance.FetchAllBlocks()
        ' With no blocks, _selectedBlock stays Nothing and the details panel stays disabled;
        ' otherwise the first listed block becomes the selection and is highlighted in the layout
        ' control.
        If Not blocks Is Nothing AndAlso blocks.Count > 0 Then
            _selectedBlock = MethodManager.Instance.FetchBlockAdapter(CType(blocks.Item(0).Key, String))
            _blockLayoutControl.SetSelectedBlock(_selectedBlock.BlockId)
        End If

        _UIUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Reloads the cached block list and block types, then redraws the layout control. Handlers
    ''' call this after changes that can alter names, order or structure, so the grid matches the
    ''' model.
    ''' </summary>
    Private Sub RefreshAll()
        RefreshBlockIds()
        RefreshBlockTypes()
        _blockLayoutControl.RefreshAll()
    End Sub

    Private Sub RefreshBlockIds()
        _blockIds = MethodManager.Instance.FetchAllBlocks()
    End Sub

    Private Sub RefreshBlockTypes()
        _blockTypes = MethodManager.Instance.GetBlockTypes()
    End Sub

    Private Sub PrepareBlockSettingsAppearance()
        If _selectedBlock Is Nothing Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Shows only the optional settings the selected block uses and stacks the visible ones from
    ''' the top: the first sits at 48 and each shown check box pushes the next item 32 lower.
    ''' Example: with normalize and refresh both used, normalize is at 48, refresh at 80, and the
    ''' buffer combo at 112 with its label at 115. It is called from UpdateBlockDetails while
    ''' _UIUpdateInProgress is True, so setting Checked and SelectedIndex here does not reach the
    ''' write-back handlers.
    ''' </summary>
    Private Sub PopulateBlockSettings()
        'Populate the items in the settings box with values from the block adapter object
        If _selectedBlock Is Nothing Then
            Exit Sub
        End If

        Dim currentTopPosition As Integer = 48

        'Adapter properties - useNormalizeOnTemperatureChange - bufferChange - refresh - temperatureChange.
        'Update the current form settings to these adapters properties

        'Temperature
        _temperatureTextBox.Text = _selectedBlock.TemperatureValue.ToString()

        'Normalize on temperature change
        If _selectedBlock.useNormalizeOnTemperatureChange Then
            Me._normalizeOnTemperatureChangeCheckBox.Checked = _selectedBlock.NormalizeOnTemperatureChangeValue
            Me._normalizeOnTemperatureChangeCheckBox.Enabled = True
            Me._normalizeOnTemperatureChangeCheckBox.Visible = True
            Me._normalizeOnTemperatureChangeCheckBox.Top = currentTopPosition
            currentTopPosition += 32
        Else
            Me._normalizeOnTemperatureChangeCheckBox.Enabled = False
            Me._normalizeOnTemperatureChangeCheckBox.Visible = False
        End If

        'Refresh
        If _selectedBlock.useRefresh Then
            Me._refreshCheckBox.Checked = _selectedBlock.RefreshValue
            Me._refreshCheckBox.Enabled = True
            Me._refreshCheckBox.Visible = True
            Me._refreshCheckBox.Top = currentTopPosition
            currentTopPosition += 32
        Else
            Me._refreshCheckBox.Enabled = False
            Me._refreshCheckBox.Visible = False
        End If

        'BufferChange
        If _selectedBlock.useBufferChange Then
            'Show a combo box with (A, B, none)
            Dim index As Integer = 0
            Me._bufferChangeComboBox.Items.Clear()

            ' Each available buffer value's Value string becomes an item. The item equal to the
            ' block's current BufferChangeVAlue is selected, and index 0 is used when none
            ' matches.
            For i As Integer = 0 To Me._selectedBlock.GetAvaliableBufferChangeValues().Count - 1
                Me._bufferChangeComboBox.Items.Add(CType(Me._selectedBlock.GetAvaliableBufferChangeValues().Item(i).Value, String))
                If Me._selectedBlock.BufferChangeVAlue.Equals(CType(Me._selectedBlock.GetAvaliableBufferChangeValues().Item(i).Value, String)) Then
                    index = i
                End If
            Next
            Me._bufferChangeComboBox.SelectedIndex = index
            Me._bufferChangeLabel.Visible = True
            Me._bufferChangeComboBox.Visible = True
            Me._bufferChangeComboBox.Enabled = True
            Me._bufferChangeLabel.Top = currentTopPosition + 3
            Me._bufferChangeComboBox.Top = currentTopPosition
        Else
            Me._bufferChangeLabel.Visible = False
            Me._bufferChangeComboBox.Visible = False
            Me._bufferChangeComboBox.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the whole details panel at once: disabled at startup and after a
    ''' removal, enabled whenever UpdateBlockDetails shows a block.
    ''' </summary>
    Private Sub BlockDetailsState(ByVal enabled As Boolean)
        _blockDetailsPanelPanel.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Only the frequency/distribution radio panel and the 'reoccurring in' combo follow the repeat
    ''' check box; the before/after check boxes and the spinners are not touched here.
    ''' </summary>
    Private Sub EnableReoccurrence(ByVal enableRepeat As Boolean)
        _freqDistrRadioButtonPanel.Enabled = enableRepeat
        _reoccurringInComboBox.Enabled = enableRepeat
    End Sub

    ''' <summary>
    ''' Copies the properties of _selectedBlock into the detail controls, with _UIUpdateInProgress
    ''' set so the control events it raises do not write back. Handlers also call it after a manager
    ''' change, to bring the controls back in line with the model. Throws BlockViewException when
    ''' the run order or interval setting is not one of the known enum values.
    ''' </summary>
    Private Sub UpdateBlockDetails()
        'Fetch the block for the given cell
        If _selectedBlock Is Nothing Then
            Exit Sub
        End If

        Dim block As BlockAdapter

        block = _selectedBlock

        _UIUpdateInProgress = True

        BlockDetailsState(True)

        _blockNameTextBox.Text = block.BlockName
        ' IndexOf returns -1 when the block's type string is not among the combo items, which
        ' leaves no type selected.
        _blockTypesComboBox.SelectedIndex = _blockTypesComboBox.Items.IndexOf(block.BlockType)

        'Select the connected cycle from the connect to combobox
        Dim connectedCycleId As String = block.CycleReference
        ' Index 0 is the 'Not Connected' entry added first by PrepareConnectedCycleComboBox. For a
        ' non-empty reference the loop selects the entry whose itemData equals the id; if none
        ' matches, the previous selection stays.
        If String.IsNullOrEmpty(connectedCycleId) Then
            _connectToCycleComboBox.SelectedIndex = 0
        Else
            Dim comboItem As ComboBoxItemData

            For i As Integer = 0 To _connectToCycleComboBox.Items.Count - 1
                comboItem = CType(_connectToCycleComboBox.Items(i), ComboBoxItemData)
                If String.Compare(CType(comboItem.itemData, String), connectedCycleId) = 0 Then
                    _connectToCycleComboBox.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

        PrepareBlockSettingsAppearance()
        PopulateBlockSettings()

        _timesNumericUpDown.Value = block.Times
        ' 'In order' can be chosen only when the block runs more than once. With Times = 1 the
        ' option is disabled, but its checked state is still set below from RunOrder.
        If _selectedBlock.Times > 1 Then
            _InOrderRadioButton.Enabled = True
        Else
            _InOrderRadioButton.Enabled = False
        End If

        If block.RunOrder = BlockAdapter.runOrderDefinition.runOrderOrder Then
            _InOrderRadioButton.Checked = True
        ElseIf block.RunOrder = BlockAdapter.runOrderDefinition.runOrderStep Then
            _stepRadioButton.Checked = True
        ElseIf block.RunOrder = BlockAdapter.runOrderDefinition.runOrderRandom Then
            _randomRadioButton.Checked = True
        Else
            _log.Error(UNKNOWN_RUN_ORDER_ENCOUNTERED & block.RunOrder.ToString())
            Throw New BlockViewException(BlockViewExceptionType.RunOrderDoesNotExist, block.RunOrder.ToString())
        End If

        ' For a reoccurring block the host list is rebuilt without the block itself before the
        ' current host is selected, so the block is never offered as its own host.
        If block.Reocurring Then
            _repeatAssayStepCheckBox.Checked = True

            EnableReoccurrence(True)

            RefreshReoccurringInList(block.BlockId)
            SetReoccurringInComboBox(block)

            _beforeCheckBox.Checked = block.First
            _afterCheckBox.Checked = block.Last
            ' Both spinner values are loaded whichever interval mode is active; only the enabled
            ' state shows which one applies.
            _frequencyNumericUpDown.Value = block.Every
            _distributionNumericUpDown.Value = block.Distribute
            ' The stored interval mode decides which spinner is enabled: 'every' uses the
            ' frequency spinner, 'distribute' the distribution spinner.
            If block.IntervalSettings = BlockAdapter.intervalStatus.statusEvery Then
                _frequencyRadioButton.Checked = True
                _frequencyNumericUpDown.Enabled = True
                _distributionNumericUpDown.Enabled = False
            ElseIf block.IntervalSettings = BlockAdapter.intervalStatus.statusDistribute Then
                _distributionRadioButton.Checked = True
                _frequencyNumericUpDown.Enabled = False
                _distributionNumericUpDown.Enabled = True
            Else
                _log.Error(UNKNOWN_REOCCURING_TYPE_ENCOUNTERED & block.IntervalSettings.ToString())
                Throw New BlockViewException(BlockViewExceptionType.ReoccuringTypeDowsNotExist, block.IntervalSettings.ToString())
            End If
        Else
            _repeatAssayStepCheckBox.Checked = False

            EnableReoccurrence(False)
        End If

        _UIUpdateInProgress = False
        Exit Sub
    End Sub

    ''' <summary>
    ''' Selects the combo entry whose itemData equals the adapter's reocurredInBlock. The index is
    ''' cleared first, so nothing stays selected when the host is not in the list or the reference
    ''' is Nothing, which String.Equals never matches. Callers set _UIUpdateInProgress around this
    ''' call so the selection change is not taken as the user choosing a new host.
    ''' </summary>
    Private Sub SetReoccurringInComboBox(ByVal adapter As BlockAdapter)
        _reoccurringInComboBox.SelectedIndex = -1
        For i As Integer = 0 To _reoccurringInComboBox.Items.Count - 1
            If CType(CType(_reoccurringInComboBox.Items(i), ComboBoxItemData).itemData, String) _
              .Equals(adapter.reocurredInBlock) Then
                _reoccurringInComboBox.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the 'reoccurring in' choices from a freshly loaded block list and returns how many
    ''' were added. A block qualifies only if it is not itself reoccurring and is not
    ''' excludeBlockId. Example: blocks A, B (reoccurring) and C, with C excluded, give just A and
    ''' return 1.
    ''' </summary>
    Private Function RefreshReoccurringInList(ByVal excludeBlockId As String) As Integer
        RefreshBlockIds()

        _reoccurringInComboBox.Items.Clear()
        _reoccurringInComboBox.DisplayMember = "visibleData"

        Dim block As BlockAdapter
        Dim blockInfo As ComboBoxItemData
        Dim validBlockCount As Integer = 0

        'Enter every block in the combobox list...
        For Each b As DictionaryEntry In _blockIds
            block = MethodManager.Instance.FetchBlockAdapter(CType(b.Key, String))

            'except for those that are themselves repeated...
            ' and the one which is excluded.
            If block.Reocurring = False And block.BlockId.Equals(excludeBlockId) = False Then
                blockInfo = New ComboBoxItemData
                blockInfo.visibleData = block.BlockName
                blockInfo.itemData = block.BlockId
                _reoccurringInComboBox.Items.Add(blockInfo)
                validBlockCount += 1
            End If
        Next

        Return validBlockCount
    End Function

    ''' <summary>
    ''' Fills the cycle combo once. The sentinel 'Not Connected' entry comes first, then one entry
    ''' per cycle, showing the cycle name (Value) and keeping the cycle id (Key) as itemData. Index
    ''' 0 is selected at the end, during Initialize while the guard flag is set.
    ''' </summary>
    Private Sub PrepareConnectedCycleComboBox()
        'Connected Block Adapter cycle
        _connectToCycleComboBox.DisplayMember = "visibleData"
        Dim cycleList As KeyValueList = MethodManager.Instance.FetchAllCycles()
        'Add a non connected choise...
        Dim cycleInfo As New ComboBoxItemData
        cycleInfo.visibleData = "Not Connected"
        cycleInfo.itemData = CYCLE_NOT_CONNECTED
        _connectToCycleComboBox.Items.Add(cycleInfo)

        For i As Integer = 0 To cycleList.Count - 1
            cycleInfo = New ComboBoxItemData
            cycleInfo.visibleData = CType(cycleList.Item(i).Value, String)
            cycleInfo.itemData = cycleList.Item(i).Key
            _connectToCycleComboBox.Items.Add(cycleInfo)
            cycleInfo = Nothing
        Next
        _connectToCycleComboBox.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Re-links the selected block. It is always disconnected first, then connected to cycleId
    ''' unless cycleId is the sentinel. The manager reports refusals through msgBuilder; a non-empty
    ''' builder is shown to the user, UpdateBlockDetails resets the combo to the link the model now
    ''' holds, and False is returned.
    ''' </summary>
    Private Function ConnectBlockToCycle(ByVal cycleId As String) As Boolean
        Dim msgBuilder As New Text.StringBuilder

        If _selectedBlock Is Nothing Then
            Exit Function
        End If

        'Disconnect the current block from the connected cycle.
        MethodManager.Instance.DisconnectBlockFromCycle(_selectedBlock.BlockId)

        'Connect the block to the selected cycle
        If Not cycleId.Equals(CYCLE_NOT_CONNECTED) Then
            MethodManager.Instance.ConnectBlockToCycle(_selectedBlock.BlockId, cycleId, msgBuilder)
            If msgBuilder.Length > 0 Then
                MessageBox.Show(Me.ParentForm, msgBuilder.ToString())
                UpdateBlockDetails()
                Return False
            End If
        End If

    End Function
    Private Function DisconnectBlockFromCycle() As Boolean
        If _selectedBlock Is Nothing Then
            Exit Function
        End If
        MethodManager.Instance.DisconnectBlockFromCycle(_selectedBlock.BlockId)
    End Function
    ''' <summary>
    ''' Returns False for keys that must pass through unfiltered: control characters 3, 22 and 24,
    ''' Backspace, Tab and Enter. True means the caller should check the character as part of a
    ''' name.
    ''' </summary>
    Private Function CommonKeyCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        If e.KeyChar = ChrW(3) Or _
                    e.KeyChar = ChrW(22) Or _
                    e.KeyChar = ChrW(24) Or _
                    e.KeyChar = Chr(Keys.Back) Or _
                    e.KeyChar = vbTab Or _
                    e.KeyChar = vbCr Then

            Return False

        End If

        Return True

    End Function

#End Region

#Region " Events "

    ''' <summary>
    ''' Creates a block in the model, makes it the selection and shows it, then refreshes and
    ''' selects it in the layout grid. Focus moves briefly to the grid so the selection takes, then
    ''' goes back to the previous control, or to the next enabled one if that control is disabled.
    ''' Finally the name box gets focus with its text selected, ready for a new name.
    ''' </summary>
    Private Sub _newBlockButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _newBlockButton.Click
        Try
            'Add a new block object to the database and keep a reference to it on the UI
            Dim newBlockId As String = MethodManager.Instance.InsertBlock()
            _selectedBlock = MethodManager.Instance.FetchBlockAdapter(newBlockId)

            UpdateBlockDetails()

            'Refresh datasources and synchrinize datastructures
            If _selectedBlock Is Nothing Then
                Throw New BlockViewException(BlockViewExceptionType.Undefined, "Add error handling in event handler for new block button!")
            End If
            RefreshAll()

            'Move focus to the newly added block in the cycle layout grid
            'Set Focus on Grid
            Dim active As Control = MyBase.ActiveControl
            _blockLayoutControl.Focus()
            _blockLayoutControl.SetSelectedBlock(newBlockId)

            'Restore the active control
            If active.Enabled Then
                Me.ActiveControl = active
            Else
                Me.SelectNextControl(active, True, False, True, True)
            End If

            'Set the focus on the newly added block name input textbox
            _blockNameTextBox.Focus()
            _blockNameTextBox.SelectAll()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the block to select after the removal, using the current order, before removing
    ''' anything. The only block leaves nothing selected, the first block hands over to the second,
    ''' and any other block hands over to its predecessor. Example: in A, B, C, removing B selects A
    ''' and removing A selects B. If the manager refuses the removal, a message is shown and the
    ''' view is left unchanged.
    ''' </summary>
    Private Sub _removeBlockButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _removeBlockButton.Click
        Try
            Dim blockRemoved As Boolean

            ' Stays Nothing when no case below matches. After a successful removal this id is
            ' fetched, and the layout grid selects it only if an adapter comes back.
            Dim blockIdToSelectAfterRemove As String = Nothing

            'Fetch all blocks from the db...
            Dim blocks As KeyValueList = MethodManager.Instance.FetchAllBlocks()

            'and if there are none...
            If blocks.Count = 0 Then
                'make sure there are none selected...
                _selectedBlock = Nothing
            ElseIf Not _selectedBlock Is Nothing Then
                'or - dynamically choose which block to set the focus on next!
                Dim selectedBlockIndex As Integer = blocks.IndexOf(_selectedBlock.BlockId)
                If selectedBlockIndex = 0 And blocks.Count = 1 Then
                    'if this is the only block in the method...
                    'set the selected block id to nul so that no block's
                    'settings are shown
                    blockIdToSelectAfterRemove = ""
                ElseIf selectedBlockIndex = 0 And blocks.Count >= 2 Then
                    'if this is the first block but there are other blocks in the method
                    'choose the next block (which will become the first)
                    blockIdToSelectAfterRemove = CType(blocks.Item(1).Key, String)
                ElseIf selectedBlockIndex >= 1 And blocks.Count >= 2 Then
                    'if this is not the first block in the method
                    'choose the previous block
                    blockIdToSelectAfterRemove = CType(blocks.Item(selectedBlockIndex - 1).Key, String)
                End If

                'Attempt to remove the selected block
                blockRemoved = MethodManager.Instance.RemoveBlock(_selectedBlock.BlockId)
                If Not blockRemoved Then
                    MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _UNABLE_TO_REMOVE_BLOCK_MESSAGE)
                    Exit Sub
                End If

                'Refresh the view
                RefreshAll()

                'Empty the block details when the block was removed
                If blockRemoved Then
                    ' Disabled so the removed block's values are not left editable;
                    ' UpdateBlockDetails enables the panel again when the next selection is shown.
                    BlockDetailsState(False)
                End If

                'Select the chosen block on the UI and synchrinize datastructures
                _selectedBlock = MethodManager.Instance.FetchBlockAdapter(blockIdToSelectAfterRemove)
                ' The layout control is told to select only a block the manager actually returned;
                ' otherwise _selectedBlock stays Nothing and the panel stays disabled.
                If Not _selectedBlock Is Nothing Then
                    _blockLayoutControl.SetSelectedBlock(blockIdToSelectAfterRemove)
                End If
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both move buttons, and the sender's identity picks the direction. The
    ''' grid is refreshed even when no block is selected.
    ''' </summary>
    Private Sub MoveBlockButtons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _moveBlockDownButton.Click, _moveBlockUpButton.Click
        Try
            'Move the selected block based on the pressed button
            If Not _selectedBlock Is Nothing Then
                If sender Is _moveBlockDownButton Then
                    MethodManager.Instance.MoveBlock(_selectedBlock.BlockId, MoveDirection.RunAfterNextBlock)
                ElseIf sender Is _moveBlockUpButton Then
                    MethodManager.Instance.MoveBlock(_selectedBlock.BlockId, MoveDirection.RunBeforePreviousBlock)
                End If
            End If

            'Refresh the view
            RefreshAll()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Duplicates the selected block through the manager and switches the selection to the copy.
    ''' After the refresh it selects the copy in the grid and puts the cursor in the name box for
    ''' renaming.
    ''' </summary>
    Private Sub _copyAssayStepButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _copyAssayStepButton.Click
        Try
            If _selectedBlock Is Nothing Then
                Exit Sub
            End If

            Dim insertedBlockId As String

            'Copy the selected block to the end of the block list
            insertedBlockId = MethodManager.Instance.CopyBlock(_selectedBlock.BlockId)
            _selectedBlock = MethodManager.Instance.FetchBlockAdapter(insertedBlockId)

            'Refresh the view
            RefreshAll()

            _blockLayoutControl.SetSelectedBlock(_selectedBlock.BlockId)

            'Set the focus on the newly added block name input textbox
            _blockNameTextBox.Focus()
            _blockNameTextBox.SelectAll()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the interval mode between 'distribute' and 'every'. Choosing 'every' rebuilds the
    ''' host list and reselects the current host under the guard flag, so the reselection does not
    ''' register as a host change. Outside a UI update, the before/after check boxes and both
    ''' spinners are then written to the adapter together and the view is refreshed.
    ''' </summary>
    Private Sub FrequencyDistributionRadioButtons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _distributionRadioButton.Click, _frequencyRadioButton.Click
        Try
            If _selectedBlock Is Nothing Then
                _log.Debug("Exiting _FrequencyDistributionRadioButtons_CheckedChanged because no block has been selected.")
                Exit Sub
            End If

            'Only allow the distribute or every option
            Dim block As BlockAdapter = _selectedBlock

            ' Click is raised for each button; testing Checked means only the button that ended up
            ' selected changes the setting.
            If sender Is _distributionRadioButton AndAlso CType(sender, RadioButton).Checked Then
                block.IntervalSettings = BlockAdapter.intervalStatus.statusDistribute
                _frequencyNumericUpDown.Enabled = False
                _distributionNumericUpDown.Enabled = True
            ElseIf sender Is _frequencyRadioButton AndAlso CType(sender, RadioButton).Checked Then
                'Refresh the reoccurringInComboBox list (handles blocks)
                RefreshReoccurringInList(block.BlockId)
                _frequencyNumericUpDown.Enabled = True
                _distributionNumericUpDown.Enabled = False
                If _UIUpdateInProgress Then
                    SetReoccurringInComboBox(block)
                Else
                    _UIUpdateInProgress = True
                    SetReoccurringInComboBox(block)
                    _UIUpdateInProgress = False
                End If
                block.IntervalSettings = BlockAdapter.intervalStatus.statusEvery
            End If

            If Not _UIUpdateInProgress Then
                block.First = _beforeCheckBox.Checked
                block.Last = _afterCheckBox.Checked
                block.Every = Convert.ToInt32(_frequencyNumericUpDown.Value)
                block.Distribute = Convert.ToInt32(_distributionNumericUpDown.Value)

                RefreshAll()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _blockTypesComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _blockTypesComboBox.SelectedValueChanged
        Try
            ' SelectedItem is the chosen type string; it is stored as it is and comes from the
            ' strings loaded from _blockTypes.
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                'Update the block type according to the changed block type list
                _selectedBlock.BlockType = CType(_blockTypesComboBox.SelectedItem, String)

                RefreshAll()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps focus in the name box, by cancelling, until the name is non-empty, passes
    ''' BlockAdapter.VerifyBlockName, and differs from every other block's name. The comparison is
    ''' case-sensitive and skips the selected block by id: with blocks 'Wash' and 'Read', renaming
    ''' Read to 'Wash' is refused, while 'wash' or 'Read' is accepted. This check also covers pasted
    ''' text, which the key-press filter lets through.
    ''' </summary>
    Private Sub _blockNameTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _blockNameTextBox.Validating
        Try
            'Cancel if name is already defined
            Dim block As DictionaryEntry
            Dim nameExists As Boolean

            If String.IsNullOrEmpty(_blockNameTextBox.Text) Then
                MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _BLOCK_NAME_EMPTY)
                e.Cancel = True
                Exit Sub
            ElseIf Not BlockAdapter.VerifyBlockName(_blockNameTextBox.Text) Then
                MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _ILLEGAL_CHARACTERS_MESSAGE)
                e.Cancel = True
                Exit Sub
            End If

            ' Depends on _blockIds being current; RefreshAll reloads it after each rename, so
            ' names changed earlier are included.
            For Each block In _blockIds
                'If comparing name with all blocks except block to be changed...
                If String.Compare(CType(block.Key, String), _selectedBlock.BlockId) <> 0 Then
                    If _blockNameTextBox.Text.Equals(CType(block.Value, String)) Then
                        nameExists = True
                    End If
                End If
            Next

            Try
                If nameExists Then
                    MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _BLOCK_NAME_ALREADY_EXISTS_MESSAGE)
                    e.Cancel = True
                End If
            Catch
                _log.Warn("No block selected when leaving block name text box. Name update failed.")
            End Try

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised only when Validating did not cancel, so the text here has passed the checks; the name
    ''' is written only when it differs, which avoids a needless refresh of the layout control.
    ''' </summary>
    Private Sub _blockNameTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _blockNameTextBox.Validated
        Try
            If Not _selectedBlock.BlockName.Equals(_blockNameTextBox.Text) Then
                _selectedBlock.BlockName = _blockNameTextBox.Text
                RefreshAll()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks each typed character with the same VerifyBlockName rule used on the whole name, and a
    ''' rejected character is swallowed with a beep. Keys that CommonKeyCheck exempts, including the
    ''' paste key, go through unchecked and are covered later by Validating.
    ''' </summary>
    Private Sub _blockNameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _blockNameTextBox.KeyPress
        Try
            If Not CommonKeyCheck(sender, e) Then
                Exit Sub
            ElseIf Not BlockAdapter.VerifyBlockName(CType(e.KeyChar, String)) Then
                e.Handled = True
                Beep()
                Exit Sub
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Before and after map to the adapter's First and Last flags; one handler serves both, told
    ''' apart by sender.
    ''' </summary>
    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _beforeCheckBox.CheckedChanged, _afterCheckBox.CheckedChanged
        Try
            'Update the block times to pre- and/or post define
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                If sender Is _afterCheckBox Then
                    _selectedBlock.Last = _afterCheckBox.Checked
                ElseIf sender Is _beforeCheckBox Then
                    _selectedBlock.First = _beforeCheckBox.Checked
                Else
                    _log.Warn("Unknown sender to CheckBox_CheckedChanged. Sender type is " + sender.GetType().ToString())
                End If

                RefreshAll()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on both ValueChanged and Leave for the three spinners, so a value is stored as it
    ''' changes and stored again when focus leaves. Each value is range-checked against the
    ''' spinner's own Minimum and Maximum. A value out of range shows a message and puts the
    ''' adapter's stored value back into the text, and conversion errors show the same message. The
    ''' view is refreshed afterwards in every case.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _frequencyNumericUpDown.Leave, _timesNumericUpDown.Leave, _distributionNumericUpDown.Leave, _frequencyNumericUpDown.ValueChanged, _timesNumericUpDown.ValueChanged, _distributionNumericUpDown.ValueChanged
        Try
            'Update the reoccuring in register according to user input
            Dim value As Integer
            Dim numericUpDownControl As NumericUpDown = CType(sender, NumericUpDown)

            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then

                Try
                    value = Convert.ToInt32(numericUpDownControl.Value)
                    If sender Is _timesNumericUpDown Then
                        'Make sure number is within range
                        If value < _timesNumericUpDown.Minimum Or _
                            value > _timesNumericUpDown.Maximum Then
                            MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _INVALID_VALUE_MESSAGE)
                            _timesNumericUpDown.Text = _selectedBlock.Times.ToString()
                        Else
                            ' Times is stored before UpdateBlockDetails reloads the panel, so the
                            ' reload reflects the new count.
                            _selectedBlock.Times = value
                            UpdateBlockDetails()
                            If _selectedBlock.Times > 1 Then
                                _InOrderRadioButton.Enabled = True
                            Else
                                _InOrderRadioButton.Enabled = False
                            End If
                        End If

                    ElseIf sender Is _distributionNumericUpDown Then
                        'Make sure number is within range
                        If value < _distributionNumericUpDown.Minimum Or _
                        value > _distributionNumericUpDown.Maximum Then
                            MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _INVALID_VALUE_MESSAGE)
                            _distributionNumericUpDown.Text = _selectedBlock.Distribute.ToString()
                        Else
                            _selectedBlock.Distribute = value
                        End If

                    ElseIf sender Is _frequencyNumericUpDown Then
                        'Make sure number is within range
                        If value < _frequencyNumericUpDown.Minimum Or _
                        value > _frequencyNumericUpDown.Maximum Then
                            MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _INVALID_VALUE_MESSAGE)
                            _frequencyNumericUpDown.Text = _selectedBlock.Every.ToString()
                        Else
                            _selectedBlock.Every = value
                        End If
                    Else
                        _log.Warn("Unknown sender to NumericUpDown_ValueChanged. Sender type is " + sender.GetType().ToString())
                    End If

                Catch ex As Exception
                    MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _INVALID_VALUE_MESSAGE)
                End Try
                RefreshAll()
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the block to a new host only when the chosen host id differs from the current one; on
    ''' success the panel and grid are reloaded, and a refused move shows a message.
    ''' </summary>
    Private Sub _reoccurringInComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reoccurringInComboBox.SelectedValueChanged
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                If String.Compare(_selectedBlock.reocurredInBlock, CType(CType(_reoccurringInComboBox.SelectedItem, ComboBoxItemData).itemData, String)) <> 0 Then
                    If MethodManager.Instance.SetBlockAsReoccurring(_selectedBlock.BlockId, CType(CType(_reoccurringInComboBox.SelectedItem, ComboBoxItemData).itemData, String)) Then
                        UpdateBlockDetails()
                        RefreshAll()
                    Else
                        MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _FAILED_CHANGING_REOCCURING_IN_MESSAGE)
                    End If
                End If
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the run order the user chose. Click fires on the clicked button, and the Checked test
    ''' limits the change to the button that is now selected.
    ''' </summary>
    Private Sub RunOrderRadioButtons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stepRadioButton.Click, _InOrderRadioButton.Click, _randomRadioButton.Click
        Try
            Dim radioButtonSender As RadioButton = CType(sender, RadioButton)
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                If radioButtonSender Is _InOrderRadioButton And radioButtonSender.Checked Then
                    _selectedBlock.RunOrder = BlockAdapter.runOrderDefinition.runOrderOrder
                ElseIf radioButtonSender Is _randomRadioButton And radioButtonSender.Checked Then
                    _selectedBlock.RunOrder = BlockAdapter.runOrderDefinition.runOrderRandom
                ElseIf radioButtonSender Is _stepRadioButton And radioButtonSender.Checked Then
                    _selectedBlock.RunOrder = BlockAdapter.runOrderDefinition.runOrderStep
                End If

                RefreshAll()
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the selected entry's itemData, a cycle id or the 'Not Connected' sentinel, to
    ''' ConnectBlockToCycle, then refreshes whether or not the connection succeeded.
    ''' </summary>
    Private Sub _connectToCycleComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _connectToCycleComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                Dim cycleInfo As ComboBoxItemData

                'Fetch the selected item data from the drop down list.
                cycleInfo = CType(_connectToCycleComboBox.Items(_connectToCycleComboBox.SelectedIndex), ComboBoxItemData)
                ConnectBlockToCycle(CType(cycleInfo.itemData, String))

                RefreshAll()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This handler and the two after it write a single setting straight to the adapter, without
    ''' refreshing the layout control.
    ''' </summary>
    Private Sub _normalizeOnTemperatureChangeCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _normalizeOnTemperatureChangeCheckBox.CheckedChanged
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                'update selected cell for user specification
                _selectedBlock.NormalizeOnTemperatureChangeValue = _normalizeOnTemperatureChangeCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _refreshCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _refreshCheckBox.CheckedChanged
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                'update selected cell for user specification
                _selectedBlock.RefreshValue = _refreshCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _bufferChangeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _bufferChangeComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                'update selected cell for user specification
                _selectedBlock.BufferChangeVAlue = CType(_bufferChangeComboBox.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The temperature is stored when the box loses focus. Text that CInt cannot convert, such as
    ''' an empty box or a number too large for an Integer, shows the invalid-value message and
    ''' leaves the adapter unchanged.
    ''' </summary>
    Private Sub _temperatureTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _temperatureTextBox.LostFocus
        Try
            If Not _UIUpdateInProgress And Not _selectedBlock Is Nothing Then
                Try
                    Dim temp As Integer = CInt(Me._temperatureTextBox.Text)
                    _selectedBlock.TemperatureValue = temp

                Catch ex As Exception
                    MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _INVALID_VALUE_MESSAGE)
                End Try
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ticking the box makes the selected block reoccurring. This is refused with a message when
    ''' the block is already related to other blocks or is the only block, and a refusal unticks the
    ''' box under the guard flag so the unticking does not run the top-level branch. On success the
    ''' host list is rebuilt without the block and its host is selected under the guard, then the
    ''' panel and grid are reloaded. When the user unticks the box, the manager makes the block top
    ''' level again.
    ''' </summary>
    Private Sub _repeatAssayStepCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _repeatAssayStepCheckBox.CheckedChanged
        Try
            If _repeatAssayStepCheckBox.Checked Then
                'Only fire the reoccurring logic when not in UI update mode.
                If Not _UIUpdateInProgress Then
                    'Verify that the selected block is not related to other blocks
                    If MethodManager.Instance.AnyRelatedBlock(_selectedBlock.BlockId) Then
                        MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _NO_NESTED_REOCCURING_ALLOWED_MESSAGE)
                        _UIUpdateInProgress = True
                        _repeatAssayStepCheckBox.Checked = False
                        _UIUpdateInProgress = False
                        Exit Sub
                    End If

                    'Handle certain special cases:
                    'When there is only one block in the method
                    If MethodManager.Instance.FetchAllBlocks().Count = 1 Then
                        MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _NO_REOCCURING_WHEN_HAVING_ONLY_ONE_BLOCK_MESSAGE)
                        _UIUpdateInProgress = True
                        _repeatAssayStepCheckBox.Checked = False
                        _UIUpdateInProgress = False
                        Exit Sub
                    End If

                    'Set the new value
                    If Not MethodManager.Instance.SetBlockAsReoccurring(_selectedBlock.BlockId) Then
                        _log.Error("RadioButton_CheckedChanged: Failed to set block as reoccurring in default selected block. BlockId=" + _selectedBlock.BlockId + " ReoccurIn=" + CType(CType(Me._reoccurringInComboBox.SelectedItem, ComboBoxItemData).itemData, String))
                        Throw New DesignerException("RadioButton_CheckedChanged: Failed to set block as reoccurring in default selected block.")
                    End If

                    'Completely refresh the roccuringInComboBox to make sure not trying to self reference.
                    RefreshReoccurringInList(_selectedBlock.BlockId)
                    If Not _UIUpdateInProgress Then
                        'Prevent diffrent reaction to events from the selected index event.
                        _UIUpdateInProgress = True
                        SetReoccurringInComboBox(_selectedBlock)
                        _UIUpdateInProgress = False
                    Else
                        SetReoccurringInComboBox(_selectedBlock)
                    End If

                    If Not _UIUpdateInProgress Then
                        UpdateBlockDetails()
                        RefreshAll()
                    End If
                End If
            Else
                If Not _UIUpdateInProgress Then
                    'Set the block to nonreoccuring. Let the MethodManager handle nested reoccuring...
                    MethodManager.Instance.SetBlockAsTopLevel(_selectedBlock.BlockId)
                    UpdateBlockDetails()
                    RefreshAll()
                End If
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The layout control reports the newly selected adapter, which becomes the edited block, and
    ''' the panel is reloaded. A Nothing adapter leaves the values shown before in place, because
    ''' UpdateBlockDetails returns early.
    ''' </summary>
    Private Sub _blockLayoutControl_SelectedBlockChanged(ByVal blockAdapterItem As BlockAdapter) Handles _blockLayoutControl.SelectedBlockChanged
        Try
            'Synchronize the selectedblock object with the current block selection in the tree
            _selectedBlock = blockAdapterItem
            UpdateBlockDetails()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Allows only the digits 0-9 in the three spinners, plus Backspace, Tab and control characters
    ''' 3 and 24. For character 22 the clipboard text is checked, and the key press is marked
    ''' handled with a beep unless that text is made only of digits: '250' passes, while '25a' or
    ''' '-5' is blocked. Setting Handled is what stops a character from reaching the control.
    ''' </summary>
    Private Sub _distributionNumericUpDown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _timesNumericUpDown.KeyPress, _frequencyNumericUpDown.KeyPress, _distributionNumericUpDown.KeyPress
        Try
            Dim validChars As String = "0123456789"
            If e.KeyChar = ChrW(22) Then
                Dim key As String = CType(Clipboard.GetDataObject().GetData(DataFormats.Text), String)

                If key Is Nothing Then
                    e.Handled = True
                    Beep()
                    Exit Sub
                Else
                    For i As Integer = 0 To key.Length - 1 Step 1
                        If validChars.IndexOf(key.Substring(i, 1)) = -1 Then
                            e.Handled = True
                            Beep()
                            Exit Sub
                        End If
                    Next
                End If
                Exit Sub
            ElseIf e.KeyChar = ChrW(3) Or _
                    e.KeyChar = ChrW(24) Then

                Exit Sub

            ElseIf e.KeyChar = Chr(Keys.Back) Or _
                    e.KeyChar = vbTab Then
                Exit Sub
            ElseIf validChars.IndexOf(e.KeyChar) = -1 Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the simulated run list as a modal dialog; Using disposes the form once the dialog
    ''' closes.
    ''' </summary>
    Private Sub _simulateCycleRunList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _simulateCycleRunList.Click
        Try
            Using frm As New SimulatedCycleRunList()
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same digit-only filter as the spinners to the temperature box, so a minus sign
    ''' or decimal point cannot be typed; LostFocus then converts the text with CInt.
    ''' </summary>
    Private Sub _temperatureTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _temperatureTextBox.KeyPress
        Try
            Dim validChars As String = "0123456789"
            If e.KeyChar = ChrW(22) Then
                Dim key As String = CType(Clipboard.GetDataObject().GetData(DataFormats.Text), String)

                If key Is Nothing Then
                    e.Handled = True
                    Beep()
                    Exit Sub
                Else
                    For i As Integer = 0 To key.Length - 1 Step 1
                        If validChars.IndexOf(key.Substring(i, 1)) = -1 Then
                            e.Handled = True
                            Beep()
                            Exit Sub
                        End If
                    Next
                End If
                Exit Sub
            ElseIf e.KeyChar = ChrW(3) Or _
                    e.KeyChar = ChrW(24) Then

                Exit Sub

            ElseIf e.KeyChar = Chr(Keys.Back) Or _
                    e.KeyChar = vbTab Then
                Exit Sub
            ElseIf validChars.IndexOf(e.KeyChar) = -1 Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

End Class
