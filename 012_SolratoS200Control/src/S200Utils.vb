Imports System.IO

Friend Module S200Utils

	Private Declare Ansi Function APIGetFileTitle Lib "comdlg32.dll" Alias "GetFileTitleA" (ByVal lpszFile As String, ByVal lpszTitle As String, ByVal cbBuf As Integer) As Integer

	Public Function GetFileTitle(ByVal fileName As String) As String
		' The buffer is at least 255 characters and always longer than the path, so a title as
		' long as the path still fits with its terminator.
		Dim title As String = New String(ControlChars.NullChar, System.Math.Max(255, fileName.Length + 1))
		' The API returns zero only on success; any other result, and a system without comdlg32,
		' falls back to the name that FileInfo gives.
		Dim result As Integer = -1
		Try
			result = APIGetFileTitle(fileName, title, title.Length)
		Catch ex As DllNotFoundException
		End Try
		If result = 0 Then
			Dim nullCharIndex As Integer = title.IndexOf(ControlChars.NullChar)
			Return title.Substring(0, nullCharIndex)
		Else
			Return (New FileInfo(fileName)).Name
		End If
	End Function

End Module
