' Runs the wizard step that applies a stored immobilization template to the inserted sensor chip:
' DoModal builds the form, resets the seven flowcell slots, then loads and checks the template
' before showing the dialog. The template must exist in the wizard property bags, name a known
' chip and match the chip in the instrument, or a message is shown and the wizard closes.
' Depending on the template's detection type, one load method reads its flowcell slots from the
' bags, builds a flowcell mask and fills the owner-drawn combo box with the allowed flowcell
' choices. On Next, VerifyAndBuild rebuilds the shared Run with one Cycle per used slot and stores
' the chosen mask in a shared field, so the next instance can preselect it until
' ResetDialogSettings clears it.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

Friend Class PublishedImmobilizationWizardStep
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared across instances so a later visit to this step preselects the same flowcells; 0 means
    ''' no earlier choice.
    ''' </summary>
    Private Shared _lastFlowcellMask_st As Integer = 0

#Region "Private members used for verification methods"
	''' <summary>
	''' Upper bound 6 gives seven slots: 0 to 3 for single mode, 4 and 5 for dual mode, 6 for multi
	''' mode.
	''' </summary>
	Private _flowcellSettings(6) As FlowcellSettings

	Private _customMethods As CustomMethods

	Private _useChipName As String
	Private _useChip As Chip
	''' <summary>
	''' Bit mask of the flowcells the template uses; in single mode slot i adds 2^i, so slots 0 and
	''' 2 give 5.
	''' </summary>
	Private _flowcellMask As Integer
