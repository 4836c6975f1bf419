' Binds one Other model object to an editing panel for its run settings (purpose, solution names,
' flow, contact and dissociation times, predip, mix, stabilization, extra wash) and for its
' user-defined columns. The Get/Enter methods copy model values into controls, the control event
' handlers write user edits back to the model, and the model's change events call the Get/Enter
' methods again to refresh the widgets. The shared _uiUpdateInProgress flag is raised while the
' code fills widgets, so those writes are not echoed back into the model. CheckVariableStatus
' re-lays the panel out, swapping inputs for variable labels and switching between the normal and
' CoInject arrangements.
#Region "Imports"
Imports System.ComponentModel
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model.Method
Imports Solrato.MethodRun.Model.CommandVariables
Imports Solrato.MethodRun.Designer
Imports Solrato.MessageManagement
Imports Solrato.S200.MethodRun
Imports System.Text
#End Region
Public Class OtherControl

#Region "Declarations"
    ''' <summary>
    ''' Declared WithEvents so that each "Handles _otherReference.X" clause below subscribes to the
    ''' model's events as soon as the constructor assigns it. The model is both the source shown in
    ''' the controls and the target of every user edit.
    ''' </summary>
    Private WithEvents _otherReference As Other
    ''' <summary>
    ''' True while the code itself is pushing model values into controls. Every control handler
    ''' checks it and skips writing back, which stops a refresh from turning into a model write and
    ''' a second change event.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean
    ''' <summary>
    ''' Cached from the model's Purpose by GetPurposeValue. Initialize and CheckVariableStatus read
    ''' it to decide whether the second solution, contact time and predip controls are shown and
    ''' where the contact time row sits.
    ''' </summary>
    Private _coInject As Boolean
    Private Const _PURPOSE_SPEED As String = "Speed"
    Private Const _PURPOSE_QUALITY As String = "Quality"
    ''' <summary>
    ''' Purpose key that switches the panel into the CoInject layout. It is compared with the
    ''' model's Purpose through String.Equals, so a difference in letter case does not match.
    ''' </summary>
    Private Const _PURPOSE_COINJECT As String = "CoInject"
    ''' <summary>
    ''' Prefixed to the model's GuiName for the group box caption: a GuiName of "Other 1" gives
    ''' "Settings for Other 1".
    ''' </summary>
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "
#End Region

    ''' <summary>
    ''' Binding constructor. The model must be assigned before Initialize runs, because every fill
    ''' method reads from _otherReference.
    ''' </summary>
    Friend Sub New(ByVal otherReference As Other, ByVal parentControl As Control)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _otherReference = otherReference
        ' The control is attached to the parent first, so that the Fill docking sizes it to that
        ' parent.
        Me.Parent = parentControl
        Me.Dock = DockStyle.Fill
        Initialize()
    End Sub

    ''' <summary>
    ''' Leaves _otherReference Nothing and never calls Initialize, so no model values are loaded and
    ''' no model events are subscribed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Init"
    ''' <summary>
    ''' Fills every control from the model in one pass with _uiUpdateInProgress raised, so the
    ''' TextChanged, CheckedChanged and SelectedIndexChanged handlers fired by these assignments do
    ''' not write back. The purpose must be read first, because it sets _coInject, and both the
    ''' CoInject block and the final CheckVariableStatus layout depend on that value.
    ''' </summary>
    Private Sub Initialize()
        'The Flexible control aligns itself to its parent size
        Me.Dock = System.Windows.Forms.DockStyle.Fill

        ' Raised before any control is touched and cleared only at the end of this method.
        _uiUpdateInProgress = True

        '--- Fill controls with attributes values ---'
        'Purpose combobox :  fill + data
        FillPurposeComboBox()
        ' Selects the model's purpose and sets _coInject. It already loads the CoInject fields and
        ' runs CheckVariableStatus; both steps are repeated below after the other fields are
        ' filled.
        GetPurposeValue()


        'Sample name : data
        EnterSampleName()

        'Flow rate : data
        EnterFlowRateValue()

        'Flow path : list + data
        ListFlowPathValues()
        ' Must follow ListFlowPathValues, because it picks the selection from the items that call
        ' has just loaded.
        EnterFlowPath()


        'Contact time
        GetContactTimeValue()

        'Dissociation time : data
        GetDissociationTimeValue()

        'Predip : data
        EnterPredip()

        'Mix with option : data
        GetMixWithOption()

        'Mix with solution : data
        GetMixWithSolution()

        'Mix with fraction : data
        GetMixWithFraction()

        'Mix with stabilization period option : data
        GetMixStabilizationPeriodOption()

        'Mix with stabilization period time : data    
        GetMixStabilizationPeriodValue()

        'Stabilization period option : data
        GetStabilizationPeriodOption()

        'Stabilization period time : data
        GetStabilizationPeriodValue()

        'Extra wash option : data
        GetExtraWashOption()

        'Extra wash time : data
        GetExtraWashValue()

        '-----------------------------------------'
        'Get graphical values depending of purpose'
        '-----------------------------------------'
        'CoInject Settings
        If _coInject Then
            'Sample name : data
            EnterSolutionName2()

            'Contact time
            GetContactTime2Value()

            'Predip : data
            EnterPredip2()
        End If
        '-----------------------------------------'

        CheckVariableStatus()
        ' The caption is set only here within this control.
        _otherGroupBox.Text = _TEXT_GROUP_BOX_PRE & _otherReference.GuiName

        ' The column list view is loaded from the model's columns with the predefined list hidden.
        ' The add, remove and new-column handlers at the end reload the view from the model after
        ' each change.
        MyUserDefinedColumnsControl.UpdateListView(_otherReference.GetUserDefinedColumns)
        MyUserDefinedColumnsControl.ShowPredefined = False


        ' Loads the command variable list from the model's original variables. This list raises
        ' VariableStatusChanged later, which re-runs CheckVariableStatus.
        _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables)
        ' Cleared last, once every control holds its model value. From here on, user edits reach
        ' the model.
        _uiUpdateInProgress = False
    End Sub
#End Region

#Region "Get/Enter Values Methods"
#Region "Global"
    ''' <summary>
    ''' Rebuilds the purpose list from the model's key/value pairs. Each item keeps the key in
    ''' itemData, which is written back on selection, and the display text in visibleData, which
    ''' DisplayMember makes the combo box show.
    ''' </summary>
    Private Sub FillPurposeComboBox()
        Dim _comboBoxItems As KeyValueList
        Dim _intI As Integer
        Dim _comboBoxItemData As ComboBoxItemData

        _purposeComboBox.Items.Clear()
        _purposeComboBox.DisplayMember = "visibleData"
        _comboBoxItems = _otherReference.GetPurposes

        ' Items are added in the model's order, so combo index i matches pair i. An empty pair
        ' list leaves the combo box with no items.
        For _intI = 0 To _comboBoxItems.Count - 1
            _comboBoxItemData = New ComboBoxItemData
            _comboBoxItemData.itemData = _comboBoxItems.Item(_intI).Key
            _comboBoxItemData.visibleData = CStr(_comboBoxItems.Item(_intI).Value)
            _purposeComboBox.Items.Add(_comboBoxItemData)
            _comboBoxItemData = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Selects the combo item whose key equals the model's Purpose, then refreshes the CoInject
    ''' state and the layout from that purpose.
    ''' </summary>
    Private Sub GetPurposeValue()
        Dim _intI As Integer

        'combobox selected item
        For _intI = 0 To _purposeComboBox.Items.Count - 1
            ' Keys are compared as strings. If none matches, the loop ends without changing the
            ' current selection.
            If CStr(CType(_purposeComboBox.Items.Item(_intI), ComboBoxItemData).itemData).Equals(_otherReference.Purpose) Then
                _purposeComboBox.SelectedIndex = _intI
                Exit For
            End If
        Next

        'CoInject Settings
        _coInject = False
        ' _coInject is reset to False just above. As a result, switching away from CoInject hides
        ' the second solution, contact time and predip fields in the CheckVariableStatus call
        ' below.
        If (_otherReference.Purpose.Equals(_PURPOSE_COINJECT)) Then
            _coInject = True
            'Solution name 2
            EnterSolutionName2()

            'Contact time 2
            GetContactTime2Value()

            'Predip 2
            EnterPredip2()
        End If
        ' Re-lays the panel out for the new purpose, because the CoInject layout differs in which
        ' controls are visible and where the contact time row sits.
        CheckVariableStatus()
    End Sub
