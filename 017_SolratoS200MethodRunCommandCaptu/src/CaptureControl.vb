Imports Solrato.MethodRun.Designer
Imports System.Text
Imports Solrato.ExceptionManagement

''' <summary>
''' This control contains the UI part of Capture command.
''' It also checks for UI issues.
''' </summary>
''' <remarks></remarks>
Public Class CaptureControl

#Region " Windows Form Designer generated code "

    Friend Sub New(ByVal captureReference As Capture, ByVal parentControl As Control)
        MyBase.New()

        'Important to call this before setting _captueReference. Otherwise _captureReference-properites will be
        'overwritten by the  event handlers that are created for Capture.PropertiesChanged.
        'This will happen when the controls are created by the designer
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        Me._captureReference = captureReference
        ' Parent is set before Initialize, which docks this control to fill that parent.
        Me.Parent = parentControl

        ' Initialize reads every field from _captureReference, so it must run after the reference
        ' is assigned.
        Initialize()

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If Me._captureReference IsNot Nothing Then Initialize()

    End Sub

#End Region

#Region " Private variables "

    ' Parameters
    Private _uiUpdateInProgress As Boolean

    ' Messages
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "

    Private Sub EnterCaptureSolution()
        ' Poll the Capture class for the capured solution component

        ' Update the UI component
        Me._captureSolutionTextBox.Text = Me._captureReference.CaptureSolution
    End Sub

    Private Sub EnterContactTime()

        Me._contactTimeTextBox.Text = Me._captureReference.ContactTime

    End Sub

    Private Sub EnterUseExtraWash()
        ' Update the UI component
        Me._extraWashCheckBox.Checked = Me._captureReference.useExtraWash
        If Me._extraWashCheckBox.Checked Then
            Me._extraWashTextBox.Enabled = True
        Else : Me._extraWashTextBox.Enabled = False
        End If
    End Sub

    Private Sub EnterExtraWashSolution()
        ' Update the UI component
        If Not Me._captureReference.extraWash Is Nothing Then Me._extraWashTextBox.Text = Me._captureReference.extraWash
    End Sub

    Private Sub EnterUseStabilizationPeriod()
        ' Update the UI component
        Me._stabilizationPeriodAfterInjectionCheckBox.Checked = Me._captureReference.useStabilizationPeriod
        If Me._stabilizationPeriodAfterInjectionCheckBox.Checked Then
            Me._stabilizationPeriodAfterInjectionTextBox.Enabled = True
        Else : Me._stabilizationPeriodAfterInjectionTextBox.Enabled = False

        End If
    End Sub

    Private Sub EnterStabilizationPeriod()
        ' Poll the Capture class for the filed name

        ' Update the UI component
        Me._stabilizationPeriodAfterInjectionTextBox.Text = Me._captureReference.stabilizationPeriod
    End Sub

    Private Sub EnterPredip()
        Me._predipCheckBox.Checked = Me._captureReference.Predip
    End Sub

    Private Sub EnterFlowRate()
        Me._flowRateTextBox.Text = Me._captureReference.FlowRate
    End Sub

    Private Sub ListFlowPathValues()
        Dim i As Integer

        'List the the flow path values
        For i = 0 To Me._captureReference.GetCurrentFlowPathValues().Count - 1
            ' Items are stored as strings so EnterFlowPath can compare them directly with
            ' FlowPath. Items are appended, not cleared, so this runs once per control.
            Me._flowPathComboBox.Items.Add(CStr(Me._captureReference.GetCurrentFlowPathValues().Item(i)))
        Next
    End Sub

    Private Sub EnterFlowPath()

        'Select the current flow path value from the list
        Dim i As Integer
        ' The comparison is an exact, case-sensitive string match. If no item matches, the
        ' selection is left unchanged.
        For i = 0 To Me._flowPathComboBox.Items.Count - 1
            ' The strings are equal if the result is 0.
            If CStr(Me._flowPathComboBox.Items.Item(i)).Equals(Me._captureReference.FlowPath) Then
                ' Setting SelectedIndex raises SelectedIndexChanged. Callers hold
                ' _uiUpdateInProgress so the value is not written back.
                Me._flowPathComboBox.SelectedIndex = i
                Exit For
            End If
        Next i

        'Disable flow Path combobox if there is just one
        If Me._flowPathComboBox.Items.Count < 2 Then
            Me._flowPathComboBox.Enabled = False
        Else : Me._flowPathComboBox.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Changes the UI, so that textboxes for the variable fields are replaced by labels
    ''' if the corresponding comman field is "variable". If "Stabilization period after injection" or
    ''' "extra wash after injection" is disabled, the corresponding textboxes are disabled
    ''' Also the UI representation is changed if "capture solution" is changed to be a variable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckVariableStatus()

        ' Poll the Capture class for the variable fields

        'Change the UI as needed. NOTE that the _variableLabels must be placed exacly where the textboxes
        'are located, otherwise they don't show up in the UI as they should.
        If Me._captureReference.IsSolutionVariable Then
            ' The label takes the text box's position, moved down so its text lines up. With the
            ' designer layout the text box is at (128, 20), so the label moves to (128, 24).
            Me._solutionVariableLabel.Left = Me._captureSolutionTextBox.Left
            Me._solutionVariableLabel.Top = Me._captureSolutionTextBox.Top + 4

            Me._captureSolutionTextBox.Visible = False
            Me._solutionVariableLabel.Visible = True
        Else
            Me._captureSolutionTextBox.Visible = True
            Me._solutionVariableLabel.Visible = False
        End If

        If Me._captureReference.IsContactTimeVariable Then

            Me._contactTimeVariableLabel.Left = Me._contactTimeTextBox.Left
            Me._contactTimeVariableLabel.Top = Me._contactTimeTextBox.Top + 4

            Me._contactTimeTextBox.Visible = False
            Me._contactTimeVariableLabel.Visible = True
        Else
            Me._contactTimeTextBox.Visible = True
            Me._contactTimeVariableLabel.Visible = False
        End If

        If Me._captureReference.IsFlowRateVariable Then

            Me._flowRateVariableLabel.Left = Me._flowRateTextBox.Left
            Me._flowRateVariableLabel.Top = Me._flowRateTextBox.Top + 4

            Me._flowRateTextBox.Visible = False
            ' For flow rate, the unit label is hidden together with the text box.
            Me._flowRateUnitLabel.Visible = False
            Me._flowRateVariableLabel.Visible = True
        Else
            Me._flowRateTextBox.Visible = True
            Me._flowRateUnitLabel.Visible = True
            Me._flowRateVariableLabel.Visible = False
        End If

        ' When the option is off, the text box stays visible but disabled, and the variable label
        ' is hidden even if the field is a variable.
        If Me._captureReference.useExtraWash Then
            If Me._captureReference.IsExtraWashSolutionVariable Then
                Me._extraWashVariableLabel.Left = Me._extraWashTextBox.Left
                ' Offset 3 instead of 4 here. With the designer layout the text box top is 175, so
                ' the label top becomes 178.
                Me._extraWashVariableLabel.Top = Me._extraWashTextBox.Top + 3

                Me._extraWashTextBox.Visible = False
                Me._extraWashVariableLabel.Visible = True
            Else
                Me._extraWashTextBox.Visible = True
                Me._extraWashTextBox.Enabled = True
                Me._extraWashVariableLabel.Visible = False
            End If
        Else
            Me._extraWashTextBox.Visible = True
            Me._extraWashTextBox.Enabled = False
            Me._extraWashVariableLabel.Visible = False
        End If

        ' When the option is off, the text box and unit stay visible but the box is disabled,
        ' whatever the variable status.
        If Me._captureReference.useStabilizationPeriod Then
            If Me._captureReference.IsStabilizationPeriodVariable Then
                Me._stabilizationPeriodVariableLabel.Left = Me._stabilizationPeriodAfterInjectionTextBox.Left
                Me._stabilizationPeriodVariableLabel.Top = Me._stabilizationPeriodAfterInjectionTextBox.Top + 3

                Me._stabilizationPeriodAfterInjectionTextBox.Visible = False
                Me._stabilizationPeriodAfterInjectionUnitLabel.Visible = False
                Me._stabilizationPeriodVariableLabel.Visible = True
            Else
                Me._stabilizationPeriodAfterInjectionTextBox.Visible = True
                Me._stabilizationPeriodAfterInjectionTextBox.Enabled = True
                Me._stabilizationPeriodAfterInjectionUnitLabel.Visible = True
                Me._stabilizationPeriodVariableLabel.Visible = False
            End If
        Else
            Me._stabilizationPeriodAfterInjectionTextBox.Visible = True
            Me._stabilizationPeriodAfterInjectionTextBox.Enabled = False
            Me._stabilizationPeriodAfterInjectionUnitLabel.Visible = True
            Me._stabilizationPeriodVariableLabel.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Verifies that the correct key is selected, and handles the key if needed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VerifyNumericalKeyPressed(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs) As Boolean

        ' KeyChar carries control characters for shortcuts: 22 is Ctrl+V, 3 is Ctrl+C, 24 is
        ' Ctrl+X and 8 is backspace.
        Select Case AscW(e.KeyChar)
            Case 22
                ' Ctrl + V (paste)
                'Special treatment done here since events do not follow the paint sequence
                If Not IsNumeric(CStr(CType(Clipboard.GetDataObject(), System.Windows.Forms.DataObject).GetData(DataFormats.Text))) Then
                    e.Handled = True
                    Microsoft.VisualBasic.Beep()
                End If
                ' The result is True only for an accepted digit key. Every other allowed key,
                ' including an accepted paste, returns False.
                Return False
            Case 3, 24
                ' Ctrl + C (copy) or Ctrl + X (cut)
                Return False
            Case 8, AscW(vbTab), AscW(vbCr)
                'Backspace. tab or return
                Return False
            Case Else
                ' Char.IsNumber also accepts other Unicode numeric characters. Text that CInt then
                ' rejects is restored by the TextChanged handlers.
                If Not Char.IsNumber(e.KeyChar) Then
                    e.Handled = True
                    Microsoft.VisualBasic.Beep()
                    Return False
                Else
                    Return True
                End If
        End Select

    End Function

    ''' <summary>
    ''' Checks the common keys that are valid for alphanueric fields
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CommonKeyCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean


        ' A False result means a shortcut or navigation key. The caller lets it through without
        ' name validation. True means the caller must validate the resulting text.
        Select Case AscW(e.KeyChar)
            Case 3, 22, 24, 8, AscW(vbTab), AscW(vbCr)
                ' Ctrl + C (copy), ctrl + V (paste), ctrl + X (cut), backspace, tab or return
                ' Special treatment done here since events do not follow the paint sequence
                Return False
            Case Else
                Return True
        End Select

    End Function

