Imports System.Collections
Imports System.Text

Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms
Imports log4net

''' <summary>
''' Shared-only holder for the reminder lists and their timer; the private constructor prevents
''' instances.
''' </summary>
Public NotInheritable Class Schedule

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     A list of predefined reminders to remind user of "Assisted Tasks".
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared _predefinedReminders As New ArrayList

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     A list of service reminders.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared _serviceReminders As New ArrayList

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Whether or not we've loaded reminders.  If so we won't bother calling
    '''     the "Load" methods.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared _remindersLoaded As Boolean

    ''' <summary>
    ''' This is a Windows Forms timer, so Tick runs on the UI thread and can show dialogs directly.
    ''' The interval starts at the default and becomes 5 minutes after the first tick.
    ''' </summary>
    Private Shared WithEvents _scheduleTimer As New Timer

    Private Sub New()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets the list of service reminders.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Shared ReadOnly Property ServiceReminders() As ArrayList
        Get
            ' This returns the live list, so changes made by callers are what SaveServiceReminders
            ' writes.
            Return _serviceReminders
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets or sets whether or not the schedule timer is enabled.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Shared Property Enabled() As Boolean
        Get
            Return _scheduleTimer.Enabled
        End Get
        Set(ByVal Value As Boolean)
            _scheduleTimer.Enabled = Value
        End Set
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Displays the reminder message.
    ''' </summary>
    ''' <param name="pendingReminders">A list of pending reminders.</param>
    ''' <returns>False if the user clicks "Ignore Tools", True otherwise.</returns>
    ''' --------------------------------------------------------------------------------
    Private Shared Function DisplayReminderMessage(ByVal pendingReminders As ArrayList) As Boolean
        ' pendingReminders is consumed: every reminder shown is removed, and a True result leaves
        ' the list empty. Pages hold about 20 lines. The 3 separator lines are not in the fit
        ' check, so an 8-line and a 10-line prompt share a page (8+10 = 18) that really holds 21
        ' lines. A single prompt longer than 20 lines still gets a page of its own.
        Dim remindersPromptedFor As New ArrayList
        Dim containsUserReminder As Boolean
        Dim reminder As ScheduleItem
        While pendingReminders.Count > 0
            Dim linesSoFar As Integer = 0
            Dim message As New StringBuilder
            containsUserReminder = False
            remindersPromptedFor.Clear()
            While pendingReminders.Count > 0
                reminder = DirectCast( pendingReminders(0), ScheduleItem )
                Dim prompt As String = reminder.GetFormattedPromptText
                ' Splitting on LF alone counts a CRLF line break once.
                Dim lines As String() = prompt.Split( vbLf.ToCharArray )
                If linesSoFar + lines.Length > 20 AndAlso message.Length > 0 Then
                    Exit While
                End If
                If Not reminder.UserReminder Then
                    containsUserReminder = True
                End If
                If message.Length > 0 Then
                    message.Append(Environment.NewLine)
                    message.Append(Environment.NewLine)
                    message.Append(Environment.NewLine)
                    linesSoFar += 3
                End If
                linesSoFar += lines.Length
                message.Append(prompt)
                remindersPromptedFor.Add(reminder)
                pendingReminders.RemoveAt(0)

            End While

            Dim buttons As String
            Dim defaultButton As Integer
            ' Pages flagged here get the tools bottom line and the tool buttons, with button 1 as
            ' the default.
            If containsUserReminder Then
                message.Append(Environment.NewLine)
                message.Append(Environment.NewLine)
                message.Append(Environment.NewLine)
                message.Append(StringTable.GetString(StringTable.StringResourceId.ToolReminderBottomLine))
                buttons = MyMessageBox.GetButtonString(ButtonResourceId.IgnoreTools)
                defaultButton = 1
            Else
                buttons = MyMessageBox.GetButtonString(ButtonResourceId.OK)
                defaultButton = 0
            End If

            ' Only reminders on this page are marked as prompted, and this happens before the
            ' dialog is shown, whatever button is chosen.
            For Each reminder In remindersPromptedFor
                reminder.UpdatePromptTime()
            Next reminder

            Dim rc As Integer
            If containsUserReminder Then
                rc = MessageDialogBox.CustomMessageBox(mainForm_gb, message.ToString(), buttons, MessageBoxIcon.Exclamation, defaultButton, 0, 0,
                    MessageDialogBoxStyles.LeftAligned Or MessageDialogBoxStyles.OnlineOnly, HelpTopics.ScheduleReminder.ToString())
            Else
                rc = MessageDialogBox.CustomMessageBox(mainForm_gb, message.ToString(), buttons, MessageBoxIcon.Exclamation, defaultButton, 0, 0,
                    MessageDialogBoxStyles.LeftAligned Or MessageDialogBoxStyles.OnlineOnly, Nothing)
            End If

            If containsUserReminder Then
                ' Button 1 opens the Tools dialog and stops. Reminders on later pages stay in
                ' pendingReminders and stay unmarked.
                If rc = 1 Then
                    ToolsDialogBox.DoModal(StringTable.GetString(StringTable.StringResourceId.ToolsDialogBoxCaption), ApplicationManager.Tools)

                    Return False
                End If
            End If

        End While

        Return True

    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Checks for scheduled reminders.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Shared Sub CheckForScheduledReminders()
        Dim pendingReminders As New ArrayList
        Dim reminder As ScheduleItem

        If Not _remindersLoaded Then
            LoadAllReminders()
        End If

        'don't prompt if there is no form displayed, or the current form is not the main form
        If (DialogBoxManager.Instance.GetTopForm Is DialogBoxManager.Instance.MainForm) Then

            Dim currentState As InstrumentState = InstrumentManager.Instance.InstrumentState()

            ' Reminders are shown only when no method is running, the chip is deployed and the UI
            ' is enabled. In any other state the check simply waits for the next tick.
            If currentState.MethodState <> MethodState.Idle Then
                Return
            End If

            If currentState.ChipState <> ChipState.DOCKED Then
                Return
            End If

            If Not StateManager.Instance.IsUserInterfaceEnabled Then
                Return
            End If

            For Each reminder In _predefinedReminders
                If reminder.IsItTimeForReminder Then
                    pendingReminders.Add(reminder)
                End If
            Next reminder

            'display the pending predefined reminder message
            If pendingReminders.Count > 0 AndAlso Not DisplayReminderMessage(pendingReminders) Then
                Return
            End If

            ' pendingReminders is reused here. It is empty at this point because the predefined
            ' pass either returned or emptied it.
            For Each reminder In _serviceReminders
                If reminder.IsItTimeForReminder Then
                    pendingReminders.Add(reminder)
                End If
            Next reminder

            'display the pending service reminder message
            If pendingReminders.Count > 0 AndAlso Not DisplayReminderMessage(pendingReminders) Then
                Return
            End If

            ' The compressor warning comes only after both reminder passes finish. Resetting
            ' afterwards shows it once per problem.
            If currentState.CompressorMonitor.CompressorProblemExists Then
                MyMessageBox.Show(MessageResourceId.CompressorError, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                currentState.CompressorMonitor.ResetCompressorProblems()
            End If

        End If

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Saves all the service reminders.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Shared Sub SaveServiceReminders()
        Dim index As Integer = 1

        ' The layout is the count, then names under keys "1" to n. LoadServiceReminders reads this
        ' layout. Each reminder is saved in a section named after it, so two reminders with the
        ' same name would share one section.
        S200Settings.PersistantSettings.SetInteger(ConfigSections.ServiceSchedules, ConfigKeys.Count, _serviceReminders.Count)
        For Each reminder As ScheduleItem In _serviceReminders
            S200Settings.PersistantSettings.SetString(ConfigSections.ServiceSchedules, index.ToString(), reminder.Name)
            reminder.Save(S200Settings.PersistantSettings.FileName, reminder.Name, False)
            index += 1
        Next reminder

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Loads reminders if they haven't already been loaded.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Shared Sub LoadRemindersIfNotAlreadyLoaded()
        If Not _remindersLoaded Then
            LoadAllReminders()
        End If

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Loads all reminders regardless of whether or not we've already loaded them.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared Sub LoadAllReminders()
        LoadPredefinedReminders()
        LoadServiceReminders()

        ' The flag is set even when a load failed, because both loaders catch their own
        ' exceptions. A failed load is not retried automatically.
        _remindersLoaded = True
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets all the predefined reminders from the default config file.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared Sub LoadPredefinedReminders()
        Dim index As Integer = 1

        Try
            ' Clearing first means a reload replaces the list instead of appending to it.
            _predefinedReminders.Clear()

            ' Keys are read from "1" upward until the first missing or blank name, so a gap ends
            ' the list.
            While True
                Dim scheduleName As String = S200Settings.DefaultConfiguration.GetString(ConfigSections.Schedules, index.ToString(), "")
                If scheduleName.Trim().Length = 0 Then
                    Exit While
                End If

                Dim reminder As New ScheduleItem(S200Settings.DefaultConfiguration.FileName, scheduleName, True)
                _predefinedReminders.Add(reminder)

                index += 1
            End While

        Catch ex As Exception
            ' The error is shown and any reminders already read are kept.
            ExceptionDialogBox.ShowDialog(ex)

        End Try

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Loads all service reminders.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Shared Sub LoadServiceReminders()
        Dim settings As MyIniFile
        Dim index As Integer = 1

        settings = S200Settings.PersistantSettings
        ' The default of -1 separates "never saved" from a saved count of 0. Only a missing count
        ' falls back to the default configuration, so a saved 0 keeps the list empty.
        Dim scheduleCount As Integer = settings.GetInteger(ConfigSections.ServiceSchedules, ConfigKeys.Count, -1)
        If scheduleCount < 0 Then
            settings = S200Settings.DefaultConfiguration
            scheduleCount = settings.GetInteger(ConfigSections.ServiceSchedules, ConfigKeys.Count, 0)
        End If

        Try
            _serviceReminders.Clear()

            ' Unlike the predefined list, blank names inside the count are skipped rather than
            ' ending the loop.
            For index = 1 To scheduleCount Step 1
                Dim scheduleName As String = settings.GetString(ConfigSections.ServiceSchedules, index.ToString(), "")
                If scheduleName.Trim.Length = 0 Then
                    Continue For
                End If

                ' Each reminder loads from whichever file supplied the count.
                Dim reminder As New ScheduleItem(settings.FileName, scheduleName, False)
                _serviceReminders.Add(reminder)
            Next index

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)

        End Try

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Called when the schedule timer ticks.
    ''' </summary>
    ''' <param name="sender">The object which sent this event.</param>
    ''' <param name="e">An EventArgs containing the event data.</param>
    ''' --------------------------------------------------------------------------------
    Private Shared Sub _scheduleTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _scheduleTimer.Tick
        Try
            ' Turn the timer back on;  otherwise once the first popup happens, the
            ' timer stops and the user can never change a reminder.
            _scheduleTimer.Enabled = False

            ' The timer is off while the check runs. A modal reminder dialog keeps the message
            ' loop running, and without this, further ticks would start nested checks.
            CheckForScheduledReminders()

            ' We use the schedule timer for two purposes - first to get the
            ' Schedule object to periodically check for reminders, but also
            ' to update data due to change of local time difference.
            ' This message checks it 5 minutes after the tool reminder was dismissed.
            If _scheduleTimer.Interval <> 5 * 60 * 1000 Then
                ' The Finally below restarts the timer, so the next check comes 5 minutes after
                ' this one, including its dialogs, has finished.
                _scheduleTimer.Interval = 5 * 60 * 1000
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog( ex )

        Finally
            ' The timer is re-enabled even after an exception, so checks keep running.
            _scheduleTimer.Enabled = True

        End Try
    End Sub

End Class
