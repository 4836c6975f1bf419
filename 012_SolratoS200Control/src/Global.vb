#Region " Imports "

Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Help
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

#End Region

Module [Global]
#Region " Constructors "
	''' <summary>
	''' Runs on first access to any module member, so that access must come from the UI thread
	''' for mainThreadId_gb to hold its id.
	''' </summary>
	Sub New()
		' Assigned here so the tags are set before any other module member is used.
		Solrato.Data.DataManagementBase.SpotInformationItemBase.FlowCellTagResourceString = StringTable.GetString(StringTable.StringResourceId.ChipSpotInfoFlowCellTag)
		Solrato.Data.DataManagementBase.SpotInformationItemBase.SpotTagResourceString = StringTable.GetString(StringTable.StringResourceId.ChipSpotInfoSpotTag)
		mainThreadId_gb = Thread.CurrentThread.ManagedThreadId
		softwareRegistration_gb = New SoftwareRegistration
	End Sub
#End Region

#Region " Global Variables "
	Public ReadOnly mainThreadId_gb As Integer
	Public mainForm_gb As MainForm
	Public printerSettings_gb As New PrinterSettings
	Public controlSoftwareServices_gb As New ControlSoftwareServices
	Public mergedMenuStrip_gb As MenuStrip
	Public ReadOnly softwareRegistration_gb As SoftwareRegistration
#End Region