#End Region

#Region " Event handlers "

    ' Control event handlers
    Private Sub _captureSolutionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _captureSolutionTextBox.TextChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Me._captureReference.CaptureSolution = Me._captureSolutionTextBox.Text
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _contactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged

        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Try
                    ' CInt throws on empty or non-numeric text, so the catch restores the last
                    ' value held by the Capture. Clearing the box therefore snaps it back rather
                    ' than leaving it empty. Setting Text here raises TextChanged again, but the
                    ' restored value converts, so this happens only one more time.
                    Dim i As Integer = CInt(Me._contactTimeTextBox.Text)
                    Me._captureReference.ContactTime = i
                Catch ex As Exception
                    'If the value could not be converted, set the UI to the last valid value
                    Me._contactTimeTextBox.Text = Me._captureReference.ContactTime
                End Try
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, x)
        End Try
    End Sub

    Private Sub _flowRateTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowRateTextBox.TextChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Try
                    ' Same conversion rule as contact time. Text that CInt cannot convert is
                    ' replaced by the Capture's current FlowRate, which raises TextChanged once
                    ' more.
                    Dim i As Integer = CInt(Me._flowRateTextBox.Text)
                    Me._captureReference.FlowRate = i
                Catch ex As Exception
                    'If the value could not be converted, set the UI to the last valid value
                    Me._flowRateTextBox.Text = Me._captureReference.FlowRate
                End Try
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try


    End Sub

    Private Sub _extraWashCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _extraWashCheckBox.CheckedChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Me._captureReference.useExtraWash = Me._extraWashCheckBox.Checked
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _extraWashTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _extraWashTextBox.TextChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Me._captureReference.extraWash = Me._extraWashTextBox.Text
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _stabilizationPeriodAfterInjectionCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _stabilizationPeriodAfterInjectionCheckBox.CheckedChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Me._captureReference.useStabilizationPeriod = Me._stabilizationPeriodAfterInjectionCheckBox.Checked
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _stabilizationPeriodAfterInjectionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _stabilizationPeriodAfterInjectionTextBox.TextChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Try
                    ' Same conversion rule as contact time. Text that CInt cannot convert is
                    ' replaced by the Capture's current stabilizationPeriod.
                    Dim i As Integer = CInt(Me._stabilizationPeriodAfterInjectionTextBox.Text)
                    Me._captureReference.stabilizationPeriod = i
                Catch ex As Exception
                    'If the value could not be converted, set the UI to the last valid value
                    Me._stabilizationPeriodAfterInjectionTextBox.Text = Me._captureReference.stabilizationPeriod
                End Try
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _predipCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _predipCheckBox.CheckedChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                Me._captureReference.Predip = Me._predipCheckBox.Checked
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

