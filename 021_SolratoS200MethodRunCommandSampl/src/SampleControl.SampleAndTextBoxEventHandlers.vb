Imports System.Text

Imports Solrato.MethodRun.Util

Partial Public Class SampleControl
    Inherits System.Windows.Forms.UserControl

#Region " Private Methods "
    ''' <summary>
    ''' Refreshes the three buffer-injection labels (solution B max, solution A pre-sample max,
    ''' total) from the sample's maximum volumes and current flow rate; for any other purpose the
    ''' labels are left exactly as they were.
    ''' </summary>
    Private Sub UpdateABAInformationLabels()

        If _sampleReference.Purpose.Equals(Sample.GetBufferInjectionPurpose) Then
            Dim calculatedTimeSolutionB As Integer
            Dim calculatedTimeSolutionA As Integer

            ' Volumes are in µl and flow in µl/min, so seconds = volume * 60 / flow; a zero or
            ' negative flow is shown and calculated as 1 µl/min so the divisions below never
            ' divide by zero.
            Dim flowRate As Integer = _sampleReference.FlowRate
            If flowRate <= 0 Then
                flowRate = 1
            End If

            ' Prefers the adjusted whole-second times that never exceed the volume; if that
            ' calculation throws, the fallback below uses plain rounding, which can show a time
            ' one second too long (volume 10, flow 8: 600/8 = 75 exactly, but volume 10, flow 7:
            ' 85.7 rounds to 86, and 86*7/60 = 10.03 µl).
            If AdjustContactTimes(calculatedTimeSolutionB, calculatedTimeSolutionA, _sampleReference, flowRate) Then
                _solutionBMaxContactTimeLabel.Text = String.Format("Max {0} s at {1} µl/min", calculatedTimeSolutionB, flowRate)
                _solutionAPreSampleContactTimeLabel.Text = String.Format("Max {0} s at {1} µl/min", calculatedTimeSolutionA, flowRate)
            Else
                ' CInt on a Double rounds to the nearest integer, with ties going to the even
                ' number (e.g. 10 µl at 16 µl/min is 37.5 s, shown as 38).
                _solutionBMaxContactTimeLabel.Text = String.Format("Max {0} s at {1} µl/min", CInt((_sampleReference.SolutionBMaxVolume * 60) / flowRate), flowRate)
                _solutionAPreSampleContactTimeLabel.Text = String.Format("Max {0} s at {1} µl/min", CInt((_sampleReference.SolutionAPreSampleMaxVolume * 60) / flowRate), flowRate)
            End If
            ' The total is worked out only by plain rounding of BufferInjectionMaxVolume; it does
            ' not go through AdjustContactTimes.
            _maxABAvolumeLabel.Text = String.Format("Max total contact time (pre-sample + sample + post-sample) is {0} s at {1} µl/min", CInt((_sampleReference.BufferInjectionMaxVolume * 60) / flowRate), flowRate)
        End If

    End Sub

    ''' <summary>
    ''' Computes the largest whole number of seconds at flowRate whose pumped volume stays within
    ''' each maximum volume plus 0.5 µl. It writes both results through ByRef and returns False if
    ''' anything throws. It reads the volumes from _sampleReference, and the caller must pass a flow
    ''' rate of at least 1.
    ''' </summary>
    Private Function AdjustContactTimes(ByRef calculatedTimeSolutionB As Integer, ByRef calculatedTimeSolutionA As Integer, ByVal sampleReferens As Sample, ByVal flowRate As Integer) As Boolean
        Dim conversionSuccess As Boolean = True
        Try
            ' The 0.5 µl margin lets a time whose volume rounds to the maximum still be accepted.
            Dim solutionBMaxVolume As Double = _sampleReference.SolutionBMaxVolume + 0.5
            Dim solutionAMaxVolume As Double = _sampleReference.SolutionAPreSampleMaxVolume + 0.5
            ' Assigning the Double quotient to an Integer rounds it (ties to even) rather than
            ' truncating, so the result can be one second over the limit; the checks below correct
            ' that. A quotient too large for Integer throws OverflowException, which is reported
            ' as a False return.
            calculatedTimeSolutionB = (solutionBMaxVolume * 60) / flowRate
            calculatedTimeSolutionA = (solutionAMaxVolume * 60) / flowRate
            ' VB's "/" returns a Double, so this volume check keeps fractions. Example: volume 10,
            ' flow 8 gives 10.5*60/8 = 78.75, rounded to 79; 79*8/60 = 10.53 > 10.5, so the time
            ' drops to 78 (10.4 µl).
            If ((calculatedTimeSolutionB * flowRate) / 60) > solutionBMaxVolume Then
                calculatedTimeSolutionB -= 1
            End If
            ' Same one-second correction for solution A; one step is enough, because rounding adds
            ' at most half a second.
            If ((calculatedTimeSolutionA * flowRate) / 60) > solutionAMaxVolume Then
                calculatedTimeSolutionA = (calculatedTimeSolutionA - 1)
            End If
        Catch ex As Exception
            ' Any failure makes the caller fall back to plain rounding; by then one or both ByRef
            ' values may already hold partial results, which the caller then ignores.
            conversionSuccess = False
        End Try
        Return conversionSuccess
    End Function

#End Region

    ''' <summary>
    ''' Pushes the sample's predefined columns, their value types and its variable columns into the
    ''' user-defined columns control in one call.
    ''' </summary>
    Private Sub UpdateSampleColumnsControl()
        _userDefinedSampleColumnsControl.UpdatePredefinedColumns(_sampleReference.GetPredefinedColumns, _sampleReference.GetPredefinedColumnsValueType, _sampleReference.GetPredefinedVariableColumns, False)
    End Sub
#Region "Control Event Handlers"
    ''' <summary>
    ''' Bound to both SelectionChangeCommitted and SelectedIndexChanged, so one user pick can write
    ''' Purpose twice. The guard stops writes while the sample is pushing its own purpose into the
    ''' combo. With no selection, SelectedIndex is -1, Items(-1) throws, and the error ends up in
    ''' the dialog below.
    ''' </summary>
    Private Sub _purposeComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles _purposeComboBox.SelectionChangeCommitted, _purposeComboBox.SelectedIndexChanged
        Try
            If Not _uiUpdateInProgress Then
                Dim itemIndex As Integer = _purposeComboBox.SelectedIndex
                ' Each combo item is a ComboBoxItemData whose itemData holds the purpose string
                ' that is stored on the sample, not the displayed text.
                Dim itemData As String = CType(CType(_purposeComboBox.Items(itemIndex), ComboBoxItemData).itemData, String)
                _sampleReference.Purpose = itemData
                ' Re-evaluates which controls are enabled or visible now that the purpose has
                ' changed.
                SetControlsStatus()
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
#End Region

#Region "Sample Event Handlers"
    ''' <summary>
    ''' Every sample handler in this region follows the same pattern: it raises the flag, copies the
    ''' changed value into its control, and clears the flag in Finally. Clearing it there means a
    ''' failed refresh cannot leave the control handlers switched off for good. The flag is a single
    ''' Boolean, not a counter, so it is cleared as soon as any one of these handlers finishes.
    ''' </summary>
    Private Sub _sampleReference_ContactTimeChanged() Handles _sampleReference.ContactTimeChanged
        Try
            _uiUpdateInProgress = True
            GetContactTimeValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    Private Sub _sampleReference_DissociationTimeChanged() Handles _sampleReference.DissociationTimeChanged
        Try
            _uiUpdateInProgress = True
            GetDissociationTimeValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try

    End Sub
    Private Sub _sampleReference_ExtraWashWithChanged() Handles _sampleReference.ExtraWashWithChanged
        Try
            _uiUpdateInProgress = True
            GetExtraWashValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    ''' <summary>
    ''' Besides showing the new flow rate, this recalculates the buffer-injection labels, because
    ''' every time in them is divided by the flow rate; no other sample event updates those labels.
    ''' </summary>
    Private Sub _sampleReference_FlowRateChanged() Handles _sampleReference.FlowRateChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowRateValue()
            UpdateABAInformationLabels()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    Private Sub _sampleReference_FlowPathChanged() Handles _sampleReference.FlowPathChanged
        Try
            _uiUpdateInProgress = True
            EnterFlowPathValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: the purpose is shown first, then the command variable list is rebuilt
    ''' from the sample's original variables for the new purpose, and then the evaluation-purpose
    ''' refresh runs, all with the flag still set.
    ''' </summary>
    Private Sub _sampleReference_PurposeChanged() Handles _sampleReference.PurposeChanged
        Try
            _uiUpdateInProgress = True

            GetPurposeValue()

            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
            _sampleReference_EvaluationPurposeChanged()

        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    Private Sub _sampleReference_StabilizationPeriodChanged() Handles _sampleReference.StabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetStabilizationPeriodValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    ''' <summary>
    ''' The toggle handlers refresh both the checkbox and its value box and rebuild the command
    ''' variable list. Handlers for value-only changes, such as ExtraWashWithChanged, update just
    ''' their control and leave the variable list as it is.
    ''' </summary>
    Private Sub _sampleReference_UseExtraWashChanged() Handles _sampleReference.UseExtraWashChanged
        Try
            _uiUpdateInProgress = True
            GetExtraWashOption()
            GetExtraWashValue()
            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes only the mix stabilization period value; the checkbox that turns it on is handled
    ''' by UseMixStabilizationPeriodChanged.
    ''' </summary>
    Private Sub _sampleReference_MixStabiliationPeriodChanged() Handles _sampleReference.MixStabiliationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetMixStabilizationPeriodValue()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    Private Sub _sampleReference_UseMixStabilizationPeriodChanged() Handles _sampleReference.UseMixStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetMixStabilizationPeriodOption()
            GetMixStabilizationPeriodValue()
            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    Private Sub _sampleReference_UseStabilizationPeriodChanged() Handles _sampleReference.UseStabilizationPeriodChanged
        Try
            _uiUpdateInProgress = True
            GetStabilizationPeriodOption()
            GetStabilizationPeriodValue()
            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub


    ''' <summary>
    ''' Shows the sample's new mix fraction in its control.
    ''' </summary>
    Private Sub _sampleReference_MixWithFractionChanged() Handles _sampleReference.MixWithFractionChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithFraction()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    Private Sub _sampleReference_MixWithSolutionChanged() Handles _sampleReference.MixWithSolutionChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithSolution()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    Private Sub _sampleReference_PredipChanged() Handles _sampleReference.PredipChanged
        Try
            _uiUpdateInProgress = True
            EnterPredip()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Switching mix on or off refreshes every mix sub-setting (option, solution, fraction,
    ''' stabilization option and value) before rebuilding the variable list, since all of them hang
    ''' off the mix option.
    ''' </summary>
    Private Sub _sampleReference_useMixChanged() Handles _sampleReference.UseMixChanged
        Try
            _uiUpdateInProgress = True
            GetMixWithOption()
            GetMixWithSolution()
            GetMixWithFraction()
            GetMixStabilizationPeriodOption()
            GetMixStabilizationPeriodValue()
            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the adaptive wash checkbox, its solution and its value together, then rebuilds the
    ''' variable list, in the same way as the other Use* toggles.
    ''' </summary>
    Private Sub _sampleReference_useAdaptiveWashChanged() Handles _sampleReference.UseAdaptiveWashChanged
        Try
            _uiUpdateInProgress = True
            GetUseAdaptiveWash()
            GetAdaptiveWashSoultuion()
            GetAdaptiveWashValue()
            _commandsVariableList.Initialize(_sampleReference.GetCommandOriginalVariables)
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles the sample's SolutionName event and copies the sample name into its text box.
    ''' </summary>
    Private Sub _sampleReference_SolutionName() Handles _sampleReference.SolutionName
        Try
            _uiUpdateInProgress = True
            EnterSampleName()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' The acid and neutralization solution name events each refresh only their own text box.
    ''' </summary>
    Private Sub _sampleReference_AcidSolutionName() Handles _sampleReference.AcidSolutionNameChanged
        Try
            _uiUpdateInProgress = True
            EnterAcidSolutionName()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub

    Private Sub _sampleReference_NeutralizationSolutionName() Handles _sampleReference.NeutralizationSolutionNameChanged
        Try
            _uiUpdateInProgress = True
            EnterNeutralizationSolutionName()
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        Finally
            _uiUpdateInProgress = False
        End Try
    End Sub
#End Region

#Region "Control Event Handlers"
    ''' <summary>
    ''' Numeric text boxes write through only when CInt succeeds. Empty or non-numeric text throws,
    ''' and so can the sample's setter; either way the inner Catch restores the box from the sample,
    ''' so the box never keeps a value the sample rejected. CInt("12.5") is accepted and rounded to
    ''' 12. The outer Catch handles only a failure of that restore.
    ''' </summary>
    Private Sub ContactTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim contactTime As Integer = CInt(_contactTimeTextBox.Text)
                    _sampleReference.ContactTime = contactTime
                Catch ex As Exception
                    ' Restoring the text raises TextChanged again with the flag clear, so the
                    ' restored value is parsed and assigned back to the sample once more.
                    GetContactTimeValue()
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Same parse-or-restore pattern for the dissociation time.
    ''' </summary>
    Private Sub DissociationTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dissociationTimeTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim t As Integer = CInt(_dissociationTimeTextBox.Text)
                    _sampleReference.DissociationTime = t
                Catch ex As Exception
                    GetDissociationTimeValue()
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern, but this handler restores by assigning the Integer period straight to Text
    ''' through an implicit conversion, instead of calling a Get* helper.
    ''' </summary>
    Private Sub StabilizationAfterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stabilizationAfterTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim t As Integer = CInt(_stabilizationAfterTextBox.Text)
                    _sampleReference.StabilizationPeriod = t
                Catch ex As Exception
                    _stabilizationAfterTextBox.Text = _sampleReference.StabilizationPeriod
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try

    End Sub
    ''' <summary>
    ''' Parse-or-restore for the mix stabilization period, restoring through the same implicit
    ''' Integer-to-Text conversion.
    ''' </summary>
    Private Sub _mixWithStabilizationPeriodTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithStabilizationPeriodTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim t As Integer = CInt(_mixWithStabilizationPeriodTextBox.Text)
                    _sampleReference.MixStabilizationPeriod = t
                Catch ex As Exception
                    _mixWithStabilizationPeriodTextBox.Text = _sampleReference.MixStabilizationPeriod
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try

    End Sub
    ''' <summary>
    ''' The extra wash solution is stored as raw text with no parsing here; keystrokes into this box
    ''' are screened by the shared solution-name KeyPress handler further down.
    ''' </summary>
    Private Sub ExtraWashTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.ExtraWashWith = _extraWashTextBox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' The checkbox handlers only copy Checked into the matching Use* flag. Updating dependent
    ''' controls is left to the sample's Use*Changed events above, which fire back into this
    ''' control.
    ''' </summary>
    Private Sub StabilizationAfterCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stabilizationAfterCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.UseStabilizationPeriod = _stabilizationAfterCheckBox.Checked
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the raw adaptive wash solution text; its keystrokes are screened by the KeyPress
    ''' handler below.
    ''' </summary>
    Private Sub _adaptiveWashSolutionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _adaptiveWashSolutionTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.AdaptiveWashSolution = _adaptiveWashSolutionTextBox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Rejects a keystroke when the text it would produce fails VerifyAdaptableWashSolution. When
    ''' CommonKeyCheck returns False the handler returns at once and leaves e as CommonKeyCheck set
    ''' it.
    ''' </summary>
    Private Sub _adaptiveWashSolutionTextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _adaptiveWashSolutionTextBox.KeyPress
        Dim newText As String
        Dim errorMessage As New StringBuilder
        Try
            Dim lTextBox As TextBox = CType(sender, TextBox)
            If CommonKeyCheck(sender, e) = False Then Exit Sub

            ' The candidate text is worked out only for two cases. If the whole content is
            ' selected (including an empty box, where "" equals ""), the key replaces it;
            ' otherwise the key is assumed to go at the end, whatever the caret position or any
            ' partial selection.
            If (lTextBox.SelectedText.Equals(lTextBox.Text)) Then
                ' Selected text is all the text in the box, replace texts content by 'e.KeyChar'
                newText = e.KeyChar
            Else
                ' Concatenate the key char to the end of the content that shall remain
                newText = lTextBox.Text & e.KeyChar
            End If

            ' Setting Handled to True stops the character from reaching the box, so the stored
            ' text only ever changes through keystrokes that passed validation, or through pasted
            ' or programmatic text.
            If _sampleReference.VerifyAdaptableWashSolution(newText, errorMessage) = False Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception

            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Same parse-or-restore pattern for the adaptive wash value, restoring through
    ''' GetAdaptiveWashValue.
    ''' </summary>
    Private Sub _adaptiveWashValueTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _adaptiveWashValueTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim t As Integer = CInt(_adaptiveWashValueTextBox.Text)
                    _sampleReference.AdaptiveWashValue = t
                Catch ex As Exception
                    GetAdaptiveWashValue()
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the mix stabilization checkbox into UseMixStabilizationPeriod; the sample's matching
    ''' event then refreshes the period value and the variable list.
    ''' </summary>
    Private Sub _mixWithStabilizationPeriodCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixWithStabilizationPeriodCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.UseMixStabilizationPeriod = _mixWithStabilizationPeriodCheckBox.Checked
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the extra wash checkbox into UseExtraWash; the sample's UseExtraWashChanged event
    ''' then refreshes the extra wash value and the variable list.
    ''' </summary>
    Private Sub ExtraWashCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _extraWashCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.UseExtraWash = _extraWashCheckBox.Checked
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the mix checkbox into UseMix; the sample's UseMixChanged event then refreshes every
    ''' mix sub-control.
    ''' </summary>
    Private Sub mixCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mixCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.UseMix = _mixCheckBox.Checked
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the adaptive wash checkbox into UseAdaptiveWash; the sample's matching event then
    ''' refreshes the adaptive wash controls.
    ''' </summary>
    Private Sub _useAdaptiveWashCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _useAdaptiveWashCheckBox.CheckedChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.UseAdaptiveWash = _useAdaptiveWashCheckBox.Checked
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub
    ''' <summary>
    ''' One handler serves five name boxes, so it reads the box from sender and validates each one
    ''' with the same VerifySolutionName rule. Adding a box to the Handles list is enough to give it
    ''' this screening.
    ''' </summary>
    Private Sub _solutionNameTextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _sampleSolutionNameTextBox.KeyPress, _mixWithSolutionTextBox.KeyPress, _extraWashTextBox.KeyPress, _acidSolutionNameTextbox.KeyPress, _neutralizationSolutionNameTextbox.KeyPress
        Dim newText As String
        Dim errorMessage As New StringBuilder
        Try
            Dim lTextBox As TextBox = CType(sender, TextBox)
            If CommonKeyCheck(sender, e) = False Then Exit Sub

            ' Works out the candidate text the same way as the adaptive wash handler: a full
            ' selection is replaced, and anything else has the key appended at the end.
            If (lTextBox.SelectedText.Equals(lTextBox.Text)) Then
                ' Selected text is all the text in the box, replace texts content by 'e.KeyChar'
                newText = e.KeyChar
            Else
                ' Concatenate the key char to the end of the content that shall remain
                newText = lTextBox.Text & e.KeyChar
            End If

            ' On a failed name check the key is swallowed and a beep is the only feedback given.
            If _sampleReference.VerifySolutionName(newText, errorMessage) = False Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception

            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Solution A gets its own handler, but its logic matches the shared one and it checks the text
    ''' with VerifySolutionName as well.
    ''' </summary>
    Private Sub _solutionATextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _solutionATextBox.KeyPress
        Dim newText As String
        Dim errorMessage As New StringBuilder
        Try
            Dim lTextBox As TextBox = CType(sender, TextBox)
            If CommonKeyCheck(sender, e) = False Then Exit Sub

            If (lTextBox.SelectedText.Equals(lTextBox.Text)) Then
                ' Selected text is all the text in the box, replace texts content by 'e.KeyChar'
                newText = e.KeyChar
            Else
                ' Concatenate the key char to the end of the content that shall remain
                newText = lTextBox.Text & e.KeyChar
            End If

            If _sampleReference.VerifySolutionName(newText, errorMessage) = False Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception

            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)

        End Try
    End Sub


#End Region

#Region " Property handlers "
    ''' <summary>
    ''' These handlers store raw text on the sample and rely on the KeyPress screening above for
    ''' what can be typed.
    ''' </summary>
    Private Sub _sampleSolutionNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sampleSolutionNameTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.SampleName = _sampleSolutionNameTextBox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the acid solution name text into the sample; changes made while the sample is
    ''' refreshing this box are skipped.
    ''' </summary>
    Private Sub _acidSolutionNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _acidSolutionNameTextbox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.AcidSolutionName = _acidSolutionNameTextbox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the solution A text into the sample; it has its own KeyPress screening above.
    ''' </summary>
    Private Sub _solution_A_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solutionATextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.SolutionA = _solutionATextBox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub


    ''' <summary>
    ''' Parse-or-restore for the wait after acidification, restoring from the sample through an
    ''' implicit Integer-to-Text conversion, which raises TextChanged once more with the flag clear.
    ''' </summary>
    Private Sub _waitAfterAcidificationTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _waitAfterAcidificationTimeTextBox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                Try
                    Dim t As Integer = CInt(_waitAfterAcidificationTimeTextBox.Text)
                    _sampleReference.WaitAfterAcidification = t
                Catch ex As Exception
                    _waitAfterAcidificationTimeTextBox.Text = _sampleReference.WaitAfterAcidification
                End Try
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the neutralization solution name into the sample, skipping changes made while the
    ''' sample is refreshing this box.
    ''' </summary>
    Private Sub _neutralizationSolutionNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _neutralizationSolutionNameTextbox.TextChanged
        Try
            If Not _uiUpdateInProgress Then
                _sampleReference.NeutralizationSolutionName = _neutralizationSolutionNameTextbox.Text
            End If
        Catch exc As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exc)
        End Try
    End Sub

#End Region

End Class
