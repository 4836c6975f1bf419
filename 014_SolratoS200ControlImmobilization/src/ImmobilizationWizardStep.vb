' Runs one modal wizard step where the user picks a chip and an immobilization mode (single, dual
' or multi), sets up seven flowcell rows, and has the chosen rows turned into cycles on Run.
' DoModal first calls InitializeControls, which fills the chip list, places the seven row controls
' in an array and builds default FlowcellSettings for each row. It then calls BagIO FromBag to lay
' the values saved in the "Immobilization" property bag over those defaults, and shows the dialog.
' Next runs VerifyAndBuild, which validates the rows of the current mode, saves them with BagIO
' ToBag and rebuilds Run; it then compares the chosen chip with the instrument to set
' DisableRunStart. The two arrays run in parallel by index: 0 to 3 are flowcells 1 to 4, 4 and 5
' are the pairs 1,2 and 3,4, and 6 is all four.
Imports System.ComponentModel
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

Friend Class ImmobilizationWizardStep
    Inherits Solrato.Windows.Forms.CloseableBaseForm
    Implements IWizardDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' We have to put MainForm.Icon here instead of the forms designer so the Forms Designer works right for VS 2005
        Icon = ControlSoftware.MainForm.Icon
        WizardService.SetupWizardButtonPositions(_buttonsPanel)
        WizardService_gb.SetWizardPosition(Me)
        WizardService_gb.SetWizardCaption(Me)
    End Sub

    ''' <summary>
    ''' Seven slots (upper bound 6), filled by InitializeControls. Until then every entry is
    ''' Nothing, which both combo handlers test at index 0.
    ''' </summary>
    Private _flowcellUserControls(6) As ImmobilizeFlowcellUserControl
    ''' <summary>
    ''' One settings object per row, created fresh in InitializeControls. BagIO and VerifyAndBuild
    ''' expect all seven to exist already.
    ''' </summary>
    Private _flowcellSettings(6) As FlowcellSettings
    ''' <summary>
    ''' A single set shared by every row. BagIO FromBag builds it from the property bags, and the
    ''' custom methods button can replace it.
    ''' </summary>
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Returns whether the "Immobilization" bag existed before this call. FromBag loads the dialog
    ''' from the bags, and ToBag writes the dialog into them.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean Implements IWizardDialog.BagIO
        Dim bagExists As Boolean
        Dim n As Integer
        Dim selectedChip As Chip
        ' Checked before GetOrCreateXmlBag, because that call makes the bag exist.
        bagExists = WizardService_gb.PropertyBags.ContainsBag("Immobilization")
        Dim bag As XmlBag = WizardService_gb.PropertyBags.GetOrCreateXmlBag("Immobilization")
        If direction = BagIODirection.FromBag Then
            _customMethods = New CustomMethods(WizardService_gb.PropertyBags)
            ' Initialize the dialog box
            Dim preferredInitChipName As String = CType(WizardDefinition_gb, XmlBagCollection).GetString("Config", "DefaultChip")
            ' if we have a good chip, then go with THAT
            Dim istate As InstrumentState = InstrumentManager.Instance.InstrumentState
            ' A chip docked on an online instrument replaces the configured default chip. This
            ' name is still only the fallback: a "Chip" value saved in the bag wins.
            If (istate.InstrumentOnline AndAlso istate.ChipState = ChipState.DOCKED) Then
                preferredInitChipName = istate.Chip.ChipName
            End If
            _chipComboBox.Text = bag.GetString("Chip", preferredInitChipName)
            ' When the text matches no chip and nothing ends up selected, the first chip in the
            ' list is used.
            If _chipComboBox.SelectedItem Is Nothing Then
                _chipComboBox.SelectedItem = _chipComboBox.Items(0)
            End If
            selectedChip = CType(_chipComboBox.SelectedItem, Chip)

            ' When this changes the selection, SelectedValueChanged fires and shows only the rows
            ' of that mode. SINGLE is used when nothing is saved.
            _immobModeComboBox.SelectedItem = bag.GetInteger("DetectionType", [SINGLE])
            For n = 0 To _flowcellSettings.GetUpperBound(0)
                ' The chip defaults are applied first and the row's own BagIO runs after them, so
                ' whatever that BagIO reads lands on top of these defaults.
                If Not selectedChip.DefaultMethod Is Nothing Then
                    _flowcellSettings(n).MethodName = selectedChip.DefaultMethod.Name
                End If
                _flowcellSettings(n).ContactTime = selectedChip.DefaultLigandContactTime
                _flowcellSettings(n).FlowRate = selectedChip.DefaultLigandFlow
                ' Rows are numbered from 1 in the bags, so index 0 is row 1 and index 6 is row 7.
                _flowcellSettings(n).BagIO(WizardService_gb.PropertyBags, direction, n + 1)

                _flowcellUserControls(n).InitializeDialog(_flowcellSettings(n), selectedChip, _customMethods)
            Next
        Else
            ' The chip is stored by its display text and the mode as an integer. Each row control
            ' copies its UI state into its settings object before that object is saved.
            bag.SetString("Chip", _chipComboBox.Text)
            bag.SetInteger("DetectionType", CInt(_immobModeComboBox.SelectedItem))
            For n = 0 To _flowcellSettings.GetUpperBound(0)
                _flowcellUserControls(n).GetSettings(_flowcellSettings(n))
                _flowcellSettings(n).BagIO(WizardService_gb.PropertyBags, direction, n + 1)
            Next
        End If

        Return bagExists
    End Function

    Public Function DoModal() As WizardReturnValue Implements IWizardDialog.DoModal
        Dim dr As DialogResult
        ' The order matters: BagIO needs the chip list, the control array and the settings objects
        ' that InitializeControls creates.
        InitializeControls()
        BagIO(BagIODirection.FromBag)
        dr = ShowDialog(ControlSoftware.MainForm)
        ' OK maps to Next, Cancel to Close and Retry to Back. Any other result leaves the
        ' function's default value.
        Select Case dr
            Case DialogResult.OK
                DoModal = WizardReturnValue.[Next]
            Case DialogResult.Cancel
                DoModal = WizardReturnValue.Close
            Case DialogResult.Retry
                DoModal = WizardReturnValue.Back
        End Select
    End Function

    Public Sub InitializeControls() Implements IWizardDialog.InitializeControls
        Try
            ' Initialize the dialog box
#Region " Set up _chipComboBox "
            ' Although named immobModes, this is the chip combo's item list. The first chip added
            ' becomes the selection.
            Dim immobModes As ComboBox.ObjectCollection = _chipComboBox.Items
            immobModes.Clear()
            For Each chipItem As Chip In Chips_gb
                immobModes.Add(chipItem)
                If _chipComboBox.SelectedItem Is Nothing Then
                    _chipComboBox.SelectedItem = chipItem
                End If
            Next
#End Region

            Dim selectedChip As Chip = CType(_chipComboBox.SelectedItem, Chip)
#Region " Set up immobilizeFlowcellUserControls "
            ' This order fixes what each index means. The Select below and the row numbers used in
            ' the bags both depend on it.
            _flowcellUserControls(0) = _flowcell1UserControl
            _flowcellUserControls(1) = _flowcell2UserControl
            _flowcellUserControls(2) = _flowcell3UserControl
            _flowcellUserControls(3) = _flowcell4UserControl
            _flowcellUserControls(4) = _flowcell12UserControl
            _flowcellUserControls(5) = _flowcell34UserControl
            _flowcellUserControls(6) = _flowcell1234UserControl
            _immobModeComboBox.Items.Add([SINGLE])
            _immobModeComboBox.Items.Add(DUAL)
            _immobModeComboBox.Items.Add(MULTI)
#End Region

            Dim defaultRegenSolution As String = CType(WizardDefinition_gb, XmlBagCollection).GetString("Config", "DefaultAimForWashSolution")

            Dim n As Integer
            For n = 0 To _flowcellUserControls.GetUpperBound(0)
                ' Every row starts unused and takes the configured default regeneration solution.
                ' BagIO FromBag later overlays any saved values.
                _flowcellSettings(n) = New FlowcellSettings
                _flowcellSettings(n).UseFlowcell = False
                _flowcellSettings(n).RegenerationSolution = defaultRegenSolution
                Select Case n
                    Case 0, 1, 2, 3
                        _flowcellSettings(n).DetectionText = (n + 1).ToString
                        _flowcellSettings(n).ImobilizationMode = [SINGLE]
                        _flowcellUserControls(n).ImmobilizationMode = [SINGLE]
                        ' For example, n = 2 gives DetectionText "3" and FlowCell CType(3,
                        ' flowCellIds).
                        _flowcellUserControls(n).FlowCell = CType(n + 1, flowCellIds)
                    Case 4
                        _flowcellSettings(n).DetectionText = "1,2"
                        _flowcellSettings(n).ImobilizationMode = DUAL
                        _flowcellUserControls(n).ImmobilizationMode = DUAL
                        ' Dual and multi rows are set to their first flowcell: flowcell1 for "1,2"
                        ' and "1,2,3,4", and flowcell3 for "3,4" below.
                        _flowcellUserControls(n).FlowCell = flowCellIds.flowcell1
                    Case 5
                        _flowcellSettings(n).DetectionText = "3,4"
                        _flowcellSettings(n).ImobilizationMode = DUAL
                        _flowcellUserControls(n).ImmobilizationMode = DUAL
                        _flowcellUserControls(n).FlowCell = flowCellIds.flowcell3
                    Case 6
                        _flowcellSettings(n).DetectionText = "1,2,3,4"
                        _flowcellSettings(n).ImobilizationMode = MULTI
                        _flowcellUserControls(n).ImmobilizationMode = MULTI
                        _flowcellUserControls(n).FlowCell = flowCellIds.flowcell1
                End Select
            Next n
        Catch ex As Exception
            ' The error is shown and not rethrown, so DoModal goes on to BagIO and ShowDialog.
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ' Creates the biacyle methods from the settings on the flowcellSettings
    Public Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean Implements IWizardDialog.VerifyAndBuild
        ' Only rows whose mode equals the selected detection type are checked and counted. Rows of
        ' other modes are ignored even if they are marked as used. The first failing row ends the
        ' check before anything is saved.
        Try
            Dim n As Integer
            ' Despite its name, this counts the used rows in the current mode.
            Dim maxRowInUse As Integer = 0
            If _chipComboBox.SelectedItem Is Nothing Then
                returnedErrorMessage = "No chip selected."
                offendingControl = _chipComboBox
                Return False
            End If

            Dim selectedChip As Chip = DirectCast(_chipComboBox.SelectedItem, Chip)

            Dim detectionType As Integer = CInt(_immobModeComboBox.SelectedItem)
            For n = 0 To _flowcellSettings.GetUpperBound(0)
                If detectionType = _flowcellUserControls(n).ImmobilizationMode Then
                    If Not _flowcellUserControls(n).VerifySettings(_flowcellSettings(n), offendingControl, returnedErrorMessage) Then
                        Return False
                    End If
                    If _flowcellSettings(n).UseFlowcell Then
                        maxRowInUse += 1
                    End If
                End If
            Next
            If maxRowInUse = 0 Then
                returnedErrorMessage = "At least one flowcell must be selected"
                offendingControl = _flowcell1UserControl
                Return False
            End If

            ' The bag is written only after validation passes. Run is then cleared before cycles
            ' are added, so pressing Next again rebuilds the run and does not append to it.
            BagIO(BagIODirection.ToBag)

            Run.Clear()

            Run.UseChip = selectedChip

            For n = 0 To _flowcellSettings.GetUpperBound(0)
                If _flowcellSettings(n).ImobilizationMode = detectionType AndAlso _flowcellSettings(n).UseFlowcell Then
                    ' One cycle is added per used row of the mode, in index order and labelled by
                    ' DetectionText. For example, dual mode with both pairs used adds "1,2" and
                    ' then "3,4".
                    Run.AddCycle(New Cycle(_flowcellSettings(n).DetectionText, _flowcellSettings(n), selectedChip, _customMethods))
                End If
            Next
            Return True
        Catch ex As Exception
            ' After an exception the function ends without a Return, so it yields False.
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    ''' <summary>
    ''' Only a close with a Cancel result saves the dialog to the bag and asks about the template.
    ''' If that prompt returns False, the close is cancelled. The window position is saved on every
    ''' close.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            If DialogResult = DialogResult.Cancel Then
                BagIO(BagIODirection.ToBag)
                If Not WizardService_gb.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                End If

            End If
            WizardService_gb.SaveWizardPosition(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _nextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _nextButton.Click
        Try
            Dim offendingControl As System.Windows.Forms.Control = Nothing
            Dim msgToDisplay As String = Nothing

            ' When validation fails, DialogResult is never set, so the form stays open on this
            ' step and focus moves to the offending control.
            If Not VerifyAndBuild(msgToDisplay, offendingControl) Then
                ControlSoftware.MessageBox(Me, msgToDisplay, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not offendingControl Is Nothing Then
                    offendingControl.Focus()
                End If
                Return
            End If

            'We now do NOT prevent a user from running a template with no chip.  Instead,
            ' the next screen (the chip type screen) is disabled and the run is not allowed to be started.
            ' This is to make the chips wizard workable!!


            Dim InstState As InstrumentState = InstrumentManager.Instance.InstrumentState

            Dim chipSelected As Chip = CType(_chipComboBox.SelectedItem, Chip)
            ' A missing or mismatched chip does not block the user. Answering OK continues with
            ' DisableRunStart set to True, and Cancel returns without closing. An offline
            ' instrument always takes the last branch.
            If InstState.InstrumentOnline AndAlso (InstState.ChipState <> ChipState.DOCKED) Then
                ' cannot run template without proper chip inserted, but tell the user that this chip can be run with the wizard template
                If ControlSoftware.MessageBox(Me, "No sensor chip is inserted." & Microsoft.VisualBasic.vbLf & Microsoft.VisualBasic.vbLf & "You can still create and save a wizard template." & Microsoft.VisualBasic.vbLf & "However, you must close the wizard and choose Tools:Insert Chip to insert a chip before you can use the template.", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) _
                     <> DialogResult.OK Then
                    Exit Sub
                End If

                WizardService_gb.RunSettings.DisableRunStart = True
            ElseIf InstState.InstrumentOnline AndAlso _
                String.Compare(InstState.Chip.ChipName, chipSelected.Name) <> 0 Then
                ' cannot run template without proper chip inserted, but tell the user that this chip can be run with the wizard template
                If ControlSoftware.MessageBox(Me, "The currently inserted chip type does not match the chip type selected for this template." & Microsoft.VisualBasic.vbLf & Microsoft.VisualBasic.vbLf & "You can create and save a wizard template for this sensor chip type." & Microsoft.VisualBasic.vbLf & "However, you must close the wizard and choose Tools:Eject Chip to change the chip before you can use the wizard template.", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) _
                     <> DialogResult.OK Then
                    Exit Sub
                End If

                WizardService_gb.RunSettings.DisableRunStart = True
            Else
                WizardService_gb.RunSettings.DisableRunStart = False
            End If

            ' Setting DialogResult closes the modal form, and DoModal maps OK to Next.
            DialogResult = DialogResult.OK

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _customMethodsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _customMethodsButton.Click
        Try
            Dim selectedChip As Chip = DirectCast(_chipComboBox.SelectedItem, Chip)
            ' A Nothing result leaves everything unchanged. Otherwise the new set becomes the
            ' shared one and is pushed to every row.
            Dim methods As CustomMethods = CustomMethodsDialogBox.DoModal(Me, selectedChip)
            If methods IsNot Nothing Then
                _customMethods = methods
                Dim i As Integer
                For i = 0 To _flowcellUserControls.GetUpperBound(0)
                    _flowcellUserControls(i).CustomMethods = methods
                Next
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _chipComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _chipComboBox.SelectedIndexChanged
        Try
            ' The chip combo selects its first item in InitializeControls before the array is
            ' filled, so this guard skips that early event.
            If _chipComboBox.SelectedItem Is Nothing OrElse _flowcellUserControls(0) Is Nothing Then
                Return
            End If
            Dim selectedChip As Chip = CType(_chipComboBox.SelectedItem, Chip)
            Dim i As Integer
            For i = 0 To _flowcellUserControls.GetUpperBound(0)
                _flowcellUserControls(i).UseChip = selectedChip
            Next
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _detectionTypeComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _immobModeComboBox.SelectedValueChanged
        Try
            If _immobModeComboBox.SelectedItem Is Nothing OrElse _flowcellUserControls(0) Is Nothing Then
                Return
            End If
            ' Layout is suspended while visibility is toggled, so the form lays out once. For
            ' example, selecting DUAL shows indices 4 and 5 and hides the other five rows.
            Me.SuspendLayout()
            Dim mode As Integer = CInt(_immobModeComboBox.SelectedItem)

            For Each uc As ImmobilizeFlowcellUserControl In _flowcellUserControls
                If uc.ImmobilizationMode = mode Then
                    uc.Visible = True
                Else
                    uc.Visible = False
                End If
            Next

            Me.ResumeLayout()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.ImmobilizationWizardStep)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _flowLayoutPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowLayoutPanel.SizeChanged
        Try
            ' Keeps the non-client height and sets the client height to the panel height. For
            ' example, Height 600, client 570 and panel 400 give 430. Failures here are only
            ' logged, not shown in a message box.
            Me.Size = New Size(Me.Width, Me.Height - Me.ClientRectangle.Height + _flowLayoutPanel.Height)
        Catch ex As Exception
            ControlSoftware.LogException(ex)
        End Try
    End Sub

End Class