#Region "Capture"

#Region "Property changed"
    Private WithEvents _captureReference As Capture

    ' Respond to changes in the Capture
    Private Sub _captureReference_ContactTimeChanged() Handles _captureReference.ContactTimeChanged
        Try
            ' The flag makes the control TextChanged and CheckedChanged handlers skip writing back
            ' to the Capture while the UI is refreshed from it.
            _uiUpdateInProgress = True
            EnterContactTime()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_FlowRateChanged() Handles _captureReference.FlowRateChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowRate()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_PredipChanged() Handles _captureReference.PredipChanged
        Try
            _uiUpdateInProgress = True
            EnterPredip()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_SolutionNameChanged() Handles _captureReference.SolutionNameChanged
        Try
            _uiUpdateInProgress = True
            EnterCaptureSolution()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try

    End Sub

    Private Sub _captureReference_StabilizationPeriodChanged() Handles _captureReference.StabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            EnterStabilizationPeriod()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_UseStabilizationPeriodChanged() Handles _captureReference.UseStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            EnterUseStabilizationPeriod()
            ' The period value is re-read too, so the box shows the Capture's value after the
            ' option is switched.
            EnterStabilizationPeriod()
            ' Toggling the option rebuilds the variable list from GetCommandOriginalVariables, so
            ' the list matches the command's current original variables.
            _commandsVariableList.Initialize(_captureReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_VariableStatusChanged() Handles _captureReference.VariableStatusChanged
        Try
            _uiUpdateInProgress = True
            CheckVariableStatus()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_UseExtraWashChanged() Handles _captureReference.UseExtraWashChanged
        Try
            _uiUpdateInProgress = True
            EnterUseExtraWash()
            EnterExtraWashSolution()
            ' Toggling the option rebuilds the variable list from GetCommandOriginalVariables, so
            ' the list matches the command's current original variables.
            _commandsVariableList.Initialize(_captureReference.GetCommandOriginalVariables())
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_ExtraWashChanged() Handles _captureReference.ExtraWashChanged
        Try
            _uiUpdateInProgress = True
            EnterExtraWashSolution()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

    Private Sub _captureReference_FlowPathChanged() Handles _captureReference.FlowPathChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowPath()
            _uiUpdateInProgress = False
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub

#End Region ' property changed 

#Region "KeyPress"

    Private Sub _captureSolutionTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles _captureSolutionTextBox.KeyPress

        Dim newNameString As String

        Dim errMessage As New StringBuilder
        Try
            ' Check if input is correct. Handele the keypress if needed

            If Not CommonKeyCheck(sender, e) Then
                ' Returning without setting Handled lets the control key reach the text box.
                Return
            End If

            'Check is  the key press would insert a valid name of a setting constant
            If Me._captureSolutionTextBox.SelectedText.Equals(Me._captureSolutionTextBox.Text) Then
                newNameString = CStr(e.KeyChar)
            Else
                ' Otherwise the candidate is the current text with the key appended at the end.
                newNameString = Me._captureSolutionTextBox.Text & CStr(e.KeyChar)
            End If

            If Not Me._captureReference.VerifySolutionName(newNameString, errMessage) Then
                ' Handled = True drops the key, so the text box never holds a name that
                ' VerifySolutionName rejects.
                e.Handled = True
                Microsoft.VisualBasic.Beep()
            End If

        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try

    End Sub

    Private Sub _extraWashTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles _extraWashTextBox.KeyPress

        Dim newNameString As String

        Dim errMessage As New StringBuilder
        Try
            ' Check if input is correct. Handele the keypress if needed

            If Not CommonKeyCheck(sender, e) Then
                Return
            End If

            'Check is  the key press would insert a valid name of a setting constant
            If Me._extraWashTextBox.SelectedText.Equals(Me._extraWashTextBox.Text) Then
                newNameString = CStr(e.KeyChar)
            Else
                newNameString = Me._extraWashTextBox.Text & CStr(e.KeyChar)
            End If

            If Not Me._captureReference.VerifyExtraWashSolution(newNameString, errMessage) Then
                ' Set the marker used to avoid UI do accept the input
                e.Handled = True
                ' Signal the error
                Microsoft.VisualBasic.Beep()
            End If

        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try

    End Sub

    Private Sub NumericalTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles _contactTimeTextBox.KeyPress, _
                _flowRateTextBox.KeyPress, _
                _stabilizationPeriodAfterInjectionTextBox.KeyPress
        Try
            VerifyNumericalKeyPressed(sender, e)
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try

    End Sub

#Region "Comboboxes"

    Private Sub _flowPathComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowPathComboBox.SelectedIndexChanged
        Try
            ' Avoid changing the value with the setting initiated from updating the UI
            If Not Me._uiUpdateInProgress Then
                ' FlowPath is set from the item text, the same string form used by EnterFlowPath.
                Me._captureReference.FlowPath = CStr(Me._flowPathComboBox.Items.Item(Me._flowPathComboBox.SelectedIndex))
            End If
        Catch x As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, x)
        End Try
    End Sub


