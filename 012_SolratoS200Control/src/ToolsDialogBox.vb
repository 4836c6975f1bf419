Imports System.ComponentModel
Imports Solrato.Framework.BusinessState
Imports Solrato.Framework.Storage
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' The tools dialog box is used to select a tool for execution. 
''' </summary>
Public Class ToolsDialogBox : Inherits CloseableBaseForm

#Region "Attributes"
	''' <summary>
	''' Shared, so the timing choice carries over to later dialogs in the same process. It is
	''' not written to the settings.
	''' </summary>
	Private Shared _lastToolTimingSetting_st As Boolean
	''' <summary>
	''' The group of tools that will be shown in this dialog box.
	''' </summary>
	Private _useTools As WizardCollection
	Private _startWizard As WizardDefinition
#End Region

#Region "Methods"
	''' <summary>
	''' Shows the dialog box as a modal form and executes the selected tool. 
	''' </summary>
	''' <param name="caption">The caption of the window.</param>
	''' <param name="useTools"></param>
	Public Shared Sub DoModal(ByVal caption As String, ByVal useTools As WizardCollection)
		Dim dlg As New ToolsDialogBox()
		dlg.Text = caption
		'initialze dialog box
		dlg.InitializeDialog(useTools)

		' Setting DialogResult raises OnClosing before ShowDialog returns. Settings and tool
		' timing are therefore saved before the tool starts.
		Try
			If dlg.ShowDialog(mainForm_gb) = DialogResult.OK Then
				' _startWizard is set only by _startButton_Click, which is the only place that
				' sets OK.
				dlg._startWizard.StartTool()
			End If
		Finally
			dlg.Close()
		End Try
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="ToolsDialogBox"/> class.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Initialize the dialog box with the tools.
	''' </summary>
	Private Sub InitializeDialog(ByVal useTools As WizardCollection)

		Dim node As TreeNode = Nothing
		Dim wizardNode As TreeNode = Nothing
		Dim selectedNode As TreeNode = Nothing
		Dim found As Boolean
		' The setting is a semicolon-separated list of group names, for example
		' "Calibration;Cleaning" becomes {"CALIBRATION", "CLEANING"}. Upper-casing makes the
		' match below case-insensitive.
		Dim collGroups As String() = S200Settings.CollapsedToolOrWizardGroups(useTools.Name).ToUpper.Split(";".ToCharArray())
		Dim selectedToolId As String = S200Settings.SelectedToolOrWizardId(useTools.Name)

		' Set before the tree is filled, because selecting a node below raises AfterSelect,
		' which reads _useTools.
		_useTools = useTools
		Me.Icon = mainForm_gb.Icon
		_toolsTreeView.BeginUpdate()
		_toolsTreeView.Nodes.Clear()
		For Each wizardGroup As Solrato.S200.Control.ApplicationManagement.WizardCollection.WizardGroup In useTools.GetGroupsAtServiceModeLevel(StateManager.Instance.ServiceModeLevel)
			node = New TreeNode(wizardGroup.Name, 0, 1)
			For Each wizardDef As Solrato.S200.Control.ApplicationManagement.WizardDefinition In wizardGroup.GetWizardsAtServiceModeLevel(StateManager.Instance.ServiceModeLevel)
				found = True
				' GxP-only tools are left out unless the GxP package is installed. Their group
				' is still added, even if it ends up empty.
				If wizardDef.GxPOnly AndAlso Not InstalledAddonPackages.GxpPackagedInstalled Then
					found = False
				End If
				If found Then
					wizardNode = New TreeNode(wizardDef.Name, wizardDef.PictureId, wizardDef.PictureId)
					' Only tool nodes get a Tag. Group nodes keep Nothing, which is how the
					' other handlers tell the two apart.
					wizardNode.Tag = wizardDef.Id
					node.Nodes.Add(wizardNode)

					' The stored id is matched case-insensitively. If several tools match, the
					' last one wins.
					If String.Compare(selectedToolId, wizardDef.Id, True) = 0 Then
						selectedNode = wizardNode
					End If
				End If
			Next
			' Compared in upper case against the list above, so a stored name matches whatever
			' its case.
			If (Array.IndexOf(collGroups, wizardGroup.Name.ToUpper)) >= 0 Then node.Collapse() Else node.Expand()
			_toolsTreeView.Nodes.Add(node)
		Next
		If selectedNode IsNot Nothing Then
			' This raises AfterSelect, which fills the labels. The reset below clears them
			' again, so UpdateUserInterface is called once more at the end.
			_toolsTreeView.SelectedNode = selectedNode
		End If
		_toolsTreeView.EndUpdate()

		'reset control states
		_helpLabel.Text = ""
		_lastRunTimeLabel.Text = ""
		' Only shown from service mode level 4 up. SaveDialogState checks the level again, so
		' a checked but hidden box never turns timing on.
		_performToolTimingCheckBox.Visible = StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal
		_performToolTimingCheckBox.Checked = _lastToolTimingSetting_st

		' Refills the labels cleared just above. With no stored selection, the start button
		' stays disabled.
		UpdateUserInterface()
	End Sub

	''' <summary>
	''' Saves the dialog box state in the registry. 
	''' </summary>
	Private Sub SaveDialogState()
		Dim collGroups As New System.Text.StringBuilder
		For Each node As TreeNode In _toolsTreeView.Nodes
			If Not node.IsExpanded Then
				collGroups.Append(";")
				collGroups.Append(node.Text)
			End If
		Next
		Dim collGroupsStr As String = collGroups.ToString
		' Drops the leading separator, for example ";A;B" becomes "A;B".
		If collGroupsStr.StartsWith(";") Then collGroupsStr = collGroupsStr.Substring(1)
		S200Settings.CollapsedToolOrWizardGroups(_useTools.Name) = collGroupsStr
		If _toolsTreeView.SelectedNode IsNot Nothing Then
			S200Settings.SelectedToolOrWizardId(_useTools.Name) = _toolsTreeView.SelectedNode.Tag
		End If
		_lastToolTimingSetting_st = _performToolTimingCheckBox.Checked
		'store tool timing setting
		controlSoftwareServices_gb.SetPerformToolTiming(_performToolTimingCheckBox.Checked AndAlso StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Internal)
	End Sub

	''' <summary>
	''' Updates the information in the description and last runtime panel based on the selected tool. 
	''' </summary>
	Private Sub UpdateUserInterface()
		Dim treeNode As TreeNode = _toolsTreeView.SelectedNode
		Dim inst As InstrumentManager = InstrumentManager.Instance
		Dim ts As DateTime
		_helpLabel.Text = ""
		' Disabled by default; it stays disabled when no tool or a group node is selected.
		_startButton.Enabled = False
		If Not treeNode Is Nothing AndAlso Not treeNode.Tag Is Nothing Then
			' update last runtime information
			Dim wizardDefinition As WizardDefinition = _useTools.GetWizard(CType(treeNode.Tag, String))
			ts = UsageLog.GetLoggedTimestamp(wizardDefinition.Name)
			' MaxValue means no logged run, shown as N/A.
			If ts = DateTime.MaxValue Then
				_lastRunTimeLabel.Text = StringTable.GetString(StringTable.StringResourceId.NA)
			Else
				_lastRunTimeLabel.Text = ts.ToShortDateString & " " & ts.ToShortTimeString
			End If
			' update description
			_helpLabel.Text = wizardDefinition.Description
			' enable/disable start button
			_startButton.Enabled = True
			' Relies on MethodState being ordered so that every state from Running up counts
			' as running.
			If wizardDefinition.ToolType = ApplicationManagement.ToolType.WIZARD AndAlso _
			(inst.InstrumentState.MethodState >= MethodState.RUN) Then
				' run wizards cannot be started while a method is running
				_startButton.Enabled = False
			End If

			'check if wizard can start when instrument is offline
			If Not wizardDefinition.AllowOffline _
			AndAlso Not inst.InstrumentState.InstrumentOnline Then
				_startButton.Enabled = False
			End If

			If S200Settings.DebugOfflineWizardRun Then
				' Static in an instance method, so it holds one value per dialog. It keeps the
				' button text from before any "Dbg " prefix, so the text can be restored when
				' the tool becomes startable again.
				Static buttonText_sl As String = _startButton.Text
				If _startButton.Enabled Then
					_startButton.Text = buttonText_sl
				Else
					'allow a debug run of the wizard "_startWizard.StartTool()"
					' even if the instrument is in another state
					_startButton.Text = "Dbg " & buttonText_sl
					_startButton.Enabled = True
				End If
			End If

			'if wizard cannot start when instrument is not down-docked and instrument is online
			If Not wizardDefinition.AllowUndocked _
			AndAlso inst.InstrumentState.ChipState <> ChipState.Docked _
			AndAlso inst.InstrumentState.InstrumentOnline Then
				' This check comes after the debug override, so it disables the button even in
				' a debug run.
				_startButton.Enabled = False
			End If
		Else
			'No tool selected.
		End If
	End Sub

	''' <summary>
	''' Saves the dialog box state in the registry. 
	''' </summary>
	''' <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"></see> instance containing the event data.</param>
	Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
		Try
			MyBase.OnClosing(e)
			SaveDialogState()
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' Show help topic.
	''' </summary>
	''' <param name="sender">
	''' The source of the call.
	''' </param>
	''' <param name="e">
	''' A System.EventArgs that contains the event data.
	''' </param>
	Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
		Try
			' Reference comparison picks the service help topic only for the
			' ApplicationManager.ServiceTools collection.
			If _useTools Is ApplicationManager.ServiceTools Then
				MyShowHelpTopic(Me, HelpTopics.ServiceTools)
			Else
				MyShowHelpTopic(Me, HelpTopics.Tools)
			End If
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try

	End Sub

	''' <summary>
	''' Starts tool execution.
	''' </summary>
	Private Sub _startButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _startButton.Click
		Try
			If _toolsTreeView.SelectedNode Is Nothing Then
				Beep()
			Else
				' A group node is selected, so the dialog stays open.
				If _toolsTreeView.SelectedNode.Tag Is Nothing Then Return
				_startWizard = _useTools.GetWizard(CType(_toolsTreeView.SelectedNode.Tag, String))
				Me.DialogResult = DialogResult.OK
			End If
			'show an error message in exceptional cases
		Catch ex As Exception
			Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' Handles the cancel button click event and cancels the dialog box. 
	''' </summary>
	''' <param name="sender">The source of the call.</param>
	''' <param name="e">A System.EventArgs that contains the event data.</param>
	Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
		Try
			Me.DialogResult = DialogResult.Cancel
			'show an error message in exceptional cases
		Catch ex As Exception
			Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' Updates the user interface to show information on the selected tool. 
	''' </summary>
	''' <param name="sender">The source of the call.</param>
	''' <param name="e">A System.EventArgs that contains the event data.</param>
	Private Sub _toolsTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _toolsTreeView.AfterSelect
		Try
			UpdateUserInterface()
			'show an error message in exceptional cases
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' Double click on node should start tool. 
	''' </summary>
	''' <param name="sender">The source of the call.</param>
	''' <param name="e">A System.EventArgs that contains the event data.</param>
	Private Sub _toolsTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _toolsTreeView.DoubleClick
		Try
			' Uses the node under the mouse, not the selection, so double-clicking a group
			' only toggles it.
			Dim nodeUnderMouse As TreeNode = _toolsTreeView.GetNodeAt(_toolsTreeView.PointToClient(System.Windows.Forms.Control.MousePosition))
			If Not nodeUnderMouse Is Nothing AndAlso Not nodeUnderMouse.Tag Is Nothing AndAlso _startButton.Enabled Then
				_startButton_Click(Me, New System.EventArgs)
			End If
			'show an error message in exceptional cases
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub
#End Region

End Class ' ToolsDialogBox
