' Edits the settings of one Regeneration model object in a docked Windows Forms control and keeps
' the model and the fields in step in both directions. The constructor stores the model and
' attaches to the parent, and Initialize copies the model's values into the text boxes, check
' boxes and flow-path combo box. It then swaps entry boxes for variable labels where the model
' marks a setting as variable. User edits flow back through the CheckedChanged, TextChanged and
' SelectedIndexChanged handlers into model properties, while model change events call the Get
' methods to reload single fields. The shared _uiUpdateInProgress flag is raised around each of
' those loads so the control's own change handlers do not write a just-loaded value back, and
' KeyPress handlers filter typing before it reaches the boxes.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data
Imports System.Text
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model

Public Class RegenerationControl

#Region "Private Fields"
    ''' <summary>
    ''' True while model values are being copied into the controls; every user-edit handler tests it
    ''' and skips writing to the model, which stops loads from echoing back as edits.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the model's change events, so the object
    ''' passed to the constructor is both the edit target and the source of reloads.
    ''' </summary>
    Private WithEvents _regenerationReference As Regeneration

    ''' <summary>
    ''' Prefix joined to the model's GuiName for the group box caption, so a GuiName of "Step 2"
    ''' gives "Settings for Step 2".
    ''' </summary>
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Order matters: the designer controls must exist before Initialize touches them, and the
    ''' model must be assigned before Initialize because every Get method reads it; Parent is set
    ''' first so the fill docking applies inside the given control.
    ''' </summary>
    Friend Sub New(ByVal regenerationReference As Regeneration, ByVal parentControl As Control)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _regenerationReference = regenerationReference

        Parent = parentControl
        Initialize()
    End Sub
#End Region

#Region "Initialize"
    Public Sub Initialize()
        Dock = DockStyle.Fill

        ' Raised before any control is loaded, because setting Checked, Text or SelectedIndex
        ' raises the change events that would otherwise push the same values straight back into
        ' the model.
        _uiUpdateInProgress = True


        GetRegenerationSolution()
        GetContactTime()

        GetFlowRate()
        ' The combo box must be filled before EnterFlowPath runs, since that method selects by
        ' searching the existing items for the model's flow path.
        ListFlowPathValues()
        EnterFlowPath()

        GetHighViscosityValue()
        GetPredip()
        ' The option is read before the value so the text box's Enabled state is settled;
        ' CheckVariableStatus below then re-applies Enabled and visibility for both optional
        ' settings.
        GetStabilizationPeriodOption()
        GetStabilizationPeriodValue()
        GetExtraWashOption()
        GetExtraWashSolution()
        ' Runs after all values are loaded, so the hidden text boxes still hold the model's
        ' current values if the setting later stops being variable.
        CheckVariableStatus()
        _regenerationGroupBox.Text = _TEXT_GROUP_BOX_PRE & _regenerationReference.GuiName

        ' The variable list is filled from the model's original variables; the two Use-option
        ' event handlers rebuild it the same way.
        _commandsVariableList.Initialize(_regenerationReference.GetCommandOriginalVariables)

        ' Cleared last, so only changes made after loading are treated as user edits.
        _uiUpdateInProgress = False

    End Sub
#End Region

