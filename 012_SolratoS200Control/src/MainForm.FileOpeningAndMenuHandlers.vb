' Opens files picked in the main window and handles the main form's window events and menu
' commands. A chosen path, from the Open dialog or a recent-file entry, goes to
' AnalyzeAndOpenAppropriateFileType. It first tries to load the path as a result file through a
' DataManager. When that throws a BadFileType FileIOException, it falls back to
' AnalyzeAndOpenNonResultFile, which tries to start a wizard from the file and otherwise treats it
' as a method file, guarded by IsItPossibleToOpenMethod. The remaining overrides and click
' handlers each wrap one action in a Try block that reports failures through ExceptionDialogBox or
' ExceptionManager.
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.ExceptionManagement

Partial Public Class MainForm
    Inherits Form

#Region "Class members"

#End Region
#Region "Non-Class members"

#Region "Controls"


    'Menu display items

#End Region

    'Members that are used in this file

#End Region

    ''' <summary>
    ''' Returns True only when the caller may load fileName into a new MethodForm. A form without a
    ''' FileName is a new, unsaved method and is skipped. An exact path match (case-insensitive)
    ''' always returns from inside the Select, so the short-name test below runs only for forms
    ''' holding a different path. Yes closes the open copy unsaved and returns True so the file is
    ''' reread from disk. No brings the existing window forward and returns False.
    ''' </summary>
    Private Function IsItPossibleToOpenMethod(ByVal fileName As String) As Boolean

        Dim methodForms As ArrayList = GetMethodForms()

        Dim shortName As String = Path.GetFileName(fileName)

        For Each form As MethodForm In methodForms

            If Not form.FileName Is Nothing Then
                ' The strings are compared as given, without Path.GetFullPath, so a relative path
                ' and an absolute path to the same file do not count as a match here.
                If String.Compare(fileName, form.FileName, True) = 0 Then

                    Dim messageBoxResult As DialogResult = MyMessageBox.Show(OneParameterMessageResourceId.RevertToSavedMethod, form.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    Select Case messageBoxResult

                        Case DialogResult.Cancel
                            Return False

                        Case DialogResult.Yes
                            form.CloseWithoutQuestions()
                            Return True

                        Case DialogResult.No
                            form.Show()
                            Return False

                        Case Else
                            Return False

                    End Select

                End If

                ' This two-argument compare is case-sensitive. Example: with D:\b\Run.mdl open in
                ' a form that is not part of a result file, opening C:\a\Run.mdl is refused, but
                ' C:\a\run.mdl passes this test.
                If String.Compare(shortName, Path.GetFileName(form.FileName)) = 0 AndAlso form.IsMemberOfResultFile = False Then
                    MyMessageBox.Show(OneParameterMessageResourceId.MethodAlreadyOpen, form.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If


        Next

        Return True

    End Function


    ''' <summary>
    ''' Returns True when the file was handled: a wizard was started, or the method branch ran in
    ''' service mode, even if IsItPossibleToOpenMethod declined. Returns False when the reader
    ''' cannot be created or service mode is below Service. After an exception caught by the outer
    ''' handler, the function ends without a Return, so it yields False.
    ''' </summary>
    Private Function AnalyzeAndOpenNonResultFile(ByVal fileName As String) As Boolean

        Dim sr As StreamReader

        Try
            ' The file is read as Windows-1252 text. A failure to open it is reported here and
            ' ends the attempt before the outer Try.
            sr = New StreamReader(fileName, System.Text.Encoding.GetEncoding(1252))
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
            Return False
        End Try

        Try
            ' The first line is read once and kept, because the method branch reassembles the full
            ' text from this line plus the rest of the stream.
            Dim firstLine As String = sr.ReadLine

            If Not firstLine Is Nothing Then

                Try

                    ' A wizard start is only tried when no GxP package is installed or the user is
                    ' at least Developer level. Otherwise the file goes straight to the method
                    ' branch below.
                    If InstalledAddonPackages.GxpPackagedInstalled = False OrElse CurrentUserAccessLevel.HaveAtleastRequiredAccessLevel(SolratoUserAccessLevels.Developer) = True Then

                        ' The file is parsed as an XML bag collection, and its SubType selects the
                        ' wizard definition. Any exception from parsing, lookup or the wizard
                        ' start is swallowed by the bare Catch, and the file is then treated as a
                        ' method file.
                        Dim bagCollecion As New XmlBagCollection(fileName)

                        Dim wizardDefinition As WizardDefinition = ApplicationManager.Wizards.GetWizard(bagCollecion.SubType)

                        'close the file since the start wizard procedure will also open it.
                        sr.Close()
                        wizardDefinition.StartWizard(WizardMode.Edit, fileName)

                        Return True
                    End If

                Catch
                    ' If the reader was already closed before StartWizard failed, its BaseStream
                    ' is Nothing. It is reopened so ReadToEnd in the method branch still works.
                    If sr.BaseStream Is Nothing Then
                        sr = New StreamReader(fileName, System.Text.Encoding.GetEncoding(1252))
                        ' The first line is skipped again because firstLine already holds it.
                        ' Without this, the method text would contain the first line twice.
                        sr.ReadLine()
                    End If
                End Try

            End If

            'Must be a method file
            If StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Service Then
                ' When the user declines here, the function still returns True, so the caller
                ' shows no invalid-format message.
                If IsItPossibleToOpenMethod(fileName) Then
                    Dim methodData As String = sr.ReadToEnd

                    Dim methodForm As MethodForm = New MethodForm
                    ' The original first-line terminator is replaced by vbCrLf when the two parts
                    ' are joined.
                    methodForm.Show(Me, fileName, firstLine & vbCrLf & methodData)
                End If
                Return True
            Else
                Return False
            End If

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        Finally
            ' This also runs on the Return paths inside the Try, so the reader is closed on every
            ' exit after it was opened.
            sr.Close()
        End Try

    End Function


    ''' <summary>
    ''' Returns True only when a result file ends up displayed in a new SensorgramForm, or when the
    ''' non-result fallback reports success. Order: handle a reopen of the current result file, load
    ''' the file, apply the GxP user gate, close any existing result file, set up the audit trail,
    ''' register the chip and show the window. Every failure after the load calls data.CloseFile
    ''' before returning False.
    ''' </summary>
    Private Function AnalyzeAndOpenAppropriateFileType(ByVal fileName As String) As Boolean

        Try

            'Determine whether there is a result file open that not for gotten
            If GetResultFile() IsNot Nothing Then
                ' Both paths are normalised with GetFullPath and compared case-insensitively, so a
                ' relative and an absolute path to the same result file are recognised as a
                ' reopen.
                If String.Compare(Path.GetFullPath(fileName), Path.GetFullPath(GetResultFile().FileName), True) = 0 Then

                    'the result file is about to be reopened. So it is a modified file, ask the user whether s/he wants to revert to the saved file.

                    Dim messageBoxResult As DialogResult = MyMessageBox.Show(OneParameterMessageResourceId.RevertToSavedResultFile, GetResultFile().FileName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    If messageBoxResult = DialogResult.Yes Then
                        ' The open copy is discarded without questions before the new DataManager
                        ' loads the saved file from disk.
                        CloseAnyResultFileWithoutQuestions()
                    Else
                        Return False
                    End If

                End If
            End If

            Dim data As DataManager = New DataManager("Solrato S200 Control Software", Product.applicationVersion_gb)
            Try
                Cursor.Current = Cursors.WaitCursor

                ' The progress and message handlers are attached only while OpenResultFile runs.
                ' The Finally detaches them, hides the progress bar and restores the cursor even
                ' when the load throws.
                AddHandler data.FileProgress, AddressOf DataManager_FileProgressEventHandler
                AddHandler data.DisplayMessage, AddressOf DataManager_DisplayMessageEventHandler

                ' A file that is not a result file makes this throw a FileIOException. The outer
                ' Catch turns it into a message or into the non-result fallback.
                data.OpenResultFile(fileName)
            Finally
                RemoveHandler data.FileProgress, AddressOf DataManager_FileProgressEventHandler
                RemoveHandler data.DisplayMessage, AddressOf DataManager_DisplayMessageEventHandler

                _statusBar.HideProgress()
                Cursor.Current = Cursors.Default
            End Try

            If InstalledAddonPackages.GxpPackagedInstalled = True Then

                ' An Operator may open only files that carry a GxP snapshot entry or a wizard id
                ' known to the tools list. userCannotOpenFile stays True only when neither holds,
                ' and then the file is closed and refused.
                If CurrentUserAccessLevel.CurrentUserLevel = SolratoUserAccessLevels.User Then

                    Dim userCannotOpenFile As Boolean = True

                    If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.GxPSnapShot) = True Then
                        userCannotOpenFile = False
                    End If
                    If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.WizardId_gb) = True AndAlso ApplicationManager.Tools.ContainsWizard(data.EnvironmentVariables(EnvironmentVariableKeys.WizardId_gb).Value) = True Then
                        userCannotOpenFile = False
                    End If

                    If userCannotOpenFile = True Then
                        MyMessageBox.Show(MessageResourceId.UserCannotOpenNonPublishedFiles, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' The DataManager already holds the file at this point, so it is closed
                        ' before refusing.
                        data.CloseFile()
                        Return False
                    End If

                End If
            End If

            ' the next call will close anynonefinalized result file that exists.
            'If the user has some unsaved changes, the QueryCloseAnyResultfile will 
            'handle this to. If user clicks cancel then the function 
            'QueryCloseAnyResultfile will return false.
            Try
                ' This runs only after the new file has loaded. A cancel from the user therefore
                ' has to close the newly opened data.
                If QueryCloseAnyResultFile() = False Then
                    data.CloseFile()
                    Return False
                End If

                'If the file opened from GXP pakage then make sure that the file is audit 
                'trail enabled.
                If InstalledAddonPackages.GxpPackagedInstalled = True Then

                    ' GxP installed and published run: an existing audit trail is simply
                    ' activated. With no trail, a file marked as modified in non-GxP software gets
                    ' its trail cleared and one explanatory entry. Any other file gets one entry
                    ' noting an unfinalized snapshot. Every other combination clears the audit
                    ' trail.
                    If data.IsPublishedRun = True Then

                        If data.AuditTrail.Exists Then

                            data.ActivateAuditTrail()

                        Else

                            If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.ModifiedInNonGxPSoftware) = True Then
                                data.GetDataModifier().ClearAuditTrail()
                                data.ActivateAuditTrail()
                                ' The Begin/End pair records one batch entry whose text is the
                                ' string passed to EndAuditTrailBatchUpdate.
                                data.GetDataModifier().BeginAuditTrailBatchUpdate()
                                ' {0} and {1} are filled from the SystemComponentName and
                                ' SystemComponentVersion environment variables stored in the file.
                                data.GetDataModifier().EndAuditTrailBatchUpdate(String.Format("This file has been modified in a non GxP software, {0} {1}, and therefore all previous audit trail entries has been lost.", data.EnvironmentVariables(EnvironmentVariableKeys.SystemComponentName).Value, data.EnvironmentVariables(EnvironmentVariableKeys.SystemComponentVersion).Value))
                            Else
                                data.ActivateAuditTrail()
                                data.GetDataModifier().BeginAuditTrailBatchUpdate()
                                data.GetDataModifier().EndAuditTrailBatchUpdate("Opened snapshot of a result file that is not finalized.")
                            End If

                        End If

                    Else

                        data.GetDataModifier().ClearAuditTrail()

                    End If

                Else

                    data.GetDataModifier().ClearAuditTrail()

                End If

                ' The chip information from the loaded result is registered for reuse before the
                ' window is created.
                ChipReuseManager.AddChipForReuse(ChipReuseType.FromResultFile, data.ResultFileInformation.ChipInformation)

                Dim sensorgramForm As SensorgramForm = New SensorgramForm()

                ' The form is initialised with the data before it becomes an MDI child and is
                ' shown. Wizard results are displayed only after Show.
                sensorgramForm.Initialize(data)
                sensorgramForm.MdiParent = Me
                sensorgramForm.WindowState = FormWindowState.Maximized
                sensorgramForm.Show()
                sensorgramForm.DisplayWizardResults()

                Return True
            Catch exp As Exception
                ' The data is closed before the error is reported, so a failed setup leaves no
                ' file held open.
                data.CloseFile()
                ExceptionDialogBox.ShowDialog(Me, exp)
                Return False
            End Try

        Catch cdme As FileIOException
            ' Only BadFileType leads to another attempt. Each other type shows its own message and
            ' falls through to Return False.
            Select Case cdme.Type
                Case FileIOExceptionType.BadFileType
                    ' Example: opening a method file outside service mode makes DataManager throw
                    ' BadFileType. AnalyzeAndOpenNonResultFile then returns False, and the user
                    ' sees InvalidFileFormat.
                    If AnalyzeAndOpenNonResultFile(fileName) = False Then
                        MyMessageBox.Show(MessageResourceId.InvalidFileFormat, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    Else
                        Return True
                    End If
                Case FileIOExceptionType.BadResultFileFormat
                    MyMessageBox.Show(MessageResourceId.InvalidSolratoFileFormat, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case FileIOExceptionType.BadSolratoFileFormat
                    MyMessageBox.Show(MessageResourceId.IncompatibleSolratoFileType, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case FileIOExceptionType.FileNotFound
                    MyMessageBox.Show(MessageResourceId.FileNotFound, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case FileIOExceptionType.DirectoryNotFound
                    MyMessageBox.Show(MessageResourceId.DirectoryNotFound, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case FileIOExceptionType.GenericBDEFailure
                    ' The generic failure message shows the file name together with the first
                    ' argument carried by the exception.
                    MyMessageBox.Show(TwoParameterMessageResourceId.GenericOpenFailureBDE, fileName, cdme.Arguments(0), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case FileIOExceptionType.FileLocked
                    MyMessageBox.Show(MessageResourceId.FileLocked_OnOpen, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Else
                    ExceptionDialogBox.ShowDialog(Me, cdme)
            End Select

        Catch ex As ControlDataManagementException

            Select Case ex.Type

                ' A load aborted by the user returns False quietly, with no dialog.
                Case ControlDataManagementExceptionType.FileOpenAbortedByUser

                    Return False

                Case Else

                    ExceptionDialogBox.ShowDialog(Me, ex)

            End Select

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        Finally
            ' This hides the progress bar on every exit, including failures thrown before the
            ' inner Try was reached.
            _statusBar.HideProgress()
        End Try

        ' Reached after any reported error, so the caller does not add the file to the recent
        ' list.
        Return False

    End Function

    ''' <summary>
    ''' Exceptions are logged and signalled with a beep rather than shown in a dialog, because the
    ''' window has already closed.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            ' The instrument manager (InstrumentControlForm) does not have an internal eventloop and therefore also never terminates.
            ' Therefore it is not possible to depend upon the MainForm being terminated after the MainForm.OnClosing event handler otherwise
            ' the application state will never be updated before the application terminates.
            ' Therefore the application software state will be moved to an internal mechanism (the InstrumentManager) that will react upon 
            ' the MainForm receiving the OnClosing handler. (consequence is that the instrument state must be stored before the instrumentcontrolsoftware is closed and not before
            ' this form is closed).
            S200Settings.SaveSettings()
            ' The instrument state is saved here, after the settings, as the existing comment
            ' requires.
            InstrumentManager.Instance.FinalCloseAndSaveState()
            MyBase.OnClosed(e)
        Catch exception As Exception
            Beep()
            ExceptionDialogBox.LogException(exception)
        End Try
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnLocationChanged(e)
            If TypeOf (Me.ActiveMdiChild) Is SensorgramForm Then
                ' Location changes are passed on only when the active MDI child is a
                ' SensorgramForm.
                CType(Me.ActiveMdiChild, SensorgramForm).OnLocationChanged()
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    ''' <summary>
    ''' The base handler runs first so that a cancel from another handler is respected.
    ''' _closeWithoutQuestions bypasses every prompt.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            ' Some other event handler already canceled the close event
            If e.Cancel Then
                Return
            End If

            If _closeWithoutQuestions Then
                e.Cancel = False
                Return
            End If

            ' A disabled Exit menu item blocks closing without any prompt.
            e.Cancel = Not _exitToolStripMenuItem.Enabled
            If Not e.Cancel Then
                If _instrumentManager.InstrumentState.InstrumentOnline Then
                    If _instrumentManager.InstrumentState.ChipState = ChipState.UNDOCKED Then

                        ' When the instrument is online and the chip is undocked, this close is
                        ' cancelled and the exit is deferred to _exitSoftwareTimer, which fires
                        ' after 50 ms.
                        e.Cancel = True
                        _exitSoftwareTimer.Interval = 50
                        _exitSoftwareTimer.Start()

                    Else

                        ' Do not exit software, display a normal question that can be answered
                        If MyMessageBox.Show(MessageResourceId.DoYouWantToQuit, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                            e.Cancel = True
                        End If

                    End If

                Else

                    If MyMessageBox.Show(MessageResourceId.DoYouWantToQuit, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        e.Cancel = True
                    End If

                End If
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Protected Overrides Sub OnMdiChildActivate(ByVal e As System.EventArgs)
        Try
            MyBase.OnMdiChildActivate(e)
            ' The user interface state is refreshed each time a different MDI child becomes
            ' active.
            StateManager.Instance.UpdateUserInterface()
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            ' Ctrl+Alt+S opens the service-mode login dialog. All other keys are ignored here.
            If e.Alt AndAlso e.Control AndAlso e.KeyCode = Keys.S Then
                ServiceModeLoginDialogBox.DoModal()
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both the toolbar button and the menu item. The filter depends on the current
    ''' service-mode level, and only a single existing file can be picked.
    ''' </summary>
    Private Sub _openToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _openToolStripButton.Click, _openToolStripMenuItem.Click

        Dim dig As OpenFileDialog = New OpenFileDialog()
        Try
            With dig
                .CheckFileExists = True
                .DereferenceLinks = True
                If StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Service Then
                    .Filter = StringTable.GetString(StringTable.StringResourceId.FileOpenFilter_Service3)
                Else
                    .Filter = StringTable.GetString(StringTable.StringResourceId.FileOpenFilter)
                End If
                .InitialDirectory = S200Settings.OpenFileDirectory
                .Multiselect = False
                .ValidateNames = True
                .Title = StringTable.GetString(StringTable.StringResourceId.FileOpenTitle)
                If Solrato.Windows.Forms.CloseableCommonDialog.ShowCommonDialog(Me, dig) = DialogResult.OK Then


                    ' The folder is remembered as soon as a file is picked, even if opening it
                    ' fails afterwards.
                    Dim info As FileInfo = New FileInfo(.FileName)
                    S200Settings.OpenFileDirectory = info.DirectoryName
                    ' The file is added to the recent list only when it was actually opened.
                    If AnalyzeAndOpenAppropriateFileType(dig.FileName) Then
                        AddRecentFile(dig.FileName)
                    End If
                End If
            End With
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try

    End Sub

    Private Sub _newMDLMethodToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _newMDLMethodToolStripMenuItem.Click

        Try

            ' Create the new MDI child window
            Dim methodWindow As MethodForm = New MethodForm()

            ' The new form has no FileName, so IsItPossibleToOpenMethod skips it in its duplicate
            ' checks.
            methodWindow.Show(Me)

        Catch exp As Exception
            ExceptionManager.Instance.ShowDialog(Me, exp)
        End Try

    End Sub

    Private Sub _insertChipToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _insertChipToolStripButton.Click, _insertChipToolStripMenuItem.Click
        Try
            InsertChipDialogBox.DoModal(Me)
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _ejectChipToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ejectChipToolStripButton.Click, _ejectChipToolStripMenuItem.Click
        Try

            ' A result of 1 from the custom box means the user chose not to eject, so nothing
            ' happens.
            If MyMessageBox.ShowCustomMessageBox(Me, MessageResourceId.EjectChip, ButtonResourceId.EjectchipCancel, 0, 1, 1, HelpTopics.EjectChip, MessageBoxIcon.Exclamation) = 1 Then
                Return
            End If

            ' The undock runs inside a countdown dialog. A False result means the undock did not
            ' complete, so the insert step is skipped.
            If Not CountdownDialogBox.DoModal(Me, TimeLogIds.UnDocking, AddressOf _instrumentManager.UndockChip) Then
                Return
            End If

            ' After a successful eject, the insert-chip dialog opens straight away, as if its menu
            ' item had been clicked.
            _insertChipToolStripMenuItem_Click(Nothing, Nothing)
        Catch exp As Exception
            ' Any countdown still shown in the status bar is abandoned before the error is
            ' reported.
            _statusBar.AbandonCountdown()
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _ejectRackToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ejectRackTrayToolStripButton.Click, _ejectRackToolStripMenuItem.Click
        Try
            controlSoftwareServices_gb.EjectRack(Me)
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    ''' <summary>
    ''' Recent-file items 1 to 8 read indices 0 to 7 of _recentFileList. Each item calls
    ''' AddFileInEval only when the file opened successfully.
    ''' </summary>
    Private Sub _recentFile1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile1ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(0)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile2ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(1)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile3ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(2)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile4ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile4ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(3)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile5ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile5ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(4)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile6ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile6ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(5)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _recentFile7ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile7ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(6)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    ''' <summary>
    ''' This is the last recent-file item and uses index 7.
    ''' </summary>
    Private Sub _recentFile8ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _recentFile8ToolStripMenuItem.Click
        Try
            Dim fileName As String = _recentFileList.FileName(7)

            If AnalyzeAndOpenAppropriateFileType(fileName) Then
                _recentFileList.AddFileInEval(fileName)
            End If

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Private Sub _setTemperatureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _setTemperatureToolStripMenuItem.Click

        Try
            SetTemperatureDialogBox.DoModal(Me)
        Catch exp As Exception
            ' This handler and the ones below show the exception dialog without passing the main
            ' form as owner.
            ExceptionDialogBox.ShowDialog(exp)
        End Try

    End Sub

    Private Sub _aboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _aboutToolStripMenuItem.Click
        Try
            AboutDialogBox.ShowDialog(Me)
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(exp)
        End Try
    End Sub


    Private Sub _moreToolsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moreToolsToolStripMenuItem.Click

        Try
            ToolsDialogBox.DoModal(StringTable.GetString(StringTable.StringResourceId.ToolsDialogBoxCaption), ApplicationManager.Tools)
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(exp)
        End Try

    End Sub

    Private Sub _debugEnableOfflineWizardRunToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _debugEnableOfflineWizardRunToolStripMenuItem.Click

        Try
            ' The setting is toggled, and the user interface is refreshed so the menus reflect the
            ' new value.
            S200Settings.DebugOfflineWizardRun = Not S200Settings.DebugOfflineWizardRun
            StateManager.Instance.UpdateUserInterface()
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(exp)
        End Try


    End Sub

    Private Sub _debugViewWizardMethodToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _debugViewWizardMethodToolStripMenuItem.Click

        Try
            ' Works the same way as the offline wizard-run toggle above, but for
            ' DebugViewWizardMethods.
            S200Settings.DebugViewWizardMethods = Not S200Settings.DebugViewWizardMethods
            StateManager.Instance.UpdateUserInterface()
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(exp)
        End Try


    End Sub

    Private Sub _exitServiceModeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _exitServiceModeToolStripMenuItem.Click

        Try
            ' Service mode is dropped to None and the exit is recorded in the usage log before the
            ' user interface is refreshed.
            StateManager.Instance.ServiceModeLevel = ServiceModeLevels.None
            UsageLog.LogUsage("ServiceMode-Exit", LogClass.USAGE, LogType.COUNT)
            StateManager.Instance.UpdateUserInterface()

        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(exp)
        End Try

    End Sub

    Private Sub _viewMethodTraceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _viewMethodTraceToolStripMenuItem.Click
        Try
            ' The trace window is shown and docked at the lower left, or hidden. It is never
            ' closed, so the same _traceForm instance is reused on the next toggle.
            _traceForm.DisplayTraceDuringRun = Not _traceForm.DisplayTraceDuringRun
            If _traceForm.DisplayTraceDuringRun Then
                _traceForm.Show()
                _traceForm.DockAtLowerLeftCorner()
            Else
                _traceForm.Hide()
            End If
            StateManager.Instance.UpdateUserInterface()
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub


End Class