#Region " General "

	''' <summary>
	''' This method handles the global exception handler
	''' </summary>
	''' <param name="sender"> </param>
	''' <param name="e"> </param>
	''' <remarks></remarks>
	Public Sub ThreadExceptionHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
		' Thread aborts are not shown to the user; every other unhandled UI-thread exception
		' opens the exception dialog.
		If Not TypeOf e.Exception Is ThreadAbortException Then
			ExceptionDialogBox.ShowDialog(e.Exception)
		End If
	End Sub

	''' <summary>
	''' This method sets up the main form icon for the main window
	''' </summary>
	''' <param name="form"> </param>
	''' <remarks></remarks>
	Public Sub SetupMainFormIcon(ByVal form As Form)
		Try
			' The icon must be embedded in the form's assembly as "<form
			' namespace>.Product.ico"; a missing resource ends in the exception dialog rather
			' than stopping startup.
			Using iconStream As Stream = form.GetType.Assembly.GetManifestResourceStream(form.GetType.Namespace & ".Product.ico")
				form.Icon = New Icon(iconStream)
			End Using
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	''' <summary>
	''' Parses the command line for command line arguments
	''' </summary>
	''' <remarks></remarks>
	Public Sub ParseCommandLine()
		Dim lastIndex As Integer = -1
		Dim numberOfResultFiles As Integer = 0
		Dim commandLineArguments() As String

		' Now parse the command line
		commandLineArguments = System.Environment.GetCommandLineArgs()
		For Each currentArgument As String In commandLineArguments
			' The first element is always the executable path and is never treated as an
			' option or file.
			If lastIndex = -1 Then     ' Pass over 1st element in command args list since it is the application name
				lastIndex = 0
			ElseIf currentArgument.StartsWith("-s") OrElse currentArgument.StartsWith("-S") _
					OrElse currentArgument.StartsWith("/s") OrElse currentArgument.StartsWith("/S") Then       ' Found service mode command line option
				' Text after the two-character switch is the password, e.g. "-sabc" passes
				' "abc"; a bare "-s" passes an empty password.
				If Not ServiceModeLoginDialogBox.ServiceModeLogin(currentArgument.Substring(2)) Then
					AboutDialogBox.HideSplashScreen()
					' An empty password gets no error message, only the login dialog.
					If currentArgument.Substring(2).Length > 0 Then
						MyMessageBox.Show(MessageResourceId.InvalidPassword, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					End If
					ServiceModeLoginDialogBox.DoModal()
				End If
			Else
				lastIndex += 1
				' The prefix check ignores case, so "com3:" is accepted; only ports 0 to 4 are
				' valid.
				If currentArgument.ToUpper.StartsWith("COM") AndAlso currentArgument.EndsWith(":") Then   ' has a comm port selection specified
					' For "COM3:" the remainder is "3:".
					Select Case currentArgument.Substring(3)
						Case "0:"
							S200Settings.ComPort = S200ComPorts.Com0
						Case "1:"
							S200Settings.ComPort = S200ComPorts.Com1
						Case "2:"
							S200Settings.ComPort = S200ComPorts.Com2
						Case "3:"
							S200Settings.ComPort = S200ComPorts.Com3
						Case "4:"
							S200Settings.ComPort = S200ComPorts.Com4
						Case Else
							AboutDialogBox.HideSplashScreen()
							MyMessageBox.Show(OneParameterMessageResourceId.InvalidCommandLineComPort, currentArgument, MessageBoxButtons.OK, MessageBoxIcon.Error)
					End Select
				Else        ' Not any command line option, so must be a file name (should be the last item)
					numberOfResultFiles += 1
					' A second file name stops parsing at once, so later arguments and the
					' Com0 override below are skipped.
					If numberOfResultFiles > 1 Then
						AboutDialogBox.HideSplashScreen()
						MyMessageBox.Show(MessageResourceId.TooManyCommandLineFiles, MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return
					Else
						S200Settings.CommandLineFileName = currentArgument
					End If
				End If
			End If
		Next
		' A command-line file always forces Com0, overriding any COM option given earlier.
		If S200Settings.CommandLineFileName <> "" Then        ' There is a file on the command line
			S200Settings.ComPort = S200ComPorts.Com0
		End If
	End Sub

	''' <summary>
	''' Removes the last '\' character from a string
	''' </summary>
	''' <param name="path"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function RemoveEndingPathSlash(ByVal path As String) As String
		' Only one trailing separator is removed: "C:\Data\\" becomes "C:\Data\". An empty
		' string is returned unchanged.
		If path.EndsWith("\") OrElse path.EndsWith("/") Then
			Return path.Substring(0, path.Length - 1)
		Else
			Return path
		End If
	End Function

	''' <summary>
	''' Shows the help content for the given topic
	''' </summary>
	''' <param name="owner"> </param>
	''' <param name="topic"> </param>
	''' <remarks></remarks>
	Public Sub MyShowHelpTopic(ByVal owner As Form, ByVal topic As HelpTopics)
		Try
			' The help id is the enum member name with a prefix, e.g. a member Setup gives
			' "Control_Setup".
			Dim topic_id As String = "Control_" & topic.ToString
			HelpManager.Instance.ShowHelp(owner, HelpNavigator.Topic, topic_id)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(owner, ex)
		End Try
	End Sub

	''' <summary>
	''' Shows the help content for the given topic with help file name prefix
	''' </summary>
	''' <param name="owner"> </param>
	''' <param name="topic"> </param>
	''' <remarks></remarks>
	Public Sub MyShowHelpTopic(ByVal owner As Form, ByVal topic As String)
		Try
			' Callers pass the topic without the prefix, e.g. "VacuumFailure" gives
			' "Control_VacuumFailure".
			Dim topic_id As String = "Control_" & topic
			HelpManager.Instance.ShowHelp(owner, HelpNavigator.Topic, topic_id)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(owner, ex)
		End Try
	End Sub

	''' <summary>
	''' Creates the save result file dialog
	''' </summary>
	''' <param name="parentForm">The parent form</param>
	''' <param name="fileName">The file name</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Function DisplaySaveResultFileDialog(ByVal parentForm As Form, ByRef fileName As String) As DialogResult
		Dim saveDialog As SaveFileDialog = Nothing
		Try
			saveDialog = New SaveFileDialog()
			Dim api As New SaveFileDialogAPI()
			Dim okHandler As New CancelEventHandler(AddressOf SaveDialog_FileOK)
			' Without a parent the main form owns the dialog; a given parent takes the main
			' form's icon instead.
			If parentForm Is Nothing Then   ' Set the parent for all modal dialogs in a functional area if null
				parentForm = mainForm_gb
			Else
				parentForm.Icon = mainForm_gb.Icon
			End If
			With saveDialog
				.AddExtension = True
				' In GxP mode the dialog's own checks and overwrite prompt are off;
				' SaveDialog_FileOK enforces the directory and refuses existing files instead.
				If InstalledAddonPackages.GxpPackagedInstalled = True Then
					.CheckPathExists = False
					.CheckFileExists = False
					.OverwritePrompt = False
					api.NoTestFileCreate = True
				Else
					.CheckPathExists = True
					.OverwritePrompt = True
				End If
				.DefaultExt = "blr"
				If fileName Is Nothing Then
					fileName = ""
				End If
				.FileName = fileName
				.Filter = StringTable.GetString(StringTable.StringResourceId.ResultFileSaveFilter)
				If S200Settings.ForceResultFilesToDirectory Then
					' The current result directory is kept only when it lies inside the forced
					' directory; otherwise browsing starts in the forced directory.
					If S200Settings.ResultFileDirectory.StartsWith(S200Settings.ForcedResultFileDirectory) Then
						.InitialDirectory = S200Settings.ResultFileDirectory
					Else
						.InitialDirectory = S200Settings.ForcedResultFileDirectory
					End If
				Else
					.InitialDirectory = S200Settings.ResultFileDirectory
				End If
				.Title = StringTable.GetString(StringTable.StringResourceId.ResultFileSaveAsTitleBeforeRun)
			End With
			' Any result other than OK is reported as Cancel, and fileName is left unchanged.
			If api.ShowAPIDialogIfNecessary(parentForm, saveDialog, okHandler) <> DialogResult.OK Then
				Return DialogResult.Cancel
			End If
			' Must do the following because file name may change from default extension and such
			fileName = saveDialog.FileName
			Return DialogResult.OK
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(parentForm, ex)
		Finally
			If saveDialog IsNot Nothing Then
				saveDialog.Dispose()
			End If
		End Try
	End Function

	''' <summary>
	''' Saves the dialog files
	''' </summary>
	''' <param name="sender">save file dialog</param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub SaveDialog_FileOK(ByVal sender As Object, ByVal e As CancelEventArgs)
		Dim saveDialog As SaveFileDialog = Nothing
		Try
			saveDialog = DirectCast(sender, SaveFileDialog)
			If InstalledAddonPackages.GxpPackagedInstalled Then
				If S200Settings.ForceResultFilesToDirectory Then
					' Both paths are made full and upper-case so relative paths and letter
					' case do not defeat the comparison.
					Dim fileName As String = System.IO.Path.GetFullPath(saveDialog.FileName).ToUpper
					Dim forcedDirectory As String = System.IO.Path.GetFullPath(S200Settings.ForcedResultFileDirectory).ToUpper
					' The trailing separator stops "C:\Data" from matching
					' "C:\DataOld\run.blr".
					If Not forcedDirectory.EndsWith(CStr(System.IO.Path.DirectorySeparatorChar)) Then
						forcedDirectory &= CType(System.IO.Path.DirectorySeparatorChar, String)
					End If
					If Not fileName.StartsWith(forcedDirectory) Then
						saveDialog.InitialDirectory = S200Settings.ForcedResultFileDirectory
						MyMessageBox.Show(OneParameterMessageResourceId.CannotSaveOutsideSpecifiedDirectory, S200Settings.ForcedResultFileDirectory, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						' Setting Cancel keeps the dialog open so the user can pick another
						' location.
						e.Cancel = True
						Return
					End If
				End If

				If File.Exists(saveDialog.FileName) Then
					MyMessageBox.Show(MessageResourceId.CannotOverwriteExistingResultFile, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					e.Cancel = True
					Return
				End If
			End If

			' The message reports 240 as the limit.
			If SaveFileDialogAPI.CheckFilePathLength(saveDialog.FileName) = False Then
				MyMessageBox.Show(OneParameterMessageResourceId.FilePathToLong, 240, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				e.Cancel = True
				Return
			End If

			If CheckFreeDiskSpace(saveDialog.FileName, True) = False Then
				e.Cancel = True
			End If
		Catch pathException As PathTooLongException
			MyMessageBox.Show(OneParameterMessageResourceId.FilePathToLong, 240, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			e.Cancel = True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	''' <summary>
	''' Check the free disk space 
	''' </summary>
	''' <param name="filePath">Path of the file where result is to be stored</param>
	''' <param name="checkTempDrive">indicates whether the temp drive is checked too</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CheckFreeDiskSpace(ByVal filePath As String, ByVal checkTempDrive As Boolean) As Boolean
		Dim drive As System.IO.DriveInfo

		Try
			If checkTempDrive Then
				drive = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.SpecialDirectories.Temp)
				' Bytes to MB, e.g. 52428800 / 1048576 = 50.
				Dim freeSpaceInMb As Integer = CInt(drive.TotalFreeSpace / 1024 ^ 2)
				' Less than 100 MB free on the temp drive blocks the save, with no choice
				' offered.
				If freeSpaceInMb < 100 Then
					MyMessageBox.Show(ThreeParameterMessageResourceId.LowFreeSpaceOnTempDrive, freeSpaceInMb, drive, 100, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If
			End If
			If Not IsNothing(filePath) Then
				drive = My.Computer.FileSystem.GetDriveInfo(filePath)
				Dim freeSpaceInMb As Integer = CInt(drive.TotalFreeSpace / 1024 ^ 2)
				' Less than 1000 MB free on the target drive only warns; answering Yes lets
				' the save go ahead.
				If freeSpaceInMb < 1000 Then
					Return (MyMessageBox.Show(ThreeParameterMessageResourceId.LowFreeSpaceOnTargetDrive, freeSpaceInMb, drive, 1000, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes)
				End If
			End If
		Catch ex As ArgumentException
			' When no drive can be obtained from the path, the check is skipped instead of
			' blocking the save.
			Return True   'ignore disk check if argument exception
		End Try

		Return True
	End Function


	''' <summary>
	''' Starts export program
	''' </summary>
	''' <param name="executable">Export Program</param>
	''' <param name="commandLineArguments"></param>
	''' <param name="waitForExit"></param>
	''' <remarks></remarks>
	Friend Sub StartExecutable(ByVal executable As String, ByVal commandLineArguments As String, ByVal waitForExit As Boolean)
		Using process As New Process
			With process.StartInfo
				.UseShellExecute = True
				' Blocking here also blocks the calling thread, normally the UI, until the
				' program exits.
				.WorkingDirectory = Path.GetDirectoryName(Path.GetFullPath(executable))
				.FileName = executable
				.Arguments = commandLineArguments
				.WindowStyle = ProcessWindowStyle.Normal
			End With
			' Using disposes only the Process object; the started program keeps running.
			process.Start()
			If waitForExit Then
				process.WaitForExit()
			End If
		End Using
	End Sub
#End Region

End Module
