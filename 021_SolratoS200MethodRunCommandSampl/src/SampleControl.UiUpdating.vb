' Loads the values of the bound sample (_sampleReference) into this control's widgets and sets
' which widgets are shown or enabled. Initialize drives one fixed sequence with
' _uiUpdateInProgress held True throughout. It fills the combo boxes from key/value lists, selects
' the entries that match the sample, copies scalar values into text and check boxes, swaps fields
' marked as variables for labels, and finally lets SetControlsStatus lay out the panels for the
' sample's purpose. Two key-press helpers classify typed characters for numeric text boxes.
Option Explicit On 

Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports System.Globalization
Imports System.ComponentModel


Partial Public Class SampleControl
    Inherits UserControl

#Region "UI updating"
    ''' <summary>
    ''' Each combo box is filled before its selection routine runs, because the selectors search or
    ''' index the Items already present. CheckVariableStatus runs again after the option check boxes
    ''' are set because it also writes Enabled on the dependent text boxes, and its result must be
    ''' the one left in place. SetControlsStatus runs last so that its per-purpose visibility
    ''' replaces earlier settings, such as the kinject combo visibility set just above.
    ''' </summary>
    Private Sub Initialize()
        Me.Dock = DockStyle.Fill
        ' Set before any widget is changed and cleared only after SetControlsStatus, so the whole
        ' population runs with the flag set.
        _uiUpdateInProgress = True

        _userDefinedSampleColumnsControl.ShowPredefined = True

        FillPurposeComboBox()
        ' This also calls CheckVariableStatus once, because the contact-time labels depend on the
        ' selected purpose.
        GetPurposeValue()

        FillNumberOfKinjectsComboBox()
        SetNumberOfKinjectsValue()

        FillEvaluationPurposeComboBox()
        SetEvalutionPurposeValue()

        EnterSampleName()
        EnterFlowRateValue()
        GetContactTimeValue()
        EnterFlowPathValue()
        GetDissociationTimeValue()
        EnterPredip()
        GetMixWithOption()
        GetMixWithSolution()
        GetMixWithFraction()

        GetMixStabilizationPeriodOption()
        GetMixStabilizationPeriodValue()

        GetStabilizationPeriodOption()
        GetStabilizationPeriodValue()

        GetExtraWashOption()
        GetExtraWashValue()

        ' This is the second pass. GetMixStabilizationPeriodOption and the other option setters
        ' above enable text boxes from their own check box alone. This pass disables those text
        ' boxes when the parent option (for example UseMix) is off.
        CheckVariableStatus()

        UpdateSampleColumnsControl()

        GetUseAdaptiveWash()
        GetAdaptiveWashSoultuion()
        GetAdaptiveWashValue()

        GetSolutionAName()
        GetSolutionAFirstContactTimeValue()
        GetSolutionASecondContactTimeValue()

        ' The list view receives the sample's user-defined columns after ShowPredefined was set at
        ' the start of Initialize.
        _userDefinedSampleColumnsControl.UpdateListView(_sampleReference.GetUserDefinedSampleColumns)

        ' The command variable list is seeded with the sample's original command variables.
        _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)

        ' The group box caption is a fixed prefix followed by the sample's display name.
        _sampleGroupBox.Text = _TEXT_GROUP_BOX_PRE & _sampleReference.GuiName

        ' This is only a provisional value. SetControlsStatus hides the combo and label for every
        ' purpose except kinetics, where it sets this same value again.
        _numberOfKinjectsComboBox.Visible = _sampleReference.UseSingleCycleKinetics
        _titrationKineticsLabel.Visible = _sampleReference.UseSingleCycleKinetics

        SetControlsStatus()
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Builds one item per entry of NumberOfKinjectSettings. Each item keeps the key as itemData
    ''' and the value's text as visibleData. This is the only fill routine that also sets
    ''' ValueMember. SetNumberOfKinjectsValue picks an entry by position, mapping a count n to index
    ''' n − 2, so entry 0 here stands for 2 kinjects, entry 1 for 3, and so on.
    ''' </summary>
    Private Sub FillNumberOfKinjectsComboBox()
        Dim anItem As ComboBoxItemData
        Dim aKeyValueList As KeyValueList

        _numberOfKinjectsComboBox.Items.Clear()
        _numberOfKinjectsComboBox.DisplayMember = "visibleData"
        _numberOfKinjectsComboBox.ValueMember = "itemData"

        aKeyValueList = _sampleReference.NumberOfKinjectSettings()

        With aKeyValueList
            For i As Integer = 0 To .Count - 1
                anItem = New ComboBoxItemData
                anItem.itemData = .Item(i).Key
                anItem.visibleData = CStr(.Item(i).Value)
                _numberOfKinjectsComboBox.Items.Add(anItem)
                anItem = Nothing
            Next
        End With
    End Sub


    ''' <summary>
    ''' Uses the same item pattern, but the purpose choices come from the sample itself. Only
    ''' DisplayMember is set, because GetPurposeValue matches on itemData directly rather than
    ''' through SelectedValue.
    ''' </summary>
    Private Sub FillPurposeComboBox()
        Dim anItem As ComboBoxItemData
        Dim aKeyValueList As KeyValueList

        _purposeComboBox.Items.Clear()
        _purposeComboBox.DisplayMember = "visibleData"

        aKeyValueList = _sampleReference.GetPurposes

        With aKeyValueList
            For i As Integer = 0 To .Count - 1
                anItem = New ComboBoxItemData
                anItem.itemData = .Item(i).Key
                anItem.visibleData = CStr(.Item(i).Value)
                _purposeComboBox.Items.Add(anItem)
                anItem = Nothing
            Next
        End With
    End Sub

    ''' <summary>
    ''' The evaluation purposes come from the shared SampleConfiguration instance rather than from
    ''' the sample, so every sample control offers the same list.
    ''' </summary>
    Private Sub FillEvaluationPurposeComboBox()
        Dim anItem As ComboBoxItemData
        Dim aKeyValueList As KeyValueList

        _evaluationPurposesComboBox.Items.Clear()
        _evaluationPurposesComboBox.DisplayMember = "visibleData"

        aKeyValueList = SampleConfiguration.Instance.EvaluationPurposes

        With aKeyValueList
            For i As Integer = 0 To .Count - 1
                anItem = New ComboBoxItemData
                anItem.itemData = .Item(i).Key
                anItem.visibleData = CStr(.Item(i).Value)
                _evaluationPurposesComboBox.Items.Add(anItem)
                anItem = Nothing
            Next
        End With
    End Sub

    ''' <summary>
    ''' Scans the items in order and compares each itemData, as a string, with the sample's Purpose.
    ''' The first match is selected, and the assignment is skipped when that index is already
    ''' selected. If nothing matches, the current selection stays as it was.
    ''' </summary>
    Private Sub GetPurposeValue()
        For i As Integer = 0 To _purposeComboBox.Items.Count - 1
            If CStr(CType(_purposeComboBox.Items.Item(i), ComboBoxItemData).itemData).Equals(_sampleReference.Purpose) Then
                If _purposeComboBox.SelectedIndex <> i Then
                    _purposeComboBox.SelectedIndex = i
                End If
                Exit For
            End If
        Next

        ' Re-evaluated here because, when contact time is not a variable, the max-contact-time
        ' label is shown only for the buffer-injection purpose.
        CheckVariableStatus()
    End Sub

    ''' <summary>
    ''' Same first-match search as GetPurposeValue, but against EvaluationPurpose. It leaves the
    ''' selection unchanged when no key matches and does not re-check variable status.
    ''' </summary>
    Private Sub SetEvalutionPurposeValue()
        For i As Integer = 0 To _evaluationPurposesComboBox.Items.Count - 1
            If CStr(CType(_evaluationPurposesComboBox.Items.Item(i), ComboBoxItemData).itemData).Equals(_sampleReference.EvaluationPurpose) Then
                If _evaluationPurposesComboBox.SelectedIndex <> i Then
                    _evaluationPurposesComboBox.SelectedIndex = i
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' With single-cycle kinetics on, a stored count n above 1 selects index n − 2; for example, 4
    ''' kinjects selects index 2. A count of 1 or less falls back to the configured default, also
    ''' shifted by 2. Either index must lie within the filled list for the SelectedIndex assignment
    ''' to succeed.
    ''' </summary>
    Private Sub SetNumberOfKinjectsValue()
        If _sampleReference.UseSingleCycleKinetics Then
            If (_sampleReference.NumberOfKinjects > 1) Then
                ' The assignment is skipped when the right entry is already selected.
                If _numberOfKinjectsComboBox.SelectedIndex <> _sampleReference.NumberOfKinjects - 2 Then
                    _numberOfKinjectsComboBox.SelectedIndex = _sampleReference.NumberOfKinjects - 2
                End If
            Else
                _numberOfKinjectsComboBox.SelectedIndex = SampleConfiguration.Instance.DefaultNumberOfKinjects - 2
            End If
        Else
            ' Without single-cycle kinetics, the combo and its label are simply hidden and no
            ' selection is made.
            _numberOfKinjectsComboBox.Visible = False
            _titrationKineticsLabel.Visible = False
        End If
    End Sub

    Private Sub EnterFlowRateValue()
        _flowRateTextBox.Text = CStr(_sampleReference.FlowRate)
    End Sub

    ''' <summary>
    ''' Rebuilds the flow path list from the sample's current choices and selects the entry whose
    ''' text equals FlowPath. If several entries are equal, the last one wins. If none matches, the
    ''' freshly cleared box has no selection. The box is enabled only when there are at least two
    ''' choices, since a single path cannot be changed.
    ''' </summary>
    Private Sub EnterFlowPathValue()
        _flowPathComboBox.Items.Clear()
        For i As Integer = 0 To _sampleReference.GetCurrentFlowPathValues.Count - 1
            _flowPathComboBox.Items.Add(CStr(_sampleReference.GetCurrentFlowPathValues.Item(i)))
            If (CStr(_sampleReference.GetCurrentFlowPathValues.Item(i)).Equals(_sampleReference.FlowPath)) Then
                _flowPathComboBox.SelectedIndex = i
            End If
        Next i

        If (_flowPathComboBox.Items.Count < 2) Then
            _flowPathComboBox.Enabled = False
        Else
            _flowPathComboBox.Enabled = True
        End If
    End Sub

    Private Sub GetContactTimeValue()
        _contactTimeTextBox.Text = CStr(_sampleReference.ContactTime)
    End Sub

    Private Sub GetDissociationTimeValue()
        _dissociationTimeTextBox.Text = CStr(_sampleReference.DissociationTime)
    End Sub

    Private Sub GetSolutionAName()
        _solutionATextBox.Text = _sampleReference.SolutionA
    End Sub

    Private Sub GetSolutionAFirstContactTimeValue()
        _solutionAFirstContactTimeTextBox.Text = CStr(_sampleReference.SolutionAFirstContactTime)
    End Sub

    Private Sub GetSolutionASecondContactTimeValue()
        _solutionASecondContactTimeTextBox.Text = CStr(_sampleReference.SolutionASecondContactTime)
    End Sub

    Private Sub EnterPredip()
        _predipCheckBox.Checked = _sampleReference.Predip
    End Sub

    ''' <summary>
    ''' The mix panel's Enabled follows the check box value just copied from the sample.
    ''' </summary>
    Private Sub GetMixWithOption()
        _mixCheckBox.Checked = _sampleReference.UseMix
        _mixPanel.Enabled = _mixCheckBox.Checked
    End Sub

    Private Sub GetMixWithSolution()
        _mixWithSolutionTextBox.Text = _sampleReference.MixWithSolution
    End Sub

    Private Sub GetMixWithFraction()
        _mixWithFractionTextBox.Text = CStr(_sampleReference.MixWithFraction)
    End Sub

    ''' <summary>
    ''' The text box is enabled from this check box alone. CheckVariableStatus may later disable it
    ''' again when mixing itself is off.
    ''' </summary>
    Private Sub GetMixStabilizationPeriodOption()
        _mixWithStabilizationPeriodCheckBox.Checked = _sampleReference.UseMixStabilizationPeriod
        If _mixWithStabilizationPeriodCheckBox.Checked Then
            _mixWithStabilizationPeriodTextBox.Enabled = True
        Else
            _mixWithStabilizationPeriodTextBox.Enabled = False
        End If

    End Sub

    Private Sub GetMixStabilizationPeriodValue()
        _mixWithStabilizationPeriodTextBox.Text = CStr(_sampleReference.MixStabilizationPeriod)
    End Sub

    ''' <summary>
    ''' The same pattern as the mix stabilization option: the text box's Enabled follows the check
    ''' box, and CheckVariableStatus later sets the final state.
    ''' </summary>
    Private Sub GetStabilizationPeriodOption()
        _stabilizationAfterCheckBox.Checked = _sampleReference.UseStabilizationPeriod
        If _stabilizationAfterCheckBox.Checked Then
            _stabilizationAfterTextBox.Enabled = True
        Else
            _stabilizationAfterTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetStabilizationPeriodValue()
        _stabilizationAfterTextBox.Text = CStr(_sampleReference.StabilizationPeriod)
    End Sub

    ''' <summary>
    ''' The extra-wash text box is enabled from its check box. When the text box is visible,
    ''' CheckVariableStatus later sets the same Enabled value from UseExtraWash.
    ''' </summary>
    Private Sub GetExtraWashOption()
        _extraWashCheckBox.Checked = _sampleReference.UseExtraWash
        If _extraWashCheckBox.Checked Then
            _extraWashTextBox.Enabled = True
        Else
            _extraWashTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetExtraWashValue()
        _extraWashTextBox.Text = _sampleReference.ExtraWashWith
    End Sub

    Private Sub GetUseAdaptiveWash()
        _useAdaptiveWashCheckBox.Checked = _sampleReference.UseAdaptiveWash
    End Sub

    Private Sub GetAdaptiveWashSoultuion()
        _adaptiveWashSolutionTextBox.Text = _sampleReference.AdaptiveWashSolution
    End Sub

    Private Sub GetAdaptiveWashValue()
        ' The numeric value is formatted explicitly with the current culture, so the decimal
        ' separator shown matches the user's locale.
        _adaptiveWashValueTextBox.Text = _sampleReference.AdaptiveWashValue.ToString(CultureInfo.CurrentCulture)
    End Sub

    Private Sub EnterSampleName()
        _sampleSolutionNameTextBox.Text = _sampleReference.SampleName
    End Sub

    Private Sub EnterAcidSolutionName()
        _acidSolutionNameTextbox.Text = _sampleReference.AcidSolutionName
    End Sub

    Private Sub EnterNeutralizationSolutionName()
        _neutralizationSolutionNameTextbox.Text = _sampleReference.NeutralizationSolutionName
    End Sub

    ''' <summary>
    ''' For each field the sample marks as a variable, the matching variable label is moved onto the
    ''' text box's Left and a few pixels below its Top. The text box and any unit label are then
    ''' hidden in favour of the label. Otherwise the text box and unit are shown and the label is
    ''' hidden. Fields under an optional feature (mix, extra wash, stabilization, adaptive wash) get
    ''' this swap only while that feature is on. When the feature is off, the text box is shown but
    ''' disabled.
    ''' </summary>
    Private Sub CheckVariableStatus()
        If _sampleReference.IsSampleNameVariable Then
            _sampleSolutionVariableLabel.Left = _sampleSolutionNameTextBox.Left
            _sampleSolutionVariableLabel.Top = _sampleSolutionNameTextBox.Top + 4
            _sampleSolutionNameTextBox.Visible = False
            _sampleSolutionVariableLabel.Visible = True
        Else
            _sampleSolutionNameTextBox.Visible = True
            _sampleSolutionVariableLabel.Visible = False
        End If

        If _sampleReference.IsAcidSolutionNameVariable Then
            _acidSolutionVariableLabel.Left = _acidSolutionNameTextbox.Left
            _acidSolutionVariableLabel.Top = _acidSolutionNameTextbox.Top + 4
            _acidSolutionNameTextbox.Visible = False
            _acidSolutionVariableLabel.Visible = True
        Else
            _acidSolutionNameTextbox.Visible = True
            _acidSolutionVariableLabel.Visible = False
        End If

        If _sampleReference.IsAcidificationVariable Then
            _waitAfterAcidificationVariableLabel.Left = _waitAfterAcidificationTimeTextBox.Left
            _waitAfterAcidificationVariableLabel.Top = _waitAfterAcidificationTimeTextBox.Top + 4
            _waitAfterAcidificationTimeTextBox.Visible = False
            _waitAfterAcidificationVariableLabel.Visible = True
            _waitAfterAcidificationUnitLabel.Visible = False
        Else
            _waitAfterAcidificationTimeTextBox.Visible = True
            _waitAfterAcidificationUnitLabel.Visible = True
            _waitAfterAcidificationVariableLabel.Visible = False
        End If

        If _sampleReference.IsNeutralizationSolutionNameVariable Then
            _neutralizationSolutionVariableLabel.Left = _neutralizationSolutionNameTextbox.Left
            _neutralizationSolutionVariableLabel.Top = _neutralizationSolutionNameTextbox.Top + 4
            _neutralizationSolutionNameTextbox.Visible = False
            _neutralizationSolutionVariableLabel.Visible = True
        Else
            _neutralizationSolutionNameTextbox.Visible = True
            _neutralizationSolutionVariableLabel.Visible = False
        End If

        If _sampleReference.IsFlowRateVariable Then
            _flowRateVariableLabel.Left = _flowRateTextBox.Left
            _flowRateVariableLabel.Top = _flowRateTextBox.Top + 4
            _flowRateTextBox.Visible = False
            _flowRateVariableLabel.Visible = True
            _flowRateUnitLabel.Visible = False
        Else
            _flowRateTextBox.Visible = True
            _flowRateUnitLabel.Visible = True
            _flowRateVariableLabel.Visible = False
        End If

        If _sampleReference.IsSampleANameVariable Then
            _solutionAVariableLabel.Left = _solutionATextBox.Left
            _solutionAVariableLabel.Top = _solutionATextBox.Top + 4
            _solutionATextBox.Visible = False
            _solutionAVariableLabel.Visible = True
        Else
            _solutionATextBox.Visible = True
            _solutionAVariableLabel.Visible = False
        End If

        If _sampleReference.IsContactTimeVariable Then
            _contactTimeVariableLabel.Left = _contactTimeTextBox.Left
            _contactTimeVariableLabel.Top = _contactTimeTextBox.Top + 4
            _solutionBMaxContactTimeLabel.Visible = False
            _contactTimeTextBox.Visible = False
            _contactTimeUnitLabel.Visible = False
            _contactTimeVariableLabel.Visible = True
        Else
            ' When contact time is a literal value, the max-contact-time label appears only for
            ' the buffer-injection purpose. For example, a kinetics sample hides it.
            _solutionBMaxContactTimeLabel.Visible = _sampleReference.Purpose.Equals(Sample.GetBufferInjectionPurpose)
            _contactTimeTextBox.Visible = True
            _contactTimeUnitLabel.Visible = True
            _contactTimeVariableLabel.Visible = False
        End If

        If _sampleReference.IsDissociationTimeVariable Then
            _dissociationTimeVariableLabel.Left = _dissociationTimeTextBox.Left
            _dissociationTimeVariableLabel.Top = _dissociationTimeTextBox.Top + 4
            _dissociationTimeTextBox.Visible = False
            _dissociationTimeUnitLabel.Visible = False
            _dissociationTimeVariableLabel.Visible = True
        Else
            _dissociationTimeTextBox.Visible = True
            _dissociationTimeUnitLabel.Visible = True
            _dissociationTimeVariableLabel.Visible = False
        End If


        ' The mix fields are treated as variables only when mixing is on. With mixing off, the
        ' else branch shows every mix text box disabled and never shows a variable label.
        If _sampleReference.UseMix Then
            If _sampleReference.IsMixWithSolutionVariable Then
                _mixWithSolutionVariableLabel.Left = _mixWithSolutionTextBox.Left
                _mixWithSolutionVariableLabel.Top = _mixWithSolutionTextBox.Top + 4
                _mixWithSolutionTextBox.Visible = False
                _mixWithSolutionVariableLabel.Visible = True
            Else
                _mixWithSolutionTextBox.Visible = True
                _mixWithSolutionTextBox.Enabled = True
                _mixWithSolutionVariableLabel.Visible = False
            End If

            If _sampleReference.IsMixWithFractionVariable Then
                _mixWithFractionVariableLabel.Left = _mixWithFractionTextBox.Left
                _mixWithFractionVariableLabel.Top = _mixWithFractionTextBox.Top + 4
                _mixWithFractionTextBox.Visible = False
                _mixWithFractionUnitLabel.Visible = False
                _mixWithFractionVariableLabel.Visible = True
            Else
                _mixWithFractionTextBox.Visible = True
                _mixWithFractionUnitLabel.Visible = True
                _mixWithFractionTextBox.Enabled = True
                _mixWithFractionVariableLabel.Visible = False
            End If

            ' The stabilization period nests one level deeper. It can appear as a variable only
            ' when both mixing and its own option are on. With mixing on but the option off, the
            ' text box is visible but disabled.
            If _sampleReference.UseMixStabilizationPeriod Then
                If _sampleReference.IsMixStabilizationPeridodVariable Then
                    _mixWithStabilizationPeriodVariableLabel.Left = _mixWithStabilizationPeriodTextBox.Left
                    _mixWithStabilizationPeriodVariableLabel.Top = _mixWithStabilizationPeriodTextBox.Top + 2
                    _mixWithStabilizationPeriodTextBox.Visible = False
                    _mixWithStabilizationPeriodUnitLabel.Visible = False
                    _mixWithStabilizationPeriodVariableLabel.Visible = True
                Else
                    _mixWithStabilizationPeriodTextBox.Visible = True
                    _mixWithStabilizationPeriodTextBox.Enabled = True
                    _mixWithStabilizationPeriodUnitLabel.Visible = True
                    _mixWithStabilizationPeriodVariableLabel.Visible = False
                End If
            Else
                _mixWithStabilizationPeriodTextBox.Visible = True
                _mixWithStabilizationPeriodTextBox.Enabled = False
                _mixWithStabilizationPeriodUnitLabel.Visible = True
                _mixWithStabilizationPeriodVariableLabel.Visible = False
            End If

            ' The stabilization-period check box is editable only while mixing is on; the else
            ' branch below disables it.
            _mixWithStabilizationPeriodCheckBox.Enabled = True


        Else
            _mixWithSolutionTextBox.Enabled = False
            _mixWithSolutionTextBox.Visible = True
            _mixWithSolutionVariableLabel.Visible = False

            _mixWithFractionTextBox.Enabled = False
            _mixWithFractionTextBox.Visible = True
            _mixWithFractionUnitLabel.Visible = True
            _mixWithFractionVariableLabel.Visible = False

            _mixWithStabilizationPeriodCheckBox.Enabled = False
            _mixWithStabilizationPeriodTextBox.Enabled = False
            _mixWithStabilizationPeriodTextBox.Visible = True
            _mixWithStabilizationPeriodUnitLabel.Visible = True
            _mixWithStabilizationPeriodVariableLabel.Visible = False
        End If

        ' The extra-wash text box is enabled only when extra wash is used and the value is not a
        ' variable; otherwise it is disabled or hidden.
        If _sampleReference.UseExtraWash Then
            If _sampleReference.IsExtraWashVariable Then
                _extraWashVariableLabel.Left = _extraWashTextBox.Left
                _extraWashVariableLabel.Top = _extraWashTextBox.Top + 2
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

        ' The stabilization period follows the same variable-label pattern, with a 3-pixel offset.
        If _sampleReference.UseStabilizationPeriod Then
            If _sampleReference.IsStabilizationPeriodVariable Then
                _stabilizationPeriodVariableLabel.Left = _stabilizationAfterTextBox.Left
                _stabilizationPeriodVariableLabel.Top = _stabilizationAfterTextBox.Top + 3
                _stabilizationAfterTextBox.Visible = False
                _stabilizationPeriodUnitLabel.Visible = False
                _stabilizationPeriodVariableLabel.Visible = True
            Else
                _stabilizationAfterTextBox.Visible = True
                _stabilizationAfterTextBox.Enabled = True
                _stabilizationPeriodUnitLabel.Visible = True
                _stabilizationPeriodVariableLabel.Visible = False
            End If
        Else
            ' Binding-level screen samples are left untouched here. SetControlsStatus hides these
            ' stabilization controls for that purpose, and this branch would otherwise make the
            ' text box visible again.
            If _sampleReference.Purpose <> Sample.GetBindingLevelScreenPurpose Then
                _stabilizationAfterTextBox.Visible = True
                _stabilizationAfterTextBox.Enabled = False
                _stabilizationPeriodUnitLabel.Visible = True
                _stabilizationPeriodVariableLabel.Visible = False
            End If

        End If

        ' The adaptive wash solution shows its variable label only when adaptive wash is on and
        ' the solution is a variable. In all other cases the text box is shown.
        If _sampleReference.UseAdaptiveWash Then
            If _sampleReference.IsAdaptiveWashSolutionVariable Then
                _adaptiveWashSolutionVariableLabel.Left = _adaptiveWashSolutionTextBox.Left
                _adaptiveWashSolutionVariableLabel.Top = _adaptiveWashSolutionTextBox.Top + 3
                _adaptiveWashSolutionVariableLabel.Visible = True
                _adaptiveWashSolutionTextBox.Visible = False
            Else
                _adaptiveWashSolutionVariableLabel.Visible = False
                _adaptiveWashSolutionTextBox.Visible = True
            End If
        Else
            _adaptiveWashSolutionVariableLabel.Visible = False
            _adaptiveWashSolutionTextBox.Visible = True
        End If
        ' Enabled is set after both branches, so it follows UseAdaptiveWash whether or not the
        ' field is a variable.
        _adaptiveWashSolutionTextBox.Enabled = _sampleReference.UseAdaptiveWash

        ' The adaptive wash value works the same way, including its unit label, and its Enabled is
        ' again set after the branches.
        If _sampleReference.UseAdaptiveWash Then
            If _sampleReference.IsAdaptiveWashValueVariable Then
                _adaptiveWashValueVariableLabel.Left = _adaptiveWashValueTextBox.Left
                _adaptiveWashValueVariableLabel.Top = _adaptiveWashValueTextBox.Top + 3
                _adaptiveWashValueVariableLabel.Visible = True
                _adaptiveWashValueTextBox.Visible = False
                _adaptiveWashValueUnitLabel.Visible = False
            Else
                _adaptiveWashValueVariableLabel.Visible = False
                _adaptiveWashValueTextBox.Visible = True
                _adaptiveWashValueUnitLabel.Visible = True
            End If
        Else
            _adaptiveWashValueVariableLabel.Visible = False
            _adaptiveWashValueTextBox.Visible = True
            _adaptiveWashValueUnitLabel.Visible = True
        End If
        _adaptiveWashValueTextBox.Enabled = _sampleReference.UseAdaptiveWash
    End Sub

    ''' <summary>
    ''' Returns True only for a numeric character. Every other outcome returns False, so a caller
    ''' must read e.Handled to tell a rejected key from an allowed control key. Backspace, Tab,
    ''' Enter, copy and cut pass through unhandled. Any other non-numeric character, such as '.' or
    ''' 'a', is suppressed with a beep. Char.IsNumber also accepts non-ASCII numeric characters, not
    ''' just 0–9.
    ''' </summary>
    Private Function VerifyNumericalKeyPressed(ByVal sender As System.Object, ByRef e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        If e.KeyChar = ChrW(22) Then   'Check for Ctrl+V and paste
            ' A paste is allowed only when the clipboard text as a whole passes IsNumeric. For
            ' example, "12" is pasted but "12a" is blocked with a beep. Either way the method
            ' returns False because no digit was typed.
            If Not IsNumeric(CStr(CType(Clipboard.GetDataObject(), DataObject).GetData(DataFormats.Text))) Then
                e.Handled = True
                Beep()
            End If
            Return False
        ElseIf e.KeyChar = ChrW(3) Or e.KeyChar = ChrW(24) Then   'Check for Ctrl+C or Ctrl+X (cut)
            Return False
        ElseIf e.KeyChar = CChar(ChrW(Keys.Back)) Or e.KeyChar = vbTab Or e.KeyChar = vbCr Then ' Check if Key = backspace, tab or enter; ok
            Return False
        ElseIf Not Char.IsNumber(e.KeyChar) Then
            e.Handled = True
            Beep()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns False for copy, paste, cut, Backspace, Tab and Enter, and True for every other
    ''' character. Unlike VerifyNumericalKeyPressed, it never sets Handled or checks the clipboard,
    ''' so it only classifies the key.
    ''' </summary>
    Private Function CommonKeyCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        If e.KeyChar = ChrW(3) Or e.KeyChar = ChrW(22) Or _
        e.KeyChar = ChrW(24) Or e.KeyChar = CChar(ChrW(Keys.Back)) Or _
        e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets which panels are visible and which inputs are editable for the sample's purpose. The
    ''' label is reset first so that the "(B)" suffix used for buffer injection does not remain
    ''' after a change to another purpose. A purpose that matches no case changes nothing beyond
    ''' this label.
    ''' </summary>
    Private Sub SetControlsStatus()
        Me._sampleSolutionLabel.Text = "Sample s&olution:"

        Select Case _sampleReference.Purpose
            Case Sample.GetSpeedPurpose, Sample.GetQualityPurpose
                _quickSceenPanel.Visible = False
                _numberOfKinjectsComboBox.Visible = False
                _titrationKineticsLabel.Visible = False
                _evaluationPurposesComboBox.Enabled = True
                _userDefinedSampleColumnsControl.PredefinedVariabesEnabled = True
                _predipAndMixPanel.Visible = True
                _mergedInjectionSolutionsControlsPanel.Visible = False
                _flowRateTextBox.Enabled = True
                ' The flow path combo is only ever enabled here, when more than one path exists;
                ' with a single path, the disabled state set by EnterFlowPathValue stays. The
                ' screening and binding-level cases enable it without this check.
                If (_flowPathComboBox.Items.Count > 1) Then
                    _flowPathComboBox.Enabled = True
                End If
                _dissTimeControlsPanel.Visible = True
                _washAndStabilizationControlsPanel.Visible = True
                _stabilizationAfterCheckBox.Visible = True
                _numberOfKineticsPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False

                _solutionAPanel.Visible = False
                _solutionBMaxContactTimeLabel.Visible = False

            Case Sample.GetKineticsPurpose
                _quickSceenPanel.Visible = False
                _numberOfKineticsPanel.Visible = True
                _mergedInjectionSolutionsControlsPanel.Visible = False

                _numberOfKinjectsComboBox.Visible = _sampleReference.UseSingleCycleKinetics
                _titrationKineticsLabel.Visible = _sampleReference.UseSingleCycleKinetics

                _mergedInjectionSolutionsControlsPanel.Visible = False
                _dissTimeControlsPanel.Visible = True
                _flowRateTextBox.Enabled = True
                If (_flowPathComboBox.Items.Count > 1) Then
                    _flowPathComboBox.Enabled = True
                End If
                _washAndStabilizationControlsPanel.Visible = True
                _stabilizationAfterCheckBox.Visible = True

                ' Re-applies the kinject selection so the now-visible combo shows the sample's
                ' count or the configured default.
                If _sampleReference.UseSingleCycleKinetics Then
                    Call SetNumberOfKinjectsValue()
                End If

                ' Kinetics samples hide the predip/mix panel and clear both check boxes, so no
                ' hidden option stays checked. Screening and binding-level screen do the same
                ' below.
                _predipCheckBox.Checked = False
                _mixCheckBox.Checked = False
                _predipAndMixPanel.Visible = False

                ' Kinetics samples cannot change the evaluation purpose or the predefined column
                ' variables; the other purposes enable both.
                _evaluationPurposesComboBox.Enabled = False
                _userDefinedSampleColumnsControl.PredefinedVariabesEnabled = False

                _solutionAPanel.Visible = False
                _solutionBMaxContactTimeLabel.Visible = False

            Case Sample.GetScreeningPurpose
                _quickSceenPanel.Visible = True
                _numberOfKinjectsComboBox.Visible = False
                _titrationKineticsLabel.Visible = False
                _evaluationPurposesComboBox.Enabled = True
                _userDefinedSampleColumnsControl.PredefinedVariabesEnabled = True
                _predipAndMixPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False
                _dissTimeControlsPanel.Visible = True
                _flowRateTextBox.Enabled = True
                _flowPathComboBox.Enabled = True
                _washAndStabilizationControlsPanel.Visible = False
                _numberOfKineticsPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False

                _solutionAPanel.Visible = False
                _predipCheckBox.Checked = False
                _mixCheckBox.Checked = False
                _predipAndMixPanel.Visible = False
                _solutionBMaxContactTimeLabel.Visible = False


            Case Sample.GetBindingLevelScreenPurpose
                _numberOfKinjectsComboBox.Visible = False
                _titrationKineticsLabel.Visible = False
                _evaluationPurposesComboBox.Enabled = True
                _userDefinedSampleColumnsControl.PredefinedVariabesEnabled = True
                _predipAndMixPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False
                _dissTimeControlsPanel.Visible = True
                _flowRateTextBox.Enabled = True
                _flowPathComboBox.Enabled = True
                _washAndStabilizationControlsPanel.Visible = True
                ' Binding-level screen keeps the wash panel but hides every stabilization control.
                ' This matches the branch in CheckVariableStatus that leaves these controls
                ' untouched for that purpose.
                _stabilizationAfterCheckBox.Visible = False
                _stabilizationAfterTextBox.Visible = False
                _stabilizationPeriodUnitLabel.Visible = False
                _stabilizationPeriodVariableLabel.Visible = False
                _numberOfKineticsPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False

                _solutionAPanel.Visible = False
                _quickSceenPanel.Visible = False
                _predipCheckBox.Checked = False
                _mixCheckBox.Checked = False
                _predipAndMixPanel.Visible = False
                _solutionBMaxContactTimeLabel.Visible = False

            Case Sample.GetBufferInjectionPurpose
                _quickSceenPanel.Visible = False
                _numberOfKinjectsComboBox.Visible = False
                _titrationKineticsLabel.Visible = False
                _evaluationPurposesComboBox.Enabled = True
                _userDefinedSampleColumnsControl.PredefinedVariabesEnabled = True
                _predipAndMixPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False
                _flowRateTextBox.Enabled = True
                If (_flowPathComboBox.Items.Count > 1) Then
                    _flowPathComboBox.Enabled = True
                End If
                _washAndStabilizationControlsPanel.Visible = True
                _stabilizationAfterCheckBox.Visible = True
                ' For buffer injection the sample solution is labelled as solution B, alongside
                ' the solution A panel shown next.
                Me._sampleSolutionLabel.Text = "Sample s&olution (B):"

                _solutionAPanel.Visible = True
                _dissTimeControlsPanel.Visible = False
                _numberOfKineticsPanel.Visible = False
                _mergedInjectionSolutionsControlsPanel.Visible = False
                _solutionBMaxContactTimeLabel.Visible = True

                ' Solution A's fields are reloaded from the sample whenever this purpose is laid
                ' out, so the newly shown panel holds current values.
                UpdateABAInformationLabels()
                GetSolutionAName()
                GetSolutionAFirstContactTimeValue()
                GetSolutionASecondContactTimeValue()

        End Select

    End Sub

#End Region


End Class