#End Region

#Region "Flow rate Methods"
    Private Sub EnterFlowRateValue()
        ' The numeric model value is shown through CStr. The reverse conversion happens in
        ' _flowRateTextBox_TextChanged.
        _flowRateTextBox.Text = CStr(_otherReference.FlowRate)
    End Sub
#End Region

#Region "Flow Path Methods"
    ''' <summary>
    ''' Reloads the flow path choices from the model as strings. The old items are cleared rather
    ''' than merged, so choices the model no longer returns disappear.
    ''' </summary>
    Private Sub ListFlowPathValues()
        Dim _flowPathValues As ArrayList
        Dim _intI As Integer

        _flowPathValues = New ArrayList

        _flowPathValues = _otherReference.GetCurrentFlowPathValues

        _flowPathComboBox.Items.Clear()
        For _intI = 0 To _flowPathValues.Count - 1
            _flowPathComboBox.Items.Add(CStr(_flowPathValues.Item(_intI)))
        Next

    End Sub

    ''' <summary>
    ''' Selects the combo entry equal to the model's FlowPath, falling back to the first entry when
    ''' the model value is not in the list.
    ''' </summary>
    Private Sub EnterFlowPath()
        Dim _intI As Integer
        Dim _bFound As Boolean

        _bFound = False

        'combobox selected item
        For _intI = 0 To _flowPathComboBox.Items.Count - 1
            If CStr(_flowPathComboBox.Items.Item(_intI)).Equals(_otherReference.FlowPath) Then
                _flowPathComboBox.SelectedIndex = _intI
                _bFound = True
                Exit For
            End If
        Next

        ' Every caller raises _uiUpdateInProgress first. This fallback selection is therefore
        ' shown on screen but not written back to the model's FlowPath.
        If Not _bFound Then
            _flowPathComboBox.SelectedIndex = 0
        End If

        ' With a single choice there is nothing to pick, so the combo box is disabled. For
        ' example, one flow path shows that path greyed out, while two or more paths leave the box
        ' editable.
        If _flowPathComboBox.Items.Count < 2 Then
            _flowPathComboBox.Enabled = False
        Else
            _flowPathComboBox.Enabled = True
        End If


    End Sub
#End Region

#Region "Contact Time Methods"
    ''' <summary>
    ''' Each Get/Enter method below copies one model property into its control. Numeric values pass
    ''' through CStr here and are parsed back with CInt in the matching TextChanged handler.
    ''' </summary>
    Private Sub GetContactTimeValue()
        _contactTimeTextBox.Text = CStr(_otherReference.ContactTime)
    End Sub

    Private Sub GetContactTime2Value()
        _contactTime2TextBox.Text = CStr(_otherReference.ContactTime2)
    End Sub
#End Region

#Region "Dissociation Time Methods"
    Private Sub GetDissociationTimeValue()
        _dissociationTimeTextBox.Text = CStr(_otherReference.DissociationTime)
    End Sub
#End Region

#Region "Predip Methods"
    Private Sub EnterPredip()
        _predipCheckBox.Checked = _otherReference.Predip
    End Sub

    Private Sub EnterPredip2()
        _predip2CheckBox.Checked = _otherReference.Predip2
    End Sub
#End Region

