Option Explicit On 

Imports System.ComponentModel
Imports System.Text.RegularExpressions

Imports Solrato.S200.Control.ApplicationManagement


'''<summary>
''' Class that represents the methods dialog box.
''' Is used to manipulate custom methods.
'''</summary>
Friend Class CustomMethodsDialogBox

    '''<summary>
    ''' Contains the custom methods object.
    '''</summary>
    Private _customMethods As CustomMethods

    '''<summary>
    ''' Contains the chip. One custom methods object
    '''is only possible for one particular chip.
    '''</summary>
    Private _useChip As Chip

    '''<summary>
    ''' Show the dialog box modally.
    '''</summary>
    '''<param name="parent">The parent that the menu may have.</param>
    '''<param name="useChip">The chip that will be immobilized.</param>
    '''<returns>The object containing the information about all custom methods
    '''only if OK is clicked, else Nothing</returns>
    Shared Function DoModal(ByVal parent As System.Windows.Forms.Form, ByVal useChip As Chip) As CustomMethods

        Dim box As CustomMethodsDialogBox
        Dim buttonClicked As System.Windows.Forms.DialogResult

        box = New CustomMethodsDialogBox
        box.Icon = ControlSoftware.MainForm.Icon
        box.InitializeDialog(useChip)
        buttonClicked = box.ShowDialog(parent)
        If buttonClicked = DialogResult.OK Then
            ' _customMethods is handed back only when OK was set, which happens only after
            ' CommitChanges.
            DoModal = box._customMethods
        Else
            DoModal = Nothing
        End If
    End Function

    '''<summary>
    ''' The constructor. Sets the height of the items in the methods list.
    '''</summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The list box is OwnerDrawFixed, so every row gets this one height. It is measured
        ' once, before any item is added, to fit what Method.DrawItem paints.
        Dim g As Graphics = Me.CreateGraphics
        _methodsListBox.ItemHeight = Method.MeasureItemHeight(g, _methodsListBox.Font)
        g.Dispose()
    End Sub

    '''<summary>
    ''' Initializes the dialog box.
    '''</summary>
    Private Sub InitializeDialog(ByVal useChip As Chip)

        Me._useChip = useChip
        ' MaxLength limits only what the user types. Names set from code are checked by
        ' VerifyName when OK is clicked.
        Me._nameTextBox.MaxLength = Method.MAX_NAME_LENGTH
        Me._customMethods = New CustomMethods(WizardService_gb.PropertyBags)
        Me.UpdateMethodsList(Nothing)
        Me.UpdateUserInterface()
        ' Change detection starts only after the list has been filled, so the setup above
        ' comes before the point from which IsChanged is judged when the dialog is cancelled.
        Me._customMethods.StartTemporaryChangeDetection()
    End Sub

    '''<summary>
    ''' Update the methods list with the new contents.
    '''</summary>
    '''<param name="selectMethod">The method to select in the list.</param>
    Private Sub UpdateMethodsList(ByVal selectMethod As Method)
        Dim arraySize As Integer
        Dim listMethod As Method
        Dim methods() As Method
        Dim index As Integer

        '' Create a combined list of both common and custom methods
        arraySize = _useChip.Methods.Count + Me._customMethods.Count
        ' With no methods at all the list is simply emptied and nothing is selected.
        If arraySize <= 0 Then
            Me._methodsListBox.Items.Clear()
            Exit Sub
        End If
        ' Standard and custom methods share one sorted array. For example, 3 chip methods and
        ' 2 custom methods fill methods(0) to methods(4). Array.Sort needs Method to be
        ' comparable.
        ReDim methods(arraySize - 1)
        index = 0

        ' Add the standard methods
        For Each listMethod In _useChip.Methods
            methods(index) = listMethod
            index += 1
        Next

        ' Add the custom methods
        For Each listMethod In _customMethods
            methods(index) = listMethod
            index += 1
        Next

        ' Sort the method list
        Array.Sort(methods)

        ' Update the data in the list control
        With _methodsListBox
            .Items.Clear()
            .Items.AddRange(methods)
            If Not (selectMethod Is Nothing) Then
                ' Setting SelectedItem raises SelectedIndexChanged, which fills the name box
                ' and command list. The match is by instance, so the passed Method must be one
                ' of the listed objects.
                _methodsListBox.SelectedItem = selectMethod  '' this will update the list view
            Else
                ' Without a selection nothing else clears the name box and command list, so
                ' they are emptied here.
                Me._nameTextBox.Text = ""
                Me._methodListView.Items.Clear()
            End If
        End With
    End Sub

    '''<summary>
    ''' Fill the method list view.
    '''</summary>
    '''<param name="currentMethod">The method whose commands are shown</param>
    '''<param name="updateColumns">Recalculates the width of the columns</param>
    Private Sub FillMethodListView(ByVal currentMethod As Method, ByVal updateColumns As Boolean)

        Dim listItem As ListViewItem

        Dim com As CommandBase
        Dim col As ColumnHeader

        Dim field1 As String
        Dim field2 As String
        Dim field3 As String
        Dim field4 As String

        ' EndUpdate sits in Finally so that the list view redraws even if filling throws.
        Try
            Me._methodListView.BeginUpdate()

            '' Change the column width
            If updateColumns Then
                With _methodListView.Columns
                    .Clear()
                    ' Width -2 sizes a column to its header and -1 sizes it to its widest
                    ' item. Once the items are in, all columns are set to -2 below.
                    .Add("", -2, HorizontalAlignment.Left)
                    .Add("Command", -1, HorizontalAlignment.Left)
                    .Add("Solution", -1, HorizontalAlignment.Left)
                    .Add("Contact Time (s)", -2, HorizontalAlignment.Right)
                    .Add("Flow Rate (µl/min)", -2, HorizontalAlignment.Right)
                    .Add("", -2, HorizontalAlignment.Right)
                End With
            End If

            '' Add the content
            field1 = Nothing
            field2 = Nothing
            field3 = Nothing
            field4 = Nothing
            With _methodListView.Items
                .Clear()
                For Each com In currentMethod
                    com.GetUserInterfaceDisplayFields(field1, field2, field3, field4)
                    ' The numeric value of CommandType is used as the image index into
                    ' _imageList, so the enum values and the image order must stay aligned.
                    ' The same images back the Inject (0), Pre-conc (2), Mix (3) and Wash (4)
                    ' buttons.
                    listItem = .Add("", CInt(com.CommandType))
                    listItem.SubItems.AddRange(New String() {field1, field2, field3, field4})
                    listItem.Tag = com
                Next
            End With

            '' Update the width if this is the first time
            If updateColumns Then
                For Each col In _methodListView.Columns
                    col.Width = -2
                Next
            End If

        Finally
            Me._methodListView.EndUpdate()
        End Try
    End Sub

    '''<summary>
    ''' Update the method list view. It will not change the select and focused
    '''command if possible.
    '''</summary>
    '''<param name="currentMethod">The method with the commands</param>
    '''<param name="updateColumns">Recalculates the width of the columns</param>
    Public Sub UpdateMethodListView( _
                                    ByVal currentMethod As Method, _
                                    ByVal updateColumns As Boolean)

        Dim index As Integer
        Dim isSelectCommand As Boolean
        Dim listItem As ListViewItem

        '' Check if an item is selected
        isSelectCommand = (_methodListView.SelectedIndices.Count > 0)
        ' MultiSelect is off, so at most one command is selected and only its index needs to
        ' be kept.
        If isSelectCommand Then index = _methodListView.SelectedIndices(0)

        Me.FillMethodListView(currentMethod, updateColumns)

        '' Reset the selection
        If isSelectCommand AndAlso _methodListView.Items.Count > 0 Then
            ' Clamps the remembered row when the list got shorter. For example, deleting the
            ' last of 4 commands turns index 3 into 2.
            If index >= _methodListView.Items.Count Then
                index = _methodListView.Items.Count - 1
            End If
            listItem = _methodListView.Items(index)
            listItem.Selected = True
            listItem.Focused = True
        End If
    End Sub

    '''<summary>
    ''' Select a particular command in the command list view
    '''</summary>
    '''<param name="command">The command to select</param>
    Public Sub SelectCommand(ByVal command As CommandBase)

        Dim listItem As ListViewItem
        Dim focusedControl As System.Windows.Forms.Control

        ' The active control is captured before the item is selected so that focus can be
        ' handed back to it afterwards.
        focusedControl = Me.ActiveControl
        For Each listItem In _methodListView.Items
            ' Commands are matched by reference, so the exact instance stored in Tag must be
            ' passed.
            If listItem.Tag Is command Then
                listItem.Focused = True
                listItem.Selected = True
                Try ' This is necessary sometimes depending on the state of the control.
                    If focusedControl Is Nothing Then Exit Sub
                    focusedControl.Focus()
                    Exit Sub
                Catch ex As Exception
                    Exit Sub
                End Try
            End If
        Next
    End Sub

    '''<summary>
    ''' Update the controls
    '''</summary>
    Private Sub UpdateUserInterface()

        Dim currentMethod As Method
        Dim isCommand As Boolean
        Dim currentCommand As CommandBase

        '' Update the toolbar buttons
        currentMethod = Nothing
        If Not (_methodsListBox.SelectedItem Is Nothing) Then
            currentMethod = DirectCast(_methodsListBox.SelectedItem, Method)
            ' Only custom methods are editable. Standard chip methods leave the name box and
            ' command list disabled, and every command button below depends on that list's
            ' Enabled state.
            Me._nameTextBox.Enabled = currentMethod.IsCustomMethod
            Me._methodListView.Enabled = currentMethod.IsCustomMethod
        Else
            Me._nameTextBox.Enabled = False
            Me._methodListView.Enabled = False
        End If
        Me._copyMethodButton.Enabled = (Not (currentMethod Is Nothing))
        Me._deleteMethodButton.Enabled = ((Not (currentMethod Is Nothing)) AndAlso currentMethod.IsCustomMethod)

        '' Get a command
        isCommand = (Me._methodListView.SelectedItems.Count > 0)
        ' A selection left in a disabled list view, as for a standard method, does not count
        ' as a selected command.
        If Not Me._methodListView.Enabled Then isCommand = False
        currentCommand = Nothing
        If isCommand Then currentCommand = _
            DirectCast(Me._methodListView.SelectedItems(0).Tag, CommandBase)

        '' Update the edit and delete button
        Me._preConcButton.Enabled = (_methodListView.Enabled AndAlso Not currentMethod.IsPreconcPresent)
        Me._injectButton.Enabled = (_methodListView.Enabled)
        Me._mixButton.Enabled = (_methodListView.Enabled)
        Me._washButton.Enabled = (_methodListView.Enabled)
        ' Ligand-inject and pre-concentration commands cannot be edited. Of the two, only
        ' ligand-inject commands cannot be deleted.
        Me._editButton.Enabled = ((_methodListView.Enabled AndAlso (Not (currentCommand Is Nothing))) AndAlso (currentCommand.CommandType <> CommandTypes.LigandInject) AndAlso (currentCommand.CommandType <> CommandTypes.PreConcentration))
        Me._deleteButton.Enabled = ((_methodListView.Enabled AndAlso (Not (currentCommand Is Nothing))) AndAlso (currentCommand.CommandType <> CommandTypes.LigandInject))

        '' Update the move up and move down button
        Dim firstSelected As Boolean = False
        Dim lastSelected As Boolean = False
        If isCommand Then
            ' With single selection, checking whether the first or last row is selected tells
            ' whether the command is already at that end.
            firstSelected = _methodListView.Items.Item(0).Selected
            lastSelected = _methodListView.Items.Item(_methodListView.Items.Count - 1).Selected
        End If
        Me._moveUpButton.Enabled = ((_methodListView.Enabled AndAlso isCommand) AndAlso (Not firstSelected))
        Me._moveDownButton.Enabled = ((_methodListView.Enabled AndAlso isCommand) AndAlso (Not lastSelected))
    End Sub

    '''<summary>
    ''' Draw the specified ITEM in the method list box.
    '''</summary>
    Private Sub _methodsListBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _methodsListBox.DrawItem
        Try
            e.DrawBackground()
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.DrawFocusRectangle()
            End If

            '' Draw the text
            If (e.Index >= 0) Then
                ' e.Index is -1 when there is no item to draw, and then only the background
                ' and focus are painted.
                Dim itemMethod As Method = _
                    DirectCast(_methodsListBox.Items(e.Index), Method)
                Dim isEnabled As Boolean
                isEnabled = Not ((e.State And _
                    DrawItemState.Disabled) = DrawItemState.Disabled)
                itemMethod.DrawItem(e.Graphics, _
                    _methodsListBox.Font, e.ForeColor, e.Bounds, isEnabled)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The selection of the method list box changed. Update the list view.
    '''</summary>
    Private Sub _methodsListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _methodsListBox.SelectedIndexChanged
        Dim methodObj As Method

        Try
            If _methodsListBox.SelectedItem Is Nothing Then
                Me._nameTextBox.Text = ""
                Me._methodListView.Items.Clear()
                Me.UpdateUserInterface()
                Exit Sub
            End If
            methodObj = DirectCast(_methodsListBox.SelectedItem, Method)
            Me._nameTextBox.Text = methodObj.Name
            Me.FillMethodListView(methodObj, True)
            Me.UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Generate a unique name for the method and add is to the list.
    '''</summary>
    Private Sub _newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _newButton.Click
        Dim methodName As String
        Dim newMethod As Method

        Try
            methodName = "Custom 1"

            methodName = Me._customMethods.GenerateUniqueMethodName(methodName, Nothing)
            newMethod = New Method(methodName)
            Me._customMethods.Add(newMethod)
            Me.UpdateMethodsList(newMethod)
            Me.UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Copy the selected method of the method list. The name will be changed
    '''if necessary.
    '''</summary>
    Private Sub _copyMethodButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _copyMethodButton.Click
        Dim currentMethod As Method
        Dim newMethod As Method
        Dim methodName As String
        Dim newName As String

        Try
            If _methodsListBox.SelectedItem Is Nothing Then Exit Sub
            currentMethod = DirectCast(_methodsListBox.SelectedItem, Method)

            ' Remove any copy information from the name
            methodName = Regex.Replace(currentMethod.Name, "Copy\s+of\s+", "", RegexOptions.IgnoreCase)
            ' A name that was nothing but the prefix would strip to empty, so the full
            ' original name is kept. "Copy of " then yields "Copy of Copy of ".
            If methodName.Trim = "" Then
                methodName = currentMethod.Name
            End If

            newName = Me._customMethods.GenerateUniqueMethodName("Copy of " & methodName, Nothing)
            ' Cloning as a custom method lets a standard chip method be copied into an
            ' editable one.
            newMethod = currentMethod.CloneAsCustomMethod
            newMethod.Name = newName
            Me._customMethods.Add(newMethod)
            Me.UpdateMethodsList(newMethod)
            Me.UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Delete the selected method.
    '''</summary>
    Private Sub _deleteMethodButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _deleteMethodButton.Click
        Dim currentMethod As Method

        Try
            If _methodsListBox.SelectedItem Is Nothing Then
                Beep()
                Exit Sub
            End If
            currentMethod = DirectCast(_methodsListBox.SelectedItem, Method)
            ' Standard methods cannot be deleted, even though the button is normally disabled
            ' for them.
            If Not currentMethod.IsCustomMethod Then
                Beep()
                Exit Sub
            End If

            If ControlSoftware.MessageBox(Me, _
                "Do you want to delete the method " & """" & _
                currentMethod.Name & """" & "?", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

            Me._customMethods.Remove(currentMethod)
            Me.UpdateMethodsList(Nothing)
            Me.UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Validate the content of the text box. Set the name to the
    ''' active method.
    '''</summary>
    Private Sub _nameTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _nameTextBox.Validating
        Dim currentMethod As Method
        Dim listMethod As Method
        Dim errMsg As String
        Dim newName As String

        Try
            If _methodsListBox.SelectedItem Is Nothing Then
                e.Cancel = False
                Exit Sub
            End If

            errMsg = Nothing
            ' The trimmed name is what gets checked and stored.
            newName = Me._nameTextBox.Text.Trim
            currentMethod = DirectCast(Me._methodsListBox.SelectedItem, Method)

            '' Check that the new name does not contain any illegal characters
            If Not Method.VerifyName(newName, errMsg) Then
                ' OK leaves Cancel set so that focus stays in the box for a correction. Cancel
                ' restores the stored name and lets focus leave.
                If ControlSoftware.MessageBox(Me, errMsg, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                    Me._nameTextBox.Text = currentMethod.Name
                    e.Cancel = False
                Else
                    e.Cancel = True
                End If
                Exit Sub
            End If

            '' Check that the new name is not already used
            For Each listMethod In Me._customMethods
                If (Not (listMethod Is currentMethod)) AndAlso (String.Compare(listMethod.Name, newName, True) = 0) Then
                    errMsg = "The method name is already in use."
                    If ControlSoftware.MessageBox(Me, errMsg, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                        Me._nameTextBox.Text = currentMethod.Name
                        e.Cancel = False
                    Else
                        e.Cancel = True
                    End If
                    Exit Sub
                End If
            Next

            currentMethod.Name = newName
            ' Rebuilding re-sorts the list with the new name and keeps the renamed method
            ' selected.
            Me.UpdateMethodsList(currentMethod)
            e.Cancel = False
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The selection has changed. Update the user interface.
    '''</summary>
    Private Sub _methodListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _methodListView.SelectedIndexChanged
        Try
            Me.UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Add a new command to the selected method.
    '''</summary>
    Private Sub AddNewCommand( _
                              ByVal newCommand As CommandBase)
        Dim currentMethod As Method

        If (_methodsListBox.SelectedItem Is Nothing) Then Exit Sub
        currentMethod = DirectCast(_methodsListBox.SelectedItem, Method)
        ' The command is added only if its dialog returns True. A cancelled dialog leaves the
        ' method unchanged.
        If newCommand.ShowAddCommandDialogBox(Me) Then
            currentMethod.AddCommand(newCommand)

            Me.UpdateMethodListView(currentMethod, True)
            Me._methodListView.Focus()
            Me.SelectCommand(newCommand)
        End If
    End Sub

    '''<summary>
    ''' The pre-conc button was clicked.
    '''</summary>
    Private Sub _preConcButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _preConcButton.Click
        Try
            If (_methodsListBox.SelectedItem Is Nothing) Then Exit Sub
            If DirectCast(_methodsListBox.SelectedItem, Method).IsPreconcPresent Then
                Beep()
            End If

            Me.AddNewCommand(New PreConcCommand())
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The inject button was clicked.
    '''</summary>
    Private Sub _injectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _injectButton.Click
        Try
            AddNewCommand(New InjectCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The mix & inject button was clicked.
    '''</summary>
    Private Sub _mixButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _mixButton.Click
        Try
            AddNewCommand(New MixInjectCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The wash button was clicked.
    '''</summary>
    Private Sub _washButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _washButton.Click
        Try
            AddNewCommand(New WashCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Get the selected method and command item.
    '''</summary>
    '''<returns>True if all was successfull, else false.</returns>
    Private Function GetMethodAndCommand( _
                                         ByRef currentMethod As Method, _
                                         ByRef currentCommand As CommandBase) As Boolean

        ' Get the method and command
        If (_methodsListBox.SelectedItem Is Nothing) Then Return False
        currentMethod = DirectCast(_methodsListBox.SelectedItem, Method)
        ' Standard methods return False, so edit, delete and move all beep for them.
        If Not currentMethod.IsCustomMethod Then Return False
        If (Me._methodListView.SelectedItems.Count <= 0) Then Return False
        currentCommand = DirectCast(Me._methodListView.SelectedItems(0).Tag, CommandBase)
        Return True
    End Function

    '''<summary>
    ''' The delete button was clicked so delete the selected command.
    '''</summary>
    Private Sub _deleteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _deleteButton.Click
        Dim currentMethod As Method
        Dim currentCommand As CommandBase

        Try
            currentMethod = Nothing
            currentCommand = Nothing
            If Me.GetMethodAndCommand(currentMethod, currentCommand) Then
                ' Ligand-inject commands cannot be deleted, which matches the disabled Delete
                ' button.
                If TypeOf currentCommand Is LigandInjectCommand Then
                    Beep()
                    Exit Sub
                End If

                If ControlSoftware.MessageBox( _
                    "Do you want to delete the selected command?", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                currentMethod.RemoveCommand(currentCommand)
                Me.UpdateMethodListView(currentMethod, True)
                Me.UpdateUserInterface()
            Else
                Beep()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The edit button was clicked so edit the selected command.
    '''</summary>
    Private Sub _editButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _editButton.Click
        Dim currentMethod As Method
        Dim currentCommand As CommandBase

        Try
            ' Get the method and command
            currentMethod = Nothing
            currentCommand = Nothing
            If Not Me.GetMethodAndCommand(currentMethod, currentCommand) Then
                Beep()
                Exit Sub
            End If
            If currentCommand.ShowEditCommandDialogBox(Me) Then
                Me.UpdateMethodListView(currentMethod, True)

            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The move up button was clicked so move the selected command upwards.
    '''</summary>
    Private Sub _moveUpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _moveUpButton.Click
        Dim currentMethod As Method
        Dim currentCommand As CommandBase

        Try
            ' Get the method and command
            currentMethod = Nothing
            currentCommand = Nothing
            If Not Me.GetMethodAndCommand(currentMethod, currentCommand) Then
                Beep()
                Exit Sub
            End If

            currentMethod.MoveCommandUp(currentCommand)
            ' The columns are left as they are while reordering. The moved command is then
            ' reselected by reference, because UpdateMethodListView restores the selection by
            ' the old row index.
            Me.UpdateMethodListView(currentMethod, False)
            Me.SelectCommand(currentCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The move down button was clicked so move the selected command downwards.
    '''</summary>
    Private Sub _moveDownButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _moveDownButton.Click
        Dim currentMethod As Method
        Dim currentCommand As CommandBase

        Try
            ' Get the method and command
            currentMethod = Nothing
            currentCommand = Nothing
            If Not Me.GetMethodAndCommand(currentMethod, currentCommand) Then
                Beep()
                Exit Sub
            End If

            currentMethod.MoveCommandDown(currentCommand)
            Me.UpdateMethodListView(currentMethod, False)
            Me.SelectCommand(currentCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Before close the window. Check that the custom method has changed,
    '''and has not yet been committed.
    '''</summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            ' Both the Cancel button and the close box give Cancel here. The OK path has
            ' already set DialogResult to OK, so it skips the prompt.
            If Me.DialogResult = DialogResult.Cancel Then
                If Me._customMethods.IsChanged AndAlso ControlSoftware.MessageBox(Me, "Do you want to discard the changed custom methods?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    ' Answering anything but Yes keeps the dialog open with the edits intact.
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Check that the names are correct, that there are not conflicts & such
    '''and then commit the changes.
    '''</summary>
    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Dim customMethod As Method
        Dim com As CommandBase
        Dim errMsg As String

        Try
            ' Check all methods
            com = Nothing
            errMsg = Nothing
            ' The first method that fails is selected and reported, and the dialog stays open
            ' without committing anything.
            For Each customMethod In Me._customMethods
                If Not Method.VerifyName(customMethod.Name, errMsg) Then
                    Me._methodsListBox.SelectedItem = customMethod
                    ControlSoftware.MessageBox(Me, errMsg, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me._nameTextBox.Focus()
                    Exit Sub
                End If
                ' VerifyMethod may return the offending command in com, and that command is
                ' then selected so the user can see it.
                If Not customMethod.VerifyMethod(com, errMsg) Then
                    Me._methodsListBox.SelectedItem = customMethod
                    Me.UpdateMethodListView(customMethod, True)
                    If Not (com Is Nothing) Then SelectCommand(com)
                    ControlSoftware.MessageBox(Me, errMsg, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me._methodListView.Focus()
                    Exit Sub
                End If
            Next

            ' Changes are committed only after every custom method has passed. Setting
            ' DialogResult closes the modal form, and DoModal then returns the collection.
            Me._customMethods.CommitChanges()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Edit the command that was double-clicked.
    '''</summary>
    Private Sub _methodListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _methodListView.DoubleClick
        Dim p As Point
        Dim itm As ListViewItem

        Try
            ' DoubleClick carries no coordinates, so the cursor position is converted to list
            ' coordinates to find the row. A double-click on empty space does nothing.
            p = System.Windows.Forms.Control.MousePosition
            p = _methodListView.PointToClient(p)
            itm = _methodListView.GetItemAt(p.X, p.Y)
            If (itm IsNot Nothing) Then
                itm.Selected = True
                ' This reuses the Edit handler, so its method and selection checks apply here
                ' too.
                _editButton_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Set the Edit button as the default button.
    '''</summary>
    Private Sub _methodListView_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _methodListView.GotFocus
        Try
            ' While the command list has focus, Enter edits the selected command instead of
            ' pressing OK.
            AcceptButton = _editButton
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Set the Ok button as the default button.
    '''</summary>
    Private Sub _methodListView_and_nameTextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _methodListView.LostFocus, _nameTextBox.LostFocus
        Try
            AcceptButton = _okButton
            CancelButton = _cancelButton
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' The accept and cancel buttons are disabled in this mode.
    '''</summary>
    Private Sub _nameTextBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _nameTextBox.GotFocus
        Try
            ' With no accept or cancel button, Enter and Escape reach the KeyDown handler
            ' instead of closing the dialog.
            CancelButton = Nothing
            AcceptButton = Nothing
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Give focus to the method list view if the user press the return.
    '''</summary>
    Private Sub _nameTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _nameTextBox.KeyDown
        Dim currentMethod As Method

        Try
            ' Moving focus away raises Validating on the name box, which checks and applies
            ' the typed name.
            If (e.KeyCode = Keys.Enter) OrElse (e.KeyCode = Keys.Execute) Then
                Me._methodListView.Focus()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape throws away the typing and shows the stored name again.
                If Me._methodsListBox.SelectedItem Is Nothing Then Exit Sub
                currentMethod = DirectCast(Me._methodsListBox.SelectedItem, Method)
                Me._nameTextBox.Text = currentMethod.Name
                e.Handled = True
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    '''<summary>
    ''' Show the help.
    '''</summary>
    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.CustomMethods)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub
End Class
