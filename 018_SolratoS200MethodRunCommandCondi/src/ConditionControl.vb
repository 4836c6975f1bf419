' Edits one Condition object through a grid of combo boxes, text boxes and a check box, and keeps
' the form and the condition in step in both directions. The constructor stores the condition and
' calls Initialize. Initialize fills every list from the condition's Get lists, selects the
' entries that match the condition's current values and lays out the controls with AlignControls.
' User edits travel back through the control event handlers, each of which writes one condition
' property. Changes raised by the condition travel forward through the WithEvents handlers, which
' reselect or retype one control. The shared _uiUpdateInProgress flag keeps control changes made
' by code from being written back to the condition.
Option Strict On
Option Explicit On

Imports Solrato.MethodRun.Util


''' <summary>
''' One instance edits exactly one Condition, fixed when it is constructed; no member here swaps in
''' a different condition afterwards.
''' </summary>
Public Class ConditionControl

    ''' <summary>
    ''' WithEvents lets the Handles clauses in the last region subscribe to the condition's change
    ''' events, and assigning this field in the constructor attaches them.
    ''' </summary>
    Private WithEvents _conditionReference As Condition
    ''' <summary>
    ''' True while code, not the user, is changing controls. Every control handler checks it and
    ''' skips writing to the condition, so an update from the model does not come back as a model
    ''' write.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean

    ''' <summary>
    ''' Brings the controls in line with the condition. The lists must be filled before any
    ''' selection, because SetComboBoxValue and EnterFlowPaths only search items that are already
    ''' present. The Fill methods append without clearing, so each choice appears once only when
    ''' this runs once on freshly designed controls.
    ''' </summary>
    Public Sub Initialize()
        ' Raised first so that the handlers ignore every SelectedIndexChanged, TextChanged and
        ' CheckedChanged fired by the fills and selections below.
        _uiUpdateInProgress = True

        FillResponseTypes()
        FillResponsAndConstantTypes()
        FillReportPoints()
        FillComparision()
        FillOffSet()
        FillLogicalOperator()
        ' Both action lists come from the same GetThenValues list, one call per box.
        FillThenStatement(_thenTrueComboBox)
        FillThenStatement(_thenFalseComboBox)
        FillFlowCells()

        ' The first row selects type, report point, flow cell and comparison; each call matches by
        ' the runtime type of the value passed, so the enum or id type chooses the branch in
        ' SetComboBoxValue.
        SetComboBoxValue(_conditionTypeComboBox1, _conditionReference.responseType1)
        SetComboBoxValue(_reportPointComboBox1, _conditionReference.reportPointId1)
        ' Flow paths are matched by text through EnterFlowPaths, because those boxes hold plain
        ' strings instead of ComboBoxItemData.
        EnterFlowPaths(_flowCellComboBox1)
        SetComboBoxValue(_comparisionComboBox1, _conditionReference.comparision1)

        ' Selecting the second operand type also switches between the constant text box and the
        ' report-point, flow-cell and offset controls, since SetComboBoxValue changes their
        ' visibility for _conditionTypeComboBox2.
        SetComboBoxValue(_conditionTypeComboBox2, _conditionReference.responseType2)
        SetComboBoxValue(_reportPointComboBox2, _conditionReference.reportPointId2)
        EnterFlowPaths(_flowCellComboBox2)

        SetComboBoxValue(_offSetTypeComboBox1, _conditionReference.offset)
        ' CStr renders the number as text; with the flag raised, the TextChanged handler does not
        ' parse it back into the condition.
        _offsetValueTextBox1.Text = CStr(_conditionReference.offsetValue)

        _constantValue1TextBox.Text = CStr(_conditionReference.constantValue)

        ' Setting Checked raises CheckedChanged, which the flag ignores; whether the additional
        ' panel is visible is decided by AlignControls further down.
        _additionalConditionCheckBox.Checked = _conditionReference.useAdditionalCondition

        SetComboBoxValue(_logicalOperatorComboBox, _conditionReference.logicalOperand)

        ' The third and fourth operand rows repeat the first two for the additional condition, and
        ' the fourth type selection toggles the second constant box in the same way.
        SetComboBoxValue(_conditionTypeComboBox3, _conditionReference.additionalResponseType1)
        SetComboBoxValue(_reportPointComboBox3, _conditionReference.additionalReportPointId1)
        EnterFlowPaths(_flowCellComboBox3)
        SetComboBoxValue(_comparisionComboBox2, _conditionReference.additionalcomparision1)

        SetComboBoxValue(_conditionTypeComboBox4, _conditionReference.additionalResponseType2)
        SetComboBoxValue(_reportPointComboBox4, _conditionReference.additionalReportPointId2)
        EnterFlowPaths(_flowCellComboBox4)

        SetComboBoxValue(_offSetTypeComboBox2, _conditionReference.additionalOffset)
        _offsetValueTextBox2.Text = CStr(_conditionReference.additionalOffsetValue)
        _constantValue2TextBox.Text = CStr(_conditionReference.AdditionalConstantValue)

        ' Selecting each action also shows or hides its stabilization-period text box and seconds
        ' label, depending on whether the action is stabilizationPeriod.
        SetComboBoxValue(_thenTrueComboBox, _conditionReference.thenTrueAction)
        SetComboBoxValue(_thenFalseComboBox, _conditionReference.thenFalseAction)

        _trueStabilizationPeriodTextBox.Text = CStr(_conditionReference.trueStabilizationPeriod)
        _falseStabilizationPeriodTextBox.Text = CStr(_conditionReference.falseStabilizationPeriod)
        ' Layout runs after the values are in place, so the useAdditionalCondition read inside it
        ' matches the check box just set.
        AlignControls()

        ' Lowered only once every control is set; from here on, changes to the controls are
        ' written to the condition.
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' The condition must not be Nothing, because AlignControls and Initialize read it directly
    ''' with no check.
    ''' </summary>
    Public Sub New(ByVal conditionReference As Condition)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _conditionReference = conditionReference
        ' The field is assigned before this call because AlignControls reads
        ' useAdditionalCondition. Initialize runs AlignControls again after the lists and
        ' selections are in place.
        AlignControls()
        ' Fill docking makes the control take the whole client area of its container.
        Me.Dock = DockStyle.Fill
        Initialize()

    End Sub

