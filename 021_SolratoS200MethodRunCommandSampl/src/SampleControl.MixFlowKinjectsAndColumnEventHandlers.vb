Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement

Partial Public Class SampleControl
  Inherits System.Windows.Forms.UserControl

#Region " Fields "

  'a flag to prevent reentrant code and recursive loops

#End Region

#Region " Private properties "

#End Region

#Region " eventHandling "

  '---------------------------------------------------------------------------------------
  'method:            MixWithSolutionTextBox_TextChanged
  'description:       this handler is called if the mixwith solution text is changed and 
  '                       calls the method to write the specific solution back to the 
  '                       business layer.
  'parameters:        <sender>: the object the event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------    
  Private Sub _mixWithSolutionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _mixWithSolutionTextBox.TextChanged
    ' Exceptions from the model are caught here so they do not leave the event handler;
    ' ParentForm owns the error dialog. The other handlers follow the same pattern.
    Try
      'only changing the solution name if this is not chased by the ui
      If Not _uiUpdateInProgress Then
        ' Any text, including an empty one, goes to the model unchanged, because this box has no
        ' numeric parsing.
        _sampleReference.MixWithSolution = _mixWithSolutionTextBox.Text
      End If
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _flowRateTextBox_TextChanged
  'description:       this handler is called if the flowRate value is changed and 
  '                       calls the method to write the specific solution back to the 
  '                       business layer
  'parameters:        <sender>: the object the event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _flowRateTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flowRateTextBox.TextChanged
    ' While _uiUpdateInProgress is set, the control is being filled from the sample, so nothing
    ' is written back.
    Try
      'only changing the solution name if this is not chased by the ui
      If Not _uiUpdateInProgress Then
        'it could be possible that somebody enters anything else then a integer value (this proves the entered value)
        Try
          ' CInt parses the text as a number and rounds it to the nearest integer, with halves
          ' going to the even number. For example, "12.6" gives 13 and "12.5" gives 12. Empty
          ' text, letters, or a value outside the Integer range throw, and the inner Catch
          ' handles that.
          Dim flowRate As Integer = CInt(Me._flowRateTextBox.Text)
          'set value in datamodel 
          _sampleReference.FlowRate = flowRate
        Catch notAInteger As Exception
          ' This restores the last value the model accepted. Setting Text raises TextChanged
          ' again when the text differs, so this handler runs once more with the restored text.
          _flowRateTextBox.Text = Me._sampleReference.FlowRate
        End Try
      End If
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _mixWithFractionTextBox_TextChanged
  'description:       this handler is called if the number of mixwith fractions are changed and 
  '                       calls the method to write the specific solution back to the 
  '                       business layer
  'parameters:        <sender>: the object the event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _mixWithFractionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithFractionTextBox.TextChanged
    Try
      'only changing the solution name if this is not chased by the ui
      If Not _uiUpdateInProgress Then
        'it could be possible that somebody enters anything else then a integer value (this proves the entered value)
        Try
          ' The parsing and rounding rules are the same as for flow rate. For example, "abc" or
          ' "" is rejected and the box is reset from the model.
          Dim mixFraction As Integer = CInt(Me._mixWithFractionTextBox.Text)
          'set value in datamodel 
          _sampleReference.MixWithFraction = mixFraction
        Catch notAInteger As Exception
          ' Setting Text here raises TextChanged again when the restored value differs from what
          ' was typed.
          Me._mixWithFractionTextBox.Text = Me._sampleReference.MixWithFraction
        End Try
      End If
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  'method:            NumericaltextBoxes_KeyPress
  'description:       call the median to check if only allowed numerical value were 
  '                         entered 
  'parameters:        <sender>: the object the event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub NumericalTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
  Handles _dissociationTimeTextBox.KeyPress, _contactTimeTextBox.KeyPress, _mixWithFractionTextBox.KeyPress, _
            _mixWithStabilizationPeriodTextBox.KeyPress, _stabilizationAfterTextBox.KeyPress,
      _waitAfterAcidificationTimeTextBox.KeyPress
    Try
      ' Only the boxes in the Handles list are filtered key by key. The flow rate and solution A
      ' contact time boxes rely on the CInt check in their TextChanged handlers.
      VerifyNumericalKeyPressed(sender, e)
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _sampleReference_VariableStatusChanged
  'description:       call CheckVariableStatus to determine if the Sample Statuses have all
  '                   changed to normal (white) and notify anyone listening to the state of the 
  '                   sample commands.
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _sampleReference_VariableStatusChanged() Handles _sampleReference.VariableStatusChanged
    Try
      ' The sample's status change and the command list's status change both go through
      ' CheckVariableStatus.
      CheckVariableStatus()
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _userDefinedSampleColumnsControl_AddColumn
  'description:           
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _userDefinedSampleColumnsControl_AddColumn(ByVal predefinedColumnName As String) _
           Handles _userDefinedSampleColumnsControl.AddColumn
    Try
      ' The list view is not refreshed in this handler, unlike after a remove or a new column.
      _sampleReference.AddPredefinedColumns(predefinedColumnName)

    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _userDefinedSampleColumnsControl_RemoveColumn
  'description:           
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _userDefinedSampleColumnsControl_RemoveColumn(ByVal columnName As String) _
           Handles _userDefinedSampleColumnsControl.RemoveColumn

    Try
      'delete it in the UI
      _sampleReference.DeleteUserDefinedColumn(columnName)
      ' The list is rebuilt from the model after the delete, so it shows what the sample
      ' actually holds.
      _userDefinedSampleColumnsControl.UpdateListView(_sampleReference.GetUserDefinedSampleColumns())
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _userDefinedSampleColumnsControl_NewColumn
  'description:           
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _userDefinedSampleColumnsControl_NewColumn(ByVal columnName As String, ByVal dataValueType As UserDefinedColumnsControl.dataTypeValue) _
  Handles _userDefinedSampleColumnsControl.NewColumn

    Try
      Dim message As String = ""
      ' On False, the message filled in by the sample is shown, with the sample's GuiName as
      ' caption. The list is refreshed only when the add succeeded.
      If Not _sampleReference.AddUsersDefinedColumn(columnName, dataValueType, message) Then
        MessageManager.Instance.ShowDialog(Me.ParentForm, message, _sampleReference.GuiName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
      Else
        'List in the UI
        _userDefinedSampleColumnsControl.UpdateListView(_sampleReference.GetUserDefinedSampleColumns())
      End If

    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)

    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _predipCheckBox_checkedChanged
  'description:       this handler is called if the predip force is changed 
  '                    
  'parameters:        <sender>: the object the event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _predipCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _predipCheckBox.CheckedChanged
    Try
      ' Unlike the text and combo box handlers, this one is not guarded by _uiUpdateInProgress.
      ' Setting Checked from code therefore also writes to the model.
      _sampleReference.Predip = _predipCheckBox.Checked
    Catch exp As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _flowPathComboBox_SelectedIndexChanged
  'description:       this handler is called when a new index was selected from the 
  '                   flow path drop down.
  'parameters:        <sender>: the object this event was tripped on
  '                   <e>: event args
  'return:            
  '---------------------------------------------------------------------------------------    
  Private Sub _flowPathComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowPathComboBox.SelectedIndexChanged
    ' Items(SelectedIndex) throws when the selection is cleared (index -1). The outer Catch then
    ' shows the dialog and the model is left unchanged.
    Try
      If Not _uiUpdateInProgress Then
        'set the value in the ref object
        _sampleReference.FlowPath = CStr(_flowPathComboBox.Items(_flowPathComboBox.SelectedIndex))
      End If
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _commandsVariableList_VariableStatusChanged
  'description:       call CheckVariableStatus to determine if the Commands Statuses have all
  '                   changed to normal (white) and notify anyone listening to the state of the 
  '                   sample commands.
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _commandsVariableList_VariableStatusChanged() Handles _commandsVariableList.VariableStatusChanged
    Try
      ' The command list's status change is handled the same way as the sample's status change.
      CheckVariableStatus()
    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub


  '---------------------------------------------------------------------------------------
  'method:            _sampleReference_EvaluationPurposeChanged
  'description:       This handler reacts on changes in the sample object. If this event 
  '                   was classed, means, at least one sample element has a varibale 
  '                   binding and has to set its GUI state from binded variable value.
  '                   
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _sampleReference_EvaluationPurposeChanged() Handles _sampleReference.EvaluationPurposeChanged

    Try
      ' The order matters. The combo box shows the new purpose first, the columns are rebuilt
      ' because the purpose affects them, and then the enabled state of the controls is set.
      SetEvalutionPurposeValue()

      'The usial process, after an evaluation purpose has changed is to update the sample columns
      'because of the fact that the evaluation purpose has influence of the columns.
      '(Comment for him who checks the correctness of this code)
      UpdateSampleColumnsControl()

      ' This runs after the columns are updated, so the control state matches the new purpose
      ' and columns.
      SetControlsStatus()

    Catch exp As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.FindForm(), exp)
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _evaluationPurposesComboBox_SelectedIndexChanged
  'description:       This handler is called if the selection in the evaulation purpose 
  '                   combo box has changed. It is also called if the GUI has changed the
  '                   state by an event from business layer in the following way:
  '                   - delete the handler (additional AddressOf-statement of the hadler)
  '                   - set the state/value in the GUI-element which trips the event
  '                   - add the handler need by the normal GUI handling
  '                   - consider if a flag to prevent the setting of business value has 
  '                   to be used/set.
  '                   - to check if there is a need to call this handler here or not
  'parameters:        (used internally)
  'return:            (used internally)
  '---------------------------------------------------------------------------------------
  Private Sub _evaluationPurposesComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _evaluationPurposesComboBox.SelectedIndexChanged

    Try
      'only executed if the UI is not updated by an event from business layer
      If Not _uiUpdateInProgress Then
        ' An index of -1 makes Items(index) throw, and the outer Catch reports it.
        Dim index As Integer = _evaluationPurposesComboBox.SelectedIndex
        ' Each item must be a ComboBoxItemData whose itemData is a String; any other item throws
        ' InvalidCastException.
        Dim evaluationPurposeAsString As String = CType(CType(_evaluationPurposesComboBox.Items(index), ComboBoxItemData).itemData, String)

        _sampleReference.EvaluationPurpose = evaluationPurposeAsString

        ' The control state is refreshed only after the model holds the new purpose.
        SetControlsStatus()

        _uiUpdateInProgress = False
      End If

    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _numberOfKinjectsComboBox_SelectedIndexChanged
  'description:       This event handler is called if the GUI or code has changed the
  '                   selection in the numberOfKinects combo box. 
  '                   If the selection is depend on an event which was tripped in business layer 
  '                   and realised in the UI by this way:
  '                   - delete the handler if needed (additional AddressOf-statement of the hadler)
  '                   - set the state/value in the GUI-element which trips the event
  '                   - add the handler need by the normal GUI handling
  '                   the then needed flag to prevent the setting of business value has 
  '                   to be considered.
  '                   Deleting and adding of handler is needed to prevent the Setting of the UI binded
  '                   value. Which binded value is set in this way, is given in the parameter.
  'parameters:        sender: the combo box instance that has changed
  '                   e: event parameter
  'return:            (used internally)
  '---------------------------------------------------------------------------------------
  Private Sub _numberOfKinjectsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _numberOfKinjectsComboBox.SelectedIndexChanged

    Try
      'only executed if the UI is not updated by an event from business layer
      If Not _uiUpdateInProgress Then
        ' Items here must also be ComboBoxItemData, with itemData holding a numeric string.
        Dim index As Integer = _numberOfKinjectsComboBox.SelectedIndex
        Dim numberOfKinjects As String = CType(CType(_numberOfKinjectsComboBox.Items(index), ComboBoxItemData).itemData, String)

        ' The string is converted with CInt; non-numeric itemData throws and is reported by the
        ' outer Catch.
        _sampleReference.NumberOfKinjects = CInt(numberOfKinjects)

      End If

    Catch exp As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  'method:            _sampleReference_NumberOfKinjectsChanged
  'description:       This handler reacts on changes in the sample object. If this event 
  '                   was classed, means, at least one sample element has a varibale 
  '                   binding and has to set its GUI state from binded variable value
  '                   Attention: Don't tripp another event, which handlers a GUI manimulation in
  '                   this handler (combo box updates are not allowed). Otherwiese a stackoverflow
  '                   will happen. Combo updates are not be done in _commandsVariableList_VariableStatusChanged,
  '                   because of the fact, that all combo box updates should be done with
  '                   a flag to be sure that no reentrance will happen.
  'parameters:        
  'return:            
  '---------------------------------------------------------------------------------------
  Private Sub _sampleReference_NumberOfKinjectsChanged() Handles _sampleReference.NumberOfKinjectsChanged

    Try
      ' The check and the flag block reentrance. Any handler guarded by _uiUpdateInProgress that
      ' is raised while the combo box and columns are updated skips writing back to the sample.
      ' This keeps a change that came from the sample from being sent back to it.
      If Not _uiUpdateInProgress Then
        ' The flag is set before the combo box is touched, so its SelectedIndexChanged does not
        ' reset NumberOfKinjects on the model.
        _uiUpdateInProgress = True
        SetNumberOfKinjectsValue()

        'The usial process, after a numberOfKinjects has changed is to update the sample columns
        'because of the fact that the numberOfKinjects has influence of the columns.
        '(Comment for him who checks the correctness of this code)
        UpdateSampleColumnsControl()

        _uiUpdateInProgress = False
      End If

    Catch exp As Exception
      ' The flag is cleared after an error too, so later edits still reach the sample.
      _uiUpdateInProgress = False
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try

  End Sub

  Private Sub _solutionASecondContactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _solutionASecondContactTimeTextBox.TextChanged
    ' The rules are the same as for flow rate: the text is taken only when it parses as an
    ' Integer, and it is ignored while the control is filled from the sample.
    Try
      If Not _uiUpdateInProgress Then
        Try

          ' Empty or non-numeric text throws here, and the Catch refills the box from the model
          ' instead of writing to it.
          Dim contactTimeSolutionA As Integer = CInt(Me._solutionASecondContactTimeTextBox.Text)
          _sampleReference.SolutionASecondContactTime = contactTimeSolutionA
        Catch ex As Exception
          'not a valid number enterd. nevertherless set the old info into the text box
          GetSolutionASecondContactTimeValue()
        End Try
      End If
    Catch exp As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub

  Private Sub _solutionAFirstContactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _solutionAFirstContactTimeTextBox.TextChanged
    ' This mirrors the second contact time handler, but for the first contact time of solution
    ' A.
    Try
      If Not _uiUpdateInProgress Then
        Try

          ' Empty or non-numeric text throws here, and the Catch refills the box from the model
          ' instead of writing to it.
          Dim contactTimeSolutionA As Integer = CInt(Me._solutionAFirstContactTimeTextBox.Text)
          _sampleReference.SolutionAFirstContactTime = contactTimeSolutionA
        Catch ex As Exception
          'not a valid number enterd. nevertherless set the old info into the text box
          GetSolutionAFirstContactTimeValue()
        End Try
      End If
    Catch exp As Exception
      ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, exp)
    End Try
  End Sub
#End Region

End Class
