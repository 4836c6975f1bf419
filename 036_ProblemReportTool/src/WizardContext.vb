' Hosts a four-step problem-report wizard as a user control. It orders the step controls, keeps
' one ProblemReportDs dataset that the steps and the background data collection fill, and drives
' the Back, Next/Finish and Cancel buttons. Moves between steps go through the wizard navigator,
' whose WizardStepChanged event reaches SetWizardStep; that method shows the chosen step and
' recomputes the button states. Steps report new information, validation results and errors
' through events that end in AddNewWizStepInfo, SetNavigationButtonState and HandleException. On
' the collecting-data step a BackgroundWorker gathers system information into the dataset and then
' advances the wizard, and the finish step can print, preview or save the dataset as XML.
Option Explicit On 
Option Strict On

Imports System.ComponentModel

Imports ProblemReportShared
Imports WizardNavigator

Partial Public Class WizardContext
    Inherits UserControl

    ''' <summary>
    ''' The step being shown; stays Nothing until the first SetWizardStep, which is why
    ''' SetNavigationButtonState and the Next/Finish handler check for Nothing.
    ''' </summary>
    Private _currentWizardStep As WizStepBase

    ''' <summary>
    ''' The single dataset holding header, information types, items and sub-items; filled from step
    ''' events and from the background worker, then printed, previewed or written as XML.
    ''' </summary>
    Private _myInfo As ProblemReportDs

    ''' <summary>
    ''' Steps in display order; list position plus one equals each step's OrderNoBaseOne, which
    ''' SetWizardStep relies on when it indexes with a one-based number.
    ''' </summary>
    Private _myWizardSteps As List(Of WizStepBase)

    ''' <summary>
    ''' Set only after every collection call in DoWork has returned; while True, re-entering the
    ''' collecting step skips the worker and advances at once.
    ''' </summary>
    Private _systemInfoRetrieved As Boolean

    ''' <summary>
    ''' Paths handed in by the owner through ExternalFiles; DoWork passes them to GetExternalFiles
    ''' under step order number 9.
    ''' </summary>
    Private _externalFiles As String()

    ''' <summary>
    ''' Status display of the collecting step, held only while a collection runs so ProgressChanged
    ''' can forward to it; cleared on completion or when starting fails.
    ''' </summary>
    Private _statusProvider As StatusProvider

    ''' <summary>
    ''' Raised with WIZARD_COMPLETED from Finish, WIZARD_CANCELLED from Cancel, and FORCE_CLOSE from
    ''' HandleException for any error that is not a non-fatal ProblemReportException.
    ''' </summary>
    Public Event WizardCloseEvent As EventHandler(Of WizCloseEventArgs)
    Public Event WizardStepChanged As EventHandler(Of WizardNavigator.WizStepChangedEventArgs)

    ''' <summary>
    ''' InitializeComponent must run first because InitializeWizard reads the designer-created step
    ''' and navigator fields.
    ''' </summary>
    Friend Sub New()

        InitializeComponent()

        Call InitializeWizard()

        ' Wizard navigator is invisible for now
        Me._wizardNavigator.Visible = False

    End Sub

    ''' <summary>
    ''' Replaces whatever the dataset holds under the template's StepOrderNo with a copy of the
    ''' template: the old InformationType row is removed, then a new type row is added, followed by
    ''' copies of its items and each item's sub-items. Called from step events and from the
    ''' background worker with order numbers 5 to 11.
    ''' </summary>
    Private Sub AddNewWizStepInfo(ByVal newInfoTypeTemplate As ProblemReportDs.InformationTypeRow)

        Dim infoType As ProblemReportDs.InformationTypeRow

        Dim infoItem As ProblemReportDs.InformationItemRow

        ' With a missing dataset or a Nothing template nothing happens, not even the change flags
        ' are set.
        If Me._myInfo IsNot Nothing And newInfoTypeTemplate IsNot Nothing Then
            ' Reset the info change modicators, all will be marked as changed, also those without information...
            For Each wizStep As WizStepBase In Me._myWizardSteps
                ' Every step is flagged, so IsWizardInfoChanged reports True after any added
                ' information until a successful save clears these flags.
                wizStep.WizardInfoChanged = True
            Next

            ' Remove old info of the new class if it exists
            infoType = Me._myInfo.InformationType.FindByStepOrderNo(newInfoTypeTemplate.StepOrderNo)
            ' AcceptChanges right after Delete removes the row for good instead of leaving it
            ' marked Deleted, so only the new row for this StepOrderNo remains; it accepts pending
            ' changes across the whole dataset, not only this row.
            If infoType IsNot Nothing Then
                infoType.Delete()
                Me._myInfo.AcceptChanges()
            End If

            With newInfoTypeTemplate
                ' Only InformationClass and StepOrderNo are copied; the new row belongs to
                ' _myInfo, not to the template's dataset.
                infoType = Me._myInfo.InformationType.AddInformationTypeRow(.InformationClass, .StepOrderNo)
            End With

            For Each newInfoItem As ProblemReportDs.InformationItemRow In newInfoTypeTemplate.GetInformationItemRows
                With newInfoItem
                    Try
                        ' Each copied item is parented to the new type row and each copied
                        ' sub-item to the new item row, so the copy keeps the template's
                        ' hierarchy.
                        infoItem = Me._myInfo.InformationItem.AddInformationItemRow(.Name, .Value, infoType)
                        For Each newInfoSubItem As ProblemReportDs.SubItemRow In newInfoItem.GetSubItemRows
                            With newInfoSubItem
                                Me._myInfo.SubItem.AddSubItemRow(.Name, .Value, infoItem)
                            End With
                        Next

                    Catch ex As Exception
                    End Try
                End With

            Next

        End If

    End Sub

    ''' <summary>
    ''' Welcome and problem-description steps hand over their collected information here; only
    ''' ApplicationException is caught, anything else propagates to whoever raised the event.
    ''' </summary>
    Private Sub _wizardStepInfoEvent(ByVal sender As Object, ByVal e As WizStepInfoArgs) Handles _wizStepWelcome.WizStepInfoEvent, _
                                                                                                _wizStepProblemDescr.WizStepInfoEvent
        Try
            Me.AddNewWizStepInfo(e.StepInfo)
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes Back, Next/Finish and Cancel from the current step and the navigator's
    ''' CanNotProceedBehaviour; does nothing before a step is shown.
    ''' </summary>
    Private Sub SetNavigationButtonState()

        If Me._currentWizardStep IsNot Nothing Then
            If Me._currentWizardStep.AllowNavigation Then
                Me._backButton.Enabled = Not Me._currentWizardStep.IsFirst
                Me._nextFinishButton.Enabled = True
                Me._cancelButton.Enabled = True

                Select Case Me._wizardNavigator.CanNotProceedBehaviour
                    Case BehaviourOnCanNotProceed.DISABLE_NEXT
                        Me._nextFinishButton.Enabled = Me._currentWizardStep.CanProceed
                        ' Example: with DISABLE_NEXT on the last step, CanProceed True gives
                        ' Finish enabled and Cancel disabled, while CanProceed False gives Finish
                        ' disabled and Cancel enabled so the user can still leave.
                        Me._cancelButton.Enabled = (Not Me._currentWizardStep.IsLast) Or (Me._currentWizardStep.IsLast And Not Me._nextFinishButton.Enabled)

                    Case BehaviourOnCanNotProceed.NO_ACTION
                        Me._nextFinishButton.Enabled = True
                        Me._cancelButton.Enabled = True

                    Case BehaviourOnCanNotProceed.SHOW_PROBLEM_MESSAGE
                        Me._nextFinishButton.Enabled = True
                        Me._cancelButton.Enabled = True


                End Select

            Else
                ' Steps with AllowNavigation False, such as the collecting-data step, lock all
                ' three buttons; that step is left only when the worker completes and advances the
                ' navigator.
                Me._backButton.Enabled = False
                Me._nextFinishButton.Enabled = False
                Me._cancelButton.Enabled = False
            End If

        End If

    End Sub
    Private Sub ExitWizard()

        RaiseEvent WizardCloseEvent(Me, New WizCloseEventArgs(WizCloseEventType.WIZARD_COMPLETED))

    End Sub
    ''' <summary>
    ''' newWizStep is one-based, as the navigator reports it; a value outside 1 to the step count
    ''' makes List.Item throw ArgumentOutOfRangeException, which is not an ApplicationException and
    ''' so escapes the calling handler.
    ''' </summary>
    Private Sub SetWizardStep(ByVal newWizStep As Integer)

        If Me._myWizardSteps IsNot Nothing AndAlso Me._myWizardSteps.Count > 0 Then
            If Not Me._currentWizardStep Is Nothing Then
                ' The step being left gets SendLocalInfo before it is replaced, on forward and
                ' backward moves alike.
                Me._currentWizardStep.SendLocalInfo()
            End If

            Me._currentWizardStep = Me._myWizardSteps.Item(newWizStep - 1)

            ' Make all steps invisible, then make the new step visible
            For Each wizStep As WizStepBase In Me._myWizardSteps
                wizStep.Visible = False
            Next
            Me._currentWizardStep.Visible = True

            ' Runs before CanProceed is read further down, so the navigator and button states use
            ' the state left by this check.
            Me._currentWizardStep.TestAllControlsValid()
            Me._backButton.Enabled = Not Me._currentWizardStep.IsFirst

            'Make sure text is reset
            Me._nextFinishButton.Text = "&Next >"

            If Me._currentWizardStep.IsLast Then
                ' On last step we are ready to finish, so name the button Finish
                Me._nextFinishButton.Text = "&Finish"
            End If

            Me._wizardNavigator.CanProceed = Me._currentWizardStep.CanProceed
            Me.SetNavigationButtonState()

            ' The host receives the one-based number of the step now shown.
            RaiseEvent WizardStepChanged(Me, New WizardNavigator.WizStepChangedEventArgs(Me._currentWizardStep.OrderNoBaseOne))
        End If

    End Sub

    ''' <summary>
    ''' Builds the step list, numbers it 1 to 4 in display order, marks the first and last steps,
    ''' configures the navigator and adds the header row; runs once from the constructor.
    ''' </summary>
    Private Sub InitializeWizard()

        Me._myInfo = New ProblemReportDs

        Me._myWizardSteps = New List(Of WizStepBase)

        Me._myWizardSteps.Add(Me._wizStepWelcome)
        Me._myWizardSteps.Add(Me._wizStepProblemDescr)
        Me._myWizardSteps.Add(Me._wizStepCollectingData)
        Me._myWizardSteps.Add(Me._wizStepFinish)

        For i As Integer = 0 To Me._myWizardSteps.Count - 1
            Me._myWizardSteps.Item(i).OrderNoBaseOne = i + 1
        Next

        Me._wizStepFinish.IsLast = True
        Me._wizStepCollectingData.AllowNavigation = False
        Me._wizStepWelcome.IsFirst = True

        ' Setup wizard navigator
        Me._wizardNavigator.NoOfWizardSteps = Me._myWizardSteps.Count
        ' True is the default kept when configuration cannot be read; otherwise the configured
        ' value replaces it.
        Me._wizardNavigator.AllowNoValidation = True

        ' Passes the collecting-data step's number, 3, to the navigator.
        Me._wizardNavigator.SetHiddenStepsOnBackMovement(Me._wizStepCollectingData.OrderNoBaseOne)

        Try
            If Utils.ConfigurationItems IsNot Nothing Then
                Me._wizardNavigator.AllowNoValidation = Utils.ConfigurationItems.AllowNoValidation
            Else
                ' Missing configuration becomes a ProblemReportException that the catch below
                ' hands to HandleException at once, so construction continues and the header row
                ' is still added.
                Throw New ProblemReportException("Could not use Configuration", True, Nothing)
            End If
        Catch ex As Exception
            Me.HandleException(ex)
        End Try

        ' Add default header info

        Me._myInfo.HeaderInfo.AddHeaderInfoRow(Application.ProductVersion.ToString(), Now, 1)

    End Sub

    ''' <summary>
    ''' On the last step the click completes the wizard; elsewhere it only asks the navigator to
    ''' move forward, and the actual switch happens in the handler of the navigator's
    ''' WizardStepChanged event.
    ''' </summary>
    Private Sub _nextFinishButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _nextFinishButton.Click
        Try
            If Me._currentWizardStep IsNot Nothing AndAlso Me._currentWizardStep.IsLast Then

                ' On last step we are ready to finish
                RaiseEvent WizardCloseEvent(Me, New WizCloseEventArgs(WizCloseEventType.WIZARD_COMPLETED))

            Else
                ' Otherwise just move to next step
                Me._wizardNavigator.SetWizardStep(True)
            End If
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the error and decides whether the wizard must close. A non-fatal
    ''' ProblemReportException gets an exclamation message and no close; a fatal one gets a framed
    ''' error message; any other exception shows its bare message with the default icon,
    ''' MessageBoxIcon.None. In the last two cases FORCE_CLOSE is raised after the message box.
    ''' </summary>
    Private Sub HandleException(ByVal ex As Exception)
        Dim errorMessage As String = ex.Message
        Dim errorIcon As MessageBoxIcon
        Dim forceClose As Boolean = True

        If TypeOf ex Is ProblemReportException Then
            If CType(ex, ProblemReportException).IsFatal Then
                errorMessage = "FATAL ERROR" & Environment.NewLine & Environment.NewLine & Me.GetErrorMessageForException(ex) & Environment.NewLine & Environment.NewLine & "Please restart application after corrective actions."
                errorIcon = MessageBoxIcon.Error
            Else
                errorMessage = Me.GetErrorMessageForException(ex) & Environment.NewLine & Environment.NewLine & "Please correct the problem and retry."
                errorIcon = MessageBoxIcon.Exclamation
                forceClose = False
            End If
        End If

        Cursor.Current = Cursors.Default
        Dim caption As String = String.Empty
        ' Without configuration the caption stays empty.
        If ProblemReportShared.Utils.ConfigurationItems IsNot Nothing Then
            caption = ProblemReportShared.Utils.ConfigurationItems.FormHeaderText
        End If
        MessageBox.Show(errorMessage, caption, MessageBoxButtons.OK, errorIcon)
        If forceClose Then
            Dim wizEventArgs As New WizCloseEventArgs(WizCloseEventType.FORCE_CLOSE)
            RaiseEvent WizardCloseEvent(Me, wizEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Builds the text for a ProblemReportException and its chain of inner ProblemReportExceptions,
    ''' adding each cause under a "Reason:" heading; recursion stops at the first inner exception of
    ''' another type, whose message is added but whose own inner exceptions are not.
    ''' </summary>
    Private Function GetErrorMessageForException(ByVal ex As Exception) As String
        Dim errorMessage As String = ""

        If TypeOf ex Is ProblemReportException Then
            Dim wizEx As ProblemReportException = CType(ex, ProblemReportException)

            errorMessage = ex.Message

            If wizEx.InnerException IsNot Nothing Then
                ' Example: a save failure wrapping an exception with message "Access denied"
                ' yields the outer message, a blank line, "Reason:", a line break, then "Access
                ' denied".
                errorMessage &= Environment.NewLine & Environment.NewLine & "Reason:" & Environment.NewLine
                If TypeOf wizEx.InnerException Is ProblemReportException Then
                    errorMessage &= GetErrorMessageForException(wizEx.InnerException)
                Else
                    errorMessage &= wizEx.InnerException.Message
                End If
            End If
        Else
            errorMessage = ex.Message
        End If

        Return errorMessage

    End Function

    ''' <summary>
    ''' Set by the owner before data collection; read on the worker thread in DoWork.
    ''' </summary>
    Friend Property ExternalFiles() As String()
        Get
            Return _externalFiles
        End Get
        Set(ByVal value As String())
            _externalFiles = value
        End Set
    End Property
    Friend ReadOnly Property IsWizardInfoChanged() As Boolean
        Get
            ' Check if the data from a step changed
            For Each wizStep As WizStepBase In Me._myWizardSteps
                ' True when any step has either flag set; saving clears only WizardInfoChanged, so
                ' LocalInfoChanged alone can keep this True.
                If wizStep.WizardInfoChanged Or wizStep.LocalInfoChanged Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    Friend ReadOnly Property NoOfWizardSteps() As Integer
        Get
            ' Four, from the steps added in InitializeWizard.
            Return Me._myWizardSteps.Count

        End Get
    End Property
    ''' <summary>
    ''' Steps raise this after checking their inputs; the explanation, focus control and validity go
    ''' to the navigator and the buttons are recomputed, though under DISABLE_NEXT the Next button
    ''' follows the current step's own CanProceed.
    ''' </summary>
    Private Sub WizardStepValidationEventHandler(ByVal sender As Object, ByVal e As WizStepValidationArgs) Handles _wizStepFinish.WizStepValidationEvent, _
                                                                                                                  _wizStepWelcome.WizStepValidationEvent, _
                                                                                                                   _wizStepProblemDescr.WizStepValidationEvent
        ' The current step can not proceed to next step, so take action!
        Try
            Me._wizardNavigator.CantProceedExplanation = e.StepNotValidExplanation
            Me._wizardNavigator.ControlToSetFocusTo = e.ControlThatNeedsFocus
            Me._wizardNavigator.CanProceed = e.StepIsValid
            Me.SetNavigationButtonState()
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Select in SetNavigationButtonState depends on this behaviour, so the buttons are
    ''' recomputed whenever it changes.
    ''' </summary>
    Private Sub _wizardNavigator_WizardCantProceedBehaviourChanged(ByVal sender As Object, ByVal e As WizardNavigator.WizNavCantProceedBehaviourChangedEventArgs) Handles _wizardNavigator.WizardCantProceedBehaviourChanged
        Try
            Me.SetNavigationButtonState()
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors raised inside a step go through the same display and possible forced close as errors
    ''' raised here.
    ''' </summary>
    Private Sub WizStepErrorOccured(ByVal sender As Object, ByVal e As WizStepErrorEventArgs) Handles _wizStepWelcome.WizStepErrorOccured, _
                                                                                                            _wizStepProblemDescr.WizStepErrorOccured, _
                                                                                                            _wizStepFinish.WizStepErrorOccured

        Try
            Me.HandleException(e.TheException)
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Print and preview share _printDocument, so this handler draws the pages for both, from the
    ''' whole dataset.
    ''' </summary>
    Private Sub _printDocument_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles _printDocument.PrintPage
        Try
            Utils.HandlePrint(e, Me._printDocument, Me.Font, Me._myInfo, Utils.ConfigurationItems.ShowLogsInPreview)
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Marker color changes from the navigator also refresh the buttons.
    ''' </summary>
    Private Sub _wizardNavigator_WizardMarkerColorChanged(ByVal sender As Object, ByVal e As WizardNavigator.WizStepColorEventArgs) Handles _wizardNavigator.WizardMarkerColorChanged
        Try
            Me.SetNavigationButtonState()
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Going back also goes through the navigator and ends in SetWizardStep.
    ''' </summary>
    Private Sub _backButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _backButton.Click
        Try
            Me._wizardNavigator.SetWizardStep(False)
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Cancel is reported to the host without checking for unsaved information; the host can read
    ''' IsWizardInfoChanged for that.
    ''' </summary>
    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _cancelButton.Click
        Try
            RaiseEvent WizardCloseEvent(Me, New WizCloseEventArgs(WizCloseEventType.WIZARD_CANCELLED))
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The one place where the shown step actually changes: every navigator move, whether from
    ''' Back, Next, the collecting step or the worker, arrives here.
    ''' </summary>
    Private Sub _wizardNavigator_WizardStepChanged(ByVal sender As Object, ByVal e As WizardNavigator.WizStepChangedEventArgs) Handles _wizardNavigator.WizardStepChanged
        Try
            Me.SetWizardStep(e.StepNumber)
        Catch ex As ApplicationException
            Me.HandleException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Printing runs only after the user confirms the dialog, and the chosen printer settings are
    ''' copied onto the document before Print; any failure is reported as a non-critical
    ''' ProblemReportException asking for a printer, passing the original exception along.
    ''' </summary>
    Private Sub WizardPrintInfoEvent(ByVal sender As Object, ByVal e As EventArgs) Handles _wizStepFinish.WizPrintInfoEvent
        Try
            Me._printDialog.Document = Me._printDocument
            If Me._printDialog.ShowDialog = DialogResult.OK Then
                Me._printDocument.PrinterSettings = Me._printDialog.PrinterSettings
                Me._printDocument.Print()
            End If
        Catch ex As Exception
            ' Caught exception when trying to use print dialog
            Me.HandleException(New ProblemReportException("Please install a printer before printing", False, ex))
        End Try

    End Sub

    ''' <summary>
    ''' The preview opens maximized and modal; any failure is reported the same way as for printing.
    ''' </summary>
    Private Sub WizardShowPreviewEvent(ByVal sender As Object, ByVal e As EventArgs) Handles _wizStepFinish.WizShowPreviewEvent
        Try
            Me._printPreviewDialog.Document = Me._printDocument
            Me._printPreviewDialog.WindowState = FormWindowState.Maximized
            Me._printPreviewDialog.StartPosition = FormStartPosition.CenterScreen
            Me._printPreviewDialog.Icon = Utils.ApplicationIcon
            Me._printPreviewDialog.Text = "Software Problem Report Wizard    Print Preview"
            Me._printPreviewDialog.ShowDialog()

        Catch ex As Exception
            ' Caught exception when trying to use print preview dialog
            Me.HandleException(New ProblemReportException("Please install a printer before using preview", False, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole dataset as XML to the file chosen by the finish step. The control is
    ''' disabled and DoEvents runs twice so the disabled look and wait cursor are painted before the
    ''' blocking write.
    ''' </summary>
    Private Sub WizardSaveInfoEvent(ByVal sender As Object, ByVal e As WizSaveEventArgs) Handles _wizStepFinish.WizSaveInfoEvent
        Me.Cursor = Cursors.WaitCursor
        Try
            Me.Enabled = False
            Application.DoEvents()
            Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor

            Me._myInfo.WriteXml(e.FileName)

            For Each wizStep As WizStepBase In Me._myWizardSteps
                ' Only a successful write clears the flags, so after a failed save
                ' IsWizardInfoChanged stays True.
                wizStep.WizardInfoChanged = False
            Next

        Catch ex As Exception
            Me.HandleException(New ProblemReportException("Error occurred while attempting to save file " & e.FileName, False, ex))
        Finally
            ' Finally restores the control and cursor whether the write failed or not.
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the collecting-data step. The first visit starts the background worker; later
    ''' visits after a complete collection only show full progress and move on.
    ''' </summary>
    Private Sub _wizStepCollectingData_WizCollectSystemData(ByVal sender As Object, ByVal e As WizCollectDataEventArgs) Handles _wizStepCollectingData.WizCollectSystemData
        Try
            If Me._systemInfoRetrieved Then
                ' If the same step is entered again
                e.StatusProvider.ShowTotalProgress(100)
                Application.DoEvents()
                Application.DoEvents()
                ' DoEvents lets the full progress bar repaint before the navigator is asked to
                ' leave the step.
                Me._wizardNavigator.SetWizardStep(True)
            Else

                Me._statusProvider = e.StatusProvider

                Me._backgroundWorker.WorkerReportsProgress = True
                Me._backgroundWorker.WorkerSupportsCancellation = True

                ' RunWorkerAsync throws InvalidOperationException if the worker is still busy,
                ' which lands in the catch below.
                Me._backgroundWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            Me.HandleException(New ProblemReportException("Error while collecting system data: " & ex.Message, False, ex))
            ' After a failure to start, the provider is dropped and the wizard skips ahead, since
            ' this step's buttons are locked and it cannot be left by hand.
            Me._statusProvider = Nothing

            ' Skip forward to next step
            Me._wizardNavigator.SetWizardStep(True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. Each source is added under its own step order number, 5 to 11, so a
    ''' repeated run replaces earlier results rather than duplicating them; the first arguments to
    ''' AddSubProgress, 40, 10, 5, 5 and 40, add up to 100.
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _backgroundWorker.DoWork
        Try
            Try
                ' Retrieve system info
                Dim myStatusProvider As New StatusProvider(Me._backgroundWorker)
                Dim sysInfo As New SystemInfoProvider
                If Not Me._systemInfoRetrieved Then
                    myStatusProvider.AddSubProgress(40, 100)
                    Me.AddNewWizStepInfo(sysInfo.GetSystemInfo(5, myStatusProvider))

                    If Me._backgroundWorker.CancellationPending Then
                        ' Leaving early skips setting _systemInfoRetrieved, so the next visit
                        ' collects again; information already added stays in the dataset until
                        ' replaced.
                        Exit Sub
                    End If

                    myStatusProvider.ShowMessage("Collecting Solrato sp ecific information...")
                    myStatusProvider.AddSubProgress(10, 100)
                    Me.AddNewWizStepInfo(SystemInfoProvider.GetSolratoInfo(6))

                    myStatusProvider.ShowMessage("Collecting Solrato logs...")
                    myStatusProvider.AddSubProgress(5, 100)
                    ' Usage and error logs are kept apart under order numbers 7 and 8.
                    Me.AddNewWizStepInfo(SystemInfoProvider.GetAllLogs("usage.log", 7))
                    ' Get logs (both in Shared Files and installation directory)

                    Me.AddNewWizStepInfo(SystemInfoProvider.GetAllLogs("error.log", 8))

                    myStatusProvider.ShowMessage("Collecting information shared files...")
                    myStatusProvider.AddSubProgress(5, 100)
                    Me.AddNewWizStepInfo(SystemInfoProvider.GetExternalFiles(Me.ExternalFiles, 9))
                    Me.AddNewWizStepInfo(SystemInfoProvider.GetSolratoSharedFilesInfo(10))
                    If Me._backgroundWorker.CancellationPending Then
                        Exit Sub
                    End If

                    ' Get Solrato errors from eventlog
                    myStatusProvider.ShowMessage("Collecting data from Windows event log...")
                    myStatusProvider.AddSubProgress(40, 100)
                    Me.AddNewWizStepInfo(SystemInfoProvider.GetSolratoErrorsFromWindowsEventLog(11, myStatusProvider))
                    ' Reached only when every call above returned without an exception.
                    Me._systemInfoRetrieved = True

                End If
            Catch ex As Exception
                ' The rethrow passes every error unchanged to the outer catch.
                Throw
            End Try
        Catch ex As Exception
            ' Storing the error in Result instead of letting it escape keeps e.Result readable in
            ' RunWorkerCompleted, since reading Result throws when DoWork ended with an exception.
            e.Result = New ProblemReportException("Error while collecting system data: " & ex.Message, False, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A report without user state is a percentage for the total progress;
    ''' one with user state is converted to a string and shown as a message.
    ''' </summary>
    Private Sub _backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _backgroundWorker.ProgressChanged
        Try
            If Me._statusProvider IsNot Nothing Then
                If e.UserState Is Nothing Then
                    Me._statusProvider.ShowTotalProgress(e.ProgressPercentage)
                Else
                    Me._statusProvider.ShowMessage(CType(e.UserState, String))
                End If
            End If
        Catch ex As Exception
            Me.HandleException(ex)
        End Try
    End Sub
    Private Sub _backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _backgroundWorker.RunWorkerCompleted

        ' Errors from DoWork are shown first; the wizard then advances whether collection
        ' succeeded or not.
        If e.Result IsNot Nothing Then
            Me.HandleException(CType(e.Result, ProblemReportException))
        End If

        Me._wizardNavigator.SetWizardStep(True)
        ' Cleared so ProgressChanged ignores reports until a new collection starts.
        Me._statusProvider = Nothing
    End Sub

End Class
