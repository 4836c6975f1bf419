' Shows a modal dialog that adds a new published version to a procedure, either a brand-new
' procedure (empty name) or an existing one, and saves it as "<name>.bpp" in the save directory.
' DoModal copies the caller's procedure item and directories into a fresh instance, and
' InitializeDialog then fills the controls differently for the two cases. The save button runs
' Verify, builds a version item from the controls, appends it to the caller's procedure item and
' saves the file. Templates come from the procedure's earlier versions or from files picked with
' the browse buttons, and the selection handlers show the chosen template's type.
Imports System.IO

Imports Solrato.ExceptionManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms
Imports Solrato.MessageManagement

Friend Class NewPublishedProcedureDialogBox
    Inherits CloseableBaseForm

    ''' <summary>
    ''' Private so the form can only be created through DoModal, which sets the fields before
    ''' InitializeDialog reads them.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Owned by the caller and changed in place by a successful save (name for a new procedure,
    ''' plus the appended version), so the caller sees the new version after the dialog closes.
    ''' </summary>
    Private _publishedProcedure As PublishedProcedureItem
    Private _templatesDirectory As String = ""
    Private _saveAsDirectory As String = ""

    ''' <summary>
    ''' Returns the form's DialogResult, which is OK only when a save went through. If an exception
    ''' escapes, it is shown and the function ends without a Return, so the caller gets the default
    ''' DialogResult.None.
    ''' </summary>
    Friend Shared Function DoModal(ByVal parent As Form, _
                                   ByVal saveAsDirectory As String, _
                                   ByVal templatesDirectory As String, _
                                   ByVal publishedProcedure As PublishedProcedureItem) As DialogResult
        Try
            Using instance As New NewPublishedProcedureDialogBox()
            instance._publishedProcedure = publishedProcedure
            instance._templatesDirectory = templatesDirectory
            instance._saveAsDirectory = saveAsDirectory
            ' Must run after the three fields are assigned, because it reads all of them.
            instance.InitializeDialog()
            instance.StartPosition = FormStartPosition.CenterParent
            instance.ShowDialog(parent)
            ' Drops the form's reference to the caller's item before the Using block disposes the
            ' instance.
            instance._publishedProcedure = Nothing
            Return instance.DialogResult
            End Using
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(parent, ex)
        End Try
    End Function

    Private Sub InitializeDialog()

        ' An empty name means a new procedure; Name must not be Nothing or Length throws here.
        If _publishedProcedure.Name.Length = 0 Then
            ' Create a new procedure
            _nameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            _nameTextBox.BackColor = System.Drawing.SystemColors.Window
            _nameTextBox.ReadOnly = False

            _commentTextBox.Text = "Original version"

            ' The "[None]" entry is a String, not a Template, so Verify rejects it as a run
            ' template and treats it as "no evaluation method".
            _runTemplateComboBox.Items.Add("[None]")
            _runTemplateComboBox.SelectedIndex = 0

            _evaluationTemplateComboBox.Items.Add("[None]")
            _evaluationTemplateComboBox.SelectedIndex = 0
        Else
            ' An existing procedure keeps its name, since the name fixes the file being versioned.
            _nameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
            _nameTextBox.BackColor = System.Drawing.SystemColors.Control
            _nameTextBox.ReadOnly = True

            ' Create a new version of an existing procedure
            _nameTextBox.Text = _publishedProcedure.Name

            'Procedure file path
            Dim procedurePath As String = Path.Combine(_saveAsDirectory, _publishedProcedure.Name.Trim + ".bpp")

            'Make sure the file is checked out to the user
            _publishedProcedure.GetExclusiveWriteAccess(procedurePath)
            ' The reload follows the write-access request, so the version list and next version
            ' number come from the file on disk.
            _publishedProcedure.ReloadFile(True) ' Always reload the file from disk

            _runTemplateComboBox.Items.Add("[None]")
            _runTemplateComboBox.SelectedIndex = 0

            _evaluationTemplateComboBox.Items.Add("[None]")
            _evaluationTemplateComboBox.SelectedIndex = 0
            ' Each earlier version offers its run and evaluation templates when available, marked
            ' for reuse with that version's number; for example, versions 1 and 2 with available
            ' run templates give the run list "[None]", v1's template, v2's template. These are
            ' the version items' own Template objects, set up in place.
            For Each procedureVersion As PublishedProcedureVersionItem In _publishedProcedure.PublishedProcedureVersions
                Dim template As Template = procedureVersion.RunTemplate
                If template.IsAvailable Then
                    template.IsReuseLastVersion = True
                    template.ReuseVersionNumber = procedureVersion.Version
                    _runTemplateComboBox.Items.Add(template)
                End If
                template = procedureVersion.EvaluationTemplate
                If template.IsAvailable Then
                    template.IsReuseLastVersion = True
                    template.ReuseVersionNumber = procedureVersion.Version
                    _evaluationTemplateComboBox.Items.Add(template)
                End If
            Next
        End If

        _folderTextBox.Text = _saveAsDirectory
        ' Shows the number the save will also use, because both read GetNextProcedureVersionNumber
        ' before the new version is added.
        _versionTextBox.Text = _publishedProcedure.GetNextProcedureVersionNumber.ToString
        _publishedByTextBox.Text = Environment.UserName
    End Sub

    Private Sub _saveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _saveButton.Click
        Try
            ' On failure Verify has already shown a message and focused the field; the dialog
            ' stays open.
            If Not Verify() Then Return

            ' Built exactly as in Verify, so the name checked there is the file written here; "
            ' Assay A " becomes "Assay A.bpp".
            Dim fileName As String = Path.Combine(_saveAsDirectory, _nameTextBox.Text.Trim + ".bpp")

            ' Counts approved versions whose effective date is on or after the new one; with a new
            ' date of the 10th, an approved version effective on the 12th counts and one effective
            ' on the 5th does not.
            Dim approvedVersions As Integer = 0
            For Each procedureVersion As PublishedProcedureVersionItem In _publishedProcedure.PublishedProcedureVersions
                If procedureVersion.Status = PublishedProcedureVersionStatus.Approved Then
                    Dim effectiveDate As DateTime = _effectiveDatePicker.Value.Date
                    If effectiveDate <= procedureVersion.EffectiveDate Then
                        ' Approved procedures with later effective dates will be cancelled
                        approvedVersions += 1
                    End If
                End If
            Next
            ' Cancelling here returns before anything on the procedure item is changed.
            If approvedVersions > 0 Then
                ' Warn the user that a new procedure version will cancel previously approved versions
                If MessageDialogBox.ShowDialog(Me, "Publication will cancel previously approved versions with the same or later effective dates", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Cancel Then Return
            End If

            ' The name is set only for a new procedure and only after the warning, so cancelling
            ' leaves it empty.
            If _publishedProcedure.Name.Length = 0 Then
                _publishedProcedure.SetName(_nameTextBox.Text.Trim)
            End If

            ' Effective and published dates keep the date part only, so comparisons ignore time of
            ' day.
            Dim pp As New PublishedProcedureVersionItem( _
                _publishedProcedure.GetNextProcedureVersionNumber, PublishedProcedureVersionType.Publish, _effectiveDatePicker.Value.Date, _commentTextBox.Text)
            pp.SetPublishedBy(_publishedByTextBox.Text)
            pp.SetPublishedDate(Now.Date)
            ' "[None]" is not a Template, so that choice leaves the template unset on the version.
            If TypeOf _runTemplateComboBox.SelectedItem Is Template Then
                pp.SetRunTemplate(CType(_runTemplateComboBox.SelectedItem, Template))
            End If
            If TypeOf _evaluationTemplateComboBox.SelectedItem Is Template Then
                pp.SetEvaluationTemplate(CType(_evaluationTemplateComboBox.SelectedItem, Template))
            End If
            ' Appended before saving so that the written file includes it.
            _publishedProcedure.PublishedProcedureVersions.Add(pp)
            ' If the lock or the save fails, the new version is taken off again and the error
            ' rethrown to the outer handler, which shows it and leaves the dialog open for another
            ' try.
            Try
                ' A new procedure got no write access in InitializeDialog, so it is requested here
                ' for the new file name.
                If Not _publishedProcedure.HasExclusiveAccess Then
                    _publishedProcedure.GetExclusiveWriteAccess(fileName)
                End If
                _publishedProcedure.Save(fileName)
            Catch
                _publishedProcedure.PublishedProcedureVersions.Remove(pp)
                Throw
            End Try

            'Set the results
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in order: name present, no invalid characters, no clash with another procedure's
    ''' file, comment present, date not in the past, run template chosen, evaluation method warning.
    ''' The first failure focuses its control, shows a message and returns False.
    ''' </summary>
    Private Function Verify() As Boolean

        If _nameTextBox.Text.Trim.Length <= 0 Then
            _nameTextBox.Focus()
            _nameTextBox.SelectAll()
            MessageDialogBox.ShowDialog(Me, New Message("Enter a procedure name", "Solrato", MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ""))
            Return False
        End If

        'Sanity check before name is converted to a file name
        Dim invalidCharacters = "\/:*?""<>|"
        ' Tested on the untrimmed text; spaces are not in the set, and they are trimmed later.
        If _nameTextBox.Text.IndexOfAny(invalidCharacters.ToCharArray()) <> -1 Then
            _nameTextBox.Focus()
            _nameTextBox.SelectAll()
            Dim msg = "A file name cannot contain any of the following characters:" + vbCrLf + invalidCharacters
            MessageDialogBox.ShowDialog(Me, msg, MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The clash test compares names case-insensitively through ToUpper, so an existing
        ' procedure can save over its own file but not over another; "And" evaluates both
        ' operands.
        Dim fileName As String = Path.Combine(_saveAsDirectory, _nameTextBox.Text.Trim + ".bpp")

        'if the file exists and it is not the current procedure then 
        If (File.Exists(fileName) And Not _publishedProcedure.Name.Trim.ToUpper.Equals(_nameTextBox.Text.Trim.ToUpper)) Then
            _nameTextBox.Focus()
            _nameTextBox.SelectAll()
            MessageDialogBox.ShowDialog(Me, New Message("Procedure Name is already in use, please select another name", "Solrato", MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ""))
            Return False
        End If

        If _commentTextBox.Text.Trim.Length <= 0 Then
            _commentTextBox.Focus()
            _commentTextBox.SelectAll()
            MessageDialogBox.ShowDialog(Me, New Message("Enter a comment/reason", "Solrato", MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ""))
            Return False
        End If

        ' Today is allowed; only earlier dates fail.
        If _effectiveDatePicker.Value.Date.CompareTo(Now.Date) < 0 Then
            _effectiveDatePicker.Focus()
            MessageDialogBox.ShowDialog(Me, New Message("The effective date cannot be a date in the past", "Solrato", MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ""))
            Return False
        End If

        ' Rejects both no selection and the "[None]" string entry.
        If _runTemplateComboBox.SelectedIndex = -1 OrElse Not TypeOf _runTemplateComboBox.SelectedItem Is Template Then
            _runTemplateComboBox.Focus()
            MessageDialogBox.ShowDialog(Me, "A run template must be selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Check if a selected evaluation template is forgotten
        If _evaluationTemplateComboBox.SelectedIndex = -1 OrElse Not TypeOf _evaluationTemplateComboBox.SelectedItem Is Template Then
            ' Normally it is expected that an evaluation method is chosen
            If Not CType(_runTemplateComboBox.SelectedItem, Template).EvaluationMethodIsOptional Then
                ' Warn the user that no evaluation method is chosen
                If MessageDialogBox.ShowDialog(Me, "No evaluation method has been specified although an evaluation method is recommended for this type of run template/method." & _
                    Environment.NewLine + Environment.NewLine + "Continue anyway?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.No Then
                    ' Only "No" sends the user back; "Yes" accepts a missing evaluation method.
                    ' The warning is skipped when the run template says its evaluation method is
                    ' optional.
                    _evaluationTemplateComboBox.Focus()
                    Return False
                End If
            End If
        End If
        ' From here on everything is fine...
        Return True
    End Function

    ''' <summary>
    ''' Adds a run template loaded from a chosen file and selects it.
    ''' </summary>
    Private Sub _selectRunTemplateButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _selectRunTemplateButton.Click
        Try
            Dim ofd As New OpenFileDialog
            With ofd
                .CheckFileExists = True
                .DereferenceLinks = True
                .Filter = "Method And Templates|*.method;*.bw*"
                .InitialDirectory = _templatesDirectory
                .Multiselect = False
                .ValidateNames = True
                .Title = "Browse for Template"
                ' A cancelled file dialog changes nothing.
                If CloseableCommonDialog.ShowCommonDialog(Me, ofd) <> System.Windows.Forms.DialogResult.OK Then Return

                Try
                    Dim template As New Template
                    template.LoadFromFile(.FileName)
                    ' A template that does not allow publishing is never added to the list.
                    If Not template.AllowPublish Then
                        MessageDialogBox.ShowDialog(Me, "It is not possible to publish this template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    ' Items.Add returns the new index, and selecting it fires
                    ' SelectedIndexChanged, which fills the run type box. Picking the same file
                    ' twice adds a second item.
                    _runTemplateComboBox.SelectedIndex = _runTemplateComboBox.Items.Add(template)
                Catch ex As Exception
                    ExceptionManager.Instance.ShowDialog(Me, ex)
                End Try
            End With
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the run template browse, with an evaluation-method filter and list.
    ''' </summary>
    Private Sub _selectEvaluationMethodButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _selectEvaluationMethodButton.Click
        Try
            Dim ofd As New OpenFileDialog
            With ofd
                .CheckFileExists = True
                .DereferenceLinks = True
                .Filter = "Evaluation Method|*.evalmethod;*.evalmethod*"
                .InitialDirectory = _templatesDirectory
                .Multiselect = False
                .ValidateNames = True
                .Title = "Browse for Evaluation Method"
                If CloseableCommonDialog.ShowCommonDialog(Me, ofd) <> System.Windows.Forms.DialogResult.OK Then Return

                Try
                    Dim template As New Template
                    template.LoadFromFile(.FileName)
                    If Not template.AllowPublish Then
                        MessageDialogBox.ShowDialog(Me, "It is not possible to publish this method", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    ' Selecting the new item updates the evaluation type box through its
                    ' SelectedIndexChanged handler.
                    _evaluationTemplateComboBox.SelectedIndex = _evaluationTemplateComboBox.Items.Add(template)
                Catch ex As Exception
                    ExceptionManager.Instance.ShowDialog(Me, ex)
                End Try
            End With
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the type box for "[None]" or no selection, otherwise shows the template's type name.
    ''' </summary>
    Private Sub _runTemplateComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _runTemplateComboBox.SelectedIndexChanged
        Try
            If Not TypeOf _runTemplateComboBox.SelectedItem Is Template Then
                _runTypeTextBox.Text = ""
                Return
            End If
            Dim template As Template = DirectCast(_runTemplateComboBox.SelectedItem, Template)
            _runTypeTextBox.Text = template.TypeName
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the run template handler for the evaluation list.
    ''' </summary>
    Private Sub _evaluationTemplateComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _evaluationTemplateComboBox.SelectedIndexChanged
        Try
            If Not TypeOf _evaluationTemplateComboBox.SelectedItem Is Template Then
                _evaluationTypeTextBox.Text = ""
                Return
            End If
            Dim template As Template = DirectCast(_evaluationTemplateComboBox.SelectedItem, Template)
            _evaluationTypeTextBox.Text = template.TypeName
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            ' Opens the help topic for creating a new procedure version.
            PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.NewProcedureVersion)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