#End Region

	' Do the wizard as modal dialog. 
    Public Shared Function DoModal() As WizardReturnValue
		' InitializeControls must run before LoadAndVerifyTemplate, because the load methods write
		' into slots it creates.
		Dim wiz As New PublishedImmobilizationWizardStep
		Dim msg As String = Nothing

		wiz.InitializeControls()

		If Not wiz.LoadAndVerifyTemplate(msg) Then
            ControlSoftware.MessageBox(ControlSoftware.MainForm, msg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return WizardReturnValue.Close
		End If

        ' Any result other than Cancel counts as Next; the Next button sets OK only after
        ' VerifyAndBuild succeeds.
        Dim dresult As DialogResult = wiz.ShowDialog(ControlSoftware.MainForm)
        If dresult = System.Windows.Forms.DialogResult.Cancel Then
            Return WizardReturnValue.Close
        Else
            Return WizardReturnValue.[Next]
        End If
    End Function

    Public Shared Sub ResetDialogSettings()
        _lastFlowcellMask_st = 0
    End Sub

    ' Constructors. 
    Public Sub New()
        MyBase.New()

        '
        ' Required for Windows Form Designer support.
        '
        InitializeComponent()
        ' The icon is taken from the main form, so that form must already exist when this step is
        ' constructed.
        Icon = ControlSoftware.MainForm.Icon
        WizardService.SetupWizardButtonPositions(_buttonsPanel)

        ' Jog wizard position by offset 
        [Global].WizardService_gb.SetWizardPosition(Me)

        ' Set the window caption 
        [Global].WizardService_gb.SetWizardCaption(Me)
    End Sub

#Region "Initialization"

	Public Sub InitializeControls()
		Try
            Dim i As Integer
			' Every slot starts unused, so slots the template never mentions give no cycles.
			For i = 0 To _flowcellSettings.GetUpperBound(0)
				_flowcellSettings(i) = New FlowcellSettings()
				_flowcellSettings(i).UseFlowcell = False
			Next
		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
	End Sub

#End Region

#Region "Template load and verification before wizard is displayed"
	Public Function LoadAndVerifyTemplate(ByRef returnedErrorMessage As String) As Boolean
		If Not [Global].WizardService_gb.PropertyBags.ContainsBag("Immobilization") Then
			returnedErrorMessage = "Incomplete immobilization settings."
			Return False
		End If
        Dim immobilizationBag As XmlBag = [Global].WizardService_gb.PropertyBags.GetOrCreateXmlBag("Immobilization")
        _customMethods = New CustomMethods([Global].WizardService_gb.PropertyBags)

		' A missing Chip entry gives an empty name, which fails the ContainsChip check below.
		Dim useChipName As String = immobilizationBag.GetString("Chip", "")
		If Not [Global].Chips_gb.ContainsChip(useChipName) Then
			returnedErrorMessage = "This template was designed for a '" & useChipName & "' sensor chip. This chip type is not supported on this system."
			Return False
		End If
		_useChip = [Global].Chips_gb.Item(useChipName)

        Dim currentChip As ChipInformation = InstrumentManager.Instance.InstrumentState.Chip
        ' The name comparison ignores case; a missing chip counts as the wrong chip.
        If currentChip Is Nothing OrElse String.Compare(currentChip.ChipName, useChipName, True) <> 0 Then
            ' wrong chip is in the instrument
            returnedErrorMessage = "This immobilization cannot be used with the currently inserted sensor chip."
            Return False
        End If

        ' Reset because the load methods build the mask by adding to it.
        _flowcellMask = 0
        ' Without a DetectionType entry the template is treated as single mode; an unknown value
        ' matches no case below and loads no options.
        _immobMode = immobilizationBag.GetInteger("DetectionType", [SINGLE])
        _immobModelLabel.Text = _immobMode.ToString

        Select Case _immobMode
            Case [SINGLE] 'single mode
                LoadSingleModeData()
            Case DUAL 'dual mode
                LoadDualModeData()
            Case MULTI 'multi mode
                LoadMultiModeData()
        End Select

        ' reload last flowcell selection in this wiz session 
        For Each currentOption As FlowcellOption In _flowcellComboBox.Items
            ' Overrides the template's preselection only when the earlier choice is one of the
            ' options offered now.
            If currentOption.FlowcellMask = _lastFlowcellMask_st Then
                _flowcellComboBox.SelectedItem = currentOption
                Exit For
            End If
        Next
		Return True
	End Function

    Private Sub LoadDualModeData()

        ' The chip's default method is set before BagIO reads the slot, which may replace it; bag
        ' index is slot plus one.
        _flowcellSettings(4).MethodName = _useChip.DefaultMethod.Name
        _flowcellSettings(4).BagIO([Global].WizardService_gb.PropertyBags, BagIODirection.FromBag, 5)
        ' A used slot 4 covers flowcells 1 and 2 (mask 3) and a used slot 5 covers flowcells 3 and
        ' 4 (mask 12), so both give 15.
        If _flowcellSettings(4).UseFlowcell Then _flowcellMask = 3
        _flowcellSettings(5).MethodName = _useChip.DefaultMethod.Name
        _flowcellSettings(5).BagIO([Global].WizardService_gb.PropertyBags, BagIODirection.FromBag, 6)
        If _flowcellSettings(5).UseFlowcell Then _flowcellMask += 12

        Dim f As FlowcellOption
        _flowcellComboBox.Items.Clear()
        _flowcellComboBox.ItemHeight = FlowcellOption.HEIGHT
        _pluralLabel.Visible = False
        _singularLabel.Visible = False

        Select Case _flowcellMask
            ' With one pair in use, both pairs are offered so the immobilization can go to either
            ' half of the chip; the template's pair is preselected. A mask of 0 adds no option at
            ' all.
            Case 3, 12
                f = New FlowcellOption(3, DUAL)
                _flowcellComboBox.Items.Add(f)
                If f.FlowcellMask = _flowcellMask Then _flowcellComboBox.SelectedItem = f
                f = New FlowcellOption(12, DUAL)
                _flowcellComboBox.Items.Add(f)
                If f.FlowcellMask = _flowcellMask Then _flowcellComboBox.SelectedItem = f
                _pluralLabel.Visible = True

            Case 15
                f = New FlowcellOption(_flowcellMask, DUAL)
                _flowcellComboBox.Items.Add(f)
                _flowcellComboBox.SelectedItem = f
                _pluralLabel.Visible = True
        End Select

    End Sub

    Private _immobMode As Integer
    Private Sub LoadMultiModeData()
        _flowcellSettings(6).MethodName = _useChip.DefaultMethod.Name
        _flowcellSettings(6).BagIO([Global].WizardService_gb.PropertyBags, BagIODirection.FromBag, 7)


        'if multimode 
        _flowcellMask = 15
        _flowcellComboBox.Items.Clear()
        _flowcellComboBox.ItemHeight = FlowcellOption.HEIGHT
        _pluralLabel.Visible = False
        _singularLabel.Visible = False

        Dim f As New FlowcellOption(_flowcellMask, MULTI)
        _flowcellComboBox.Items.Add(f)
        _flowcellComboBox.SelectedItem = f
        _pluralLabel.Visible = True

    End Sub

    Private Sub LoadSingleModeData()

        Dim Iter As Integer
        For Iter = 0 To 3
            _flowcellSettings(Iter).MethodName = _useChip.DefaultMethod.Name
            _flowcellSettings(Iter).BagIO([Global].WizardService_gb.PropertyBags, BagIODirection.FromBag, Iter + 1)
            If _flowcellSettings(Iter).UseFlowcell Then _flowcellMask += CInt(2 ^ Iter)
        Next Iter


        Dim f As FlowcellOption
        _flowcellComboBox.Items.Clear()
        _flowcellComboBox.ItemHeight = FlowcellOption.HEIGHT
        _pluralLabel.Visible = False
        _singularLabel.Visible = False

        ' A single used flowcell may be moved to any of the four, so all four single masks are
        ' offered, for example 1, 2, 4 and 8 with 4 preselected when only slot 2 is used.
        If _flowcellMask = 1 OrElse _flowcellMask = 2 OrElse _flowcellMask = 4 OrElse _flowcellMask = 8 Then
            'one flowcell
            For Iter = 0 To 3
                f = New FlowcellOption(CInt(2 ^ Iter), [SINGLE])
                _flowcellComboBox.Items.Add(f)
                If f.FlowcellMask = _flowcellMask Then
                    _flowcellComboBox.SelectedItem = f
                End If
            Next
            _singularLabel.Visible = True
        ElseIf _flowcellMask = 3 OrElse _flowcellMask = 12 Then
            f = New FlowcellOption(3, [SINGLE])
            _flowcellComboBox.Items.Add(f)
            If f.FlowcellMask = _flowcellMask Then _flowcellComboBox.SelectedItem = f
            f = New FlowcellOption(12, [SINGLE])
            _flowcellComboBox.Items.Add(f)
            If f.FlowcellMask = _flowcellMask Then _flowcellComboBox.SelectedItem = f
            _pluralLabel.Visible = True
        Else
            ' Any other mix, such as 5 or 15, is offered only as it stands.
            f = New FlowcellOption(_flowcellMask, [SINGLE])
            _flowcellComboBox.Items.Add(f)
            _flowcellComboBox.SelectedItem = f
            _pluralLabel.Visible = True
        End If
    End Sub

#End Region

#Region "Verification after wizard is closed and before assembling template to execute"
    Private Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
		Try
            Dim selectedIndex As Integer
            Dim tempCycle As Cycle

            ' An empty combo box, as after a dual template with no used slot, stops here.
            If _flowcellComboBox.SelectedItem Is Nothing Then
                returnedErrorMessage = "flowcell(s) selected."
                offendingControl = _flowcellComboBox
                Return False
            End If
            Dim selectedFlowcells As FlowcellOption = CType(_flowcellComboBox.SelectedItem, FlowcellOption)
            ' The shared Run is cleared and rebuilt on each attempt, so pressing Next again never
            ' doubles the cycles.
            Run.Clear()
            Run.UseChip = _useChip
            Dim flowcellCount As Integer = 0
            Dim selectedFlowcellList As List(Of Integer) = selectedFlowcells.GetSelectedFlowCellIndex()
            For selectedIndex = 0 To _flowcellSettings.GetUpperBound(0)
                ' Only used slots whose mode matches the template's detection type give cycles, so
                ' the dual and multi slots are skipped in single mode and the other way round.
                If _flowcellSettings(selectedIndex).UseFlowcell AndAlso _flowcellSettings(selectedIndex).ImobilizationMode = _immobMode Then
                    ' The nth used slot takes its settings from its own slot but its detection
                    ' text from the slot named by the nth entry of the selected-flowcell list,
                    ' which follows the combo box choice rather than the template.
                    tempCycle = New Cycle(_flowcellSettings(selectedFlowcellList(flowcellCount)).DetectionText, _flowcellSettings(selectedIndex), _useChip, _customMethods)
                    Run.AddCycle(tempCycle)
                    flowcellCount += 1
                End If
            Next

            ' Stored only after the Run is built, so a failed attempt leaves the earlier choice in
            ' place.
            _lastFlowcellMask_st = selectedFlowcells.FlowcellMask
            Return True

		Catch ex As Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
    End Function

#End Region

    ' Keep pressing on. 
    Private Sub _nextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _nextButton.Click
        Try
            Dim errMsg As String = Nothing
            Dim offendingControl As System.Windows.Forms.Control = Nothing
            If Not VerifyAndBuild(errMsg, offendingControl) Then
                ControlSoftware.MessageBox(Me, errMsg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Moves focus to the control that failed the check so the user can correct it.
                offendingControl.Focus()
                Return
            End If

            ' Setting DialogResult closes the modal dialog and makes DoModal return Next.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _flowcellComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _flowcellComboBox.DrawItem
        Try
            ' Background and focus are drawn before the index check, so an empty selection area is
            ' still painted.
            e.DrawBackground()
            If ((e.State And DrawItemState.Focus) = DrawItemState.Focus) Then
                e.DrawFocusRectangle()

            End If
            ' An index of -1 means there is no item to draw.
            If e.Index < 0 Then Return
            Dim f As FlowcellOption = CType(_flowcellComboBox.Items(e.Index), FlowcellOption)
            f.Draw(e.Graphics, e.Bounds.Location, _flowcellComboBox.Font, e.ForeColor)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' The base handler runs first and the position is saved whether the dialog closes by
            ' Next or by Cancel.
            MyBase.OnClosing(e)

            [Global].WizardService_gb.SaveWizardPosition(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'OnClosing

    ' Help me! 
    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.PublishedImmobilizationWizardStep)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
