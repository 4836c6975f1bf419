' Shows a modal dialog describing one published procedure version and lets the user save its run
' or evaluation template to a file. A shared DoModal call creates the form, stores the version,
' templates directory and restriction flag in fields, fills the controls through InitializeDialog,
' then shows and disposes the form. InitializeDialog hides or removes controls for absent
' templates, non-publish versions and restricted users. The two save handlers later read the same
' stored version and directory. Errors in the button handlers are reported through the shared
' exception manager rather than leaving the handler.
Imports Solrato.ExceptionManagement
Imports Solrato.Windows.Forms
Imports System.Windows.Forms

''' <summary>
''' Summary of ViewPublishedProcedureVersionDialogBox.
''' </summary>
Friend Class  ViewPublishedProcedureVersionDialogBox
    Inherits CloseableBaseForm

#Region "Constructors"
    ' Overload so that the designer can't get at this by default.
    Private Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub ' New
#End Region

    ' Convenience function for doing this modally.
    Friend Overloads Shared Sub DoModal(parent As Form, procedureVersion as PublishedProcedureVersionItem, publishedProcedureName As String, directory As String, templatesDirectory As String)
        ' The shorter overload treats the caller as unrestricted by passing False.
        DoModal(parent,procedureVersion, publishedProcedureName, directory,templatesDirectory,False)
    End Sub

    ' Convenience function for doing this modally.
    Friend Overloads Shared Sub DoModal(parent As Form, procedureVersion as PublishedProcedureVersionItem, publishedProcedureName As String, directory As String, templatesDirectory As String, isRestrictedUser as Boolean)
        Dim ppvd As ViewPublishedProcedureVersionDialogBox
        ppvd = New ViewPublishedProcedureVersionDialogBox()

        ' These fields must be set before InitializeDialog, which reads _isRestrictedUser, and
        ' before the dialog is shown, since the save handlers read _procedureVersion and
        ' _templatesDirectory.
        ppvd._templatesDirectory = templatesDirectory
        ppvd._procedureVersion=procedureVersion
        ppvd._isRestrictedUser = isRestrictedUser

        ppvd.InitializeDialog(procedureVersion, publishedProcedureName, directory)

        ppvd.StartPosition = FormStartPosition.CenterParent
        ppvd.Icon = parent.Icon
        ' ShowDialog blocks until the user closes the form, so Dispose runs only afterwards; the
        ' icon is taken from the parent so the dialog matches it.
        ppvd.ShowDialog(parent)
        ppvd.Dispose()
    End Sub

    ' Fill in the fields in the dialog from the given structs.
    Private Sub InitializeDialog(procedureVersion As PublishedProcedureVersionItem, publishedProcedureName As String, directory As String)

        ' An empty version drops the suffix: name "Alpha" with version "" gives "Published
        ' Procedure: Alpha", while version "3" gives "Published Procedure: Alpha Version: 3".
        If procedureVersion.Version.Length = 0 Then
            Me.Text = ("Published Procedure: " + publishedProcedureName)
        Else
            Me.Text = ("Published Procedure: " + publishedProcedureName + " Version: " + procedureVersion.Version)
        End If

        Me._nameTextBox.Text = publishedProcedureName
        Me._folderTextBox.Text = directory
        Me._versionTextBox.Text = procedureVersion.Version
        Me._commentTextBox.Text = procedureVersion.Comment
         ' Only published versions have an effective date. For any other type the label and picker
         ' are hidden.
         If (procedureVersion.Type = PublishedProcedureVersionType.Publish) Then
            Me._effectiveDatePicker.Value = procedureVersion.EffectiveDate
        Else
            Me._effectiveDateLabel.Visible = False
            Me._effectiveDatePicker.Visible = False
         End If
        Me._publishedByTextBox.Text = procedureVersion.PublishedBy
        Me._publishedDatePicker.Value = procedureVersion.PublishedDate

        ' When a template is not available, its type box and save button are disabled and its tab
        ' page is removed entirely, so the tab control can end up with only the properties page.
        If procedureVersion.RunTemplate.IsAvailable Then
            Me._runTypeTextBox.Text = procedureVersion.RunTemplate.TypeName
            Me._runTypeLabel.Text = procedureVersion.RunTemplate.TypeName
            Me._runTemplatePreviewRichTextBox.Text = procedureVersion.RunTemplate.HTMLPreview
        Else
            Me._runTypeTextBox.Enabled = False
            Me._saveRunTemplateButton.Enabled = False
            Me._tabControl.TabPages.Remove(_runTemplateTabPage)
        End If
        If procedureVersion.EvaluationTemplate.IsAvailable Then
            Me._evaluationTypeTextBox.Text = procedureVersion.EvaluationTemplate.TypeName
            Me._evaluationPreviewRichTextBox.Text = procedureVersion.EvaluationTemplate.HTMLPreview
        Else
            Me._evaluationTypeTextBox.Enabled = False
            Me._saveEvaluationMethodButton.Enabled = False
            Me._tabControl.TabPages.Remove(_evaluationMethodTabPage)
        End If
        ' Selecting the properties tab after the removals makes it the page shown first, whichever
        ' pages remain.
        Me._tabControl.SelectedTab = Me._propertiesTabPage

        ' if the user is a restricted user :
        If _isRestrictedUser  Then
            ' remove the extract button
            _saveRunTemplateButton.Visible = False
            ' Hiding comes after the availability checks, so for a restricted user a button can be
            ' both disabled and hidden.
            _saveEvaluationMethodButton.Visible = False
        End If

    End Sub
#Region "Properties"
    ''' <summary>
    ''' Held for the save handlers, which write templates from this item after the dialog has been
    ''' filled.
    ''' </summary>
    Private _procedureVersion As PublishedProcedureVersionItem
    Private _templatesDirectory As String = ""
#End Region

#Region "Helper Functions"

    Private Function AdjustPreviewData(previewData As String) As String
        Return previewData.Replace(CStr(Chr(160)), "") ' Chr(160) is "non-breaking space".
    End Function

#End Region


    ' Called when user clicks on the _helpButton button
    Private Sub _helpButton_Click(sender As Object, e As EventArgs) Handles _helpButton.Click
        Try
            PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.ViewProcedureVersion)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _saveRunTemplateButton_Click(sender As Object, e As EventArgs) Handles _saveRunTemplateButton.Click
        Try
            Dim fileOpenDialog As New SaveFileDialog()
            ' The filter is built from the template's extension: extension "tpl" gives "Template
            ' (*.tpl)|*.tpl", so only files of that type are listed.
            fileOpenDialog.Filter = "Template (*." + _procedureVersion.RunTemplate.TemplateExtension + ")|*." + _procedureVersion.RunTemplate.TemplateExtension
            fileOpenDialog.InitialDirectory = _templatesDirectory
            fileOpenDialog.DefaultExt = _procedureVersion.RunTemplate.TemplateExtension

            ' The template is written only when the user confirms; cancelling writes nothing, and
            ' any failure while writing is caught below and shown to the user.
            If (CloseableCommonDialog.ShowCommonDialog(Me, fileOpenDialog) = DialogResult.OK) Then
                _procedureVersion.RunTemplate.WriteTemplateToFile(fileOpenDialog.FileName)
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _saveEvaluationMethodButton_Click(sender As Object, e As EventArgs) Handles _saveEvaluationMethodButton.Click
        Try
            Dim fileOpenDialog As New SaveFileDialog()
            ' Mirrors the run template save, but builds the filter from the evaluation template's
            ' extension and writes that template instead.
            fileOpenDialog.Filter = "Template (*." + _procedureVersion.EvaluationTemplate.TemplateExtension + ")|*." + _procedureVersion.EvaluationTemplate.TemplateExtension
            fileOpenDialog.InitialDirectory = _templatesDirectory

            If (CloseableCommonDialog.ShowCommonDialog(Me, fileOpenDialog) = DialogResult.OK) Then
                _procedureVersion.EvaluationTemplate.WriteTemplateToFile(fileOpenDialog.FileName)                    
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to False; only the six-argument DoModal sets it, and InitializeDialog reads it to
    ''' hide both save buttons.
    ''' </summary>
    Private _isRestrictedUser As Boolean = False

End Class