#Region " Initialize and fill UI Array "
    ''' <summary>
    ''' Places controls in rows. Each label sits at the top of its column with its input directly
    ''' below it, the next label starts 15 pixels right of the previous label's right edge, and each
    ''' new row starts 10 pixels below the lowest input of the row above. For example, with a label
    ''' height of 13, _ifLabel at Top 20 puts _conditionTypeComboBox1 at Top 33. The result depends
    ''' only on current control sizes and on useAdditionalCondition, so the method can be run again
    ''' whenever either changes.
    ''' </summary>
    Private Sub AlignControls()
        ' The group box takes this control's own Top and Left.
        Me._conditionGroupBox.Top = Me.Top
        Me._conditionGroupBox.Left = Me.Left
        Me._ifLabel.Left = 10
        Me._ifLabel.Top = 20
        Me._conditionTypeComboBox1.Top = Me._ifLabel.Top + Me._ifLabel.Height
        Me._conditionTypeComboBox1.Left = Me._ifLabel.Left
        Me._reportPointLabel1.Top = 20
        ' Columns chain off label widths, not combo widths, so a wider label pushes every later
        ' column in the row to the right.
        Me._reportPointLabel1.Left = Me._ifLabel.Left + Me._ifLabel.Width + 15
        Me._reportPointComboBox1.Top = Me._reportPointLabel1.Top + Me._reportPointLabel1.Height
        Me._reportPointComboBox1.Left = Me._reportPointLabel1.Left
        Me._flowCellLabel1.Top = 20
        Me._flowCellLabel1.Left = Me._reportPointLabel1.Left + Me._reportPointLabel1.Width + 15
        Me._flowCellComboBox1.Top = Me._flowCellLabel1.Top + Me._flowCellLabel1.Height
        Me._flowCellComboBox1.Left = Me._flowCellLabel1.Left
        Me._comparisionLabel.Top = Me._flowCellLabel1.Top
        Me._comparisionLabel.Left = Me._flowCellLabel1.Left + Me._flowCellLabel1.Width + 15
        Me._comparisionComboBox1.Top = Me._comparisionLabel.Top + Me._comparisionLabel.Height
        Me._comparisionComboBox1.Left = Me._comparisionLabel.Left

        ' The second row starts 10 pixels below the first row's comparison combo.
        Me._conditionTypeLabel2.Top = Me._comparisionComboBox1.Top + Me._comparisionComboBox1.Height + 10
        Me._conditionTypeLabel2.Left = Me._ifLabel.Left

        Me._conditionTypeComboBox2.Top = Me._conditionTypeLabel2.Top + Me._conditionTypeLabel2.Height
        Me._conditionTypeComboBox2.Left = Me._conditionTypeLabel2.Left
        Me._reportPointLabel2.Top = Me._conditionTypeLabel2.Top
        Me._reportPointLabel2.Left = Me._conditionTypeLabel2.Left + Me._conditionTypeLabel2.Width + 15

        Me._reportPointComboBox2.Top = Me._reportPointLabel2.Top + Me._reportPointLabel2.Height
        Me._reportPointComboBox2.Left = Me._reportPointLabel2.Left

        ' The constant text box shares the report-point combo's position. SetComboBoxValue makes
        ' only one of them visible at a time, depending on whether the second operand type is
        ' constant.
        Me._constantValue1TextBox.Top = Me._reportPointComboBox2.Top
        Me._constantValue1TextBox.Left = Me._reportPointComboBox2.Left

        Me._FlowCellLabel2.Top = Me._reportPointLabel2.Top
        Me._FlowCellLabel2.Left = Me._reportPointLabel2.Left + Me._reportPointLabel2.Width + 15
        Me._flowCellComboBox2.Top = Me._FlowCellLabel2.Top + Me._FlowCellLabel2.Height
        Me._flowCellComboBox2.Left = Me._FlowCellLabel2.Left
        Me._offSetLabel1.Top = Me._FlowCellLabel2.Top
        Me._offSetLabel1.Left = Me._FlowCellLabel2.Left + Me._FlowCellLabel2.Width + 15
        Me._offSetTypeComboBox1.Top = Me._offSetLabel1.Top + Me._offSetLabel1.Height
        Me._offSetTypeComboBox1.Left = Me._offSetLabel1.Left
        Me._offSetValueLabel1.Top = Me._offSetLabel1.Top
        Me._offSetValueLabel1.Left = Me._offSetLabel1.Left + Me._offSetLabel1.Width + 15
        Me._offsetValueTextBox1.Top = Me._offSetValueLabel1.Top + Me._offSetValueLabel1.Height
        Me._offsetValueTextBox1.Left = Me._offSetValueLabel1.Left

        ' The check box is placed 10 pixels below the second row's type combo.
        Me._additionalConditionCheckBox.Top = Me._conditionTypeComboBox2.Top + Me._conditionTypeComboBox2.Height + 10
        Me._additionalConditionCheckBox.Left = Me._conditionTypeComboBox2.Left

        ' The panel hangs directly under the check box, indented 2 pixels from the group box's
        ' left edge.
        Me.AdditionalConditionPanel.Top = Me._additionalConditionCheckBox.Top + Me._additionalConditionCheckBox.Height
        Me.AdditionalConditionPanel.Left = Me._conditionGroupBox.Left + 2

        ' From here on, positions are inside AdditionalConditionPanel, which holds the logical
        ' operator and the third and fourth operand rows; the panel's own coordinates start at Top
        ' 0.
        Me._logicalOperatorLabel.Top = 0
        Me._logicalOperatorLabel.Left = 10
        Me._logicalOperatorComboBox.Top = Me._logicalOperatorLabel.Top + Me._logicalOperatorLabel.Height
        Me._logicalOperatorComboBox.Left = Me._logicalOperatorLabel.Left
        Me._conditionTypeLabel3.Top = Me._logicalOperatorComboBox.Top + Me._logicalOperatorComboBox.Height + 10
        Me._conditionTypeLabel2.Left = Me._logicalOperatorLabel.Left

        Me._conditionTypeComboBox3.Top = Me._conditionTypeLabel3.Top + Me._conditionTypeLabel3.Height
        Me._conditionTypeComboBox3.Left = Me._conditionTypeLabel3.Left
        Me._reportPointLabel3.Top = Me._conditionTypeLabel3.Top
        Me._reportPointLabel3.Left = Me._conditionTypeLabel3.Left + Me._conditionTypeLabel3.Width + 15

        Me._reportPointComboBox3.Top = Me._reportPointLabel3.Top + Me._reportPointLabel3.Height
        Me._reportPointComboBox3.Left = Me._reportPointLabel3.Left

        Me._flowCellLabel3.Top = Me._reportPointLabel3.Top
        Me._flowCellLabel3.Left = Me._reportPointLabel3.Left + Me._reportPointLabel3.Width + 15
        Me._flowCellComboBox3.Top = Me._flowCellLabel3.Top + Me._flowCellLabel3.Height
        Me._flowCellComboBox3.Left = Me._flowCellLabel3.Left
        Me._comparisionLabel2.Top = Me._flowCellLabel3.Top
        Me._comparisionLabel2.Left = Me._flowCellLabel3.Left + Me._flowCellLabel3.Width + 15
        Me._comparisionComboBox2.Top = Me._comparisionLabel2.Top + Me._comparisionLabel2.Height
        Me._comparisionComboBox2.Left = Me._comparisionLabel2.Left

        ' The fourth row starts 10 pixels below the third row's comparison combo.
        Me._conditionTypeLabel4.Top = Me._comparisionComboBox2.Top + Me._comparisionComboBox2.Height + 10
        Me._conditionTypeLabel4.Left = Me._conditionTypeLabel2.Left

        Me._conditionTypeComboBox4.Top = Me._conditionTypeLabel4.Top + Me._conditionTypeLabel4.Height
        Me._conditionTypeComboBox4.Left = Me._conditionTypeLabel4.Left
        Me._reportPointLabel4.Top = Me._conditionTypeLabel4.Top
        Me._reportPointLabel4.Left = Me._conditionTypeLabel4.Left + Me._conditionTypeLabel4.Width + 15

        Me._reportPointComboBox4.Top = Me._reportPointLabel4.Top + Me._reportPointLabel4.Height
        Me._reportPointComboBox4.Left = Me._reportPointLabel4.Left

        ' The second constant box overlaps the fourth report-point combo under the same rule,
        ' driven by the fourth type combo.
        Me._constantValue2TextBox.Top = Me._reportPointComboBox4.Top
        Me._constantValue2TextBox.Left = Me._reportPointComboBox4.Left

        Me._flowCellLabel4.Top = Me._reportPointLabel4.Top
        Me._flowCellLabel4.Left = Me._reportPointLabel4.Left + Me._reportPointLabel4.Width + 15
        Me._flowCellComboBox4.Top = Me._flowCellLabel4.Top + Me._flowCellLabel4.Height
        Me._flowCellComboBox4.Left = Me._flowCellLabel4.Left
        Me._offsetLabel2.Top = Me._flowCellLabel4.Top
        Me._offsetLabel2.Left = Me._flowCellLabel4.Left + Me._flowCellLabel4.Width + 15
        ' In this row the offset combo and offset value box take their Top from the flow-cell
        ' combo instead of from their own labels.
        Me._offSetTypeComboBox2.Top = Me._flowCellComboBox4.Top
        Me._offSetTypeComboBox2.Left = Me._offsetLabel2.Left
        Me._offSetValueLabel2.Top = Me._offsetLabel2.Top
        Me._offSetValueLabel2.Left = Me._offsetLabel2.Left + Me._offsetLabel2.Width + 15
        Me._offsetValueTextBox2.Top = Me._flowCellComboBox4.Top
        Me._offsetValueTextBox2.Left = Me._offSetValueLabel2.Left

        Me._thenTrueLabel.Left = Me._ifLabel.Left
        ' With the additional condition in use, the action rows start below the panel. Otherwise
        ' the panel is hidden and they start 10 pixels below the check box, so no empty space is
        ' left where the panel was.
        If (Me._conditionReference.useAdditionalCondition = True) Then
            Me.AdditionalConditionPanel.Visible = True
            Me._thenTrueLabel.Top = Me.AdditionalConditionPanel.Top + Me.AdditionalConditionPanel.Height
        Else
            Me.AdditionalConditionPanel.Visible = False
            Me._thenTrueLabel.Top = Me._additionalConditionCheckBox.Top + Me._additionalConditionCheckBox.Height + 10
        End If
        ' The panel is sized to its lowest control, the second offset value box, plus a 20-pixel
        ' margin.
        Me.AdditionalConditionPanel.Height = Me._offsetValueTextBox2.Top + Me._offsetValueTextBox2.Height + 20
        Me._thenTrueComboBox.Top = Me._thenTrueLabel.Top + Me._thenTrueLabel.Height
        Me._thenTrueComboBox.Left = Me._thenTrueLabel.Left

        Me._thenFalseLabel.Top = Me._thenTrueComboBox.Top + Me._thenTrueLabel.Height + 10
        Me._thenFalseLabel.Left = Me._thenTrueLabel.Left

        Me._thenFalseComboBox.Top = Me._thenFalseLabel.Top + Me._thenFalseLabel.Height
        Me._thenFalseComboBox.Left = Me._thenFalseLabel.Left

        ' Each stabilization-period box sits 15 pixels right of its action combo, with the seconds
        ' label placed flush against the box's right edge.
        Me._trueStabilizationPeriodTextBox.Top = Me._thenTrueComboBox.Top
        Me._trueStabilizationPeriodTextBox.Left = Me._thenTrueComboBox.Left + Me._thenTrueComboBox.Width + 15
        Me._trueSecondsLabel.Top = Me._trueStabilizationPeriodTextBox.Top
        Me._trueSecondsLabel.Left = Me._trueStabilizationPeriodTextBox.Left + Me._trueStabilizationPeriodTextBox.Width

        Me._falseStabilizationPeriodTextBox.Top = Me._thenFalseComboBox.Top
        Me._falseStabilizationPeriodTextBox.Left = Me._thenFalseComboBox.Left + Me._thenFalseComboBox.Width + 15
        Me._falseSecondsLabel.Top = Me._falseStabilizationPeriodTextBox.Top
        Me._falseSecondsLabel.Left = Me._falseStabilizationPeriodTextBox.Left + Me._falseStabilizationPeriodTextBox.Width
    End Sub
    ''' <summary>
    ''' Fills the first and third operand type lists from GetResponseTypes. Each entry shows the
    ''' list Key and carries the Value, which the handlers cast to Condition.ResponseType. The same
    ''' ComboBoxItemData instance is added to both boxes.
    ''' </summary>
    Private Sub FillResponseTypes()

        ' DisplayMember names the ComboBoxItemData member that is shown as the item's text.
        Me._conditionTypeComboBox1.DisplayMember = "visibleData"
        Me._conditionTypeComboBox3.DisplayMember = "visibleData"
        Dim responseTypes As KeyValueList = Me._conditionReference.GetResponseTypes()

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To responseTypes.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(responseTypes.Item(i).Key)
            itemData.itemData = responseTypes.Item(i).Value
            Me._conditionTypeComboBox1.Items.Add(itemData)
            Me._conditionTypeComboBox3.Items.Add(itemData)
            ' Clearing the local variable does not affect the items already added, and each pass
            ' creates a new instance.
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Works like FillResponseTypes for the second and fourth type lists. Their list comes from
    ''' GetResponseAndConstantTypes, and choosing the constant entry swaps those rows to a constant
    ''' text box.
    ''' </summary>
    Private Sub FillResponsAndConstantTypes()

        Me._conditionTypeComboBox2.DisplayMember = "visibleData"
        Me._conditionTypeComboBox4.DisplayMember = "visibleData"
        Dim responseAndConstantTypes As KeyValueList = Me._conditionReference.GetResponseAndConstantTypes()

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To responseAndConstantTypes.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(responseAndConstantTypes.Item(i).Key)
            itemData.itemData = responseAndConstantTypes.Item(i).Value
            Me._conditionTypeComboBox2.Items.Add(itemData)
            Me._conditionTypeComboBox4.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Fills all four report-point lists. The mapping is the reverse of the other lists: the text
    ''' shown is the list Value and the item data is the Key. That Key is the report point id string
    ''' that the handlers store and that the String branch of SetComboBoxValue compares.
    ''' </summary>
    Private Sub FillReportPoints()

        Me._reportPointComboBox1.DisplayMember = "visibleData"
        Me._reportPointComboBox2.DisplayMember = "visibleData"
        Me._reportPointComboBox3.DisplayMember = "visibleData"
        Me._reportPointComboBox4.DisplayMember = "visibleData"
        Dim reportPoints As KeyValueList = Me._conditionReference.GetReportPoints()

        ' A Nothing list leaves all four report-point boxes empty instead of failing; the other
        ' Fill methods have no such check.
        If reportPoints Is Nothing Then
            Exit Sub
        End If

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To reportPoints.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(reportPoints.Item(i).Value)
            itemData.itemData = reportPoints.Item(i).Key
            Me._reportPointComboBox1.Items.Add(itemData)
            Me._reportPointComboBox2.Items.Add(itemData)
            Me._reportPointComboBox3.Items.Add(itemData)
            Me._reportPointComboBox4.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Both comparison lists share one set of entries, shown by Key and carrying the Value that the
    ''' handlers cast to Condition.ComparisionType.
    ''' </summary>
    Private Sub FillComparision()

        Me._comparisionComboBox1.DisplayMember = "visibleData"
        Me._comparisionComboBox2.DisplayMember = "visibleData"
        Dim comparision As KeyValueList = Me._conditionReference.GetComparisions()

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To comparision.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(comparision.Item(i).Key)
            itemData.itemData = comparision.Item(i).Value
            Me._comparisionComboBox1.Items.Add(itemData)
            Me._comparisionComboBox2.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' The offset type lists for both conditions are filled from GetOffsets. Each carries the Value
    ''' that the handlers cast to Condition.offsetType.
    ''' </summary>
    Private Sub FillOffSet()

        Me._offSetTypeComboBox1.DisplayMember = "visibleData"
        Me._offSetTypeComboBox2.DisplayMember = "visibleData"
        Dim offSets As KeyValueList = Me._conditionReference.GetOffsets()

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To offSets.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(offSets.Item(i).Key)
            itemData.itemData = offSets.Item(i).Value
            Me._offSetTypeComboBox1.Items.Add(itemData)
            Me._offSetTypeComboBox2.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Only one logical operator box exists, because it joins the main condition to the additional
    ''' one.
    ''' </summary>
    Private Sub FillLogicalOperator()

        Me._logicalOperatorComboBox.DisplayMember = "visibleData"
        Dim logicalOperands As KeyValueList = Me._conditionReference.GetLogicalOperands()

        Dim itemData As ComboBoxItemData

        Dim i As Integer
        For i = 0 To logicalOperands.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(logicalOperands.Item(i).Key)
            itemData.itemData = logicalOperands.Item(i).Value
            Me._logicalOperatorComboBox.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Fills the four flow-cell lists with plain strings rather than ComboBoxItemData, so
    ''' EnterFlowPaths and the flow-cell handlers read the items directly as text.
    ''' </summary>
    Private Sub FillFlowCells()
        Dim i As Integer
        For i = 0 To Me._conditionReference.GetCurrentFlowPathValues().Count - 1
            Me._flowCellComboBox1.Items.Add(CStr(Me._conditionReference.GetCurrentFlowPathValues()(i)))
            Me._flowCellComboBox2.Items.Add(CStr(Me._conditionReference.GetCurrentFlowPathValues()(i)))
            Me._flowCellComboBox3.Items.Add(CStr(Me._conditionReference.GetCurrentFlowPathValues()(i)))
            Me._flowCellComboBox4.Items.Add(CStr(Me._conditionReference.GetCurrentFlowPathValues()(i)))
        Next

        ' With fewer than two flow paths there is nothing to choose, so all four boxes are
        ' disabled. With exactly one path, EnterFlowPaths can still select it, but the user cannot
        ' change it. Two or more paths enable all four boxes.
        If (Me._flowCellComboBox1.Items.Count < 2) Then
            Me._flowCellComboBox1.Enabled = False
            Me._flowCellComboBox2.Enabled = False
            Me._flowCellComboBox3.Enabled = False
            Me._flowCellComboBox4.Enabled = False
        Else
            Me._flowCellComboBox1.Enabled = True
            Me._flowCellComboBox2.Enabled = True
            Me._flowCellComboBox3.Enabled = True
            Me._flowCellComboBox4.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' The target box is a parameter because the true and false action lists offer the same
    ''' choices.
    ''' </summary>
    Private Sub FillThenStatement(ByVal comboBoxObj As ComboBox)
        comboBoxObj.DisplayMember = "visibleData"
        Dim thenValues As KeyValueList = Me._conditionReference.GetThenValues()

        Dim itemData As ComboBoxItemData
        Dim i As Integer
        For i = 0 To thenValues.Count - 1
            itemData = New ComboBoxItemData
            itemData.visibleData = CStr(thenValues.Item(i).Key)
            itemData.itemData = thenValues.Item(i).Value
            comboBoxObj.Items.Add(itemData)
            itemData = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Selects the item whose stored data equals the given value, choosing how to compare from the
    ''' runtime type of the value: enums are compared as integers and strings with Equals. The loops
    ''' do not stop at a match, so if two items carry the same data the last one is selected. If
    ''' none match, the current selection stays. A Nothing value matches no branch and changes
    ''' nothing.
    ''' </summary>
    Private Sub SetComboBoxValue(ByVal currentComboBox As ComboBox, ByVal itemData As Object)
        Dim respType As Condition.ResponseType
        Dim compType As Condition.ComparisionType
        Dim thnStat As Condition.thenStatementType
        Dim logOpr As Condition.logicalOperandType
        Dim offSet As Condition.offsetType
        Dim reportPointId As String
        Dim i As Integer

        ' Response types also drive visibility, but only for the second and fourth type boxes.
        If TypeOf itemData Is Condition.ResponseType Then
            respType = CType(itemData, Condition.ResponseType)
            For i = 0 To currentComboBox.Items.Count - 1
                ' Both sides go through CInt, so an item carrying 2 matches a respType whose
                ' underlying value is 2, whatever numeric form the item data takes.
                If CInt(CType(currentComboBox.Items(i), ComboBoxItemData).itemData) = CInt(respType) Then
                    currentComboBox.SelectedIndex = i
                End If
            Next

            ' This visibility switch runs even when no item matched, because it depends only on
            ' respType.
            If currentComboBox Is Me._conditionTypeComboBox2 Then
                ' A constant second operand needs only a number, so the report-point, flow-cell
                ' and offset inputs are hidden and the constant box that shares their place is
                ' shown.
                If respType = Condition.ResponseType.constant Then
                    Me._constantValue1TextBox.Visible = True
                    Me._reportPointLabel2.Visible = False
                    Me._FlowCellLabel2.Visible = False
                    Me._reportPointComboBox2.Visible = False
                    Me._flowCellComboBox2.Visible = False
                    Me._offSetTypeComboBox1.Visible = False
                    Me._offsetValueTextBox1.Visible = False
                Else
                    Me._constantValue1TextBox.Visible = False
                    Me._reportPointLabel2.Visible = True
                    Me._FlowCellLabel2.Visible = True
                    Me._reportPointComboBox2.Visible = True
                    Me._flowCellComboBox2.Visible = True
                    Me._offSetTypeComboBox1.Visible = True
                    Me._offsetValueTextBox1.Visible = True
                End If
            ElseIf currentComboBox Is Me._conditionTypeComboBox4 Then
                ' The same switch applies to the fourth operand, using the second constant box.
                If respType = Condition.ResponseType.constant Then
                    Me._constantValue2TextBox.Visible = True
                    Me._reportPointLabel4.Visible = False
                    Me._flowCellLabel4.Visible = False
                    Me._reportPointComboBox4.Visible = False
                    Me._flowCellComboBox4.Visible = False
                    Me._offSetTypeComboBox2.Visible = False
                    Me._offsetValueTextBox2.Visible = False
                Else
                    Me._constantValue2TextBox.Visible = False
                    Me._reportPointLabel4.Visible = True
                    Me._flowCellLabel4.Visible = True
                    Me._reportPointComboBox4.Visible = True
                    Me._flowCellComboBox4.Visible = True
                    Me._offSetTypeComboBox2.Visible = True
                    Me._offsetValueTextBox2.Visible = True
                End If

            End If
        ElseIf TypeOf itemData Is Condition.ComparisionType Then
            compType = CType(itemData, Condition.ComparisionType)
            For i = 0 To currentComboBox.Items.Count - 1
                If CInt(CType(currentComboBox.Items(i), ComboBoxItemData).itemData) = CInt(compType) Then
                    currentComboBox.SelectedIndex = i
                End If
            Next
        ElseIf TypeOf itemData Is Condition.offsetType Then
            offSet = CType(itemData, Condition.offsetType)
            For i = 0 To currentComboBox.Items.Count - 1
                If CInt(CType(currentComboBox.Items(i), ComboBoxItemData).itemData) = CInt(offSet) Then
                    currentComboBox.SelectedIndex = i
                End If
            Next
        ElseIf TypeOf itemData Is Condition.logicalOperandType Then
            logOpr = CType(itemData, Condition.logicalOperandType)
            For i = 0 To currentComboBox.Items.Count - 1
                If CInt(CType(currentComboBox.Items(i), ComboBoxItemData).itemData) = CInt(logOpr) Then
                    currentComboBox.SelectedIndex = i
                End If
            Next
        ElseIf TypeOf itemData Is Condition.thenStatementType Then
            ' Action visibility is toggled only inside a match. An action with no matching item
            ' leaves the stabilization controls as they were, which is why the condition's
            ' action-changed handlers set them again themselves.
            thnStat = CType(itemData, Condition.thenStatementType)
            For i = 0 To currentComboBox.Items.Count - 1
                If CInt(CType(currentComboBox.Items(i), ComboBoxItemData).itemData) = CInt(thnStat) Then
                    currentComboBox.SelectedIndex = i

                    ' Only the stabilizationPeriod action needs a duration, so its text box and
                    ' seconds label appear only for that choice.
                    If currentComboBox Is Me._thenFalseComboBox Then
                        If thnStat = Condition.thenStatementType.stabilizationPeriod Then
                            Me._falseStabilizationPeriodTextBox.Visible = True
                            Me._falseSecondsLabel.Visible = True
                        Else
                            Me._falseStabilizationPeriodTextBox.Visible = False
                            Me._falseSecondsLabel.Visible = False
                        End If
                    End If


                    If currentComboBox Is Me._thenTrueComboBox Then
                        If thnStat = Condition.thenStatementType.stabilizationPeriod Then
                            Me._trueStabilizationPeriodTextBox.Visible = True
                            Me._trueSecondsLabel.Visible = True
                        Else
                            Me._trueStabilizationPeriodTextBox.Visible = False
                            Me._trueSecondsLabel.Visible = False
                        End If
                    End If
                End If
            Next
        ElseIf TypeOf itemData Is String Then
            ' Report point ids arrive as String. Each item's data is cast to String and compared
            ' with Equals, which is ordinal and case-sensitive.
            reportPointId = CType(itemData, String)
            For i = 0 To currentComboBox.Items.Count - 1
                If (CType(CType(currentComboBox.Items(i), ComboBoxItemData).itemData, String).Equals(reportPointId)) Then
                    currentComboBox.SelectedIndex = i
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Selects, in the given flow-cell box, the entry equal to the flow path the condition holds
    ''' for that box. Each of the four boxes maps to one condition property. The search stops at the
    ''' first equal entry; with no equal entry the selection is left unchanged.
    ''' </summary>
    Private Sub EnterFlowPaths(ByVal flowPathComboBox As ComboBox)

        Dim flowPathValue As String = ""

        If (flowPathComboBox Is Me._flowCellComboBox1) Then
            flowPathValue = Me._conditionReference.flowPath1
        ElseIf (flowPathComboBox Is Me._flowCellComboBox2) Then
            flowPathValue = Me._conditionReference.flowPath2
        ElseIf (flowPathComboBox Is Me._flowCellComboBox3) Then
            flowPathValue = Me._conditionReference.additionalFlowPath1
        ElseIf (flowPathComboBox Is Me._flowCellComboBox4) Then
            flowPathValue = Me._conditionReference.additionalFlowPath2
        End If

        Dim i As Integer
        For i = 0 To flowPathComboBox.Items.Count - 1
            ' Items are the plain strings added by FillFlowCells, so CStr just reads them back for
            ' an ordinal, case-sensitive comparison.
            If CStr(flowPathComboBox.Items(i)).Equals(flowPathValue) Then
                flowPathComboBox.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

#End Region

#Region " Set Condition objects Data on User Events "

    ''' <summary>
    ''' Handles a user change of the first operand type and is skipped while code updates the
    ''' controls. The selected item's data is cast to Condition.ResponseType and written to the
    ''' condition. Any exception, including one from the condition's setter, is shown in a dialog
    ''' instead of reaching the ComboBox.
    ''' </summary>
    Private Sub ConditionTypeComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _conditionTypeComboBox1.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.responseType1 = CType(CType(Me._conditionTypeComboBox1.SelectedItem, ComboBoxItemData).itemData, Condition.ResponseType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the second operand type. Unlike SetComboBoxValue, this handler does not switch the
    ''' constant and report-point controls; that happens only when the condition raises
    ''' responseType2Changed and its handler reselects the box.
    ''' </summary>
    Private Sub ConditionTypeComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _conditionTypeComboBox2.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.responseType2 = CType(CType(Me._conditionTypeComboBox2.SelectedItem, ComboBoxItemData).itemData, Condition.ResponseType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The third type belongs to the additional condition and is stored in additionalResponseType1.
    ''' </summary>
    Private Sub ConditionTypeComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _conditionTypeComboBox3.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalResponseType1 = CType(CType(Me._conditionTypeComboBox3.SelectedItem, ComboBoxItemData).itemData, Condition.ResponseType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The fourth type is written without changing visibility, which follows the condition's
    ''' additionalResponseType2Changed event in the same way as the second type.
    ''' </summary>
    Private Sub ConditionTypeComboBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _conditionTypeComboBox4.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalResponseType2 = CType(CType(Me._conditionTypeComboBox4.SelectedItem, ComboBoxItemData).itemData, Condition.ResponseType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flow-cell items are strings, so SelectedItem is cast straight to String; with no selection,
    ''' Nothing is written.
    ''' </summary>
    Private Sub FlowCellComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowCellComboBox1.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.flowPath1 = CType(_flowCellComboBox1.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub FlowCellComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowCellComboBox2.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.flowPath2 = CType(_flowCellComboBox2.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The third and fourth flow-cell boxes write the additional condition's two flow paths.
    ''' </summary>
    Private Sub FlowCellComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowCellComboBox3.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalFlowPath1 = CType(_flowCellComboBox3.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub FlowCellComboBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowCellComboBox4.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalFlowPath2 = CType(_flowCellComboBox4.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The selected comparison's data is cast to Condition.ComparisionType before it is stored.
    ''' </summary>
    Private Sub ComparisionComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _comparisionComboBox1.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.comparision1 = CType(CType(Me._comparisionComboBox1.SelectedItem, ComboBoxItemData).itemData, Condition.ComparisionType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ComparisionComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _comparisionComboBox2.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalcomparision1 = CType(CType(Me._comparisionComboBox2.SelectedItem, ComboBoxItemData).itemData, Condition.ComparisionType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only writes the action. Showing or hiding the stabilization box is done by
    ''' _conditionReference_thenTrueActionChanged when the condition raises thenTrueActionChanged.
    ''' </summary>
    Private Sub ThenTrueComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _thenTrueComboBox.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.thenTrueAction = CType(CType(Me._thenTrueComboBox.SelectedItem, ComboBoxItemData).itemData, Condition.thenStatementType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the true-action handler for the false branch.
    ''' </summary>
    Private Sub ThenFalseComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _thenFalseComboBox.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.thenFalseAction = CType(CType(Me._thenFalseComboBox.SelectedItem, ComboBoxItemData).itemData, Condition.thenStatementType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes how the main and additional conditions are combined.
    ''' </summary>
    Private Sub LogicalOperatorComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _logicalOperatorComboBox.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.logicalOperand = CType(CType(Me._logicalOperatorComboBox.SelectedItem, ComboBoxItemData).itemData, Condition.logicalOperandType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The panel is not shown or hidden here; AlignControls runs only when the condition raises
    ''' useAdditionalConditionChanged.
    ''' </summary>
    Private Sub AdditionalConditionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _additionalConditionCheckBox.CheckedChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.useAdditionalCondition = Me._additionalConditionCheckBox.Checked()
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the report point id, which is the list Key, not the text that was displayed.
    ''' </summary>
    Private Sub ReportPointComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reportPointComboBox1.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.reportPointId1 = CType(CType(Me._reportPointComboBox1.SelectedItem, ComboBoxItemData).itemData, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ReportPointComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reportPointComboBox2.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.reportPointId2 = CType(CType(Me._reportPointComboBox2.SelectedItem, ComboBoxItemData).itemData, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ReportPointComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reportPointComboBox3.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalReportPointId1 = CType(CType(Me._reportPointComboBox3.SelectedItem, ComboBoxItemData).itemData, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub ReportPointComboBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reportPointComboBox4.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalReportPointId2 = CType(CType(Me._reportPointComboBox4.SelectedItem, ComboBoxItemData).itemData, String)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The selected offset type's data is cast to Condition.offsetType.
    ''' </summary>
    Private Sub OffSetTypeComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _offSetTypeComboBox1.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.offset = CType(CType(Me._offSetTypeComboBox1.SelectedItem, ComboBoxItemData).itemData, Condition.offsetType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub OffSetTypeComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _offSetTypeComboBox2.SelectedIndexChanged
        Try
            If _uiUpdateInProgress = False Then
                _conditionReference.additionalOffset = CType(CType(Me._offSetTypeComboBox2.SelectedItem, ComboBoxItemData).itemData, Condition.offsetType)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the text with VB conversion rules and writes it to offsetValue. Text that is not a
    ''' number, including an empty box, throws InvalidCastException, and a number outside the
    ''' Integer range throws OverflowException; in both cases the box is reset to the condition's
    ''' current value. Numeric text with a fraction is rounded, so 12.6 becomes 13.
    ''' </summary>
    Private Sub OffsetValueTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _offsetValueTextBox1.TextChanged

        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.offsetValue = CType(Me._offsetValueTextBox1.Text, Integer)
                Catch cEx As InvalidCastException
                    ' Resetting the text raises TextChanged again. The restored text parses, so
                    ' that second pass writes the unchanged value back.
                    Me._offsetValueTextBox1.Text = CStr(_conditionReference.offsetValue)
                Catch oEx As OverflowException
                    Me._offsetValueTextBox1.Text = CStr(_conditionReference.offsetValue)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same parse-or-restore rule to the additional condition's offset value.
    ''' </summary>
    Private Sub OffsetValueTextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _offsetValueTextBox2.TextChanged

        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.additionalOffsetValue = CType(Me._offsetValueTextBox2.Text, Integer)
                Catch cEx As InvalidCastException
                    Me._offsetValueTextBox2.Text = CStr(_conditionReference.additionalOffsetValue)
                Catch oEx As OverflowException
                    Me._offsetValueTextBox2.Text = CStr(_conditionReference.additionalOffsetValue)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' The constant for the second operand follows the same parse-or-restore rule as the offset
    ''' boxes.
    ''' </summary>
    Private Sub _constantValue1TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _constantValue1TextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.constantValue = CType(Me._constantValue1TextBox.Text, Integer)
                Catch cEx As InvalidCastException
                    Me._constantValue1TextBox.Text = CStr(_conditionReference.constantValue)
                Catch oEx As OverflowException
                    Me._constantValue1TextBox.Text = CStr(_conditionReference.constantValue)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' The constant for the fourth operand is stored in AdditionalConstantValue with the same rule.
    ''' </summary>
    Private Sub _constantValue2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _constantValue2TextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.AdditionalConstantValue = CType(Me._constantValue2TextBox.Text, Integer)
                Catch cEx As InvalidCastException
                    Me._constantValue2TextBox.Text = CStr(_conditionReference.AdditionalConstantValue)
                Catch oEx As OverflowException
                    Me._constantValue2TextBox.Text = CStr(_conditionReference.AdditionalConstantValue)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

#Region " Event Handlers for condition change externally "
    ''' <summary>
    ''' Shows a comparison changed elsewhere on the condition. The flag is raised around the update
    ''' so that the SelectedIndexChanged it triggers is not written back.
    ''' </summary>
    Private Sub _conditionReference_additionalComparision1Changed() Handles _conditionReference.additionalComparision1Changed

        ' handle updates to display 

        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._comparisionComboBox2, Me._conditionReference.additionalcomparision1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselects the additional offset type under the flag.
    ''' </summary>
    Private Sub _conditionReference_additionalOffSetChanged() Handles _conditionReference.additionalOffSetChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._offSetTypeComboBox2, Me._conditionReference.additionalOffset)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the additional offset text under the flag, so TextChanged does not parse it back
    ''' into the condition.
    ''' </summary>
    Private Sub _conditionReference_additionalOffSetValueChanged() Handles _conditionReference.additionalOffSetValueChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._offsetValueTextBox2.Text = CStr(_conditionReference.additionalOffsetValue)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselects by report point id through the String branch of SetComboBoxValue.
    ''' </summary>
    Private Sub _conditionReference_additionalReportPointId1Changed() Handles _conditionReference.additionalReportPointId1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._reportPointComboBox3, _conditionReference.additionalReportPointId1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_additionalReportPointId2Changed() Handles _conditionReference.additionalReportPointId2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._reportPointComboBox4, _conditionReference.additionalReportPointId2)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselects the third operand type; this box has no visibility switch in SetComboBoxValue.
    ''' </summary>
    Private Sub _conditionReference_additionalResponseType1Changed() Handles _conditionReference.additionalResponseType1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._conditionTypeComboBox3, Me._conditionReference.additionalResponseType1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselecting the fourth type also switches between its constant box and its report-point,
    ''' flow-cell and offset controls.
    ''' </summary>
    Private Sub _conditionReference_additionalResponseType2Changed() Handles _conditionReference.additionalResponseType2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._conditionTypeComboBox4, Me._conditionReference.additionalResponseType2)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Flow paths are reselected by text through EnterFlowPaths, which reads the new value from the
    ''' condition itself.
    ''' </summary>
    Private Sub _conditionReference_additionalFlowPath1Changed() Handles _conditionReference.additionalflowPath1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            EnterFlowPaths(Me._flowCellComboBox3)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_additionalFlowPath2Changed() Handles _conditionReference.additionalflowPath2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            EnterFlowPaths(Me._flowCellComboBox4)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_comparision1Changed() Handles _conditionReference.comparision1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._comparisionComboBox1, Me._conditionReference.comparision1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike its neighbours, this handler leaves _uiUpdateInProgress unchanged. Outside
    ''' Initialize, a reselection that changes the index therefore fires
    ''' LogicalOperatorComboBox_SelectedIndexChanged, which writes the selected value back to
    ''' logicalOperand.
    ''' </summary>
    Private Sub _conditionReference_logicalOperandChanged() Handles _conditionReference.logicalOperandChanged
        ' handle updates to display 
        Try
            'If UI update in process then it will be set during UI initialization.
            SetComboBoxValue(Me._logicalOperatorComboBox, Me._conditionReference.logicalOperand)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselects the main offset type under the flag.
    ''' </summary>
    Private Sub _conditionReference_offSetChanged() Handles _conditionReference.offSetChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._offSetTypeComboBox1, Me._conditionReference.offset)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the main offset text under the flag.
    ''' </summary>
    Private Sub _conditionReference_offSetValueChanged() Handles _conditionReference.offSetValueChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._offsetValueTextBox1.Text = CStr(_conditionReference.offsetValue)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_reportPointId1Changed() Handles _conditionReference.reportPointId1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._reportPointComboBox1, _conditionReference.reportPointId1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_reportPointId2Changed() Handles _conditionReference.reportPointId2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._reportPointComboBox2, _conditionReference.reportPointId2)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselects the first operand type.
    ''' </summary>
    Private Sub _conditionReference_responseType1Changed() Handles _conditionReference.responseType1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._conditionTypeComboBox1, Me._conditionReference.responseType1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reselecting the second type also switches the constant box against the report-point,
    ''' flow-cell and offset controls.
    ''' </summary>
    Private Sub _conditionReference_responseType2Changed() Handles _conditionReference.responseType2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._conditionTypeComboBox2, Me._conditionReference.responseType2)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_flowPath1Changed() Handles _conditionReference.flowPath1Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            EnterFlowPaths(Me._flowCellComboBox1)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_flowPath2Changed() Handles _conditionReference.flowPath2Changed
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            EnterFlowPaths(Me._flowCellComboBox2)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' SetComboBoxValue toggles the stabilization controls only when an item matches, so they are
    ''' set again here from the action itself.
    ''' </summary>
    Private Sub _conditionReference_thenTrueActionChanged() Handles _conditionReference.thenTrueActionChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._thenTrueComboBox, Me._conditionReference.thenTrueAction)

            If Me._conditionReference.thenTrueAction = Condition.thenStatementType.stabilizationPeriod Then
                Me._trueStabilizationPeriodTextBox.Visible = True
                Me._trueSecondsLabel.Visible = True
            Else
                Me._trueStabilizationPeriodTextBox.Visible = False
                Me._trueSecondsLabel.Visible = False
            End If

            _uiUpdateInProgress = False

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Does the same for the false branch, setting visibility directly from thenFalseAction.
    ''' </summary>
    Private Sub _conditionReference_thenFalseActionChanged() Handles _conditionReference.thenFalseActionChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            SetComboBoxValue(Me._thenFalseComboBox, Me._conditionReference.thenFalseAction)

            If Me._conditionReference.thenFalseAction = Condition.thenStatementType.stabilizationPeriod Then
                Me._falseStabilizationPeriodTextBox.Visible = True
                Me._falseSecondsLabel.Visible = True
            Else
                Me._falseStabilizationPeriodTextBox.Visible = False
                Me._falseSecondsLabel.Visible = False
            End If

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Updates the check box, then reruns AlignControls to show or hide the additional panel and
    ''' move the action rows to match.
    ''' </summary>
    Private Sub _conditionReference_useAdditionalConditionChanged() Handles _conditionReference.useAdditionalConditionChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._additionalConditionCheckBox.Checked = _conditionReference.useAdditionalCondition()
            AlignControls()
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the false stabilization period text under the flag.
    ''' </summary>
    Private Sub _conditionReference_falseStabilizationPeriodChanged() Handles _conditionReference.falseStabilizationPeriodChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._falseStabilizationPeriodTextBox.Text = CStr(_conditionReference.falseStabilizationPeriod)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
    Private Sub _conditionReference_trueStabilizationPeriodChanged() Handles _conditionReference.trueStabilizationPeriodChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._trueStabilizationPeriodTextBox.Text = CStr(_conditionReference.trueStabilizationPeriod)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same parse-or-restore rule as the offset boxes, but also catches a
    ''' ModelException thrown while assigning to the condition, putting the current period back in
    ''' the box.
    ''' </summary>
    Private Sub TrueStabilizationPeriodTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _trueStabilizationPeriodTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.trueStabilizationPeriod = CType(Me._trueStabilizationPeriodTextBox.Text, Integer)
                Catch cEx As InvalidCastException
                    Me._trueStabilizationPeriodTextBox.Text = CStr(_conditionReference.trueStabilizationPeriod)
                Catch oEx As OverflowException
                    Me._trueStabilizationPeriodTextBox.Text = CStr(_conditionReference.trueStabilizationPeriod)
                Catch mEx As Solrato.MethodRun.Model.ModelException
                    Me._trueStabilizationPeriodTextBox.Text = CStr(_conditionReference.trueStabilizationPeriod)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same rule, including the ModelException case, to the false branch's period.
    ''' </summary>
    Private Sub FalseStabilizationPeriodTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _falseStabilizationPeriodTextBox.TextChanged
        Try
            If _uiUpdateInProgress = False Then
                Try
                    _conditionReference.falseStabilizationPeriod = CType(Me._falseStabilizationPeriodTextBox.Text, Integer)
                Catch cEx As InvalidCastException
                    Me._falseStabilizationPeriodTextBox.Text = CStr(_conditionReference.falseStabilizationPeriod)
                Catch oEx As OverflowException
                    Me._falseStabilizationPeriodTextBox.Text = CStr(_conditionReference.falseStabilizationPeriod)
                Catch mEx As Solrato.MethodRun.Model.ModelException
                    Me._falseStabilizationPeriodTextBox.Text = CStr(_conditionReference.falseStabilizationPeriod)
                End Try
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the second constant box from AdditionalConstantValue under the flag.
    ''' </summary>
    Private Sub _conditionReference_additionalConstantValueChanged() Handles _conditionReference.additionalConstantValueChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._constantValue2TextBox.Text = CStr(_conditionReference.AdditionalConstantValue)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the first constant box from constantValue under the flag.
    ''' </summary>
    Private Sub _conditionReference_constantValueChanged() Handles _conditionReference.constantValueChanged
        ' handle updates to display 
        Try
            _uiUpdateInProgress = True
            Me._constantValue1TextBox.Text = CStr(_conditionReference.constantValue)
            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

End Class