#Region "Mix With"
    Private Sub GetMixWithOption()
        _mixCheckBox.Checked = _otherReference.UseMix
        ' The mix panel's enabled state follows the UseMix option, so its inner fields cannot be
        ' edited while mixing is off.
        _mixPanel.Enabled = _mixCheckBox.Checked
    End Sub

    Private Sub GetMixWithSolution()
        _mixWithSolutionTextBox.Text = _otherReference.MixWithSolution
    End Sub

    Private Sub GetMixWithFraction()
        _mixWithFractionTextBox.Text = CStr(_otherReference.MixWithFraction)
    End Sub

    ''' <summary>
    ''' The period textbox is enabled only when the option is on. The same rule, a checkbox gating
    ''' its textbox, is used for the stabilization period and the extra wash below.
    ''' </summary>
    Private Sub GetMixStabilizationPeriodOption()
        _mixWithStabilizationPeriodCheckBox.Checked = _otherReference.UseMixStabilizationPeriod

        If _mixWithStabilizationPeriodCheckBox.Checked Then
            _mixWithStabilizationPeriodTextBox.Enabled = True
        Else
            _mixWithStabilizationPeriodTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetMixStabilizationPeriodValue()
        _mixWithStabilizationPeriodTextBox.Text = CStr(_otherReference.MixStabilizationPeriod)
    End Sub
#End Region

#Region "Wash Methods"
    ''' <summary>
    ''' Mirrors the option into the checkbox and enables the period textbox only when it is set. The
    ''' value itself is loaded separately by GetStabilizationPeriodValue.
    ''' </summary>
    Private Sub GetStabilizationPeriodOption()
        _stabilizationAfterCheckBox.Checked = _otherReference.UseStabilizationPeriod

        If _stabilizationAfterCheckBox.Checked Then
            _stabilizationAfterTextBox.Enabled = True
        Else
            _stabilizationAfterTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetStabilizationPeriodValue()
        _stabilizationAfterTextBox.Text = CStr(_otherReference.StabilizationPeriod)
    End Sub

    Private Sub GetExtraWashOption()
        _extraWashCheckBox.Checked = _otherReference.UseExtraWash

        If _extraWashCheckBox.Checked Then
            _extraWashTextBox.Enabled = True
        Else
            _extraWashTextBox.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' ExtraWashWith is text, not a number. Its textbox is therefore filtered by the solution name
    ''' key check rather than the numeric one.
    ''' </summary>
    Private Sub GetExtraWashValue()
        _extraWashTextBox.Text = _otherReference.ExtraWashWith
    End Sub
#End Region

#Region "Sample Name Methods"
    ''' <summary>
    ''' The name is put into the textbox even when it is variable. CheckVariableStatus then hides
    ''' this textbox behind the variable label.
    ''' </summary>
    Private Sub EnterSampleName()
        _solutionNameTextBox.Text = _otherReference.SolutionName
    End Sub
#End Region

#Region "Sample Name 2 Methods"
    Private Sub EnterSolutionName2()
        _solution2TextBox.Text = _otherReference.SolutionName2
    End Sub
#End Region

#End Region