#Region "Private Methods"
#Region "Get Configurations"
    Private Sub GetRegenerationSolution()
        _regenerationSolutionTextBox.Text = _regenerationReference.Solution
    End Sub

    Private Sub GetFlowRate()
        _flowRateTextBox.Text = _regenerationReference.FlowRate
    End Sub

    Private Sub ListFlowPathValues()
        ' Each entry is stored as a string so EnterFlowPath can compare items directly with the
        ' model's FlowPath; the value list is fetched again for each item.
        For index As Integer = 0 To _regenerationReference.GetCurrentFlowPathValues.Count - 1
            _flowPathComboBox.Items.Add(CStr(_regenerationReference.GetCurrentFlowPathValues.Item(index)))
        Next
    End Sub

    ''' <summary>
    ''' Selects the first item whose text equals the model's FlowPath (a case-sensitive comparison),
    ''' and enables the box only when there is a real choice.
    ''' </summary>
    Private Sub EnterFlowPath()
        For i As Integer = 0 To _flowPathComboBox.Items.Count - 1
            ' If no item matches, the loop ends without touching SelectedIndex, so the previous
            ' selection (none, on first load) is kept; with items "A" and "B" and FlowPath "B",
            ' index 1 is selected.
            If CType(_flowPathComboBox.Items.Item(i), String).Equals(_regenerationReference.FlowPath) Then
                _flowPathComboBox.SelectedIndex = i
                Exit For
            End If
        Next
        ' With zero or one path there is nothing to choose, so the box is disabled but still shows
        ' the single value.
        If _flowPathComboBox.Items.Count < 2 Then
            _flowPathComboBox.Enabled = False
        Else
            _flowPathComboBox.Enabled = True
        End If
    End Sub

    Private Sub GetContactTime()
        _contactTimeTextBox.Text = _regenerationReference.ContactTime
    End Sub

    Private Sub GetHighViscosityValue()
        _highViscosityCheckBox.Checked = _regenerationReference.HighViscositySolution
    End Sub
    Private Sub GetPredip()
        _predipCheckBox.Checked = _regenerationReference.Predip
    End Sub

    Private Sub GetStabilizationPeriodOption()
        ' The check box state decides whether the period value can be typed; the same pattern is
        ' used for the extra wash option below.
        _stabilizationAfterCheckBox.Checked = _regenerationReference.UseStabilizationPeriod
        If _stabilizationAfterCheckBox.Checked Then
            _stabilizationAfterTextBox.Enabled = True
        Else
            _stabilizationAfterTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetStabilizationPeriodValue()
        _stabilizationAfterTextBox.Text = _regenerationReference.StabilizationPeriod
    End Sub

    Private Sub GetExtraWashOption()
        _extraWashCheckBox.Checked = _regenerationReference.UseExtraWash
        If _extraWashCheckBox.Checked Then
            _extraWashTextBox.Enabled = True
        Else
            _extraWashTextBox.Enabled = False
        End If
    End Sub

    Private Sub GetExtraWashSolution()
        _extraWashTextBox.Text = _regenerationReference.ExtraWash
    End Sub
