''' <summary>
''' Dialog to display a list of all the Service Reminders
''' </summary>
''' <remarks>
''' This form allows the user to add, edit, delete and reset Service Reminders.
''' To edit a reminder, the user can click the reminder then click an edit button or
''' double-click the desired item.
''' </remarks>
Friend Class ScheduleRemindersDialogBox
    Inherits CloseableBaseForm

    Public Shared Sub DoModal(ByVal parent As Form)

        Using dialogBox As New ScheduleRemindersDialogBox()

            ' Reminders must be loaded and the list filled before ShowDialog, because ShowDialog
            ' blocks until the dialog closes.
            dialogBox.InitializeDialog()
            dialogBox.ShowDialog(parent)
        End Using

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeDialog()
        ' Set the icon
        Me.Icon = mainForm_gb.Icon

        'Load reminders
        Schedule.LoadRemindersIfNotAlreadyLoaded()

        'Update the list box
        UpdateListView()
    End Sub


    Private Sub UpdateListView()

        ' Rebuilding the items drops the selection, so the UpdateUserInterface call below disables
        ' Edit, Delete and Reset after every refresh.
        _remindersListView.Items.Clear()
        For Each reminder As ScheduleItem In Schedule.ServiceReminders
            Dim reminderItem As ListViewItem
            reminderItem = New ListViewItem(New String() _
               {reminder.Name, reminder.RunInterval.ToString & " " & reminder.GetIntervalUnitString(), reminder.LastRunTime.ToShortDateString, reminder.NextPromptTime.ToShortDateString})
            ' The handlers cast this Tag back with DirectCast, so it must always hold a
            ' ScheduleItem.
            reminderItem.Tag = reminder
            _remindersListView.Items.Add(reminderItem)
        Next

        'Resize the column headers to fit them to the content, this is the least
        'amount of space taken for the content
        For Each header As ColumnHeader In _remindersListView.Columns
            ' Width -2 sizes each column to the wider of its header text and its content, and
            ' stretches the last column to fill the remaining width.
            header.Width = -2
        Next

        'Enable or disable the buttons depending on what is selected.
        UpdateUserInterface()

    End Sub

    ''' <summary>
    ''' Update the user interface based on the state of the data.
    ''' </summary>
    Private Sub UpdateUserInterface()
        ' MultiSelect is off, so at most one item is selected, and the handlers only read
        ' SelectedItems(0).
        Dim canEdit = (_remindersListView.SelectedItems.Count > 0)
        _deleteReminderButton.Enabled = canEdit
        _editButton.Enabled = canEdit
        _resetReminderButton.Enabled = canEdit
    End Sub


    Private Sub _addReminderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _addReminderButton.Click
        Try
            'Let the user set the data
            Dim reminder = EditReminderDialogBox.DoModal(Me)
            ' Nothing means the user cancelled, so nothing is added or saved.
            If (reminder Is Nothing) Then Return

            'Add it to the service reminders
            Schedule.ServiceReminders.Add(reminder)

            'Update UI
            UpdateListView()

            ' Now save the reminders
            Schedule.SaveServiceReminders()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub _deleteReminderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deleteReminderButton.Click
        Try
            'Make sure we have one selected
            If (_remindersListView.SelectedItems.Count <= 0) Then
                Beep()
                Return
            End If

            'Confirm
            If (MyMessageBox.Show(MessageResourceId.QueryDeleteServiceReminder, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes) Then Return

            'Remove the item            
            Dim selectedItem As ScheduleItem = DirectCast(_remindersListView.SelectedItems(0).Tag, ScheduleItem)
            Schedule.ServiceReminders.Remove(selectedItem)

            'Update the UI
            UpdateListView()

            ' Now save the reminders
            Schedule.SaveServiceReminders()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub _editButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _editButton.Click
        Try
            'Make sure we have one selected
            If (_remindersListView.SelectedItems.Count <= 0) Then
                Beep()
                Return
            End If

            'Let the user set the data
            Dim selectedItem As ScheduleItem = DirectCast(_remindersListView.SelectedItems(0).Tag, ScheduleItem)
            Dim selectionOK = EditReminderDialogBox.DoModal(Me, selectedItem)
            ' On False the list is not refreshed and the store is not saved.
            If (selectionOK = False) Then Return

            'Update UI
            UpdateListView()

            ' Now save the reminders
            Schedule.SaveServiceReminders()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub _resetReminderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _resetReminderButton.Click
        Try
            'Make sure we have one selected
            If (_remindersListView.SelectedItems.Count <= 0) Then
                Beep()
                Return
            End If


            'Confirm
            Dim selectedItem As ScheduleItem = DirectCast(_remindersListView.SelectedItems(0).Tag, ScheduleItem)
            If (MyMessageBox.Show(OneParameterMessageResourceId.QueryResetServiceReminder, selectedItem.Name, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes) Then Return
            selectedItem.ResetReminder()

            'Update UI
            UpdateListView()

            ' Now save the reminders
            Schedule.SaveServiceReminders()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _remindersListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _remindersListView.SelectedIndexChanged
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _remindersListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _remindersListView.DoubleClick
        Try
            ' The edit handler uses neither argument, so Nothing is passed. It still checks for a
            ' selection, so a double-click on empty space only beeps.
            _editButton_Click(Nothing, Nothing) ' simulate a button click
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
