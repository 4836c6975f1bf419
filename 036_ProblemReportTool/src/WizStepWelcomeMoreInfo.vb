Imports System


''' <summary>
''' A dialog that pops up to view the professional information in a RichTextBox
''' </summary>
''' <remarks></remarks>
Public Class WizStepWelcomeMoreInfo
    Inherits System.Windows.Forms.Form

    Private Shared theInstance As WizStepWelcomeMoreInfo


    ''' <summary>
    ''' Returns this singleton instance
    ''' </summary>
    Friend Shared Function GetInstance() As WizStepWelcomeMoreInfo
        ' Closing a dialog shown with ShowDialog does not dispose it, so the same instance is
        ' reused until it is disposed.
        If theInstance Is Nothing OrElse theInstance.IsDisposed Then
            theInstance = New WizStepWelcomeMoreInfo()
        Else
            theInstance.WindowState = FormWindowState.Normal
            theInstance.Focus()
        End If
        Return theInstance
    End Function


    Private Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim versionString As String = Application.ProductVersion

        If (versionString.EndsWith(".0.0")) Then
            versionString = versionString.Substring(0, versionString.Length - 4)
        ElseIf (versionString.EndsWith(".0")) Then
            versionString = versionString.Substring(0, versionString.Length - 2)
        End If

        _versionLabel.Text = Application.ProductName & " - Version: " & versionString

    End Sub

    ''' <summary>
    ''' Sets file name of contents for this info dialog.
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns>True if file name set successfully</returns>
    Friend Function SetContentsFileName(ByVal fileName As String) As Boolean
        Try
            _rtf.LoadFile(fileName)
            ' Set after loading so the dialog font replaces the file's own fonts.
            _rtf.Font = Me.Font
            Return True

        Catch ex As Exception
            ' A load failure throws with the cause inside, instead of returning False.
            Throw New ProblemReportShared.ProblemReportException("Could not load RTF-file named " & fileName, False, ex)
        End Try
    End Function

    ''' <summary>
    ''' Close button click event - closes the dialog
    ''' </summary>
    Private Sub _btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _btnClose.Click
        Try
            Close()

        Catch ex As ApplicationException
            HandleException(ex, "Failed to close dialog.")
        End Try
    End Sub

    ''' <summary>
    ''' Handles exceptions for this class, shows message to the user
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <param name="message"></param>
    Private Sub HandleException(ByVal ex As Exception, ByVal message As String)
        Dim br As System.String = System.Environment.NewLine
        MessageBox.Show(message + Environment.NewLine + "Reason:" + br + _
                        ex.Message + br + br + "Stacktrace:" + br + br + ex.StackTrace, _
                        Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
