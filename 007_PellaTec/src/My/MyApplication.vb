' Handles application startup by joining the command-line arguments into one file path, which must
' name an existing file or the user is warned and startup is cancelled. A valid path is stored in
' ProgramSettings before MainFormView.OnProgramInitialize runs, and a False result from that call
' also cancels startup. If startup goes on, the help manager's help file path is then pointed at
' the parent of the startup folder.
Option Strict On
Option Explicit On

Namespace My
    Partial Friend Class MyApplication

        ''' <summary>
        ''' File name appended to a folder by HelpFilePath.
        ''' </summary>
        Private Const HELPFILE As String = "Solrato.S200.Control.exe.chm"

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            If Not e Is Nothing OrElse e.CommandLine Is Nothing Then
                Dim filePath As New System.Text.StringBuilder
                ' Arguments are rejoined with single spaces so an unquoted path split at its
                ' spaces is rebuilt, e.g. "C:\My" and "Files\a.s2" become "C:\My Files\a.s2".
                For i As Integer = 0 To e.CommandLine.Count - 1
                    If i = 0 Then
                        filePath.Append(e.CommandLine.Item(i))
                    Else
                        filePath.Append(" " & e.CommandLine.Item(i))
                    End If

                Next
                If String.IsNullOrEmpty(filePath.ToString) OrElse (Not System.IO.File.Exists(filePath.ToString)) Then
                    Dim all_arguments As String = ""
                    For i As Integer = 0 To e.CommandLine.Count - 1
                        all_arguments = all_arguments & Environment.NewLine & (i + 1).ToString & ": " & e.CommandLine.Item(i).ToString
                    Next
                    ' The resource text's {appName} placeholder is replaced with the product name.
                    MessageBox.Show(System.Text.RegularExpressions.Regex.Replace(My.Resources.Resources.NO_VALID_FIRST_ARGUMENT, "{appName}", My.Application.Info.ProductName), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' Setting Cancel ends the application before any main form is shown.
                    e.Cancel = True
                    Exit Sub
                End If

                ' Stored before initialization runs, so the path is already set when
                ' OnProgramInitialize is called.
                ProgramSettings.ArgumentFilePath = filePath.ToString

                If Not MainFormView.OnProgramInitialize() Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            ' The current help path is passed in as the fallback folder for when the startup
            ' folder has no parent.
            Solrato.Help.HelpManager.Instance.HelpFilePath = HelpFilePath(Solrato.Help.HelpManager.Instance.HelpFilePath)
        End Sub
        ''' <summary>
        ''' Uses the parent of the startup folder, e.g. C:\App\bin gives
        ''' C:\App\Solrato.S200.Control.exe.chm. A root folder has no parent, so the exception falls
        ''' back to the current help path.
        ''' </summary>
        Private Function HelpFilePath(ByVal originalPath As String) As String
            Try
                Return System.IO.Path.Combine(System.IO.Directory.GetParent(System.Windows.Forms.Application.StartupPath).FullName, HELPFILE)
            Catch ex As Exception
                Return System.IO.Path.Combine(originalPath, HELPFILE)
            End Try
        End Function
    End Class
End Namespace
