' Prompts for a new folder name, validates it and creates the folder under a working folder before
' it reports success. The private constructor means callers must go through DoModal, which sets
' the working folder, shows the form modally and returns the trimmed name only on OK.
' _okButton_Click validates and creates the folder. Any failure shows a warning and returns, so
' the dialog stays open.
Imports System.IO
Imports Solrato.Windows.Forms

Public Class NewFolderDialogBox

    Const MESSAGE_ZeroLengthName As String = _
    "Type a name for the new folder."

    Const MESSAGE_InvalidcharactersInPath As String = _
    "The name '{0}' is not a valid name because it contains characters that cannot be used in a folder name. " & _
    "Type another name that does not include the characters {1}."

    Const MESSAGE_FolderNameToLong As String = _
    "The folder name you specified is too long. Specify a different folder name."

    Const MESSAGE_FolderAlreadeExists As String = _
    "A folder named '{0}' already exists. Type another name for the folder."

    Const MESSAGE_DefaultCreateErrorMessage As String = _
    "Cannot create '{0}'. Make sure that the disk is not full or write proctected."

    Const MESSAGE_SecurityException As String = _
    "The folder '{0}' could not be created. You may not have the privileges to create a new folder in this location."

    ''' <summary>
    ''' Parent directory for the new folder, set by DoModal before the form is shown.
    ''' </summary>
    Private _workingFolder As String

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' newFolderName is assigned only when the result is OK; on any other result the caller's value
    ''' is left unchanged. On OK the folder has already been created by the OK handler.
    ''' </summary>
    Public Shared Function DoModal(ByVal parent As Form, ByVal workingFolder As String, ByRef newFolderName As String) As DialogResult

        ' The Using block disposes the form on return, after the name has been read from its text
        ' box.
        Using form As NewFolderDialogBox = New NewFolderDialogBox()

        form._workingFolder = workingFolder

        form.StartPosition = FormStartPosition.CenterParent

        Dim result As DialogResult = form.ShowDialog(parent)

        If result = DialogResult.OK Then newFolderName = form._nameTextBox.Text.Trim()

        Return result
        End Using

    End Function

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' Leading and trailing spaces are dropped: "  Reports " becomes "Reports", the same
            ' value DoModal returns.
            Dim folderName As String = _nameTextBox.Text.Trim()

            If folderName.Length = 0 Then
                ' This message has no placeholders, so the extra Format arguments have no effect.
                MessageDialogBox.ShowDialog( _
                    Me, _
                    String.Format(MESSAGE_ZeroLengthName, folderName, "\/:*?""<>|"), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return
            End If

            ' Rejects names that contain any of these characters: "a:b" has ':' at index 1, so
            ' IndexOfAny returns 1, not -1.
            If folderName.IndexOfAny("\/:*?""<>|".ToCharArray()) <> -1 Then
                MessageDialogBox.ShowDialog(Me, _
                    String.Format(MESSAGE_InvalidcharactersInPath, folderName, "\/:*?""<>|"), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return
            End If

            ' With _workingFolder "C:\Data" and name "Reports", this checks "C:\Data\Reports".
            If Directory.Exists(Path.Combine(_workingFolder, folderName)) Then
                MessageDialogBox.ShowDialog(Me, _
                    String.Format(MESSAGE_FolderAlreadeExists, folderName), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return
            End If


            Try
                Dim dir As DirectoryInfo = New DirectoryInfo(_workingFolder)
                ' Each exception type gets its own message, and the more specific handlers come
                ' before the general one.
                dir.CreateSubdirectory(folderName)

            Catch ex As PathTooLongException
                MessageDialogBox.ShowDialog( _
                    Me, _
                    MESSAGE_FolderNameToLong, _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return

            Catch ex As System.Security.SecurityException
                MessageDialogBox.ShowDialog(Me, _
                     String.Format(MESSAGE_SecurityException, folderName), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return

            Catch ex As Exception
                MessageDialogBox.ShowDialog(Me, _
                    String.Format(MESSAGE_DefaultCreateErrorMessage, folderName), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning _
                    )
                Return
            End Try

            ' Setting DialogResult closes the modal form. This step is reached only after the
            ' folder was created.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            ' Unexpected errors outside the creation step go to the exception dialog, and the form
            ' stays open.
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
