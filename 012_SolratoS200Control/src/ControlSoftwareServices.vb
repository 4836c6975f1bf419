' Implements the IControlSoftware interface as a facade through which wizard code reaches the main
' form, application settings, message and exception dialogs, the status bar, the chip and rack
' handling, and the instrument. Most members forward directly to shared objects such as
' MainForm_gb, S200Settings, StateManager.Instance and InstrumentManager.Instance. StartMDLMethod
' prepares the run's result file, stores the instrument manager, wizard service and run settings
' in fields, and starts the method. The instrument manager event handlers at the end read those
' fields while the run is active. The RunReady handler clears them, notifies the wizard, performs
' the final save through FinalSaveAfterRun and sets the wizard's close reason, so StartMDLMethod
' must succeed before those handlers can do their work.
Imports System.IO
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.IO
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms.ReportControl

''' <summary>
''' Keeps per-run state only between a successful StartMDLMethod and the RunReady event; outside
''' that window the three run fields below are Nothing.
''' </summary>
Public Class ControlSoftwareServices
	Implements IControlSoftware

	''' <summary>
	''' Assigned in StartMDLMethod so the Handles clauses below receive instrument events for that
	''' run; setting it to Nothing in RunReady or after a failed start detaches them again.
	''' </summary>
	Private WithEvents _instrumentManager As InstrumentManager
	''' <summary>
	''' Set together with _runSettings when a method starts and cleared at RunReady; AbortWizard and
	''' DisplayTemporaryWizardResult do nothing while it is Nothing, but the AppenLines,
	''' InstrumentException and CleanWorkSpace handlers dereference these fields directly and assume
	''' a run is active.
	''' </summary>
	Private _wizardService As WizardService
	Private _runSettings As RunSettings
	Private _disableConnectionLostMessage As Boolean
	''' <summary>
	''' Written only through SetPerformToolTiming; PerformToolTiming also requires the Internal
	''' service mode level before it reports True.
	''' </summary>
	Private _performToolTiming As Boolean
	''' <summary>
	''' Nothing means "use the template root"; the setter stores Nothing whenever it is given a path
	''' outside that root.
	''' </summary>
	Private _currentMethodDirectory As String
	Private _currentTemplateDirectory As String

	' IControlSoftware implementation.

	Public ReadOnly Property MainForm() As System.Windows.Forms.Form _
		Implements IControlSoftware.MainForm

		Get
			Return MainForm_gb
		End Get
	End Property

	Public ReadOnly Property ResultFileName() As String _
		Implements IControlSoftware.ResultFileName

		Get
			' Returns an empty name rather than Nothing when no result file is open, so callers
			' can compare strings without a null check.
			Dim resultFile As DataManager = MainForm_gb.GetResultFile()
			If resultFile Is Nothing Then
				Return ""
			End If
			Return resultFile.FileName
		End Get
	End Property

	Public Property DisableConnectionLostMessage() As Boolean _
		Implements IControlSoftware.DisableConnectionLostMessage

		Get
			Return _disableConnectionLostMessage
		End Get
		Set(ByVal Value As Boolean)
			_disableConnectionLostMessage = Value
		End Set
	End Property


	Public ReadOnly Property PerformToolTiming() As Boolean _
		Implements IControlSoftware.PerformToolTiming
		Get
			' Both conditions must hold: the flag set through SetPerformToolTiming and a service
			' mode level of Internal or higher.
			Return _performToolTiming AndAlso StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal
		End Get
	End Property

	Public ReadOnly Property ServiceModeLevel() As Integer _
		Implements IControlSoftware.ServiceModeLevel
		Get
			Return CInt(StateManager.Instance.ServiceModeLevel)
		End Get
	End Property

	Public ReadOnly Property ProductName() As String _
		Implements IControlSoftware.ProductName
		Get
			Return "Solrato S200 Control Software"
		End Get
	End Property

	Public ReadOnly Property ProductVersion() As String _
		Implements IControlSoftware.ProductVersion
		Get
			Return Product.applicationVersion_gb
		End Get
	End Property

	Public Property CurrentMethodDirectory() As String _
		Implements IControlSoftware.CurrentMethodDirectory
		Get
			' Lazy default, which also covers a value reset by the setter. For example, with the
			' template directory C:\Templates, setting C:\Other stores Nothing, so the next read
			' returns C:\Templates.
			If _currentMethodDirectory Is Nothing Then
				_currentMethodDirectory = S200Settings.TemplateDirectory
			End If
			Return _currentMethodDirectory
		End Get
		Set(ByVal Value As String)
			' Only locations inside the template directory are kept, as decided by
			' IsDescendantOfDirectory.
			If IsMethodLocationValid(Value) Then
				_currentMethodDirectory = Value
			Else
				_currentMethodDirectory = Nothing
			End If
		End Set
	End Property

	Public Property CurrentWizardTemplateDirectory() As String Implements IControlSoftware.CurrentWizardTemplateDirectory
		Get
			' Same lazy fallback and validation as CurrentMethodDirectory, kept in a separate
			' field so the two current directories can differ.
			If _currentTemplateDirectory Is Nothing Then
				_currentTemplateDirectory = S200Settings.TemplateDirectory
			End If
			Return _currentTemplateDirectory
		End Get
		Set(ByVal Value As String)
			If IsWizardTemplateLocationValid(Value) Then
				_currentTemplateDirectory = Value
			Else
				_currentTemplateDirectory = Nothing
			End If
		End Set
	End Property

	''' <summary>
	''' Method and wizard template roots both resolve to the TemplateDirectory setting, which is
	''' also the ancestor that both location checks test against.
	''' </summary>
	Public ReadOnly Property MethodRootDirectory() As String Implements IControlSoftware.MethodRootDirectory
		Get
			Return S200Settings.TemplateDirectory
		End Get
	End Property

	Public ReadOnly Property WizardTemplateRootDirectory() As String Implements IControlSoftware.WizardTemplateRootDirectory
		Get
			Return S200Settings.TemplateDirectory
		End Get
	End Property

	Public Property ImportExportDirectory() As String Implements IControlSoftware.ImportExportDirectory
		Get
			Return S200Settings.ImportExportDirectory
		End Get
		Set(ByVal Value As String)
			S200Settings.ImportExportDirectory = Value
		End Set
	End Property

	Public ReadOnly Property DebugOfflineWizardRun() As Boolean Implements IControlSoftware.DebugOfflineWizardRun
		Get
			Return S200Settings.DebugOfflineWizardRun
		End Get
	End Property

	Public ReadOnly Property DebugViewWizardMethods() As Boolean Implements IControlSoftware.DebugViewWizardMethods
		Get
			Return S200Settings.DebugViewWizardMethods
		End Get
	End Property

    Public ReadOnly Property SampleInformationImportEnabled() As Boolean Implements IControlSoftware.SampleInformationImportEnabled
        Get
            Return S200Settings.ImportEnabled
        End Get
    End Property

    Public ReadOnly Property AutomaticSampleInformationImportEnabled() As Boolean Implements IControlSoftware.AutomaticSampleInformationImportEnabled
        Get
            Return S200Settings.AutomaticImportEnabled
        End Get
    End Property

    Public ReadOnly Property ImportRackPositionsEnabled() As Boolean Implements IControlSoftware.ImportRackPositionsEnabled
        Get
            Return S200Settings.ImportRackPositionsEnabled
        End Get
    End Property

    Public ReadOnly Property AutomaticImportRackPositionsEnabled() As Boolean Implements IControlSoftware.AutomaticImportRackPositionsEnabled
        Get
            Return S200Settings.AutomaticImportRackPositionsEnabled
        End Get
    End Property

    Public ReadOnly Property ImportRackPositionsProgram() As String Implements IControlSoftware.ImportRackPositionsProgram
        Get
            Return S200Settings.ImportRackPositionsProgram
        End Get
    End Property

	Public ReadOnly Property IsGxpPackageInstalled() As Boolean Implements IControlSoftware.IsGxpPackageInstalled
		Get
			Return InstalledAddonPackages.GxpPackagedInstalled
		End Get
	End Property

	Public Sub ShowExceptionMessage(ByVal ex As System.Exception) _
		Implements IControlSoftware.ShowExceptionMessage

		ExceptionDialogBox.ShowDialog(ex)
	End Sub

	Public Sub ShowExceptionMessage(ByVal owner As System.Windows.Forms.Form, _
			ByVal ex As System.Exception) Implements IControlSoftware.ShowExceptionMessage

		ExceptionDialogBox.ShowDialog(owner, ex)
	End Sub

	Public Sub LogException(ByVal ex As System.Exception) _
		Implements IControlSoftware.LogException

		ExceptionDialogBox.LogException(ex)
	End Sub

	Public Function MessageBox(ByVal text As String, ByVal buttons As _
			MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult _
			Implements IControlSoftware.MessageBox

		' This overload uses the main form as the owner; the next one lets the caller choose it.
		Return MessageDialogBox.MessageBox(MainForm_gb, text, buttons, icon)
	End Function

	Public Function MessageBox(ByVal parent As System.Windows.Forms.Form, _
			ByVal text As String, ByVal buttons As MessageBoxButtons, _
			ByVal icon As MessageBoxIcon) As DialogResult _
			Implements IControlSoftware.MessageBox

		Return MessageDialogBox.MessageBox(parent, text, buttons, icon)
	End Function


	Public Function CustomMessageBox(ByVal text As String, ByVal buttons As String, ByVal icon As MessageBoxIcon, _
			ByVal defalutButtonIndex As Integer, ByVal cancelButtonIndex As Integer, _
			ByVal abortButtonIndex As Integer) As Integer Implements IControlSoftware.CustomMessageBox

		' The buttons argument is one string of captions separated by "|", and the result is the
		' zero-based index of the pressed caption, as used in DebugStartOrViewMethodWizardStep
		' below.
		Return MessageDialogBox.CustomMessageBox(MainForm_gb, text, buttons, icon, defalutButtonIndex, cancelButtonIndex, _
												 abortButtonIndex)
	End Function

	Public Function CustomMessageBox(ByVal parent As System.Windows.Forms.Form, ByVal text As String, _
			ByVal buttons As String, ByVal icon As MessageBoxIcon, ByVal defalutButtonIndex As Integer, _
			ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer, ByVal helpTopic As String) As Integer _
			Implements IControlSoftware.CustomMessageBox

		Return MessageDialogBox.CustomMessageBox(parent, text, buttons, icon, defalutButtonIndex, cancelButtonIndex, _
												 abortButtonIndex, helpTopic)
	End Function

	Public Function CustomMessageBox(ByVal parent As System.Windows.Forms.Form, ByVal text As String, _
			ByVal buttons As String, ByVal icon As MessageBoxIcon, ByVal defalutButtonIndex As Integer, _
			ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer) As Integer _
			Implements IControlSoftware.CustomMessageBox

		Return MessageDialogBox.CustomMessageBox(parent, text, buttons, icon, defalutButtonIndex, cancelButtonIndex, _
												 abortButtonIndex)
	End Function


	Public Function GetCurrentState(ByVal stateToFetch As StateToFetch) As State _
			Implements IControlSoftware.GetCurrentState

		If stateToFetch = StateToFetch.InstrumentState Then
			Beep()
		End If

	End Function


	''' <summary>
	''' Lets internal users or a debugging session inspect the MDL text a wizard is about to run.
	''' Next lets the wizard continue to the run and Close aborts it; any exception is shown and
	''' also ends in Close.
	''' </summary>
	Public Function DebugStartOrViewMethodWizardStep(ByVal methodText As String) As _
			WizardReturnValue Implements IControlSoftware.DebugStartOrViewMethodWizardStep

		' Ordinary users without an attached debugger never see the prompt, and neither does
		' anyone while the DebugViewWizardMethods setting is off.
		If StateManager.Instance.ServiceModeLevel < ServiceModeLevels.Internal AndAlso Not Debugger.IsAttached Then
			Return WizardReturnValue.[Next]
		End If

		If Not S200Settings.DebugViewWizardMethods Then
			Return WizardReturnValue.[Next]
		End If

		Try
			Dim p As New Process()

			With p.StartInfo

				.ErrorDialog = True
				.ErrorDialogParentHandle = MainForm_gb.Handle
				.UseShellExecute = True

				Dim methodFile As TempFile = New TempFile("meth")
				Dim buttonpressed As Integer
				' Index 3 (Cancel) is passed as both the cancel and the abort index, so dismissing
				' the dialog also lands in Case Else and closes the wizard.
				buttonpressed = MessageDialogBox.CustomMessageBox(MainForm_gb, "Debug" & vbLf & vbLf & _
									"Do you want to start or view the method?", _
									"&Start|&View && Start|View As &Method|Cancel", _
									MessageBoxIcon.Question, 0, 3, 3)

				Select Case buttonpressed
					Case 0 ' Start

						Return WizardReturnValue.[Next]

					Case 1 ' View & Start
						' The file is closed in Finally before Notepad is started, so the viewer
						' opens a fully written file.
						Dim writer As StreamWriter = New StreamWriter(methodFile.TempFileName, False, _
								System.Text.Encoding.GetEncoding(1252))

						Try
							writer.Write(methodText)
						Catch ex As Exception
							Throw
						Finally
							writer.Close()
						End Try

						Process.Start("Notepad.exe", methodFile.TempFileName)
						Return WizardReturnValue.[Next]

					Case 2 ' View as method
						' The method is shown for viewing only and the wizard is closed instead of
						' running it.
						Dim method As MethodForm = New MethodForm()
						method.Show(MainForm_gb, methodText)
						Return WizardReturnValue.Close ' Abort the wizard

					Case Else
						Return WizardReturnValue.Close
				End Select
			End With
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try

		Return WizardReturnValue.Close
	End Function


  ''' <summary>
  ''' Starts an MDL method on behalf of a wizard. It returns False without starting when the
  ''' instrument is offline, data manager preparation fails, the workspace cleanup is refused or a
  ''' published procedure has changed. It returns True once the instrument has accepted the method,
  ''' and rethrows, after undoing its state, if the start throws.
  ''' </summary>
  Public Function StartMDLMethod(ByVal mdlMethodText As String, ByVal internalRunTypeId As String, ByVal runTypeNameThatWillBeDisplayed As String, ByVal runSettings As RunSettings, ByVal wizardService As WizardService, Optional ByVal allowStartWithoutChip As Boolean = False) As Boolean _
            Implements IControlSoftware.StartMDLMethod

    If Not InstrumentManager.Instance.InstrumentState.InstrumentOnline Then
      MyMessageBox.Show(MessageResourceId.InstrumentNotReadyForRun, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return False
    End If

    ' Only runs that produce a result file get a data manager and environment variables; otherwise
    ' runSettings.DataManager reaches StartMethod unchanged.
    If runSettings.RunGeneratesResultFile Then
      Dim dataManager As RunDataManager = Nothing
      ' A data manager created here is stored back in runSettings, because the RunReady handler
      ' later uses it for the final save and for closing the file.
      If runSettings.DataManager Is Nothing Then
        dataManager = New RunDataManager(RunType.Wizard)
        If Not dataManager.PrepareForRun(MainForm_gb) Then
          Return False
        End If
        runSettings.DataManager = dataManager
      Else
        dataManager = DirectCast(runSettings.DataManager, RunDataManager)
      End If

      ' When the run starts a new result file, the open workspace must be cleaned first; refusing
      ' the cleanup cancels the start.
      If Not runSettings.AppendRunToExistingResultFile Then
        If Not MainForm_gb.CleanWorkSpace(True) Then
          Return False
        End If
      End If

      dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.InternalRunTypeId, _
        internalRunTypeId)
      dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.RunType, _
        runTypeNameThatWillBeDisplayed)

      ' The wizard template is stored in the result file so FinalSaveAfterRun can later rebuild a
      ' WizardService from that file and read StartEvaluationSoftwareAfterRun.
      If wizardService.IsTemplateAvailabe() Then
        dataManager.GetDataModifier().AddAppDataStream(AppDataStreams.WizardTemplate, _
                                      wizardService.PropertyBags.GetXMLData())
      End If

      If wizardService.PublishedProcedure IsNot Nothing Then
        ' A published procedure whose selected version is no longer active blocks the run.
        ' Otherwise its file name, name, version, GUID and evaluation template are recorded, and
        ' FinalSaveAfterRun uses the stored template stream to decide whether to start the
        ' evaluation software.
        If wizardService.PublishedProcedure.VerifyThatSelectedVersionIsActive = False Then
          MyMessageBox.Show(MessageResourceId.PublishedProcedureHasChanged, MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
          Return False
        End If
        dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.PublishedProcedureFileName, _
                                            wizardService.PublishedProcedure.PublishedProcedure.FileName)
        dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.PublishedProcedureName, _
                                            wizardService.PublishedProcedure.PublishedProcedure.Name)
        dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.PublishedProcedureVersion, _
                                            wizardService.PublishedProcedure.SelectedVersion.Version.ToString)
        dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.PublishedProcedureGuid, _
                                            wizardService.PublishedProcedure.PublishedProcedure.GUID)
        dataManager.GetDataModifier().SetAppDataStream(AppDataStreams.EvaluationTemplateForPublishedRun, _
                                      wizardService.PublishedProcedure.SelectedVersion.EvaluationTemplate.Template)

      ElseIf wizardService.WizardDefinition.TemplateFileType <> TemplateFileTypes.None Then
        ' The recorded name depends on the property bag state. Unsaved changes give the untitled
        ' string, a template held inside a result file gives that file name plus the template
        ' suffix, and otherwise the bag's own file name is used.
        Dim fileName As String = ""
        If wizardService.PropertyBags.Dirty Then
          fileName = StringTable.GetString(StringTable.StringResourceId.UntitledFile)
        Else
          If wizardService.PropertyBags.IsMemberOfResultFile Then
            fileName = wizardService.PropertyBags.MemberOfResultFileName
            fileName += StringTable.GetString(StringTable.StringResourceId.TemplateSuffix)
          Else
            fileName = wizardService.PropertyBags.FileName
          End If
        End If

        ' The same name is stored under TemplateFileName for wizard templates and under
        ' ResultFileName for methods; other template types record nothing.
        Select Case wizardService.WizardDefinition.TemplateFileType
          Case TemplateFileTypes.WizardTemplate
            dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.TemplateFileName, _
                                                fileName)
          Case TemplateFileTypes.Method
            dataManager.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.ResultFileName, _
                                                fileName)
        End Select
      End If
    End If

    Try
      ' The fields are set before StartMethod because the instrument manager may raise the handled
      ' events as soon as the method starts.
      _instrumentManager = InstrumentManager.Instance
      _wizardService = wizardService
      _runSettings = runSettings
      _wizardService.ErrorsDuringMDLMethodRun = False

      ' The status text is rewritten only when the displayed name equals the wizard definition's
      ' name. It is then lowercased and "ph" is restored to "pH", so "pH Scouting" becomes "pH
      ' scouting", and "Method Builder" becomes "method". Otherwise the text stays Nothing and the
      ' status shows just "...".
      Dim runTypeNameToDisplayInStatusBar As String = Nothing
      If runTypeNameThatWillBeDisplayed.Equals(_wizardService.WizardDefinition.Name) Then
        runTypeNameToDisplayInStatusBar = runTypeNameThatWillBeDisplayed.ToLower

        runTypeNameToDisplayInStatusBar = runTypeNameToDisplayInStatusBar.Replace("ph", "pH")
        If runTypeNameToDisplayInStatusBar.Trim.Equals("method builder") Then
          runTypeNameToDisplayInStatusBar = "method"
        End If
      End If

      If _wizardService.TimeandBufferParser IsNot Nothing Then
        MainForm_gb.StatusBar.ShowCalculatedRuntime(_wizardService.TimeandBufferParser.TimeConsumption)
      End If

      MainForm_gb.StatusBar.ShowStatus(StatusItem.Run, MainStatusMessages.Run, runTypeNameToDisplayInStatusBar & "...")
      InstrumentManager.Instance.StartMethod(mdlMethodText, runSettings.DataManager, 0, allowStartWithoutChip)
      wizardService.WizardState = WizardService.WizardStates.RunningMethod
      UsageLog.LogUsage(runTypeNameThatWillBeDisplayed, LogClass.WIZARD, LogType.COUNT)
    Catch
      ' A failed start must not leave a status item or run fields behind, or later instrument
      ' events would be routed to a wizard whose run never began.
      MainForm_gb.StatusBar.HideStatus(StatusItem.Run)
      _instrumentManager = Nothing
      _wizardService = Nothing
      _runSettings = Nothing
      Throw
    End Try

    Return True
  End Function

	Public Sub EjectRack(ByVal parentForm As System.Windows.Forms _
			.Form) Implements IControlSoftware.EjectRack

		Try
			' Errors are shown over the caller's form and not passed on.
			EjectRackTrayDialogBox.DoModal(parentForm, Nothing)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(parentForm, ex)
		End Try
	End Sub

	Public Function IsAborting() As Boolean _
		Implements IControlSoftware.IsAborting

		Return AbortManager.Aborting
	End Function

	Public Function GetResultFile() As DataManager _
		Implements IControlSoftware.GetResultFile

		Return MainForm_gb.GetResultFile()
	End Function

	''' <summary>
	''' Makes sure a suitable rack tray is loaded, then sends the rack base to the instrument. When
	''' offline, it succeeds only with the DebugOfflineWizardRun setting. Each pass of the loop
	''' shows a message matching the tray state (unknown, wrong tray or no tray); choosing Cancel
	''' (index 1) returns False, and any other button opens the eject dialog and checks the rack
	''' again.
	''' </summary>
	Public Function SetupRackBaseForRun(ByVal parentForm As System.Windows _
			.Forms.Form, ByVal rackBase As RackBase) As Boolean _
			Implements IControlSoftware.SetupRackBaseForRun

		Try
			If Not InstrumentManager.Instance.InstrumentState.InstrumentOnline Then
				If S200Settings.DebugOfflineWizardRun Then
					Return True
				Else
					MyMessageBox.Show(MessageResourceId.InstrumentOfflineOrNotReadyToRun, _
							MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If
			End If

			While Not IsRackValid4Run(rackBase)

				If Not InstrumentManager.Instance.InstrumentState.KnownRackTrayState Then
					If MyMessageBox.ShowCustomMessageBox(parentForm, MessageResourceId.CheckRackTrayBeforeRun, _
							ButtonResourceId.EjectrackCancel, 0, 1, 1, MessageBoxIcon.Exclamation) = 1 Then
						Return False
					End If
				ElseIf InstrumentManager.Instance.InstrumentState.RackTrayLoaded Then
					If MyMessageBox.ShowCustomMessageBox(parentForm, MessageResourceId.IncorrectRackTrayInsertedBeforeRun, _
							ButtonResourceId.ChangerackCancel, 0, 1, 1, MessageBoxIcon.Exclamation) = 1 Then
						Return False
					End If
				Else
					If MyMessageBox.ShowCustomMessageBox(parentForm, MessageResourceId.NoRackTrayInsertedBeforeRun, _
							ButtonResourceId.InsertrackCancel, 0, 1, 1, MessageBoxIcon.Exclamation) = 1 Then
						Return False
					End If
				End If

				EjectRackTrayDialogBox.DoModal(parentForm, Nothing)
			End While

			Try
				' The parent form is disabled during the download and re-enabled in Finally, even
				' when DownloadRackBase throws.
				parentForm.Enabled = False
				InstrumentManager.Instance.DownloadRackBase(rackBase)
			Finally
				parentForm.Enabled = True
			End Try
			Return True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
			Return False
		End Try

	End Function

	''' <summary>
	''' Both location checks use the same ancestor, so a path valid for methods is also valid for
	''' wizard templates.
	''' </summary>
	Public Function IsMethodLocationValid(ByVal element As String) As Boolean _
		Implements IControlSoftware.IsMethodLocationValid

		Return IsDescendantOfDirectory(S200Settings.TemplateDirectory, element)
	End Function

	Public Function IsWizardTemplateLocationValid(ByVal element As String) As Boolean _
			Implements IControlSoftware.IsWizardTemplateLocationValid

		Return IsDescendantOfDirectory(S200Settings.TemplateDirectory, element)
	End Function

	Public Function PrepareNewRunDataManager(ByVal parentForm As System _
			.Windows.Forms.Form) As DataManager _
			Implements IControlSoftware.PrepareNewRunDataManager

		' Returns Nothing when PrepareForRun reports False; this is the same preparation
		' StartMDLMethod performs when runSettings has no data manager.
		Dim dataManager As New RunDataManager(RunType.Wizard)
		If Not dataManager.PrepareForRun(parentForm) Then
			Return Nothing
		End If
		Return dataManager
	End Function

	Public Function PrepareNewRunDataManager(ByVal fileName As String) As DataManager _
			Implements IControlSoftware.PrepareNewRunDataManager

		Dim dataManager As New RunDataManager(RunType.Wizard)
		If Not dataManager.PrepareForRun(fileName) Then
			Return Nothing
		End If
		Return dataManager
	End Function

	''' <summary>
	''' Acts only while a run is active, because _wizardService is set only between StartMDLMethod
	''' and RunReady.
	''' </summary>
	Public Sub AbortWizard()

		If _wizardService IsNot Nothing Then
			_wizardService.Aborted = True
			_wizardService.Wizard.Abort()
		End If
	End Sub

	Public Sub AddWizardControlPanel(ByVal controlPanel As System.Windows _
			.Forms.UserControl) Implements IControlSoftware.AddWizardControlPanel

		Try
			' Any previous panel is removed first, the host takes the new panel's width, and the
			' panel then fills it; the main panel is hidden while a wizard panel is shown.
			With MainForm_gb._wizardControlPanel
				.Controls.Clear()
				.Width = controlPanel.Width
				.Controls.Add(controlPanel)

				controlPanel.Location = New Point(0, 0)
				controlPanel.Size = .Size
				controlPanel.Dock = DockStyle.Fill

				.Visible = True
				controlPanel.Visible = True
			End With
			MainForm_gb._mainPanel.Visible = False
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try


	End Sub

	Public Sub RemoveWizardControlPanel() _
		Implements IControlSoftware.RemoveWizardControlPanel

		Try
			With MainForm_gb._wizardControlPanel
				If .Controls.Count > 0 Then
					' The hosted panel is hidden before it is removed, and the MDI windows are
					' rearranged once the host is hidden.
					.Controls(0).Visible = False
				End If
				.Controls.Clear()
				.Visible = False
			End With
			MainForm_gb.ArrangeMdiWindows()
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	Public Sub TransferMenuItemsToMainMenu(ByVal sourceMenu As MenuStrip) _
			Implements IControlSoftware.TransferMenuItemsToMainMenu

		' The source strip is remembered in MergedMenuStrip_gb so RemoveTransferredMainMenuItems
		' can revert the merge. Only one source is tracked, so a second transfer replaces the
		' reference to the first.
		ToolStripManager.Merge(sourceMenu, MainForm_gb._mainMenu)
		MergedMenuStrip_gb = sourceMenu
	End Sub

	Public Sub RemoveTransferredMainMenuItems() _
		Implements IControlSoftware.RemoveTransferredMainMenuItems

		If MergedMenuStrip_gb IsNot Nothing Then
			ToolStripManager.RevertMerge(MainForm_gb._mainMenu, MergedMenuStrip_gb)
			MergedMenuStrip_gb = Nothing
		End If
	End Sub

	''' <summary>
	''' Saves the result file after a run and then runs the optional GxP export, backup and
	''' evaluation steps. AbortManager is disabled for the whole sequence and re-enabled in Finally.
	''' </summary>
	Public Sub FinalSaveAfterRun() _
			Implements IControlSoftware.FinalSaveAfterRun

		Dim resultFile As DataManager = GetResultFile()

		Dim saveAs As Boolean = False
		Try
			AbortManager.Enabled = False
			If resultFile IsNot Nothing Then

				Dim fileName As String = resultFile.FileName

				' With the GxP package installed, published runs get their audit trail activated
				' before the save.
				If InstalledAddonPackages.GxpPackagedInstalled AndAlso resultFile.IsPublishedRun Then
					resultFile.ActivateAuditTrail()
				End If
				' The first pass saves in place. After a failure, a message matching the error is
				' shown, and unless an abort is under way the user is asked for a new name until
				' the dialog returns OK. The next pass then saves under that name through
				' SaveResultFileAs before SaveAfterRun.
				Do
					Try
						If saveAs Then
							resultFile.SaveResultFileAs(fileName)
						End If
						resultFile.SaveAfterRun(True)
						Exit Do
					Catch fileIOException As FileIOException
						Select Case fileIOException.Type
							Case FileIOExceptionType.FileLocked
								MyMessageBox.Show(MessageResourceId.FileLocked_OnSave, MessageBoxButtons.OK, _
										MessageBoxIcon.Exclamation)
							Case FileIOExceptionType.UnauthorizedAccess
								MyMessageBox.Show(MessageResourceId.UnauthorizedFileAccess, MessageBoxButtons.OK, _
										MessageBoxIcon.Exclamation)
							Case FileIOExceptionType.StorageMediaFullOrDamaged
								MyMessageBox.Show(MessageResourceId.DiskFull_OnSave, MessageBoxButtons.OK, _
										MessageBoxIcon.Exclamation)
							Case Else
								ExceptionDialogBox.ShowDialog(fileIOException)
						End Select
					Catch transactedFileException As TransactedFileException
						If transactedFileException.IsDestinationFileOffline Then
							MyMessageBox.Show(MessageResourceId.DestionationFileOffline, MessageBoxButtons.OK, _
									MessageBoxIcon.Exclamation)
						Else
							ExceptionDialogBox.ShowDialog(transactedFileException)
						End If
					Catch ex As Exception
						ExceptionDialogBox.ShowDialog(ex)
					End Try

					' An abort ends the retry loop, leaving the file unsaved.
					If AbortManager.Aborting Then
						Exit Do
					End If

					saveAs = True
					Do While Not AbortManager.Aborting
						If DisplaySaveResultFileDialog(Nothing, fileName) = DialogResult.OK Then
							Exit Do
						End If
					Loop

				Loop

				If InstalledAddonPackages.GxpPackagedInstalled Then
					Dim metaDataFileName As String = ""
					Try
						' The export runs before the backup so the backup receives the metadata
						' file name the export returned. Each step has its own handler, so a
						' failed export does not prevent the backup.
						If S200Settings.ExportEnabled Then
							metaDataFileName = GxPUtilities.PerformExportOfMetaData(resultFile, S200Settings.ExportFormat)
						End If
					Catch ex As Exception
						ExceptionDialogBox.ShowDialog(ex)
					End Try

					Try
						If S200Settings.ResultFileBackupEnabled Then
							GxPUtilities.BackupResultFileAndMetaDataFile(resultFile.FileName, metaDataFileName)
						End If
					Catch ex As Exception
						ExceptionDialogBox.ShowDialog(ex)
					End Try

				End If

				' Published runs start the evaluation software only if they carry the evaluation
				' template stored by StartMDLMethod. Other runs start it only if the wizard
				' definition rebuilt from the stored wizard template asks for it.
				If EvaluationSoftwareLoader.IsEvaluationSoftwareInstalled Then
					If resultFile.IsPublishedRun Then
						If resultFile.AppDataStreams.ContainsKey(AppDataStreams.EvaluationTemplateForPublishedRun) Then
							EvaluationSoftwareLoader.StartEvaluationSoftware(resultFile.FileName)
						End If
					Else
						If resultFile.AppDataStreams.ContainsKey(AppDataStreams.WizardTemplate) Then
							' This WizardService is built from the result file only to read its
							' wizard definition.
							Dim dummy As New WizardService(resultFile)
							If dummy.WizardDefinition.StartEvaluationSoftwareAfterRun Then
								EvaluationSoftwareLoader.StartEvaluationSoftware(resultFile.FileName)
							End If
						End If
					End If
				End If


			End If
		Finally
			AbortManager.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' Runs the configured external import program on a file and waits for it. It returns False
	''' when import is disabled, when the waiting dialog returns False, or when anything in the
	''' start sequence throws, which shows the failed-to-start message.
	''' </summary>
	Public Function ImportSamleInformation(ByVal file _
			As String, ByVal parentForm As System.Windows.Forms.Form) As Boolean _
			Implements IControlSoftware.ImportSamleInformation

		If Not S200Settings.ImportEnabled Then
			Return False
		End If

		Try
			Using importProcess As New Process()

				With importProcess.StartInfo
					.UseShellExecute = True
					' The working directory is the program's own folder, and the file argument is
					' quoted so paths with spaces reach the program as one argument.
					.WorkingDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(S200Settings.ImportProgram))
					.FileName = S200Settings.ImportProgram
					.Arguments = """" & file & """"
					.WindowStyle = ProcessWindowStyle.Normal
					importProcess.Start()

					' When the waiting dialog returns False, the method returns without waiting
					' for the program; Using still disposes the Process object.
					If Not WaitingForImportDialogBox.DoModal(parentForm, importProcess, WaitingForImportDialogBox.ImportType.sampleData) Then
						Return False
					End If

					importProcess.WaitForExit()
				End With
			End Using

		Catch notEx As Exception
			MyMessageBox.Show(MessageResourceId.FailedToStartImportProgram, _
					MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try

		Return True
	End Function

	Public Sub UpdateUserInterface() _
		Implements IControlSoftware.UpdateUserInterface

		StateManager.Instance.UpdateUserInterface()
	End Sub

	Public Sub UpdateChipInInstrument(ByVal chip As ChipInformation) _
		Implements IControlSoftware.UpdateChipInInstrument

		' The chip is sent to the instrument and also registered as a used chip for later reuse.
		InstrumentManager.Instance.UpdateChipInformation(chip)
		ChipReuseManager.AddChipForReuse(ChipReuseType.UsedInSystem, chip)
	End Sub

	Public Function GetInstrumentChip() As ChipInformation _
		Implements IControlSoftware.GetInstrumentChip

		Return InstrumentManager.Instance.InstrumentState.Chip
	End Function

	Public Sub ShowStatusBarMessage(ByVal itemId As StatusBarItemId, _
			ByVal message As String) _
			Implements IControlSoftware.ShowStatusBarMessage

		Dim statusItemId As StatusItem
		' Only the lower-left panel is exposed to callers; any other id throws a
		' ControlSoftwareException that carries the id's name. HideStatusBarMessage uses the same
		' mapping.
		Select Case itemId
			Case StatusBarItemId.LowerLeftPanel

				statusItemId = StatusItem.LowerLeftPanelStatus

			Case Else
				Throw New ControlSoftwareException( _
						ControlSoftwareExceptionType.InvalidIControlSoftwareStatusItemId, New String() {itemId.ToString()})
		End Select

		MainForm_gb.StatusBar.ShowStatus(statusItemId, message)
	End Sub

	Public Sub HideStatusBarMessage(ByVal itemId As StatusBarItemId) _
			Implements IControlSoftware.HideStatusBarMessage

		Dim statusItemId As StatusItem

		Select Case itemId
			Case StatusBarItemId.LowerLeftPanel

				statusItemId = StatusItem.LowerLeftPanelStatus

			Case Else
				Throw New ControlSoftwareException( _
						ControlSoftwareExceptionType.InvalidIControlSoftwareStatusItemId, New String() {itemId.ToString()})

		End Select

		MainForm_gb.StatusBar.HideStatus(statusItemId)
	End Sub

	Public Sub StartStatusBarCountdown(ByVal message As String, Optional ByVal seconds _
			As Integer = -1) Implements IControlSoftware.StartStatusBarCountdown

		' The seconds value, including the default of -1, is forwarded unchanged to the status
		' bar.
		MainForm_gb.StatusBar.StartCountdown(message, seconds)
	End Sub

	Public Sub StopStatusBarCountdown() _
		Implements IControlSoftware.StopStatusBarCountdown

		MainForm_gb.StatusBar.StopCountdown()
	End Sub

	''' <summary>
	''' A docked chip is ejected by the worker inside a countdown dialog, and False is returned if
	''' that dialog returns False. With no docked chip there is nothing to do and the result is
	''' True.
	''' </summary>
	Public Function EjectChip(ByVal parentForm As System.Windows.Forms _
			.Form, ByVal emptyFlowCellBeforeUndock As Boolean) As Boolean _
			Implements IControlSoftware.EjectChip

		Try
			If InstrumentManager.Instance.InstrumentState.ChipState = ChipState.Docked Then
				Dim worker As New EjectChipWorker(emptyFlowCellBeforeUndock)
				If Not CountdownDialogBox.DoModal(parentForm, TimeLogIds.UnDocking, _
						AddressOf worker.EjectChipWorkerProcedure) Then
					Return False
				End If
			End If
			Return True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(parentForm, ex)
			Return False
		End Try
	End Function


	Public Function InsertChip(ByVal parentForm As System.Windows.Forms.Form, ByVal requiredChipid As String, _
			ByVal primeAfterDock As Boolean) As Boolean Implements IControlSoftware.InsertChip

		Try
			' The insert dialog opens only when no chip is docked. Otherwise this returns True, as
			' EjectChip does without a docked chip.
			If InstrumentManager.Instance.InstrumentState.ChipState = ChipState.UNDOCKED Then
				' Only an OK result from the dialog counts as success.
				If InsertChipDialogBox.DoModal(parentForm, requiredChipid) = DialogResult.OK Then
					Return True
				End If
				Return False
			End If
			Return True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(parentForm, ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns False outside a run or when the wizard service has no wizard to show results on.
	''' </summary>
	Public Function DisplayTemporaryWizardResult() As Boolean

		If _wizardService IsNot Nothing AndAlso _
				_wizardService.Wizard IsNot Nothing Then

			_wizardService.Wizard.ShowTemporaryWizardResult( _
					_wizardService.WizardDefinition, _wizardService)
			Return True
		End If
        
		Return False
	End Function


	Friend Sub SetPerformToolTiming(ByVal toolTiming As Boolean)
		_performToolTiming = toolTiming
	End Sub

	''' <summary>
	''' Decides whether the loaded tray fits the rack base. A prototype rack accepts any tray, an
	''' unknown tray state is invalid, and otherwise the instrument's CheckRackBase decides.
	''' Exceptions are shown and treated as invalid, so SetupRackBaseForRun keeps prompting.
	''' </summary>
	Private Shared Function IsRackValid4Run(ByVal rackBase As RackBase) As Boolean

		Try

			If InstrumentManager.Instance.InstrumentConfiguration.PrototypeRack Then
				Return True
			End If

			If InstrumentManager.Instance.InstrumentState.KnownRackTrayState = False Then
				Return False
			End If

			If Not InstrumentManager.Instance.CheckRackBase(rackBase) Then
				Return False
			End If

			Return True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Prefix test that ignores case and "/" versus "\". Both paths get a trailing "\", so a
	''' directory counts as its own descendant but a sibling sharing the prefix does not. With
	''' ancestor C:\Templates, "c:/templates/a" becomes "C:\TEMPLATES\A\" and passes;
	''' "C:\TemplatesOld" becomes "C:\TEMPLATESOLD\" and fails.
	''' </summary>
	Private Shared Function IsDescendantOfDirectory(ByVal requiredAnsestor As String, ByVal element As String) As Boolean
		element = element.ToUpper().Replace("/"c, "\"c)
		element = element & "\"
		If element.StartsWith(requiredAnsestor.ToUpper().Replace("/"c, "\"c) & "\") Then
			Return True
		End If

		Return False
	End Function

	Private Sub RemoveSubMenuItems(ByVal subMenu As Menu, ByVal mergedMenuItems As ArrayList)
		Dim mergedMenuItem As MenuItem
		For Each mergedMenuItem In mergedMenuItems
			If subMenu.MenuItems.Contains(mergedMenuItem) Then
				subMenu.MenuItems.Remove(mergedMenuItem)
			End If
		Next

		For Each childMenuItem As MenuItem In subMenu.MenuItems
			RemoveSubMenuItems(childMenuItem, mergedMenuItems)
		Next
	End Sub

  Public Overloads Sub PrintReport(ByVal report As ReportConfiguration, ByVal wizardService As WizardService, ByVal associatedWithResultFile As Boolean, ByVal showPrinterDialog As Boolean) Implements IControlSoftware.PrintReport
    ' Both overloads forward to the main form's Print, one with a wizard service and one with a
    ' delegate that defines the section data.
    MainForm_gb.Print(report, wizardService, associatedWithResultFile, showPrinterDialog)
  End Sub

  Public Overloads Sub PrintReport(ByVal report As ReportConfiguration, ByVal definePrintSectionData As DefinePrintSectionDataDelgate, ByVal associatedWithResultFile As Boolean, ByVal showPrinterDialog As Boolean) Implements IControlSoftware.PrintReport
    MainForm_gb.Print(report, definePrintSectionData, associatedWithResultFile, showPrinterDialog)
  End Sub

	''' <summary>
	''' Output lines from the running method are passed to the wizard that owns the run settings;
	''' errors are shown and not passed back to the instrument manager.
	''' </summary>
	Private Sub _instrumentManager_AppenLines(ByVal sender As _
			Object, ByRef e As AppendLinesEventArgs) Handles _instrumentManager.AppenLines
		Try
			_runSettings.OwnedByWizard.OnAppendLines(e.Lines)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	Private Sub _instrumentManager_InstrumentException(ByVal sender As _
			Object, ByVal e As InstrumentExceptionEventArgs) Handles _
			_instrumentManager.InstrumentException
		Try
			' The flag set here makes the RunReady handler report TerminatedWithError even when
			' the run was not aborted.
			_wizardService.ErrorsDuringMDLMethodRun = True
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	''' <summary>
	''' Ends a wizard run. The run objects are copied to locals and the fields are cleared first, so
	''' anything started from OnRunReady or the final save can set them again for a new run.
	''' </summary>
	Private Sub _instrumentManager_RunReady(ByVal sender As _
			Object, ByVal e As RunReadyEventArgs) Handles _instrumentManager.RunReady
		Dim runSettings1 As RunSettings = _runSettings
		Dim wizardService1 As WizardService = _wizardService

		Try
			_instrumentManager = Nothing
			_wizardService = Nothing
			_runSettings = Nothing
			wizardService1.WizardState = WizardService.WizardStates.InOnRunReady

			runSettings1.OwnedByWizard.OnRunReady(e.Aborted)

			If runSettings1.DataManager IsNot Nothing Then
				' The final save is done here only if it has not already been performed for this
				' data manager.
				If Not (runSettings1.DataManager.FinalSaveHasBeenPerformed) Then
					FinalSaveAfterRun()
				End If
			End If

			' A non-Nothing _instrumentManager here means a new method was started during this
			' handler. Otherwise, or when the method state is idle, a data manager that is not the
			' open result file is closed.
			If _instrumentManager Is Nothing OrElse _instrumentManager.InstrumentState.MethodState <= MethodState.IDLE Then
				If GetResultFile() Is Nothing AndAlso runSettings1.DataManager IsNot Nothing Then
					runSettings1.DataManager.CloseFile()
				End If
			End If
			StateManager.Instance.UpdateUserInterface()
			Schedule.CheckForScheduledReminders()
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		Finally
			' The close reason is set only if the state is still InOnRunReady. A new method
			' started during the handler sets RunningMethod through StartMDLMethod and so keeps
			' the wizard open.
			If wizardService1.WizardState = WizardService.WizardStates.InOnRunReady Then
				If e.Aborted OrElse wizardService1.ErrorsDuringMDLMethodRun Then
					wizardService1.WizardCloseReason = WizardCloseReason.TerminatedWithError
				Else
					wizardService1.WizardCloseReason = WizardCloseReason.Completed
				End If
				wizardService1.WizardState = WizardService.WizardStates.Closed
			End If
		End Try
	End Sub

	Private Sub _instrumentManager_CleanWorkSpace(ByVal sender As _
			Object, ByVal e As CleanWorkSpaceEventArgs) Handles _instrumentManager.CleanWorkSpace
		Try
			' The instrument asks for a workspace cleanup; the event is cancelled if the user
			' refuses it, unless the run appends to an existing result file.
			If Not _runSettings.AppendRunToExistingResultFile Then
				If Not MainForm_gb.CleanWorkSpace(True) Then
					e.Cancel = True
				End If
			End If
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	Private Sub _instrumentManager_CycleStart(ByVal sender As _
			Object, ByVal e As CycleEventArgs) Handles _instrumentManager.CycleStart

		Try
			' Timing of published procedure cycles is logged at each cycle start and end for usage
			' statistics.
			If _wizardService IsNot Nothing AndAlso _wizardService.PublishedProcedure IsNot Nothing Then
				UsageLog.LogUsage("Published-Cycle", LogClass.WIZARD, LogType.TIMINGSTART)
			End If

			' Every open sensorgram form takes the wizard's setting for editing results while the
			' run is in progress.
			For Each sgpForm As SensorgramForm In MainForm_gb.GetSensorgramForms()
				sgpForm.AllowEditResultsDuringRun = _wizardService.AllowEditResultsDuringRun
			Next
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

	Private Sub _instrumentManager_CycleEnd(ByVal sender As _
			Object, ByVal e As CycleEventArgs) Handles _instrumentManager.CycleEnd

		Try
			If _wizardService IsNot Nothing AndAlso _wizardService.PublishedProcedure IsNot Nothing Then
				UsageLog.LogUsage("Published-Cycle", LogClass.WIZARD, LogType.TIMINGEND)
			End If

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(ex)
		End Try
	End Sub

End Class
