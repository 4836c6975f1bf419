' Exports a result file's metadata and copies the result file and an export file into a backup
' directory, each step switched on or off by S200Settings flags. PerformExportOfMetaData writes
' either XML through the data manager or an Excel sheet beside the result file, and can launch a
' configured external program on the output. BackupResultFileAndMetaDataFile picks one free base
' name in the backup directory for both copies, so the pair stays matched. Failures show a message
' box and return False.
#Region " Imports "
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules
#End Region

''' <summary>
''' Acts as a utility class for gxp functionality.
''' </summary>
''' <remarks></remarks>
Friend Class GxPUtilities

#Region " Methods "

	''' <summary>
	''' Private constructor (helper class).
	''' </summary>
	''' <remarks></remarks>
	Private Sub New()
	End Sub

	''' <summary>
	''' Returns "" when export is disabled; otherwise returns the path of the written export file,
	''' which is "" for a format other than Xml or Excel.
	''' </summary>
	Friend Shared Function PerformExportOfMetaData(ByVal data As DataManager, ByVal format As ExportFormats) As String
		Dim exportFileName As String = ""
		If Not S200Settings.ExportEnabled Then
			Return ""
		End If
		Select Case format
			Case ExportFormats.Xml
				exportFileName = data.ExportData(FilePropertiesDialogBox.GetPropertiesAsXML(data))
			Case ExportFormats.Excel
				' Export to excel file
				Dim core As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(data.FileName), System.IO.Path.GetFileNameWithoutExtension(data.FileName))
				Dim counter As Integer = 1
				exportFileName = core & ".xls"
				' Ensure there are no other sensorgram prints with the same name
				Do While File.Exists(exportFileName)
					exportFileName = core & "_" & counter.ToString() & ".xls"
					counter += 1
				Loop
				SensorgramForm.ExportToExcel(exportFileName, data)
		End Select
		' Start export program if configured to
		If S200Settings.StartExportProgramOnDataExport Then
			' Each path is quoted so that spaces stay inside one argument; the program is not
			' awaited.
			[Global].StartExecutable(S200Settings.ExportProgram, """" & exportFileName & """ " & """" & data.FileName & """", False)
		End If
		Return exportFileName
	End Function

	''' <summary>
	''' Returns True when backup is disabled or every enabled copy succeeds; returns False after a
	''' message on any failure.
	''' </summary>
	Friend Shared Function BackupResultFileAndMetaDataFile(ByVal resultFileName As String, ByVal exportFileName As String) As Boolean
		If Not S200Settings.ResultFileBackupEnabled Then
			Return True
		End If

		Try
			If Not Directory.Exists(S200Settings.ResultFileBackupDirectory) Then
				MyMessageBox.Show(OneParameterMessageResourceId.BackupDirectoryNotFound, S200Settings.ResultFileBackupDirectory, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If

			Dim resultName As String = Path.GetFileNameWithoutExtension(resultFileName)
			' Measured with the "_b1234" suffix to leave room for a counter. Example: if this
			' gives 260, five characters are cut from the name; a name of five or fewer throws,
			' and the outer catch handles it.
			Dim pathLength As Integer = Path.Combine(S200Settings.ResultFileBackupDirectory, resultName & "_b1234.blr").Length
			If pathLength > 255 Then
				Dim allowedNameLength As Integer = resultName.Length - (pathLength - 255)
				If allowedNameLength < 1 Then
					Throw New PathTooLongException
				Else
					resultName = resultName.Substring(0, resultName.Length - (pathLength - 255))
				End If
			End If

			Dim backupFullPath As String = Path.Combine(S200Settings.ResultFileBackupDirectory, resultName & ".blr")
			Dim backupFullPathExportFile As String = Path.Combine(S200Settings.ResultFileBackupDirectory, resultName & Path.GetExtension(exportFileName))
			Dim fileCounter As Integer = 2
			' Both targets get the same "_bN" suffix, starting at 2 (run.blr, run_b2.blr,
			' run_b3.blr), until neither file exists.
			While (S200Settings.ResultFileBackupEnabled AndAlso S200Settings.ExportEnabled AndAlso (File.Exists(backupFullPath) OrElse File.Exists(backupFullPathExportFile))) _
						 OrElse (S200Settings.ResultFileBackupEnabled AndAlso File.Exists(backupFullPath)) _
						 OrElse (S200Settings.ExportEnabled AndAlso File.Exists(backupFullPathExportFile))
				backupFullPath = Path.Combine(S200Settings.ResultFileBackupDirectory, resultName & "_b" & fileCounter.ToString & ".blr")
				backupFullPathExportFile = Path.Combine(S200Settings.ResultFileBackupDirectory, resultName & "_b" & fileCounter.ToString & Path.GetExtension(exportFileName))
				fileCounter += 1
			End While

			' The result file is copied first; if that fails, the method returns before the export
			' file is copied.
			Try
				If S200Settings.ResultFileBackupEnabled Then
					Solrato.S200.SharedModules.ProtectedFolder.FileCopy(resultFileName, backupFullPath, False)
				End If
			Catch ex As Exception
				MyMessageBox.Show(TwoParameterMessageResourceId.BackupFailed, resultFileName, backupFullPath, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End Try
			Try
				If S200Settings.ExportEnabled Then
					Solrato.S200.SharedModules.ProtectedFolder.FileCopy(exportFileName, backupFullPathExportFile, False)
				End If
			Catch ex As Exception
				MyMessageBox.Show(TwoParameterMessageResourceId.BackupFailed, exportFileName, backupFullPathExportFile, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End Try
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
			Return False
		End Try
		Return True
	End Function

#End Region

End Class
