' Finds the evaluation program's executable through a LocalMachine registry key and starts it,
' passing a result file name in quotes. An empty path means the program is not installed.
Imports Microsoft.Win32


Public NotInheritable Class EvaluationSoftwareLoader

	Private Sub New()
	End Sub

	Public Shared ReadOnly Property IsEvaluationSoftwareInstalled() As Boolean
		Get
			Return GetEvaluationSoftwareEXEPath.Length > 0
		End Get
	End Property

	Public Shared Sub StartEvaluationSoftware(Optional ByVal resultFileName As String = "")

        StartExecutable(GetEvaluationSoftwareEXEPath, """" & resultFileName & """", False)

	End Sub

	Private Shared ReadOnly Property GetEvaluationSoftwareEXEPath() As String
		Get
			' Static keeps the result for the process lifetime; a missing key or failed read is
			' cached as an empty string and never retried.
			Static exePath As String = Nothing
			If exePath Is Nothing Then
				Try
          Dim KeyRoot As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Solrato\Solrato S200 Evaluation Software\", False)

					If Not KeyRoot Is Nothing Then
						exePath = KeyRoot.GetValue("").ToString()
					Else
						exePath = ""
					End If
				Catch ex As Exception
					exePath = ""
				End Try
			End If
			Return exePath
		End Get
	End Property
End Class
