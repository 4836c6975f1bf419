' Shows a modal preferences dialog that copies values from S200Settings into its controls, lets
' the user edit them, checks them when OK is pressed, and writes them back and saves only on an OK
' result. The flow is DoModal, then InitializeDialog, then ShowDialog; the OK button runs Verify,
' and only a passing Verify sets DialogResult to OK, after which DoModal calls SaveChanges. When
' GxpPackagedInstalled is false, the result-folder, published-procedures, backup and export
' controls are hidden or their tabs removed. Those controls are also skipped in Verify and
' SaveChanges. Checkbox handlers enable the controls that depend on each checkbox, and
' InitializeDialog calls them directly so the enabled state matches the loaded values.
Option Strict On
Option Explicit On 

Imports Solrato.S200.SharedModules

Partial Public Class PreferencesDialogBox
    Inherits Windows.Forms.CloseableBaseForm


    ''' <summary>
    ''' Wraps one auto-close time so the combo box can bind to it, with ValueMember "Time" and
    ''' DisplayMember "DisplayTime". As a structure, two instances with the same time compare equal
    ''' by value.
    ''' </summary>
    Private Structure TimeOption
        Private _time As Integer
        Public Sub New(ByVal time As Integer)
            _time = time
        End Sub

        Public ReadOnly Property Time() As Integer
            Get
                Return _time
            End Get
        End Property

        Public ReadOnly Property DisplayTime() As String
            Get
                ' Right-aligns the number in a field three characters wide so the list lines up: 5
                ' gives "  5", 30 gives " 30", 120 gives "120". Wider numbers are not cut.
                Return String.Format("{0,3}", Time)
            End Get
        End Property
    End Structure

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Private, so an instance can only be created here in the class; DoModal is the entry point.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The Using block disposes the form after SaveChanges has read its controls. The returned
    ''' result tells the caller whether settings were changed.
    ''' </summary>
    Public Shared Function DoModal(ByVal parent As Form) As DialogResult
        Using dialog As New PreferencesDialogBox()
            dialog.InitializeDialog()
            dialog.StartPosition = FormStartPosition.CenterParent
            dialog.ShowDialog(parent)
            ' Settings are written only on OK. Cancel, or closing the window any other way, leaves
            ' S200Settings untouched.
            If dialog.DialogResult = DialogResult.OK Then
                dialog.SaveChanges()
            End If
            Return dialog.DialogResult
        End Using
    End Function

    Private Sub InitializeDialog()
        If InstalledAddonPackages.GxpPackagedInstalled Then
            _forceResultsDirCheckBox.Checked = S200Settings.ForceResultFilesToDirectory
            ' Assigning Checked raises no event when the value does not change, so the handler is
            ' called directly to sync the enabled state of the folder controls.
            _forceResultsDirCheckBox_CheckStateChanged(Nothing, Nothing)
            _resultsFolderTextBox.Text = S200Settings.ForcedResultFileDirectory
        Else
            _forceResultsDirCheckBox.Visible = False
            _resultsFolderTextBox.Visible = False
            _resultsFolderLabel.Visible = False
            _browse4ResultsFolderButton.Visible = False
        End If

        _templatesFolderTextBox.Text = S200Settings.TemplateDirectory

        ' Keeps its default value, whose Time is 0, when no listed option matches the stored time.
        Dim timeToSelect As TimeOption
        If Not InstalledAddonPackages.GxpPackagedInstalled Then
            ' The result-folder row is hidden, so the templates row is moved up to the checkbox's
            ' row to avoid leaving an empty gap.
            Dim top As Integer = _forceResultsDirCheckBox.Top
            _templatesFolderLabel.Top = top
            _templatesFolderTextBox.Top = top
            _browse4TemplatesFolderButton.Top = top
        End If

        If InstalledAddonPackages.GxpPackagedInstalled Then
            _publishedProceduresFolderTextBox.Text = S200Settings.PublishedProceduresDirectory
        Else
            _publishedProceduresFolderLabel.Visible = False
            _publishedProceduresFolderTextBox.Visible = False
            _browse4PublishedProceduresFolderButton.Visible = False
        End If

        If InstalledAddonPackages.GxpPackagedInstalled Then
            _backupCheckBox.Checked = S200Settings.ResultFileBackupEnabled
            _backupCheckBox_CheckedChanged(Nothing, Nothing)
            _backupFolderTextBox.Text = S200Settings.ResultFileBackupDirectory
        Else
            ' Removing the page from TabPages is what hides the tab. Clearing Visible and Enabled
            ' keeps its controls inactive as well.
            _tabControl.TabPages.Remove(_backupTabPage)
            _backupTabPage.Visible = False
            _backupTabPage.Enabled = False
        End If

        If InstalledAddonPackages.GxpPackagedInstalled Then
            _enableExportCheckBox.Checked = S200Settings.ExportEnabled
            _startProgramOnExportCheckBox.Checked = S200Settings.StartExportProgramOnDataExport
            _exportProgramTextBox.Text = S200Settings.ExportProgram
            ' The export handler runs first because it sets the Enabled state of the start-program
            ' checkbox. It then calls the start-program handler, which reads that state.
            _enableExportCheckBox_CheckStateChanged(Nothing, Nothing)
            _startProgramOnExportCheckBox_CheckStateChanged(Nothing, Nothing)
            ' Lists every value of the enum type of the current export format. The boxed enum
            ' values let SelectedItem match the stored value below, and SaveChanges casts the
            ' selection straight back.
            For Each type As Object In [Enum].GetValues(S200Settings.ExportFormat.GetType)
                _exportFormatComboBox.Items.Add(type)
            Next
            _exportFormatComboBox.SelectedItem = S200Settings.ExportFormat
        Else
            _tabControl.TabPages.Remove(_exportTabPage)
            _exportTabPage.Visible = False
            _exportTabPage.Enabled = False
        End If

        ' Import of sample information
        _enableImportCheckBox.Checked = S200Settings.ImportEnabled
        ' The handler below runs only after both checkboxes are set, so the auto-import checkbox
        ' gets the right enabled state.
        _autoSampleImportCheckBox.Checked = S200Settings.AutomaticImportEnabled
        _importProgramTextBox.Text = S200Settings.ImportProgram
        _enableImportCheckBox_CheckStateChanged(Nothing, Nothing)

        ' Import of custom positions information
        _enableImportPositionsCheckBox.Checked = S200Settings.ImportRackPositionsEnabled
        ' Same pattern as the sample import: load both checkboxes and the program path, then sync
        ' the enabled state once.
        _autoRackPositionImportCheckBox.Checked = S200Settings.AutomaticImportRackPositionsEnabled
        _importPositionsProgramTextBox.Text = S200Settings.ImportRackPositionsProgram
        _enableImportPositionsCheckBox_CheckStateChanged(Nothing, Nothing)

        ' Rack compartment auto close time preferences
        For Each time As Integer In S200Settings.RackCompartmentAutoCloseTimeOptions
            ' Each allowed time gets one item. The option equal to the stored setting is
            ' remembered so it can be selected after binding.
            Dim option_ As New TimeOption(time)
            _rackCompartmentAutoCloseTimeComboBox.Items.Add(option_)

            If time = S200Settings.RackCompartmentAutoCloseTime Then
                timeToSelect = option_
            End If
        Next

        ' A copy: Mono refills the items from the source, so a combo bound to its own items ends empty.
        _rackCompartmentAutoCloseTimeComboBox.DataSource = New ArrayList(_rackCompartmentAutoCloseTimeComboBox.Items)
        ' ValueMember makes SelectedValue the Integer Time of the chosen option, which SaveChanges
        ' converts with CInt.
        _rackCompartmentAutoCloseTimeComboBox.ValueMember = "Time"
        _rackCompartmentAutoCloseTimeComboBox.DisplayMember = "DisplayTime"
        ' Works on the copy held in the bound ArrayList because structures compare by field value.
        ' For example, a stored 30 matches the item built from 30.
        _rackCompartmentAutoCloseTimeComboBox.SelectedItem = timeToSelect
        _rackCompartmentAutoCloseTimeComboBox.Refresh()

    End Sub

    ''' <summary>
    ''' GxP-only settings are written only when the package is installed, so stored values for
    ''' hidden controls stay as they were. The text boxes may already hold full paths, because
    ''' Verify rewrote them. SaveSettings runs last to persist every assignment in one step.
    ''' </summary>
    Private Sub SaveChanges()
        If InstalledAddonPackages.GxpPackagedInstalled Then
            S200Settings.ForceResultFilesToDirectory = _forceResultsDirCheckBox.Checked
            S200Settings.ForcedResultFileDirectory = _resultsFolderTextBox.Text

            S200Settings.PublishedProceduresDirectory = _publishedProceduresFolderTextBox.Text

            S200Settings.ResultFileBackupEnabled = _backupCheckBox.Checked
            S200Settings.ResultFileBackupDirectory = _backupFolderTextBox.Text

            S200Settings.ExportEnabled = _enableExportCheckBox.Checked
            S200Settings.ExportFormat = CType(_exportFormatComboBox.SelectedItem, ExportFormats)
            S200Settings.StartExportProgramOnDataExport = _startProgramOnExportCheckBox.Checked
            S200Settings.ExportProgram = _exportProgramTextBox.Text
        End If

        S200Settings.TemplateDirectory = _templatesFolderTextBox.Text

        ' Import of sample information
        S200Settings.ImportEnabled = _enableImportCheckBox.Checked
        S200Settings.AutomaticImportEnabled = _autoSampleImportCheckBox.Checked
        S200Settings.ImportProgram = _importProgramTextBox.Text

        ' Import of custom positions information
        S200Settings.ImportRackPositionsEnabled = _enableImportPositionsCheckBox.Checked
        S200Settings.AutomaticImportRackPositionsEnabled = _autoRackPositionImportCheckBox.Checked
        S200Settings.ImportRackPositionsProgram = _importPositionsProgramTextBox.Text

        ' Rack compartment auto close time preferences
        S200Settings.RackCompartmentAutoCloseTime = CInt(_rackCompartmentAutoCloseTimeComboBox.SelectedValue)

        S200Settings.SaveSettings()
    End Sub

    ''' <summary>
    ''' Starts the folder browser at the current path and updates the caller's variable only on OK.
    ''' Any other outcome returns Cancel and leaves the path unchanged.
    ''' </summary>
    Private Function BrowseForFolder(ByVal description As String, ByRef path As String) As DialogResult

        Dim dialog As New System.Windows.Forms.FolderBrowserDialog()
        dialog.Description = description
        dialog.SelectedPath = path

        If dialog.ShowDialog(Me) = DialogResult.OK Then
            path = dialog.SelectedPath
            Return DialogResult.OK
        Else
            dialog = Nothing
            Return DialogResult.Cancel
        End If
    End Function

    ''' <summary>
    ''' Checks run in tab order and stop at the first failure. A failure switches to the failing tab
    ''' and focuses and selects the bad text so the user can retype it. Checks for disabled or
    ''' uninstalled features are skipped, but the templates directory is always checked.
    ''' </summary>
    Private Function Verify() As Boolean
        'First Tab- Folders
        If InstalledAddonPackages.GxpPackagedInstalled Then
            If _forceResultsDirCheckBox.Checked Then
                ' The text box property is passed ByRef, so Visual Basic copies the changed value
                ' back. After this call the box holds the full path that VerifyDirectory produced.
                If Not VerifyDirectory(_resultsFolderTextBox.Text, "Result Files directory") Then
                    _tabControl.SelectedTab = _foldersTabPage
                    _resultsFolderTextBox.Focus()
                    _resultsFolderTextBox.SelectAll()
                    Return False
                End If
            End If
        End If

        If Not VerifyDirectory(_templatesFolderTextBox.Text, "Templates directory") Then
            _tabControl.SelectedTab = _foldersTabPage
            _templatesFolderTextBox.Focus()
            _templatesFolderTextBox.SelectAll()
            Return False
        End If

        If InstalledAddonPackages.GxpPackagedInstalled Then
            If Not VerifyDirectory(_publishedProceduresFolderTextBox.Text, "Published Procedures directory") Then
                _tabControl.SelectedTab = _foldersTabPage
                _publishedProceduresFolderTextBox.Focus()
                _publishedProceduresFolderTextBox.SelectAll()
                Return False
            End If
        End If

        'Third Tab- Backup
        If InstalledAddonPackages.GxpPackagedInstalled Then
            If _backupCheckBox.Checked Then
                ' The length of this constant is 18, so the backup folder may be at most 255 - 18
                ' = 237 characters and still leave room for the file names written into it.
                Const longestBackupFileName As String = "\ABCDEFG_b1234.blr" 'two longest names 
                If Not VerifyDirectory(_backupFolderTextBox.Text, "Result Files Backup directory", 255 - longestBackupFileName.Length) Then
                    _tabControl.SelectedTab = _backupTabPage
                    _backupFolderTextBox.Focus()
                    _backupFolderTextBox.SelectAll()
                    Return False
                End If
            End If

            ' Second Tab - Export
            If _enableExportCheckBox.Checked Then
                If _startProgramOnExportCheckBox.Checked Then
                    ' The program path is checked only when export is enabled and the program is
                    ' to be started; otherwise its text is saved unchecked.
                    If Not VerifyFile(_exportProgramTextBox.Text, "Export Program") Then
                        _tabControl.SelectedTab = _exportTabPage
                        _exportProgramTextBox.Focus()
                        _exportProgramTextBox.SelectAll()
                        Return False
                    End If
                End If
            End If
        End If

        ' Fourth tab - Import
        If _enableImportCheckBox.Checked Then
            ' The entry name shown in the message comes from the string table rather than a
            ' literal.
            If Not VerifyFile(_importProgramTextBox.Text, StringTable.GetString(StringTable.StringResourceId.PreferencesImportProgram)) Then
                _tabControl.SelectedTab = _importTabPage
                _importProgramTextBox.Focus()
                _importProgramTextBox.SelectAll()
                Return False
            End If
        End If

        If _enableImportPositionsCheckBox.Checked Then
            If Not VerifyFile(_importPositionsProgramTextBox.Text, StringTable.GetString(StringTable.StringResourceId.PreferencesImportPositionsProgram)) Then
                _tabControl.SelectedTab = _importTabPage
                _importPositionsProgramTextBox.Focus()
                _importPositionsProgramTextBox.SelectAll()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rejects blank text and paths containing the listed characters. It then normalizes the path
    ''' with GetFullPath, so a relative entry is resolved against the current directory, and that
    ''' full path is written back through the ByRef parameter. A missing directory is accepted only
    ''' if the user answers Yes. Any exception from these steps shows a generic path error and
    ''' returns False.
    ''' </summary>
    Private Shared Function VerifyDirectory(ByRef directory As String, ByVal entryName As String, Optional ByVal maxPathLength As Integer = 255) As Boolean
        ' Backslash and colon are not in this list, so separators and drive-qualified paths pass
        ' this check; the system's own separator (/ under Mono) is taken out of it below.
        Const InvalidPathNameChars As String = "/*?""<>|"
        Try
            ' Blank or whitespace-only text fails before any path call is made.
            If directory.Trim.Length = 0 Then
                MyMessageBox.Show(MessageResourceId.FolderNameNeeded, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If directory.IndexOfAny(InvalidPathNameChars.Replace(System.IO.Path.DirectorySeparatorChar.ToString(), "").ToCharArray) <> -1 Then
                MyMessageBox.Show(TwoParameterMessageResourceId.InvalidCharactersInPath, directory, InvalidPathNameChars, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            directory = System.IO.Path.GetFullPath(directory)
            ' The directory is not created here; a Yes answer only accepts a folder that does not
            ' exist yet.
            If Not System.IO.Directory.Exists(directory) Then
                If MyMessageBox.Show(OneParameterMessageResourceId.VerifyPreferences_DirectoryDoesNotExist, entryName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Return False
                End If
            End If
            ' The length is measured after normalization, so a short relative name can still fail
            ' once expanded. With the backup limit, a 240-character full path fails and a
            ' 237-character one passes.
            If directory.Length > maxPathLength Then
                MyMessageBox.Show(MessageResourceId.FileOrFolderNameToLong, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Catch ex As Exception
            MyMessageBox.Show(MessageResourceId.ErrorValidatingPath, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Unlike VerifyDirectory, this checks only for blank text and for existence, and does not
    ''' return the full path to the caller. An exception from GetFullPath is not caught here and
    ''' reaches the OK button's handler.
    ''' </summary>
    Private Shared Function VerifyFile(ByVal fileName As String, ByVal entryName As String) As Boolean
        If fileName.Trim.Length = 0 Then
            MyMessageBox.Show(MessageResourceId.FileNameNeeded, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            If Not System.IO.File.Exists(System.IO.Path.GetFullPath(fileName)) Then
                ' Answering Yes accepts a program file that does not exist yet.
                If MyMessageBox.Show(OneParameterMessageResourceId.VerifyPreferences_FileDoesNotExist, entryName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Try
            ' Setting DialogResult on a modal form closes it, and ShowDialog in DoModal then
            ' returns.
            DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' DialogResult is left unset when Verify fails, so the dialog stays open for
            ' correction.
            If Verify() Then
                DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.Preferences)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _forceResultsDirCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _forceResultsDirCheckBox.CheckStateChanged
        Try
            ' Label, text box and browse button follow the checkbox together. An unchecked box
            ' disables them, but their text is still saved.
            _resultsFolderLabel.Enabled = _forceResultsDirCheckBox.Checked
            _resultsFolderTextBox.Enabled = _forceResultsDirCheckBox.Checked
            _browse4ResultsFolderButton.Enabled = _forceResultsDirCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browse4ResultsFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browse4ResultsFolderButton.Click
        Try
            Dim path As String = _resultsFolderTextBox.Text
            ' The text box is changed only if the user confirms a folder; cancelling keeps the
            ' typed path.
            If BrowseForFolder("Select the folder where the result files should be stored", path) = DialogResult.OK Then
                _resultsFolderTextBox.Text = path
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browse4TemplatesFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browse4TemplatesFolderButton.Click
        Try
            Dim path As String = _templatesFolderTextBox.Text
            ' Same pattern as the result-folder browse button, for the templates folder.
            If BrowseForFolder("Select the folder where the methods and template should be stored", path) = DialogResult.OK Then
                _templatesFolderTextBox.Text = path
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browse4PublishedProceduresFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browse4PublishedProceduresFolderButton.Click
        Try
            Dim path As String = _publishedProceduresFolderTextBox.Text
            ' Same pattern, for the published procedures folder.
            If BrowseForFolder("Select the folder where the published procedures should be stored", path) = DialogResult.OK Then
                _publishedProceduresFolderTextBox.Text = path
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browse4BackupFolderButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browse4BackupFolderButton.Click
        Try
            Dim path As String = _backupFolderTextBox.Text
            ' Same pattern, for the backup folder.
            If BrowseForFolder("Select Backup Folder", path) = DialogResult.OK Then
                _backupFolderTextBox.Text = path
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _backupCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _backupCheckBox.CheckedChanged
        Try
            ' Enables the backup folder controls only while backup is on; Verify checks the backup
            ' folder under the same condition.
            _backupFolderLabel.Enabled = _backupCheckBox.Checked
            _backupFolderTextBox.Enabled = _backupCheckBox.Checked
            _browse4BackupFolderButton.Enabled = _backupCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _enableExportCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _enableExportCheckBox.CheckStateChanged
        Try
            _exportFormatLabel.Enabled = _enableExportCheckBox.Checked
            _exportFormatComboBox.Enabled = _enableExportCheckBox.Checked
            _startProgramOnExportCheckBox.Enabled = _enableExportCheckBox.Checked
            ' Unchecking export disables the start-program checkbox, and this call then disables
            ' the program controls too, even if that checkbox stays checked.
            _startProgramOnExportCheckBox_CheckStateChanged(Nothing, Nothing)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _startProgramOnExportCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _startProgramOnExportCheckBox.CheckStateChanged
        Try
            ' Both conditions are needed, so the program path is editable only when export is
            ' enabled and the program is set to start.
            _exportProgramLabel.Enabled = _startProgramOnExportCheckBox.Checked AndAlso _startProgramOnExportCheckBox.Enabled
            _exportProgramTextBox.Enabled = _startProgramOnExportCheckBox.Checked AndAlso _startProgramOnExportCheckBox.Enabled
            _browseForExportProgramButton.Enabled = _startProgramOnExportCheckBox.Checked AndAlso _startProgramOnExportCheckBox.Enabled
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browseForExportProgramButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browseForExportProgramButton.Click
        Try
            Dim openDialog As New System.Windows.Forms.OpenFileDialog()
            ' Requiring an existing file and path means a selection made here always pointed to an
            ' existing file when chosen.
            openDialog.CheckFileExists = True
            openDialog.CheckPathExists = True
            openDialog.InitialDirectory = _exportProgramTextBox.Text
            openDialog.Multiselect = False
            openDialog.Title = "Select the Export Program"
            openDialog.Filter = "Executable Files (*.exe,*.com)|*.exe;*.com"
            ' The text box is updated only when the dialog returns OK.
            If Windows.Forms.CloseableCommonDialog.ShowCommonDialog(Me, openDialog) = DialogResult.OK Then
                _exportProgramTextBox.Text = openDialog.FileName
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disabling the auto-import checkbox keeps its Checked value, and SaveChanges still stores it.
    ''' </summary>
    Private Sub _enableImportCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _enableImportCheckBox.CheckStateChanged
        Try
            _importProgramLabel.Enabled = _enableImportCheckBox.Checked
            _importProgramTextBox.Enabled = _enableImportCheckBox.Checked
            _browseForImportProgramButton.Enabled = _enableImportCheckBox.Checked

            _autoSampleImportCheckBox.Enabled = _enableImportCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _browseForImportProgramButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browseForImportProgramButton.Click
        Try
            Dim openDialog As New System.Windows.Forms.OpenFileDialog()
            openDialog.CheckFileExists = True
            openDialog.CheckPathExists = True
            openDialog.InitialDirectory = _importProgramTextBox.Text
            openDialog.Multiselect = False
            ' Title and filter come from the string table, unlike the export browser's literal
            ' strings.
            openDialog.Title = StringTable.GetString(StringTable.StringResourceId.PreferencesSelectImportProgramTitle)
            openDialog.Filter = StringTable.GetString(StringTable.StringResourceId.ExecutableFilesFileFilter)
            If Windows.Forms.CloseableCommonDialog.ShowCommonDialog(Me, openDialog) = DialogResult.OK Then
                _importProgramTextBox.Text = openDialog.FileName
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Same dependency rule as the sample import, applied to the rack-position import controls.
    ''' </summary>
    Private Sub _enableImportPositionsCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _enableImportPositionsCheckBox.CheckStateChanged
        Try
            _importPositionsProgramLabel.Enabled = _enableImportPositionsCheckBox.Checked
            _importPositionsProgramTextBox.Enabled = _enableImportPositionsCheckBox.Checked
            _browseForImportPositionsProgramButton.Enabled = _enableImportPositionsCheckBox.Checked

            _autoRackPositionImportCheckBox.Enabled = _enableImportPositionsCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the import-program browser, but it fills the rack-position program path.
    ''' </summary>
    Private Sub _browseForImportPositionsProgramButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browseForImportPositionsProgramButton.Click
        Try
            Dim openDialog As New System.Windows.Forms.OpenFileDialog()
            openDialog.CheckFileExists = True
            openDialog.CheckPathExists = True
            openDialog.InitialDirectory = _importPositionsProgramTextBox.Text
            openDialog.Multiselect = False
            openDialog.Title = StringTable.GetString(StringTable.StringResourceId.PreferencesSelectPositionsImportProgramTitle)
            openDialog.Filter = StringTable.GetString(StringTable.StringResourceId.ExecutableFilesFileFilter)
            If Windows.Forms.CloseableCommonDialog.ShowCommonDialog(Me, openDialog) = DialogResult.OK Then
                _importPositionsProgramTextBox.Text = openDialog.FileName
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
End Class