#Region "UI and Validation"
    ''' <summary>
    ''' Lays the panel out from the model's flags. For each field marked variable, the input and its
    ''' unit label are hidden and a variable label is placed at the textbox's spot; otherwise the
    ''' input is shown and the label hidden. Options that are off leave their textbox visible but
    ''' disabled. Finally, the CoInject branch shows or hides the second set of fields, moves the
    ''' wash panel and relabels the first set. The method only reads the model and writes no model
    ''' properties.
    ''' </summary>
    Private Sub CheckVariableStatus()
        'Sample Name & Mix With sample
        If _otherReference.IsSolutionNameVariable Then
            'Show label that the value is variable
            _solutionVariableLabel.Left = _solutionNameTextBox.Left
            ' The label takes the hidden textbox's left edge and sits 4 pixels below its top.
            _solutionVariableLabel.Top = _solutionNameTextBox.Top + 4

            'Hide textbox
            _solutionNameTextBox.Visible = False

            'Show Variable label
            _solutionVariableLabel.Visible = True
        Else
            'Hide label that the value is variable
            'Show textbox
            _solutionNameTextBox.Visible = True

            'Hide Variable label
            _solutionVariableLabel.Visible = False

        End If

        'FlowRate
        If _otherReference.IsFlowRateVariable Then
            'Hide textbox
            _flowRateTextBox.Visible = False

            'Show Variable laber
            _flowRateVariableLabel.Visible = True
            ' The unit label is hidden together with the textbox, so no unit appears beside the
            ' variable label.
            _flowRateUnitLabel.Visible = False
        Else
            'Show textbox
            _flowRateTextBox.Visible = True
            _flowRateUnitLabel.Visible = True

            'Hide Variable laber
            _flowRateVariableLabel.Visible = False
        End If

        'Contact Time
        If _otherReference.IsContactTimeVariable Then
            'Hide textbox
            _contactTimeTextBox.Visible = False
            _contactTimeUnitLabel.Visible = False

            'Show Variable laber
            _contactTimeVariableLabel.Visible = True
        Else
            'Show textbox
            _contactTimeTextBox.Visible = True
            _contactTimeUnitLabel.Visible = True

            'Hide Variable laber
            _contactTimeVariableLabel.Visible = False
        End If

        'Location depending of coinject
        _flowRateLabel.Location = New System.Drawing.Point(8, 148)
        ' The flow rate and flow path rows get the same fixed coordinates in both layouts; only
        ' the contact time row moves with _coInject.
        _flowRateTextBox.Location = New System.Drawing.Point(72, 144)
        _flowRateUnitLabel.Location = New System.Drawing.Point(105, 148)
        _flowRateVariableLabel.Location = New System.Drawing.Point(72, 148)

        _flowPathLabel.Location = New System.Drawing.Point(8, 180)
        _flowPathComboBox.Location = New System.Drawing.Point(72, 176)

        ' In CoInject the contact time row moves up into the right-hand column, at x 240 to 330
        ' and y 48 to 52. Otherwise it stays in the left column, at x 8 to 114 and y 76 to 84.
        If _coInject Then
            _contactTimeLabel.Location = New System.Drawing.Point(240, 48)
            _contactTimeTextBox.Location = New System.Drawing.Point(288, 48)
            _contactTimeUnitLabel.Location = New System.Drawing.Point(330, 50)
            _contactTimeVariableLabel.Location = New System.Drawing.Point(288, 52)
        Else
            _contactTimeLabel.Location = New System.Drawing.Point(8, 76)
            _contactTimeTextBox.Location = New System.Drawing.Point(72, 80)
            _contactTimeUnitLabel.Location = New System.Drawing.Point(114, 79)
            _contactTimeVariableLabel.Location = New System.Drawing.Point(72, 84)
        End If

        'Tab index
        _contactTimeLabel.TabIndex = 5
        ' Tab order is chained from 5: label 5, textbox 6, unit label 7, variable label 8,
        ' whichever position the row takes.
        _contactTimeTextBox.TabIndex = _contactTimeLabel.TabIndex + 1
        _contactTimeUnitLabel.TabIndex = _contactTimeTextBox.TabIndex + 1
        _contactTimeVariableLabel.TabIndex = _contactTimeUnitLabel.TabIndex + 1

        _dissociationTimeLabel.Visible = True

        'Dissociation Time
        If _otherReference.IsDissociationTimeVariable Then

            'Show label that the value is variable
            _dissociationTimeVariableLabel.Left = _dissociationTimeTextBox.Left
            _dissociationTimeVariableLabel.Top = _dissociationTimeTextBox.Top + 4

            'Hide Textbox
            _dissociationTimeTextBox.Visible = False
            _dissociationTimeUnitLabel.Visible = False

            'Show Variable label
            _dissociationTimeVariableLabel.Visible = True
        Else
            'Show Textbox
            _dissociationTimeTextBox.Visible = True
            _dissociationTimeUnitLabel.Visible = True

            'Hide Variable label
            _dissociationTimeVariableLabel.Visible = False
        End If

        'Mix With Options
        If _otherReference.UseMix Then

            'Mix with sample
            If _otherReference.IsMixWithSolutionVariable Then
                'Show label that the value is variable
                _mixWithSolutionVariableLabel.Left = _mixWithSolutionTextBox.Left
                _mixWithSolutionVariableLabel.Top = _mixWithSolutionTextBox.Top + 4

                'Hide textbox
                _mixWithSolutionTextBox.Visible = False

                'Show Variable label
                _mixWithSolutionVariableLabel.Visible = True
            Else
                'Hide label that the value is variable
                'Show textbox
                _mixWithSolutionTextBox.Visible = True
                _mixWithSolutionTextBox.Enabled = True

                'Hide Variable label
                _mixWithSolutionVariableLabel.Visible = False
            End If

            'Mix with fraction controls
            If _otherReference.IsMixWithFractionVariable Then
                'Show label that the value is variable
                _mixWithFractionVariableLabel.Left = _mixWithFractionTextBox.Left
                _mixWithFractionVariableLabel.Top = _mixWithFractionTextBox.Top + 4

                'Hide textbox
                _mixWithFractionTextBox.Visible = False
                _mixWithFractionUnitLabel.Visible = False

                'Show Variable label
                _mixWithFractionVariableLabel.Visible = True
            Else
                'Show textbox
                _mixWithFractionTextBox.Visible = True
                _mixWithFractionUnitLabel.Visible = True
                _mixWithFractionTextBox.Enabled = True

                'Hide Variable label
                _mixWithFractionVariableLabel.Visible = False
            End If

            'Stabilization period after mix controls
            If _otherReference.UseMixStabilizationPeriod Then
                ' The period's variable flag is checked only when the stabilization-after-mix
                ' option is on. With the option off, the textbox stays visible but disabled,
                ' whatever the flag says.
                If _otherReference.IsMixStabilizationPeridodVariable Then
                    'Show label that the value is variable
                    _mixWithStabilizationPeriodVariableLabel.Left = _mixWithStabilizationPeriodTextBox.Left
                    ' The offset here is 2 pixels, against 4 for most other variable labels.
                    _mixWithStabilizationPeriodVariableLabel.Top = _mixWithStabilizationPeriodTextBox.Top + 2

                    'Hide textbox
                    _mixWithStabilizationPeriodTextBox.Visible = False
                    'Hide Unit label
                    _mixWithStabilizationPeriodUnitLabel.Visible = False

                    'Show Variable label
                    _mixWithStabilizationPeriodVariableLabel.Visible = True
                Else
                    'Show textbox
                    _mixWithStabilizationPeriodTextBox.Visible = True
                    _mixWithStabilizationPeriodTextBox.Enabled = True
                    'Show Unit label
                    _mixWithStabilizationPeriodUnitLabel.Visible = True

                    'Hide Variable label
                    _mixWithStabilizationPeriodVariableLabel.Visible = False
                End If
            Else
                'Show textbox (not enabled)
                _mixWithStabilizationPeriodTextBox.Visible = True
                _mixWithStabilizationPeriodTextBox.Enabled = False
                'Show Unit label
                _mixWithStabilizationPeriodUnitLabel.Visible = True

                'Hide Variable label
                _mixWithStabilizationPeriodVariableLabel.Visible = False
            End If

            'Show stabilization period after mix checkbox 
            _mixWithStabilizationPeriodCheckBox.Enabled = True

        Else
            'UseMixOption Disabled :

            'Disable mix panel
            _mixPanel.Enabled = False

            'Mix with sample
            _mixWithSolutionTextBox.Visible = True
            ' With mixing off, the variable labels are hidden and each mix textbox is shown inside
            ' the disabled panel. The panel then shows plain values even for fields the model
            ' marks as variable.
            _mixWithSolutionVariableLabel.Visible = False

            'Mix with fraction controls
            _mixWithFractionTextBox.Visible = True
            _mixWithFractionVariableLabel.Visible = False

            'Stabilization period after mix controls
            _mixWithStabilizationPeriodTextBox.Visible = True
            _mixWithStabilizationPeriodUnitLabel.Visible = True
            _mixWithStabilizationPeriodTextBox.Enabled = False
            _mixWithStabilizationPeriodVariableLabel.Visible = False

        End If

        'Wash and stabilization period 
        _extraWashCheckBox.Visible = True
        ' Same gating as the mix period: the variable flag is consulted only when extra wash is
        ' on. Otherwise the textbox stays visible but disabled.
        If _otherReference.UseExtraWash Then

            If _otherReference.IsExtraWashVariable Then
                'Show label that the value is variable
                _extraWashVariableLabel.Left = _extraWashTextBox.Left
                _extraWashVariableLabel.Top = _extraWashTextBox.Top + 2

                'Hide textbox
                _extraWashTextBox.Visible = False

                'Show Variable label
                _extraWashVariableLabel.Visible = True
            Else
                'Show textbox
                _extraWashTextBox.Visible = True
                _extraWashTextBox.Enabled = True


                'Hide Variable label
                _extraWashVariableLabel.Visible = False
            End If
        Else
            'Show textbox
            _extraWashTextBox.Visible = True
            _extraWashTextBox.Enabled = False

            'Hide Variable label
            _extraWashVariableLabel.Visible = False
        End If

        _stabilizationAfterCheckBox.Visible = True
        ' The stabilization period follows the same rule, and its unit label is hidden only in the
        ' variable case.
        If _otherReference.UseStabilizationPeriod Then

            If _otherReference.IsStabilizationPeriodVariable Then
                'Show label that the value is variable
                _stabilizationPeriodVariableLabel.Left = _stabilizationAfterTextBox.Left
                _stabilizationPeriodVariableLabel.Top = _stabilizationAfterTextBox.Top + 4

                'Hide textbox
                _stabilizationAfterTextBox.Visible = False
                _stabilizationPeriodUnitLabel.Visible = False

                'Show Variable label
                _stabilizationPeriodVariableLabel.Visible = True
            Else
                'Show textbox
                _stabilizationAfterTextBox.Visible = True
                _stabilizationAfterTextBox.Enabled = True
                _stabilizationPeriodUnitLabel.Visible = True

                'Hide Variable label
                _stabilizationPeriodVariableLabel.Visible = False
            End If
        Else
            'Show textbox
            _stabilizationAfterTextBox.Visible = True
            _stabilizationAfterTextBox.Enabled = False
            _stabilizationPeriodUnitLabel.Visible = True

            'Hide Variable label
            _stabilizationPeriodVariableLabel.Visible = False
        End If

        _predipCheckBox.Visible = True
        'CoInject Settings
        If _coInject Then
            ' CoInject hides the whole mix section, including the mix checkbox.
            _mixCheckBox.Visible = False
            _mixPanel.Visible = False
            ' The wash and stabilization panel moves up into the slot the hidden mix panel
            ' occupied, closing the gap.
            _washAndStabilizationControlsPanel.Top = _mixPanel.Top

            'Sample name 2, contact time 2 and predip 2
            _solution2Label.Visible = True
            _contactTime2Label.Visible = True
            _predip2CheckBox.Visible = True

            'Sample name 2
            If _otherReference.IsSolutionName2Variable Then
                'Show label that the value is variable
                _solution2VariableLabel.Left = _solution2TextBox.Left
                _solution2VariableLabel.Top = _solution2TextBox.Top + 4

                'Hide textbox
                _solution2TextBox.Visible = False

                'Show Variable label
                _solution2VariableLabel.Visible = True
            Else
                'Show textbox
                _solution2TextBox.Visible = True

                'Hide Variable label
                _solution2VariableLabel.Visible = False
            End If

            'Contact time 2
            If _otherReference.IsContactTime2Variable Then
                'Show label that the value is variable
                _contactTime2VariableLabel.Left = _contactTime2TextBox.Left
                _contactTime2VariableLabel.Top = _contactTime2TextBox.Top + 4

                'Hide textbox
                _contactTime2TextBox.Visible = False

                'Show Variable label
                _contactTime2VariableLabel.Visible = True

                _contactTime2UnitLabel.Visible = False
            Else
                'Show textbox
                _contactTime2TextBox.Visible = True

                'Hide Variable label
                _contactTime2VariableLabel.Visible = False

                _contactTime2UnitLabel.Visible = True
            End If

            ' The first set is relabelled with "1" so it pairs with the second set. The ampersands
            ' keep Alt+O, Alt+T and Alt+P as access keys.
            _solutionLabel.Text = "S&olution 1:"
            'Contact time
            _contactTimeLabel.Text = "Contact &time 1:"

            'Predip
            _predipCheckBox.Text = "&Predip 1"

        Else
            _mixCheckBox.Visible = True
            _mixPanel.Visible = True
            ' Outside CoInject the wash panel sits directly below the mix panel. All second-set
            ' controls, including their variable and unit labels, are hidden whatever their
            ' variable flags say.
            _washAndStabilizationControlsPanel.Top = _mixPanel.Bottom
            _solution2Label.Visible = False
            _solution2TextBox.Visible = False
            _solution2VariableLabel.Visible = False
            _contactTime2Label.Visible = False
            _contactTime2TextBox.Visible = False
            _contactTime2VariableLabel.Visible = False
            _contactTime2UnitLabel.Visible = False
            _predip2CheckBox.Visible = False

            _solutionLabel.Text = "S&olution:"
            'Contact time
            _contactTimeLabel.Text = "Contact &time:"

            'Predip
            _predipCheckBox.Text = "&Predip"
        End If




    End Sub

    'default key check method
    Private Function VerifyNumericalKeyPressed(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        ' Codes 22, 3 and 24 are the characters Ctrl+V, Ctrl+C and Ctrl+X produce in KeyPress. A
        ' paste goes through only if the clipboard text passes IsNumeric, so "12" is accepted and
        ' "ab" beeps. IsNumeric is looser than the typed-key rule, so CInt in the TextChanged
        ' handler has the final say.
        If e.KeyChar = ChrW(22) Then
            'Handle the ctrl + v here.
            If Not IsNumeric(CStr(CType(Clipboard.GetDataObject(), DataObject).GetData(DataFormats.Text))) Then
                e.Handled = True
                Beep()
            End If
            ' This branch and the other control-key branches return False; True comes back only
            ' for an accepted digit.
            Return False
        ElseIf (e.KeyChar = ChrW(3)) Or (e.KeyChar = ChrW(24)) Then
            'Handle the ctrl + c,  ctrl + x here.
            Return False
        ElseIf (e.KeyChar = ChrW(Keys.Back)) Or (e.KeyChar = vbTab) Or (e.KeyChar = vbCr) Then
            ' Backspace, Tab and Enter pass through unchanged, so editing and navigation keep
            ' working.
            Return False
        ElseIf Not Char.IsNumber(e.KeyChar) Then
            'allow only numbers
            e.Handled = True
            ' Any non-digit, such as "-", "." or a letter, is swallowed with a beep. Only unsigned
            ' whole numbers can therefore be typed.
            Beep()
            Return False
        Else
            'accept all other keys
            Return True
        End If
    End Function

    'check only that ctrl + c & ctrl + x are not pressen + valid name
    Private Function CommonKeyCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        ' Returns False for Ctrl+C, Ctrl+V, Ctrl+X, Backspace, Tab and Enter, so the caller skips
        ' name validation for them. Any other character returns True and gets checked.
        If (e.KeyChar = ChrW(3)) Or (e.KeyChar = ChrW(22)) Or _
                (e.KeyChar = ChrW(24)) Or (e.KeyChar = ChrW(Keys.Back)) Or _
                (e.KeyChar = vbTab) Or (e.KeyChar = vbCr) Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "User Control Events"
    ''' <summary>
    ''' Writes the chosen purpose's key to the model. The model's PurposeChanged event then drives
    ''' the relayout, so this handler touches no other control itself.
    ''' </summary>
    Private Sub PurposeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _purposeComboBox.SelectedIndexChanged
        Dim _intSelectedIndex As Int32
        Dim _sNewPurpose As String

        Try
            ' Skipped while Initialize or a model event is filling the combo box, so that only a
            ' user's pick reaches the model.
            If Not _uiUpdateInProgress Then
                _intSelectedIndex = _purposeComboBox.SelectedIndex
                _sNewPurpose = CStr(CType(_purposeComboBox.Items.Item(_intSelectedIndex), ComboBoxItemData).itemData)
                _otherReference.Purpose = _sNewPurpose
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "BO Events"
    ''' <summary>
    ''' Each model-event handler below follows the same pattern: raise _uiUpdateInProgress, copy the
    ''' changed property into its control, then lower the flag. The TextChanged or CheckedChanged
    ''' fired by that copy is therefore not sent back to the model.
    ''' </summary>
    Private Sub _otherReference_Solution2Changed() Handles _otherReference.Solution2Changed
        Try
            _uiUpdateInProgress = True
            EnterSolutionName2()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_SolutionChanged() Handles _otherReference.SolutionChanged
        Try
            _uiUpdateInProgress = True
            EnterSampleName()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_ContactTimeChanged() Handles _otherReference.ContactTimeChanged
        Try
            _uiUpdateInProgress = True
            GetContactTimeValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_ContactTime2Changed() Handles _otherReference.ContactTime2Changed
        Try
            _uiUpdateInProgress = True
            GetContactTime2Value()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_DissociationTimeChanged() Handles _otherReference.DissociationTimeChanged
        Try
            _uiUpdateInProgress = True
            GetDissociationTimeValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_ExtraWashWithChanged() Handles _otherReference.ExtraWashWithChanged
        Try
            _uiUpdateInProgress = True
            GetExtraWashValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_FlowRateChanged() Handles _otherReference.FlowRateChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowRateValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' A purpose change affects several fields, so the combo selection and CoInject layout, the
    ''' command variable list and the flow path choices are all reloaded.
    ''' </summary>
    Private Sub _otherReference_PurposeChanged() Handles _otherReference.PurposeChanged
        Try
            _uiUpdateInProgress = True
            GetPurposeValue()

            'The following values are related to purposes : they must be initialized again.
            _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables())
            ' The list is loaded before the selection, because EnterFlowPath picks from the items
            ' that ListFlowPathValues loads.
            ListFlowPathValues()
            EnterFlowPath()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        Finally
            ' Lowered in Finally, so the flag is cleared even when one of the reloads throws.
            _uiUpdateInProgress = False
        End Try
    End Sub

    Private Sub _otherReference_StabilizationPeriodChanged() Handles _otherReference.StabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetStabilizationPeriodValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the option state and its value, then rebuilds the command variable list from the
    ''' model so it matches the new option. CheckVariableStatus is not called here; it runs when the
    ''' model or the list raises VariableStatusChanged.
    ''' </summary>
    Private Sub _otherReference_UseExtraWashChanged() Handles _otherReference.UseExtraWashChanged
        Try
            _uiUpdateInProgress = True
            GetExtraWashOption()
            GetExtraWashValue()
            _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the extra wash toggle, applied to the stabilization period.
    ''' </summary>
    Private Sub _otherReference_UseStabilizationPeriodChanged() Handles _otherReference.UseStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetStabilizationPeriodOption()
            GetStabilizationPeriodValue()
            _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_MixWithFractionChanged() Handles _otherReference.MixWithFractionChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithFraction()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_MixWithSolutionChanged() Handles _otherReference.MixWithSolutionChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithSolution()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only the period value. The enabled state of its textbox is reloaded by the
    ''' UseMixStabilizationPeriodChanged handler below.
    ''' </summary>
    Private Sub _otherReference_MixStabiliationPeriodChanged() Handles _otherReference.MixStabiliationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetMixStabilizationPeriodValue()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the option state before the value, then rebuilds the command variable list like the
    ''' other option toggles.
    ''' </summary>
    Private Sub _otherReference_UseMixStabilizationPeriodChanged() Handles _otherReference.UseMixStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetMixStabilizationPeriodOption()
            GetMixStabilizationPeriodValue()
            _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_PredipChanged() Handles _otherReference.PredipChanged
        Try
            _uiUpdateInProgress = True
            EnterPredip()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _otherReference_Predip2Changed() Handles _otherReference.Predip2Changed
        Try
            _uiUpdateInProgress = True
            EnterPredip2()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turning mixing on or off reloads the whole mix section before rebuilding the command
    ''' variable list. That covers the checkbox, solution, fraction, and the nested stabilization
    ''' option and value.
    ''' </summary>
    Private Sub _otherReference_useMixChanged() Handles _otherReference.useMixChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithOption()
            GetMixWithSolution()
            GetMixWithFraction()
            GetMixStabilizationPeriodOption()
            GetMixStabilizationPeriodValue()
            _commandsVariableList.Initialize(_otherReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "TextBox Events"

    ''' <summary>
    ''' The numeric TextChanged handlers share one rule: parse the text with CInt and store it in
    ''' the model. If the parse or the model setter throws, the model's current value is put back.
    ''' For example, clearing the contact time box makes CInt("") throw, so the text returns to the
    ''' stored value, such as "30".
    ''' </summary>
    Private Sub ContactTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    ' A value beyond the Int32 range, such as "99999999999", also fails CInt and
                    ' is reset the same way.
                    _otherReference.ContactTime = CInt(_contactTimeTextBox.Text)
                Catch ex As Exception
                    'reset original value
                    GetContactTimeValue()
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub ContactTime2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _contactTime2TextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    _otherReference.ContactTime2 = CInt(_contactTime2TextBox.Text)
                Catch ex As Exception
                    'reset original value
                    GetContactTime2Value()
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub DissociationTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dissociationTimeTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    _otherReference.DissociationTime = CInt(_dissociationTimeTextBox.Text)
                Catch ex As Exception
                    'reset original value
                    GetDissociationTimeValue()
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub StabilizationAfterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stabilizationAfterTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    _otherReference.StabilizationPeriod = CInt(_stabilizationAfterTextBox.Text)
                Catch ex As Exception
                    ' Resetting the text fires this handler again with the flag down. The restored
                    ' number parses cleanly and is stored back unchanged.
                    _stabilizationAfterTextBox.Text = CStr(_otherReference.StabilizationPeriod)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ExtraWashTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                ' Stored as typed, with no conversion. Characters are filtered beforehand by the
                ' solution name key check.
                _otherReference.ExtraWashWith = _extraWashTextBox.Text
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _mixWithStabilizationPeriodTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithStabilizationPeriodTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    _otherReference.MixStabilizationPeriod = CInt(_mixWithStabilizationPeriodTextBox.Text)
                Catch ex As Exception
                    _mixWithStabilizationPeriodTextBox.Text = CStr(_otherReference.MixStabilizationPeriod)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "CheckBox Events"
    ''' <summary>
    ''' Checkbox handlers only forward the new state. Enabling the related textbox happens when the
    ''' model's matching Use...Changed event reloads the option.
    ''' </summary>
    Private Sub StabilizationAfterCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stabilizationAfterCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.UseStabilizationPeriod = _stabilizationAfterCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ExtraWashCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.UseExtraWash = _extraWashCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub mixCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                ' Assigning UseMix raises the model's useMixChanged event, whose handler refreshes
                ' the mix section and the command variable list.
                _otherReference.UseMix() = _mixCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _mixWithStabilizationPeriodCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithStabilizationPeriodCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.UseMixStabilizationPeriod = _mixWithStabilizationPeriodCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "Solution Events"
    ''' <summary>
    ''' Shared by both solution textboxes and by the mix solution and extra wash textboxes. Each
    ''' typed character is checked by building the name the textbox would hold and asking the model
    ''' whether it is valid; an invalid character is swallowed with a beep.
    ''' </summary>
    Private Sub _solutionNameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _solutionNameTextBox.KeyPress, _mixWithSolutionTextBox.KeyPress, _extraWashTextBox.KeyPress, _solution2TextBox.KeyPress
        Dim _sNameToCheck As String
        Dim _messageStringBuilder As StringBuilder
        Dim _textBoxSender As TextBox

        _messageStringBuilder = New StringBuilder
        _textBoxSender = CType(sender, TextBox)

        Try
            'Tab Char , Ctrl+b, etc...
            If Not CommonKeyCheck(sender, e) Then
                ' Control and clipboard keys bypass the name check.
                Exit Sub
            End If

            'If the selected text is the same as the whole text, then the name to compare 
            'is not the text in textbox, but only the char pressed (Ex: abc is whole texte
            'in textbox and abc is selected, and key a is pressed, then compare only with "a")
            If _textBoxSender.SelectedText.Equals(_textBoxSender.Text) Then
                ' When the whole text is selected, the key replaces it, so only the key is
                ' checked. An empty textbox also lands here, because an empty selection equals an
                ' empty text: typing "a" into an empty box checks "a".
                _sNameToCheck = CStr(e.KeyChar)
            Else
                ' Otherwise the key is taken to land after the existing text, whatever the caret
                ' position or partial selection. For example, with "ab" and nothing selected,
                ' typing "c" checks "abc".
                _sNameToCheck = _textBoxSender.Text & CStr(e.KeyChar)
            End If

            'Check if name is valid 
            If Not _otherReference.VerifySolutionName(_sNameToCheck, _messageStringBuilder) Then
                ' Marking the key as handled keeps it out of the textbox.
                e.Handled = True
                Beep()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Name textboxes write their text straight to the model. The model's SolutionChanged event
    ''' then reloads the textbox under the flag.
    ''' </summary>
    Private Sub _solutionNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solutionNameTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.SolutionName = _solutionNameTextBox.Text
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _solution2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solution2TextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.SolutionName2 = _solution2TextBox.Text
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _mixWithSolutionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithSolutionTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.MixWithSolution = _mixWithSolutionTextBox.Text
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "Flow Rate TextBox"
    Private Sub _flowRateTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowRateTextBox.TextChanged
        Dim _iNewValue As Int32

        Try
            If Not _uiUpdateInProgress Then
                Try
                    ' Parsed into a local first, so a failed parse leaves the model untouched and
                    ' falls through to the reset below.
                    _iNewValue = CInt(_flowRateTextBox.Text)
                    _otherReference.FlowRate = _iNewValue
                Catch ex As Exception
                    ' Writes the model's current rate back into the box. The resulting TextChanged
                    ' re-parses it and stores the same value.
                    _flowRateTextBox.Text = CStr(_otherReference.FlowRate)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Same parse-or-restore rule as the other numeric boxes, applied to the mix fraction.
    ''' </summary>
    Private Sub _mixWithFractionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithFractionTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    _otherReference.MixWithFraction = CInt(_mixWithFractionTextBox.Text)
                Catch ex As Exception
                    _mixWithFractionTextBox.Text = CStr(_otherReference.MixWithFraction)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One key filter serves all seven numeric textboxes. Keys are blocked through e.Handled, which
    ''' is set inside VerifyNumericalKeyPressed.
    ''' </summary>
    Private Sub NumericalTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _mixWithFractionTextBox.KeyPress, _flowRateTextBox.KeyPress, _contactTimeTextBox.KeyPress, _contactTime2TextBox.KeyPress, _dissociationTimeTextBox.KeyPress, _mixWithStabilizationPeriodTextBox.KeyPress, _stabilizationAfterTextBox.KeyPress
        Try
            VerifyNumericalKeyPressed(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Variable changes on the model side re-run the layout.
    ''' </summary>
    Private Sub _otherReference_VariableStatusChanged() Handles _otherReference.VariableStatusChanged
        Try
            CheckVariableStatus()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _predipCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _predipCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.Predip = _predipCheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _predip2CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _predip2CheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _otherReference.Predip2 = _predip2CheckBox.Checked
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _flowPathComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowPathComboBox.SelectedIndexChanged
        Try
            If Not _uiUpdateInProgress Then
                ' The chosen string is written as the FlowPath. The items are the strings loaded
                ' by ListFlowPathValues.
                _otherReference.FlowPath = CStr(_flowPathComboBox.Items.Item(_flowPathComboBox.SelectedIndex))
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reselects the model's flow path under the flag, and Finally lowers the flag even on error.
    ''' </summary>
    Private Sub _otherReference_FlowPathChanged() Handles _otherReference.FlowPathChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowPath()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

#Region "Variable Status Changed"
    ''' <summary>
    ''' A second trigger for the layout: a variable status change made through the command variable
    ''' list.
    ''' </summary>
    Private Sub _commandsVariableList_VariableStatusChanged() Handles _commandsVariableList.VariableStatusChanged
        Try
            CheckVariableStatus()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "User Defined Columns Control Events"
    ''' <summary>Predefined column selected for adding</summary>
    ''' <param name="predefinedColumnName">Column to add</param>
    Private Sub MyUserDefinedColumnsControl_AddColumn(ByVal predefinedColumnName As String) Handles MyUserDefinedColumnsControl.AddColumn
        ' The model is changed first and the list view is then reloaded from it, so the view
        ' reflects what the model actually holds after the add.
        Try
            'Business Object
            _otherReference.AddPredefinedColumns(predefinedColumnName)
            'GUI
            MyUserDefinedColumnsControl.UpdateListView(_otherReference.GetUserDefinedColumns)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>User defined column selected for removing</summary>
    ''' <param name="columnName">Column to remove</param>
    Private Sub MyUserDefinedColumnsControl_RemoveColumn(ByVal columnName As String) Handles MyUserDefinedColumnsControl.RemoveColumn
        ' Same order as adding: delete the column in the model, then redraw the view from the
        ' model's columns.
        Try
            'Business Object
            _otherReference.DeleteUserDefinedColumn(columnName)
            'GUI
            MyUserDefinedColumnsControl.UpdateListView(_otherReference.GetUserDefinedColumns)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>New column entered (not in predefined list)</summary>
    ''' <param name="columnName">Column name to add</param>
    ''' <param name="dataValueType">Data type for the column</param>
    Private Sub MyUserDefinedColumnsControl_NewColumn(ByVal columnName As String, ByVal dataValueType As UserDefinedColumnsControl.dataTypeValue) Handles MyUserDefinedColumnsControl.NewColumn
        Try
            Dim _message As String

            _message = ""
            'Business Object
            If Not _otherReference.AddUsersDefinedColumn(columnName, dataValueType, _message) Then
                ' A rejected column leaves the list unchanged. The model's message is shown as an
                ' information dialog captioned with the model's GuiName.
                MessageManager.Instance.ShowDialog(Me.ParentForm, _message, _otherReference.GuiName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
            Else
                'GUI
                MyUserDefinedColumnsControl.UpdateListView(_otherReference.GetUserDefinedColumns)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

End Class
