' Collects the chip to dock, either a new chip built from a chosen type, an id and a lot number,
' or a chip picked from the reuse list, and stores it as a ChipInformation. DoModal shows the
' form, then runs the docking through a countdown dialog with a worker, and on success records the
' chip for reuse. When docking throws, it shows the error and reshows the same form, keeping the
' user's entries, until docking succeeds or the user cancels. InitializeDialog must run before the
' first showing, because it fills the lists and hooks the instrument connection event.
Imports System.Text
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports Solrato.Data.ControlDataManagement

Partial Public Class InsertChipDialogBox
	Inherits Solrato.Windows.Forms.CloseableBaseForm

	''' <summary>
	''' Set by the dock button click just before it returns OK; DoModal reads it after ShowDialog to
	''' build the worker and to register the chip for reuse.
	''' </summary>
	Private _chipInformation As ChipInformation
    ''' <summary>
    ''' Empty means no restriction; otherwise both the chip type list and the reuse list keep only
    ''' names equal to it, ignoring case.
    ''' </summary>
    Private _requiredChipId As String = ""
    ''' <summary>
    ''' WithEvents, so the Connection handler starts receiving events once InitializeDialog assigns
    ''' this field.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager

    ''' <summary>
    ''' An empty required id lets every non-obsolete chip type and every reusable chip be offered.
    ''' </summary>
    Public Shared Function DoModal(ByVal parentForm As Form) As DialogResult
        Return DoModal(parentForm, "")
    End Function


    ''' <summary>
    ''' Returns OK only after docking has finished and the chip has been added for reuse, and Cancel
    ''' when the user closes the form or the countdown reports it did not complete.
    ''' </summary>
    Public Shared Function DoModal(ByVal parentForm As Form, ByVal requiredChipId As String) As DialogResult
        Dim retry As Boolean
        Dim dlg As InsertChipDialogBox
        Dim returnValue As DialogResult

        dlg = New InsertChipDialogBox
        retry = False
        returnValue = DialogResult.Cancel

        dlg._requiredChipId = requiredChipId
        ' Runs once, outside the loop, so a retry shows the same filled form and PrepareToDockChip
        ' is not called again.
        dlg.InitializeDialog()

        Do
            retry = False
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, which lets the
            ' loop show the same instance again.
            If dlg.ShowDialog(parentForm) <> DialogResult.OK Then
                Exit Do
            End If

            Try
                ' The worker takes the chip information chosen in this pass, so each retry docks
                ' whatever the user entered last.
                Dim worker As New InsertChipWorker(dlg._chipInformation)

                ' A False result ends the loop without retry; exceptions from the worker procedure
                ' go to the handlers below.
                If Not CountdownDialogBox.DoModal(parentForm, TimeLogIds.Docking, _
                                                  AddressOf worker.InsertChipWorkerProcedure) Then
                    returnValue = DialogResult.Cancel
                    Exit Do
                End If

                ' Reached only after docking succeeds, so a failed docking never adds the chip to
                ' the reuse list.
                ChipReuseManager.AddChipForReuse(ChipReuseType.UsedInSystem, dlg._chipInformation)
                returnValue = DialogResult.OK

            Catch ex As ControlSoftwareException
                ' For wrapped instrument errors, the missing-cassette and missing-chip cases get a
                ' plain warning and other types get the full exception dialog; every catch sets
                ' retry so the form is shown again.
                If ex.Type = ControlSoftwareExceptionType.WorkerProcedureError AndAlso _
                   TypeOf ex.InnerException Is InstrumentManagerException Then

                    Dim imEx As InstrumentManagerException
                    imEx = CType(ex.InnerException, InstrumentManagerException)
                    retry = True
                    Select Case imEx.Type
                        Case InstrumentManagerExceptionType.NoCassetteInChipCompartment
                            MyMessageBox.Show(parentForm, MessageResourceId.NoCassetteInChipCompartment, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Case InstrumentManagerExceptionType.NoChipInCassette
                            MyMessageBox.Show(parentForm, MessageResourceId.NoChipInCassette, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Case Else
                            ExceptionDialogBox.ShowDialog(parentForm, imEx)
                    End Select
                Else
                    retry = True
                    ExceptionDialogBox.ShowDialog(parentForm, ex)
                End If

            Catch ex As Exception
                retry = True
                ExceptionDialogBox.ShowDialog(parentForm, ex)

            End Try
        Loop While retry

        ' Reached however the loop ends, since both exit paths leave through Exit Do or the loop
        ' condition.
        dlg.Dispose()
        Return returnValue

    End Function

    ''' <summary>
    ''' Binds the chip information to a parameterless procedure that can be passed as a delegate to
    ''' the countdown dialog.
    ''' </summary>
    Private Class InsertChipWorker
        Private _chipInformation As ChipInformation

        Public Sub New(ByVal useChipInformation As ChipInformation)
            _chipInformation = useChipInformation
        End Sub

        Public Sub InsertChipWorkerProcedure()
            InstrumentManager.Instance.DockChip(_chipInformation)
        End Sub
    End Class

    ''' <summary>
    ''' Gets its internal and display names by building a ChipInformation from the file name with id
    ''' "xx", an empty lot number and the configured IFC; ToString returns the display name for list
    ''' display.
    ''' </summary>
    Private Class ChipTypeListItem
#Region "Fields"
        Public ReadOnly _fileName As String
        Public ReadOnly _internalName As String
        Public ReadOnly _displayName As String
#End Region

        Public Sub New(ByVal fileName As String)
            Dim targetIFC As Solrato.S200.Control.InstrumentManagement.IFC = _
                InstrumentManager.Instance.InstrumentConfiguration.IFC

            Dim tempChipInfo As New ChipInformation(fileName, _
                                                    "xx", "", _
                                                    targetIFC.Name, _
                                                    targetIFC.IFCDescription, _
                                                    targetIFC.NumberOfFlowCells, _
                                                    targetIFC.NumberOfSpotsPerFlowCell)
            _fileName = fileName
            _internalName = tempChipInfo.InternalChipName
            _displayName = tempChipInfo.ChipName
        End Sub

        Public Overrides Function ToString() As String
            Return _displayName
        End Function
    End Class


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The result is the time stamp, a colon and the instrument id; two dialogs opened in the same
    ''' minute on the same instrument give the same default.
    ''' </summary>
    Private Shared Function MakeDefaultChipId() As String
        Dim sb As New StringBuilder
        ' Pattern is two-digit year, month and day, a dash, then hour and minute. HH is the
        ' 24-hour clock hour.
        sb.Append(DateTime.Now.ToString("yyMMdd-HHmm"))
        sb.Append(":")
        sb.Append(InstrumentManager.Instance.InstrumentConfiguration.InstrumentId.ToString())

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Keeps non-obsolete chip types that pass the required-id filter, then adds the maintenance
    ''' chip when unrestricted or when the required id is a maintenance chip.
    ''' </summary>
    Private Sub FillChipTypeComboBox()
        _chipTypeComboBox.Items.Clear()

        For Each chip As Chip In ApplicationManager.PossibleChips
            If Not chip.Obsolete Then
                ' If a specific chip is required, ONLY add said chip 
                ' and ignore Resume-chips thought of to have that id.

                If String.IsNullOrEmpty(_requiredChipId) OrElse _
                   String.Equals(_requiredChipId, chip.Name, StringComparison.CurrentCultureIgnoreCase) Then
                    AddChipToChipList(chip)
                End If
            End If
        Next


        ' Add temp-chip to list if it's not in the list
        ' (happens when re-inserting a resume-chip without using the wizard)

        If String.IsNullOrEmpty(_requiredChipId) OrElse _
           ApplicationManager.PossibleChips.IsMantanenceChip(_requiredChipId) Then
            AddChipToChipList(ApplicationManager.PossibleChips.MaintenanceChip)
        End If

        ' If no item matched the last docked type and exactly one item is listed, for example a
        ' single required chip, that item is selected.
        If _chipTypeComboBox.SelectedItem Is Nothing AndAlso _
           _chipTypeComboBox.Items.Count = 1 Then
            _chipTypeComboBox.SelectedIndex = 0
        End If
    End Sub


    Private Sub AddChipToChipList(ByVal chip As Chip)
        _chipTypeComboBox.Items.Add(chip)
        ' The comparison ignores case; if several added chips match, the last one added stays
        ' selected.
        If String.Compare(chip.Name, S200Settings.LastDockedChipType, True) = 0 Then
            _chipTypeComboBox.SelectedItem = chip
        End If
    End Sub


    Private Sub InitializeDialog()
        Try
            _instrumentManager = InstrumentManager.Instance

            FillChipTypeComboBox()

            _chipIdTextBox.Text = MakeDefaultChipId()
            _lotNrTextBox.Text = ""

            ' New-chip mode is the default, and DisplaySubPanel then shows only the matching group
            ' box.
            _newChipRadioButton.Checked = True

            DisplaySubPanel()


            Dim chipsList As List(Of ChipReuse)

            chipsList = ChipReuseManager.GetChipReuseList
            ' Walks the reuse list backwards, so the combo shows its entries in reverse order.
            For i As Integer = chipsList.Count - 1 To 0 Step -1

                ' Add chips with required chip-id ONLY.
				If String.IsNullOrEmpty(_requiredChipId) OrElse _
				   String.Equals(_requiredChipId, chipsList(i).Chip.ChipName, StringComparison.CurrentCultureIgnoreCase) Then

					' Drops reusable chips whose type is no longer among the possible chips.
					If ApplicationManager.PossibleChips.ContainsChip(chipsList(i).Chip.ChipName) Then
						_reuseChipComboBox.Items.Add(chipsList(i))
					End If
				End If
			Next

            ' An exception in any earlier step skips this call; the error is shown and the form
            ' still opens.
            InstrumentManager.Instance.PrepareToDockChip()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub DisplaySubPanel()
        _newChipGroupBox.Visible = _newChipRadioButton.Checked
        _reuseChipGroupBox.Visible = _reuseChipRadioButton.Checked
    End Sub


    Private Sub _dockChipButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _dockChipButton.Click
		Try
			' A chip type must be selected in both modes, even though reuse mode takes its data
			' from the reused chip.
			If _chipTypeComboBox.SelectedItem Is Nothing Then
				MyMessageBox.Show(MessageResourceId.AChipTypeMustBeSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning)
				_chipTypeComboBox.Select()
				Exit Sub
			End If

			If _newChipRadioButton.Checked Then
				' The trimmed id is used both for the duplicate check and for the new
				' ChipInformation.
				Dim selectedChipId As String = _chipIdTextBox.Text.Trim

				If String.IsNullOrEmpty(selectedChipId) Then
					MyMessageBox.Show(MessageResourceId.AChipIdMustBeEntered, MessageBoxButtons.OK, MessageBoxIcon.Warning)
					_chipIdTextBox.Select()
					Exit Sub
				End If

				Dim selectedChip As Chip = CType(_chipTypeComboBox.SelectedItem, Chip)

				' By-pass the check because double chip id is not a problem when docking a resume-chip.
				If Not ApplicationManager.PossibleChips.IsMantanenceChip(selectedChip.Name) Then

					' Exact, case-sensitive comparison against the id of each chip on the reuse
					' list.
					For Each chip As ChipReuse In ChipReuseManager.GetChipReuseList()
						If selectedChipId.Equals(chip.Chip.ChipId) Then
							MyMessageBox.Show(MessageResourceId.ChipIdAlreadyExists, MessageBoxButtons.OK, MessageBoxIcon.Warning)
							_chipIdTextBox.Select()
							Exit Sub
						End If
					Next
				End If

				' Saved before docking, so the type is remembered even if docking later fails.
				S200Settings.LastDockedChipType = selectedChip.Name

				' It's OK to ignore Current here and just use configured GP-IFC, because we're not running
				Dim targetIFC As Solrato.S200.Control.InstrumentManagement.IFC = InstrumentManager.Instance.InstrumentConfiguration.IFC

				' Receives the trimmed id value checked above.
				_chipInformation = New ChipInformation(selectedChip.FileName, _
													   selectedChipId, _
													   _lotNrTextBox.Text, _
													   targetIFC.Name, _
													   targetIFC.IFCDescription, _
													   targetIFC.NumberOfFlowCells, _
													   targetIFC.NumberOfSpotsPerFlowCell)
			Else
				' In reuse mode the selected entry's stored chip information is used, and the id
				' and lot number boxes are ignored.
				If _reuseChipComboBox.SelectedItem Is Nothing Then
					MyMessageBox.Show(MessageResourceId.AChipForReuseMustBeSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning)
					_reuseChipComboBox.Select()
					Exit Sub
				End If

				' Use a clone so that the Chip information in ChipInformationList do not change
				_chipInformation = CType(_reuseChipComboBox.SelectedItem, ChipReuse).Chip.Clone
			End If

			' Setting DialogResult closes the modal form with OK; every validation failure exits
			' before this line, so the form stays open for correction.
			Me.DialogResult = System.Windows.Forms.DialogResult.OK

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)

		End Try
	End Sub


	Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
		Try
			[Global].MyShowHelpTopic(Me, HelpTopics.InsertChip)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' Any state other than Ready cancels the form, and DoModal then leaves its loop with Cancel.
	''' </summary>
	Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As Solrato.S200.Control.InstrumentManagement.ConnectionEventArgs) Handles _instrumentManager.Connection
		Try
			If e.Connection <> InstrumentConnectionState.Ready Then
				' If the connection to the instrument clears (Going to disconnecting or Disconnected)
				' Then abort the dialog
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End If
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _newChipRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _newChipRadioButton.CheckedChanged
		Try
			DisplaySubPanel()
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	Private Sub _reuseChipRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _reuseChipRadioButton.CheckedChanged
		Try
			DisplaySubPanel()
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub

	''' <summary>
	''' With no selection the details button is disabled and the labels are cleared, so stale
	''' details never remain shown.
	''' </summary>
	Private Sub _reuseChipComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _reuseChipComboBox.SelectedIndexChanged
		Try
			If _reuseChipComboBox.SelectedItem Is Nothing Then
				_reusedChipDetailsButton.Enabled = False
				_reusedChipTypeLabel.Text = ""
				_reusedChipIdLabel.Text = ""
				_reusedChipLotNrLabel.Text = ""
				Exit Sub
			End If

			Dim selectedChipReuse As ChipReuse

			selectedChipReuse = CType(_reuseChipComboBox.SelectedItem, ChipReuse)
			_reusedChipDetailsButton.Enabled = True
			_reusedChipTypeLabel.Text = selectedChipReuse.Chip.ChipName
			_reusedChipIdLabel.Text = selectedChipReuse.Chip.ChipId
			_reusedChipLotNrLabel.Text = selectedChipReuse.Chip.ChipLotNumber

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)

		End Try
	End Sub

	Private Sub _reusedChipDetailsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _reusedChipDetailsButton.Click
		Try
			If _reuseChipComboBox.SelectedItem Is Nothing Then
				Return
			End If
			Dim selectedChipReuse As ChipReuse = CType(_reuseChipComboBox.SelectedItem, ChipReuse)
			' Shows the stored chip information of the selected entry, not the values typed in the
			' new-chip fields.
			ChipPropertiesDialog.DoModal(Me, selectedChipReuse.Chip)
		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(Me, ex)
		End Try
	End Sub


End Class
