' Windows Forms user control that edits an Enhancement model: it copies the model's values into
' text boxes, check boxes and a flow-path combo box, writes user edits back to the model, and
' refreshes single controls when the model raises change events. The shared _uiUpdateInProgress
' flag is held True whenever the control fills itself from the model, so that the controls' own
' change handlers do not write those values straight back. Initialize needs _enhancementReference
' to be set first, and the model-taking constructor does this. Key-press handlers filter input
' before it reaches a box: numeric boxes take digits and a few control keys, and solution boxes
' check the text they would hold against the model's VerifySolution.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer

'Constants ========================================================================================================

Public Class EnhancementControl

    #Region " Constans and fields"
    

    'Fields ===========================================================================================================

    ' To control the GUI update call from external event
    Private _uiUpdateInProgress As Boolean

    ''' <summary>
    ''' Model being edited. WithEvents lets the Handles clauses below receive its change events as
    ''' soon as the constructor assigns it.
    ''' </summary>
    Private WithEvents _enhancementReference As Enhancement

    ''' <summary>
    ''' Shown in place of a field's input box when the model flags that field as variable.
    ''' </summary>
    Private Const VARIABLE_LABEL_TEXT As String = "Is variable"
    ''' <summary>
    ''' Group box caption prefix; Initialize appends the model's GuiName to it.
    ''' </summary>
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "

    #End Region

    #Region " Windows Control layout "

    ''' <summary>
    ''' Fills every control from the model and then applies variable status. The flag is set first
    ''' because each assignment raises the controls' change events, and those handlers must not push
    ''' the same values back into the model.
    ''' </summary>
    Private Sub Initialize()

        ' Fill the parent control that the constructor assigned.
        Me.Dock = DockStyle.Fill
        _uiUpdateInProgress = True

        EnterEnhancementSolution()
        EnterContactTime()
        EnterFlowRate()
        EnterPredip()
        ' Items must be listed before EnterFlowPath, which selects by searching them. Items are
        ' appended without clearing, so the list is built here only; FlowPathChanged refreshes
        ' just the selection.
        ListFlowPathValues()
        EnterFlowPath()
        EnterUseExtraWash()
        EnterExtraWashSolution()
        EnterUseStabilizationPeriod()
        EnterStabilizationPeriod()

        ' For example, GuiName "Step 1" gives the caption "Settings for Step 1".
        _enhancementGroupBox.Text = _TEXT_GROUP_BOX_PRE & _enhancementReference.GuiName

        ' The command variables list is reloaded again whenever extra wash or stabilization usage
        ' changes.
        _commandsVariableList.Initialize(_enhancementReference.GetCommandOriginalVariables())
        ' Runs after all the Enter calls, so its Visible and Enabled settings override the ones
        ' EnterUseExtraWash and EnterUseStabilizationPeriod made.
        CheckVariableStatus()

        _uiUpdateInProgress = False

    End Sub


    Private Sub EnterEnhancementSolution()
        _enhancementSolutionTextBox.Text = _enhancementReference.EnhancementSolution
    End Sub

    Private Sub EnterContactTime()
        _contactTimeTextBox.Text = CStr(_enhancementReference.contactTime)
    End Sub

    Private Sub ListFlowPathValues()
        Dim index As Integer
        ' GetCurrentFlowPathValues is called again for the count and for each element. Values are
        ' stored as strings so EnterFlowPath can compare them with the model's FlowPath.
        For index = 0 To _enhancementReference.GetCurrentFlowPathValues().Count - 1
            _flowPathComboBox.Items.Add(CStr(_enhancementReference.GetCurrentFlowPathValues()(index)))
        Next
    End Sub

    Private Sub EnterFlowPath()
        Dim index As Integer
        ' Linear search by exact, case-sensitive string equality. For example, items "A" and "B"
        ' with FlowPath "B" select index 1; if nothing matches, the selection is left as it was.
        For index = 0 To _flowPathComboBox.Items.Count - 1
            If CStr(_flowPathComboBox.Items(index)).Equals(_enhancementReference.FlowPath) Then
                _flowPathComboBox.SelectedIndex = index
                Exit For
            End If
        Next
        ' With zero or one path there is nothing to choose, so the combo box is disabled.
        If (_flowPathComboBox.Items.Count < 2) Then
            _flowPathComboBox.Enabled = False
        Else
            _flowPathComboBox.Enabled = True
        End If

    End Sub

    Private Sub EnterUseExtraWash()
        ' The solution box is editable only while extra wash is in use; CheckVariableStatus may
        ' later hide it.
        _extraWashCheckBox.Checked = _enhancementReference.useExtraWash
        If _extraWashCheckBox.Checked Then
            _extraWashTextBox.Enabled = True
        Else
            _extraWashTextBox.Enabled = False
        End If
    End Sub

    Private Sub EnterExtraWashSolution()
        ' A Nothing ExtraWash leaves the box's existing text in place rather than clearing it.
        If Not _enhancementReference.ExtraWash Is Nothing Then
            _extraWashTextBox.Text = _enhancementReference.ExtraWash
        End If
    End Sub

    Private Sub EnterUseStabilizationPeriod()
        ' The period box is editable only while a stabilization period is in use.
        _stabilizationPeriodAfterInjectionCheckBox.Checked = _enhancementReference.useStabilizationPeriod
        If _stabilizationPeriodAfterInjectionCheckBox.Checked Then
            _stabilizationPeriodAfterInjectionTextBox.Enabled = True
        Else
            _stabilizationPeriodAfterInjectionTextBox.Enabled = False
        End If
    End Sub


    Private Sub EnterStabilizationPeriod()
        _stabilizationPeriodAfterInjectionTextBox.Text = CStr(_enhancementReference.stabilizationPeriod)
    End Sub

    Private Sub EnterPredip()
        _predipCheckBox.Checked = _enhancementReference.Predip
    End Sub

    Private Sub EnterFlowRate()
        _flowRateTextBox.Text = CStr(_enhancementReference.flowRate)
    End Sub

    ''' <summary>
    ''' For each field the model flags as variable, hides the input box (and its unit label, where
    ''' there is one) and shows the "Is variable" label in the box's place. Extra wash and
    ''' stabilization count as variable only while their use flag is on.
    ''' </summary>
    Private Sub CheckVariableStatus()
        ' Solution 
        If _enhancementReference.IsSolutionVariable Then
            ' The label takes the box's left edge and sits 4 pixels below its top, which lines it
            ' up with the text it replaces.
            _solutionVariableLabel.Left = _enhancementSolutionTextBox.Left
            _solutionVariableLabel.Top = _enhancementSolutionTextBox.Top + 4
            _solutionVariableLabel.Text = VARIABLE_LABEL_TEXT
            _enhancementSolutionTextBox.Visible = False
            _solutionVariableLabel.Visible = True
        Else
            _enhancementSolutionTextBox.Visible = True
            _solutionVariableLabel.Visible = False
        End If
        'Contact Time 
        If _enhancementReference.IsContactTimeVariable Then
            _contactTimeVariableLabel.Left = _contactTimeTextBox.Left
            _contactTimeVariableLabel.Top = _contactTimeTextBox.Top + 4
            _contactTimeVariableLabel.Text = VARIABLE_LABEL_TEXT
            _contactTimeTextBox.Visible = False
            ' The unit is meaningless for a variable value, so the unit label is hidden along with
            ' the box.
            _contactTimeUnitLabel.Visible = False
            _contactTimeVariableLabel.Visible = True
        Else
            _contactTimeTextBox.Visible = True
            _contactTimeUnitLabel.Visible = True
            _contactTimeVariableLabel.Visible = False
        End If
        ' Flow Rate
        If _enhancementReference.IsFlowRateVariable Then
            _flowRateVariableLabel.Left = _flowRateTextBox.Left
            _flowRateVariableLabel.Top = _flowRateTextBox.Top + 4
            _flowRateVariableLabel.Text = VARIABLE_LABEL_TEXT
            _flowRateTextBox.Visible = False
            _flowRateUnitLabel.Visible = False
            _flowRateVariableLabel.Visible = True
        Else
            _flowRateTextBox.Visible = True
            _flowRateUnitLabel.Visible = True
            _flowRateVariableLabel.Visible = False
        End If
        ' Extra wash
        If _enhancementReference.useExtraWash() Then
            If _enhancementReference.IsExtraWashVariable Then
                _extraWashVariableLabel.Left = _extraWashTextBox.Left
                ' Offset 3 here, not 4 as for the fields above.
                _extraWashVariableLabel.Top = _extraWashTextBox.Top + 3
                _extraWashVariableLabel.Text = VARIABLE_LABEL_TEXT
                _extraWashTextBox.Visible = False
                _extraWashVariableLabel.Visible = True
            Else
                _extraWashTextBox.Visible = True
                _extraWashTextBox.Enabled = True
                _extraWashVariableLabel.Visible = False
            End If
        Else
            _extraWashTextBox.Visible = True
            _extraWashTextBox.Enabled = False
            _extraWashVariableLabel.Visible = False
        End If
        ' Stabilization period
        If _enhancementReference.useStabilizationPeriod Then
            If _enhancementReference.IsStabilizationPeriodVariable Then
                _stabilizationVariableLabel.Left = _stabilizationPeriodAfterInjectionTextBox.Left
                _stabilizationVariableLabel.Top = _stabilizationPeriodAfterInjectionTextBox.Top + 3
                _stabilizationVariableLabel.Text = VARIABLE_LABEL_TEXT
                _stabilizationPeriodAfterInjectionTextBox.Visible = False
                _stabilizationPeriodAfterInjectionUnitLabel.Visible = False
                _stabilizationVariableLabel.Visible = True
            Else
                _stabilizationPeriodAfterInjectionTextBox.Visible = True
                _stabilizationPeriodAfterInjectionUnitLabel.Visible = True
                _stabilizationPeriodAfterInjectionTextBox.Enabled = True
                _stabilizationVariableLabel.Visible = False
            End If
        Else
            _stabilizationVariableLabel.Visible = False
            _stabilizationPeriodAfterInjectionTextBox.Enabled = False
            _stabilizationPeriodAfterInjectionTextBox.Visible = True
            _stabilizationPeriodAfterInjectionUnitLabel.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Filters keys for the integer boxes. Ctrl+V (22) is allowed only when the clipboard text is
    ''' numeric. Ctrl+C (3), Ctrl+X (24), Backspace, Tab and Enter pass through. Any other non-digit
    ''' is rejected by setting Handled and beeping. It returns True only for an accepted digit;
    ''' NumericalTextBoxes_KeyPress ignores the result, so only e.Handled matters.
    ''' </summary>
    Private Function VerifyNumericalKeyPressed(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        ' Handles Paste, Copy, Cut, BackSpace, Tab, Enter, and for numeric values only.
        ' Return = True - Not Paste or Enter
        ' Return = False - And is Paste or Enter
        If e.KeyChar = ChrW(22) Then
            'paste 
            If Not IsNumeric(CStr(CType(System.Windows.Forms.Clipboard.GetDataObject(), DataObject).GetData(DataFormats.Text))) Then

                ' IsNumeric also accepts signs and decimals that typing would reject, so pasted
                ' "1.5" gets in. The TextChanged handlers then cope with the value or revert the
                ' box.
                e.Handled = True
                Beep()

            End If
            VerifyNumericalKeyPressed = False
            Exit Function
        ElseIf (e.KeyChar = ChrW(3)) Or (e.KeyChar = ChrW(24)) Then
            'copy, cut
            VerifyNumericalKeyPressed = False
            Exit Function
        ElseIf (e.KeyChar = ChrW(Keys.Back)) Or (e.KeyChar = vbTab) Or (e.KeyChar = vbCr) Then
            'back space, tab, enter
            VerifyNumericalKeyPressed = False
            Exit Function

        Else
            ' Char.IsNumber accepts any Unicode numeric character, such as '½', not just 0 to 9.
            ' Such text then fails the integer conversion in TextChanged and is reverted.
            If Not Char.IsNumber(CChar(e.KeyChar)) Then
                'numbers key
                e.Handled = True
                Beep()
                VerifyNumericalKeyPressed = False
                Exit Function
            Else
                VerifyNumericalKeyPressed = True
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns False for clipboard and editing keys (Ctrl+C, Ctrl+V, Ctrl+X, Backspace, Tab,
    ''' Enter), so callers let them through unchecked. Returns True for ordinary characters that
    ''' still need validating.
    ''' </summary>
    Private Function CommonKeyCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        ' Handles Paste, Copy, Cut, BackSpace, Tab, Enter.
        ' Return = True - Not Paste or Enter
        ' Return = False - And is Paste or Enter

        If (e.KeyChar = ChrW(3)) Or (e.KeyChar = ChrW(22)) Or (e.KeyChar = ChrW(24)) Or (e.KeyChar = ChrW(Keys.Back)) Or (e.KeyChar = vbTab) Or (e.KeyChar = vbCr) Then
            'paste, cut, back space, tab, enter, ctrl+c
            CommonKeyCheck = False
            Exit Function
        Else
            CommonKeyCheck = True
        End If

    End Function


    #End Region

    ''' <summary>
    ''' Each keystroke that changes the text is written straight into the model's
    ''' EnhancementSolution.
    ''' </summary>
    Private Sub _enhancementSolutionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _enhancementSolutionTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                _enhancementReference.EnhancementSolution = _enhancementSolutionTextBox.Text
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _contactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    ' Text that is not an integer, such as an empty box after deleting every
                    ' digit, makes CType throw. A value the model's setter rejects throws as well.
                    ' In both cases the box is reset to the model's current value. That reset
                    ' raises TextChanged again with the flag False, so the restored value is
                    ' parsed and assigned once more.
                    Dim contactTime As Integer = CType(_contactTimeTextBox.Text, Integer)
                    _enhancementReference.contactTime = contactTime
                Catch ex As Exception
                    ' Revert the text box to the previous value in the case of exceptions thrown from the Method Constraint
                    _contactTimeTextBox.Text = CStr(_enhancementReference.contactTime)
                End Try
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _flowRateTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowRateTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    ' Same parse-or-revert rule as contact time; for example, a cleared box ""
                    ' fails the cast and shows the model's flowRate again.
                    Dim flowRate As Integer = CType(_flowRateTextBox.Text, Integer)
                    _enhancementReference.flowRate = flowRate
                Catch ex As Exception
                    ' Revert the text box to the previous value in the case of exceptions thrown from the Method Constraint
                    _flowRateTextBox.Text = CStr(_enhancementReference.flowRate)
                End Try
            End If


        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _extraWashCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashCheckBox.CheckedChanged

        Try
            If _uiUpdateInProgress = False Then
                ' Only the model is updated here. The text box's Enabled state is changed when the
                ' model reports UseExtraWashChanged.
                _enhancementReference.useExtraWash = _extraWashCheckBox.Checked
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    Private Sub _stabilizationPeriodAfterInjectionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stabilizationPeriodAfterInjectionCheckBox.CheckedChanged
        Try
            If _uiUpdateInProgress = False Then
                ' As with extra wash, the period box's enablement follows the model's
                ' UseStabilizationPeriodChanged event, not this handler.
                _enhancementReference.useStabilizationPeriod = _stabilizationPeriodAfterInjectionCheckBox.Checked
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _stabilizationPeriodAfterInjectionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _stabilizationPeriodAfterInjectionTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    ' Same parse-or-revert rule as contact time.
                    Dim stabilizationPeriod As Integer = CType(_stabilizationPeriodAfterInjectionTextBox.Text, Integer)
                    _enhancementReference.stabilizationPeriod = stabilizationPeriod
                Catch ex As Exception
                    ' Revert the text box to the previous value in the case of exceptions thrown from the Method Constraint
                    _stabilizationPeriodAfterInjectionTextBox.Text = CStr(_enhancementReference.stabilizationPeriod)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _predipCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _predipCheckBox.CheckedChanged
        Try
            If _uiUpdateInProgress = False Then
                _enhancementReference.Predip = _predipCheckBox.Checked
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Model-to-view handlers hold the flag around the refresh, so setting a control's value does
    ''' not echo back into the model.
    ''' </summary>
    Private Sub _enhancementReference_ContactTimeChanged() Handles _enhancementReference.ContactTimeChanged
        Try
            _uiUpdateInProgress = True
            EnterContactTime()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _enhancementReference_FlowRateChanged() Handles _enhancementReference.FlowRateChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowRate()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _enhancementReference_FlowPathChanged() Handles _enhancementReference.FlowPathChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowPath()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _enhancementReference_PredipChanged() Handles _enhancementReference.PredipChanged
        Try
            _uiUpdateInProgress = True
            EnterPredip()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _enhancementReference_SolutionNameChanged() Handles _enhancementReference.SolutionNameChanged
        Try
            _uiUpdateInProgress = True
            EnterEnhancementSolution()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _enhancementReference_StabilizationPeriodChanged() Handles _enhancementReference.StabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            EnterStabilizationPeriod()
            _uiUpdateInProgress = False

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggling the option changes the period field and the model's command variables, so all three
    ''' are refreshed. The variable-label layout is redone only when VariableStatusChanged arrives.
    ''' </summary>
    Private Sub _enhancementReference_UseStabilizationPeriodChanged() Handles _enhancementReference.UseStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True

            EnterUseStabilizationPeriod()
            EnterStabilizationPeriod()
            _commandsVariableList.Initialize(_enhancementReference.GetCommandOriginalVariables())

            _uiUpdateInProgress = False

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as stabilization: check box, solution text and the command variables list are
    ''' refreshed together.
    ''' </summary>
    Private Sub _enhancementReference_UseExtraWashChanged() Handles _enhancementReference.UseExtraWashChanged
        Try
            _uiUpdateInProgress = True

            EnterUseExtraWash()
            EnterExtraWashSolution()
            _commandsVariableList.Initialize(_enhancementReference.GetCommandOriginalVariables())

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Relayouts all variable labels, for example after a field is turned into or out of a
    ''' variable.
    ''' </summary>
    Private Sub _enhancementReference_VariableStatusChanged() Handles _enhancementReference.VariableStatusChanged
        Try
            _uiUpdateInProgress = True
            CheckVariableStatus()
            _uiUpdateInProgress = False

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the text the box would hold after this key. If the whole text is selected, the key
    ''' replaces it; otherwise it is appended at the end, whatever the caret position. For example,
    ''' "ab" with nothing selected plus 'c' is checked as "abc", and "ab" fully selected is checked
    ''' as "c". An empty box counts as fully selected.
    ''' </summary>
    Private Sub _enhancementSolutionTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _enhancementSolutionTextBox.KeyPress
        Dim inputString As String
        Dim validationMessages As New System.Text.StringBuilder
        Try
            ' Erroneous key press is discarded before passing into into the input box
            If Not CommonKeyCheck(sender, e) Then
                Exit Sub
            End If
            ' An empty box also satisfies this test, since "" equals "", so the first key is
            ' checked alone.
            If _enhancementSolutionTextBox.SelectedText.Equals(_enhancementSolutionTextBox.Text) Then
                inputString = e.KeyChar
            Else
                inputString = _enhancementSolutionTextBox.Text & e.KeyChar
            End If
            ' A rejected key is dropped through Handled, so the text never changes and TextChanged
            ' does not fire.
            If Not _enhancementReference.VerifySolution(inputString, validationMessages) Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _flowPathComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowPathComboBox.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                ' Skipped while EnterFlowPath selects an item from code, so refreshing from the
                ' model does not reassign FlowPath.
                _enhancementReference.FlowPath = CStr(_flowPathComboBox.Items(_flowPathComboBox.SelectedIndex))
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The extra wash name is checked with the same VerifySolution rule and the same
    ''' prospective-text logic as the enhancement solution.
    ''' </summary>
    Private Sub _extraWashTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _extraWashTextBox.KeyPress
        Dim inputString As String
        Dim validationMessages As New System.Text.StringBuilder
        Try
            ' Erroneous key press is discared before passing into into the input box
            If Not CommonKeyCheck(sender, e) Then
                Exit Sub
            End If
            If _extraWashTextBox.SelectedText.Equals(_extraWashTextBox.Text) Then
                inputString = e.KeyChar
            Else
                inputString = _extraWashTextBox.Text & e.KeyChar
            End If
            If Not _enhancementReference.VerifySolution(inputString, validationMessages) Then
                e.Handled = True
                Beep()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every accepted change to the model's ExtraWash, under the same guard as the other
    ''' handlers.
    ''' </summary>
    Private Sub _extraWashTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                _enhancementReference.ExtraWash = _extraWashTextBox.Text
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the three integer boxes; the check sets e.Handled to drop rejected keys.
    ''' </summary>
    Private Sub NumericalTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _flowRateTextBox.KeyPress, _stabilizationPeriodAfterInjectionTextBox.KeyPress, _contactTimeTextBox.KeyPress
        Try
            VerifyNumericalKeyPressed(sender, e)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The model is assigned before Initialize because Initialize reads it throughout. The parent
    ''' is set first so that Dock = Fill in Initialize applies to it.
    ''' </summary>
    Friend Sub New(ByVal enhancementReference As Enhancement, ByVal parentControl As Control)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _enhancementReference = enhancementReference
        ' Attaches the control to the given parent before it is filled and docked.
        Me.Parent = parentControl
        Initialize()
    End Sub

    ''' <summary>
    ''' Parameterless constructor for the designer. _enhancementReference is not assigned anywhere
    ''' before the check below, so Initialize does not run and the controls keep their designer
    ''' values.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        If Not _enhancementReference Is Nothing Then
            Initialize()
        End If

    End Sub

End Class