#End Region 'Comboboxes

#End Region ' keypress

#End Region ' Capture

#End Region ' event handlers 

#Region " Functions accessible from the outside "

    ' Initialize controls and variables
    Private Sub Initialize()
        ' Fill docking makes the panel take the whole area of its parent.
        Me.Dock = DockStyle.Fill

        ' Polling operation, handles the fact that no change events are genereted when
        ' the control is created
        Me._uiUpdateInProgress = True ' Ugly fix

        ' The flag stays set for the whole polling pass, so none of the Enter calls below is
        ' written back through the control event handlers.
        EnterCaptureSolution()
        EnterContactTime()
        EnterFlowRate()
        EnterPredip()
        ' The combo box must be filled before EnterFlowPath, because EnterFlowPath selects by
        ' searching the items already listed.
        ListFlowPathValues()
        EnterFlowPath()
        ' CheckVariableStatus runs after the Use* and value steps because it overrides the Visible
        ' and Enabled states they set.
        EnterUseExtraWash()
        EnterExtraWashSolution()
        EnterUseStabilizationPeriod()
        EnterStabilizationPeriod()

        'Check for variable fields
        CheckVariableStatus()

        ' Set the text of the GroupBox containing the controls
        Me._captureGroupBox.Text = _TEXT_GROUP_BOX_PRE + Me._captureReference.GuiName

        ' The variable list is filled while the flag is still set, matching the Use* change
        ' handlers.
        Me._commandsVariableList.Initialize(Me._captureReference.GetCommandOriginalVariables())

        Me._uiUpdateInProgress = False

    End Sub

#End Region ' Functions accessible from the outside


End Class