#End Region

    ''' <summary>
    ''' For each setting the model reports as variable, hides the entry box (and its unit label
    ''' where one exists) and moves the variable label onto the box's spot, otherwise shows the box
    ''' and hides the label; the label is placed a few pixels lower to line up with the box text, so
    ''' a box at Left 120, Top 40 puts the flow-rate label at 120, 44.
    ''' </summary>
    Private Sub CheckVariableStatus()
        ' Declare variables to hold the position of _textBoxes.
        Dim leftPosSolut As Integer
        Dim topPosSolut As Integer
        Dim leftPosFR As Integer
        Dim topPosFR As Integer
        Dim leftPosCT As Integer
        Dim topPosCT As Integer
        Dim leftPosEW As Integer
        Dim topPosEW As Integer
        Dim leftPosSPA As Integer
        Dim topPosSPA As Integer

        ' Solution, flow rate and contact time are always in use, so only their variable status
        ' decides between box and label.
        If _regenerationReference.IsRegenerationSolutionVariable Then
            leftPosSolut = _regenerationSolutionTextBox.Left
            topPosSolut = _regenerationSolutionTextBox.Top + 4

            ' Hide the corresponding _textbox and show the correct label
            _regenerationSolutionTextBox.Visible = False
            ' Move the label to the _textbox position
            _solutionVariableLabel.Left = leftPosSolut
            _solutionVariableLabel.Top = topPosSolut

            _solutionVariableLabel.Visible = True
        Else
            ' Show the corresponding _textbox and hide the correct label
            _regenerationSolutionTextBox.Visible = True
            _solutionVariableLabel.Visible = False
        End If

        If _regenerationReference.IsFlowRateVariable Then
            leftPosFR = _flowRateTextBox.Left
            topPosFR = _flowRateTextBox.Top + 4

            ' Hide the corresponding _textbox and show the correct label
            _flowRateTextBox.Visible = False
            _flowRateUnitLabel.Visible = False
            ' Move the label to the _textbox position
            _flowRateVariableLabel.Left = leftPosFR
            _flowRateVariableLabel.Top = topPosFR

            _flowRateVariableLabel.Visible = True
        Else
            ' Show the corresponding _textbox and hide the correct label
            _flowRateTextBox.Visible = True
            _flowRateUnitLabel.Visible = True
            _flowRateVariableLabel.Visible = False
        End If

        If (_regenerationReference.IsContactTimeVariable) Then
            leftPosCT = _contactTimeTextBox.Left
            topPosCT = _contactTimeTextBox.Top + 4

            ' Hide the corresponding _textbox and show the correct label
            _contactTimeTextBox.Visible = False
            _contactTimeUnitLabel.Visible = False
            ' Move the label to the _textbox position
            _contactTimeVariableLabel.Left = leftPosCT
            _contactTimeVariableLabel.Top = topPosCT

            _contactTimeVariableLabel.Visible = True
        Else
            ' Show the corresponding _textbox and hide the correct label
            _contactTimeTextBox.Visible = True
            _contactTimeUnitLabel.Visible = True
            _contactTimeVariableLabel.Visible = False
        End If

        ' Extra wash is only shown as variable when it is in use; when the option is off, the box
        ' is shown disabled and the label hidden, whatever the variable status.
        If _regenerationReference.UseExtraWash Then
            If _regenerationReference.IsExtraWashVariable Then
                leftPosEW = _extraWashTextBox.Left
                ' The two optional settings use a 3-pixel offset instead of the 4 used above.
                topPosEW = _extraWashTextBox.Top + 3

                ' Hide the corresponding _textbox and show the correct label
                _extraWashTextBox.Visible = False
                ' Move the label to the _textbox position
                _extraWashVariableLabel.Left = leftPosEW
                _extraWashVariableLabel.Top = topPosEW

                _extraWashVariableLabel.Visible = True
            Else
                ' Show the corresponding _textbox and hide the correct label
                _extraWashTextBox.Enabled = True
                _extraWashTextBox.Visible = True
                _extraWashVariableLabel.Visible = False
            End If
        Else
            _extraWashTextBox.Enabled = False
            _extraWashTextBox.Visible = True
            _extraWashVariableLabel.Visible = False
        End If

        ' Same rule as extra wash: an unused stabilization period always shows a disabled box with
        ' its unit label, never the variable label.
        If _regenerationReference.UseStabilizationPeriod Then
            If _regenerationReference.IsStabilizationPeriodVariable Then
                leftPosSPA = _stabilizationAfterTextBox.Left
                topPosSPA = _stabilizationAfterTextBox.Top + 3

                ' Hide the corresponding _textbox and show the correct label
                _stabilizationAfterTextBox.Visible = False
                _stabilizationPeriodUnitLabel.Visible = False
                ' Move the label to the _textbox position
                _stabilizationPeriodVariableLabel.Left = leftPosSPA
                _stabilizationPeriodVariableLabel.Top = topPosSPA

                _stabilizationPeriodVariableLabel.Visible = True

            Else
                ' Show the corresponding _textbox and hide the correct label
                _stabilizationAfterTextBox.Enabled = True
                _stabilizationAfterTextBox.Visible = True
                _stabilizationPeriodUnitLabel.Visible = True
                _stabilizationPeriodVariableLabel.Visible = False
            End If
        Else
            _stabilizationAfterTextBox.Enabled = False
            _stabilizationAfterTextBox.Visible = True
            _stabilizationPeriodUnitLabel.Visible = True
            _stabilizationPeriodVariableLabel.Visible = False
        End If
    End Sub

#Region "Check Keypress"
    ''' <summary>
    ''' Blocks a key by setting e.Handled and beeping; returns True only for an accepted digit, and
    ''' False both for allowed control keys and for blocked keys, so the outcome reaches the text
    ''' box only through e.Handled.
    ''' </summary>
    Private Function VerifyNumericalKeyPressed(ByVal sender As Object, ByRef e As KeyPressEventArgs) As Boolean

        ' Chr(&H16) is the character Ctrl+V produces, so a paste is judged by the whole clipboard
        ' text rather than key by key.
        If (e.KeyChar = Chr(&H16)) Then
            Dim dataObj As DataObject
            dataObj = Clipboard.GetDataObject()
            Dim str As String
            str = dataObj.GetData(DataFormats.Text)
            ' IsNumeric judges the whole string, so clipboard text such as "12" passes while "12a"
            ' is blocked with a beep; a pasted value that is numeric but not a valid Integer is
            ' dealt with later by the TextChanged handler.
            If Not (IsNumeric(str)) Then
                e.Handled = True
                Beep()
            End If
            Return False
            'Allow the following keys
        ElseIf ((e.KeyChar = Chr(&H3)) _
        Or (e.KeyChar = Chr(&H18))) Then
            'Do nothing
            Return False
        ElseIf ((e.KeyChar = Chr(&H8)) _
        Or (e.KeyChar = vbTab) _
        Or (e.KeyChar = vbCr)) Then
            'Allow these keys
            Return False
        Else
            ' Char.IsNumber also accepts Unicode number characters other than 0 to 9; such a
            ' character reaches TextChanged, where the failed CInt restores the model's value.
            If Not Char.IsNumber(e.KeyChar) Then
                'Its a non-numerical key, don’t allow it.
                e.Handled = True
                Beep()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False for the copy, paste, cut, backspace, Tab and Enter characters so callers let
    ''' them through unvalidated, and True when the character should be checked against the model's
    ''' rules.
    ''' </summary>
    Private Function CommonKeyCheck(ByVal sender As Object, ByVal e As KeyPressEventArgs) As Boolean
        'Allow the following keys
        If ((e.KeyChar = Chr(&H3)) _
        Or (e.KeyChar = Chr(&H16)) _
        Or (e.KeyChar = Chr(&H18)) _
        Or (e.KeyChar = Chr(&H8)) _
        Or (e.KeyChar = vbTab) _
        Or (e.KeyChar = vbCr)) Then
            Return False
        End If
        Return True
    End Function


#End Region

#Region "Common Events"
    ''' <summary>
    ''' Writes the new option to the model; this handler does not change the text box's Enabled
    ''' state, which is set only by GetStabilizationPeriodOption and CheckVariableStatus.
    ''' </summary>
    Private Sub StabilizationAfterCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _stabilizationAfterCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then _regenerationReference.UseStabilizationPeriod = _stabilizationAfterCheckBox.Checked
        Catch ex As Exception
            ' A model setter that throws is reported in a dialog owned by the parent form; the
            ' check box keeps the state the user gave it.
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub ExtraWashCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _extraWashCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then _regenerationReference.UseExtraWash = _extraWashCheckBox.Checked
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
#End Region

    Private Sub _predipCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles _predipCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then _regenerationReference.Predip = _predipCheckBox.Checked
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub


    Private Sub HighViscosityCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _highViscosityCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then _regenerationReference.HighViscositySolution = _highViscosityCheckBox.Checked
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

#Region "Hook to RegenerationCommand events"
    ' Keep UserInterface plugin in sync with RegenerationCommand object
    Private Sub _regenerationReference_ContactTimeChanged() Handles _regenerationReference.ContactTimeChanged
        Try
            ' Every model-event handler below wraps its reload in the flag, so the TextChanged or
            ' CheckedChanged raised by the reload is not sent back to the model.
            _uiUpdateInProgress = True

            GetContactTime()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _regenerationReference_ExtraWashAfterInjectionChanged() Handles _regenerationReference.ExtraWashAfterInjectionChanged
        Try
            _uiUpdateInProgress = True

            GetExtraWashSolution()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _regenerationReference_HighViscositySolutionChanged() Handles _regenerationReference.HighViscositySolutionChanged
        Try
            _uiUpdateInProgress = True

            GetHighViscosityValue()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub


    Private Sub _regenerationReference_FlowRateChanged() Handles _regenerationReference.FlowRateChanged
        Try
            _uiUpdateInProgress = True

            GetFlowRate()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' EnterFlowPath reselects the item matching the new path; with the flag raised, the resulting
    ''' SelectedIndexChanged does not write the path back, and a path not in the list leaves the old
    ''' selection shown.
    ''' </summary>
    Private Sub _regenerationReference_FlowPathChanged() Handles _regenerationReference.FlowPathChanged
        Try
            _uiUpdateInProgress = True

            EnterFlowPath()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _regenerationReference_PredipChanged() Handles _regenerationReference.PredipChanged
        Try
            _uiUpdateInProgress = True

            GetPredip()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _regenerationReference_StabilizationPeriodAfterInjectionChanged() Handles _regenerationReference.StabilizationPeriodAfterInjectionChanged
        Try
            _uiUpdateInProgress = True

            GetStabilizationPeriodValue()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub _regenerationReference_SolutionChanged() Handles _regenerationReference.SolutionChanged
        Try
            _uiUpdateInProgress = True

            GetRegenerationSolution()

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the option, which also sets the text box's Enabled state, then the value, and
    ''' rebuilds the variable list as Initialize does; label placement is left to
    ''' CheckVariableStatus, which runs on VariableStatusChanged.
    ''' </summary>
    Private Sub _regenerationReference_UseExtraWashChanged() Handles _regenerationReference.UseExtraWashChanged
        Try
            _uiUpdateInProgress = True

            GetExtraWashOption()
            GetExtraWashSolution()
            _commandsVariableList.Initialize(_regenerationReference.GetCommandOriginalVariables)

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Stabilization counterpart of the extra wash handler above: option, then value, then a fresh
    ''' variable list.
    ''' </summary>
    Private Sub _regenerationReference_UseStablizationPeriodAfterChanged() Handles _regenerationReference.UseStablizationPeriodChanged
        Try
            _uiUpdateInProgress = True

            GetStabilizationPeriodOption()
            GetStabilizationPeriodValue()
            _commandsVariableList.Initialize(_regenerationReference.GetCommandOriginalVariables)

            _uiUpdateInProgress = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub RegenerationSolutionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _regenerationSolutionTextBox.TextChanged
        Try
            ' The solution name is written on every text change; the KeyPress handler has already
            ' checked typed characters with the model's VerifySolutionName.
            If Not _uiUpdateInProgress Then _regenerationReference.Solution = _regenerationSolutionTextBox.Text
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The empty If branch skips parsing while a model value is being loaded; user edits go through
    ''' the parse-and-assign path below.
    ''' </summary>
    Private Sub _flowRateTextBox_TextChanged(sender As Object, e As EventArgs) Handles _flowRateTextBox.TextChanged
        Try
            If _uiUpdateInProgress Then
            Else
                Try
                    ' CInt throws for text it cannot convert, such as an empty box after deleting
                    ' every digit or a number beyond the Integer range; the inner catch then
                    ' writes the model's current value back into the box.
                    Dim flowrate As Integer = CInt(_flowRateTextBox.Text)
                    _regenerationReference.FlowRate = flowrate
                Catch exc As Exception
                    ' giving back the same value
                    _flowRateTextBox.Text = _regenerationReference.FlowRate
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub ContactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _contactTimeTextBox.TextChanged
        Try
            If _uiUpdateInProgress Then
            Else
                Try
                    ' Same parse-or-restore rule as flow rate: clearing the box makes CInt fail
                    ' and puts the model's contact time back.
                    Dim contactTime As Integer = CInt(_contactTimeTextBox.Text)
                    _regenerationReference.ContactTime = contactTime
                Catch exc As Exception
                    ' giving back the same value
                    _contactTimeTextBox.Text = _regenerationReference.ContactTime
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub StabilizationAfterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _stabilizationAfterTextBox.TextChanged
        Try
            If _uiUpdateInProgress Then
            Else
                Try
                    ' Same parse-or-restore rule for the stabilization period; this box is only
                    ' editable while its option check box is on.
                    Dim stabilizationAfter As Integer = CInt(_stabilizationAfterTextBox.Text)
                    _regenerationReference.StabilizationPeriod = stabilizationAfter
                Catch exc As Exception
                    ' giving back the same value
                    _stabilizationAfterTextBox.Text = _regenerationReference.StabilizationPeriod
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub ExtraWashTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _extraWashTextBox.TextChanged
        Try
            ' Extra wash text is passed through unparsed; its characters were already checked by
            ' VerifyExtraWashSolution on KeyPress.
            If Not _uiUpdateInProgress Then _regenerationReference.ExtraWash = _extraWashTextBox.Text
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
#End Region

#Region "Keypress verification"
    Private Sub RegenerationSolutionTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles _regenerationSolutionTextBox.KeyPress
        Dim inputString As String
        Dim sbErrorMsg As New System.Text.StringBuilder

        Try
            ' Control and editing keys return early and are never checked, so pasted text reaches
            ' the box without a name check.
            If (CommonKeyCheck(sender, e)) Then
                ' Keys to test
            Else
                Exit Sub
            End If

            'When replacing selected text
            If _regenerationSolutionTextBox.SelectedText.Equals(_regenerationSolutionTextBox.Text) Then
                inputString = e.KeyChar
            Else
                ' Create a new string as entered by user
                inputString = _regenerationSolutionTextBox.Text & e.KeyChar
            End If

            ' The model decides whether the candidate is a valid solution name; a rejected key is
            ' swallowed with a beep and the box is left unchanged.
            If Not _regenerationReference.VerifySolutionName(inputString, sbErrorMsg) Then
                'Don't allow it.
                e.Handled = True
                Beep()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three numeric boxes, so a change to the digit rule applies to flow
    ''' rate, contact time and stabilization period alike.
    ''' </summary>
    Private Sub NumericalTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles _contactTimeTextBox.KeyPress, _stabilizationAfterTextBox.KeyPress, _flowRateTextBox.KeyPress
        Try
            VerifyNumericalKeyPressed(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub

    Private Sub ExtraWashTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles _extraWashTextBox.KeyPress
        Dim inputString As String
        Dim sbErrorMsg As New System.Text.StringBuilder
        Try
            ' Same early exit as the solution box: control and editing keys skip validation.
            If (CommonKeyCheck(sender, e)) Then
                ' Keys to test
            Else
                Exit Sub
            End If

            'When replacing selected text
            If _extraWashTextBox.SelectedText.Equals(_extraWashTextBox.Text) Then
                inputString = e.KeyChar
            Else
                ' Create a new string as entered by user
                inputString = _extraWashTextBox.Text & e.KeyChar
            End If

            ' Same candidate-building rule as the solution box, checked against the model's extra
            ' wash rules.
            If Not _regenerationReference.VerifyExtraWashSolution(inputString, sbErrorMsg) Then
                'Don't allow it.
                e.Handled = True
                Beep()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Only visibility, enabled state and position change here, not values, so no change events
    ''' fire and the update flag is not needed.
    ''' </summary>
    Private Sub _regenerationReference_VariableStatusChanged() Handles _regenerationReference.VariableStatusChanged
        Try
            CheckVariableStatus()
        Catch Exc As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, Exc)
        End Try
    End Sub

    Private Sub _flowPathComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _flowPathComboBox.SelectedIndexChanged
        Try
            ' The selected item's text becomes the model's flow path; selections made by
            ' EnterFlowPath during loads are skipped by the flag.
            If Not _uiUpdateInProgress Then _regenerationReference.FlowPath = CStr(_flowPathComboBox.Items(_flowPathComboBox.SelectedIndex))
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
#End Region
End Class
