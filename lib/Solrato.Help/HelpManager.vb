Imports System.IO

''' <summary>
''' Shows the program's compiled help file (HelpFilePath). The viewer exists on Windows only;
''' elsewhere, or when the file is missing, the user is told that help cannot be shown and
''' the job that asked for help goes on.
''' </summary>
Public NotInheritable Class HelpManager

    Private Shared ReadOnly _instance As New HelpManager
    Private _helpFilePath As String = String.Empty

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As HelpManager
        Get
            Return _instance
        End Get
    End Property

    Public Property HelpFilePath() As String
        Get
            Return _helpFilePath
        End Get
        Set(ByVal value As String)
            _helpFilePath = value
        End Set
    End Property

    Public Sub ShowHelp(ByVal owner As Control, ByVal navigator As HelpNavigator, Optional ByVal topic As Object = Nothing)
        If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso File.Exists(_helpFilePath) Then
            System.Windows.Forms.Help.ShowHelp(owner, _helpFilePath, navigator, topic)
        Else
            Dim text As String = "Help cannot be shown on this system (help file " & _helpFilePath
            If topic IsNot Nothing Then text &= ", topic " & topic.ToString()
            MessageBox.Show(owner, text & ").", "Help", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub ShowHelpIndex(ByVal owner As Control)
        ShowHelp(owner, HelpNavigator.Index)
    End Sub

End Class
