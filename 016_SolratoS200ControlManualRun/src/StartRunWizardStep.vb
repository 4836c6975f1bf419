' Collects the flow, flow path/detection mode and reagent and sample racks for a manual run, then
' hands the chosen racks to run setup. DoModal creates and shows the form, InitializeDialog fills
' the controls from DefaultValues and the racks currently at the instrument's positions, and the
' closing DialogResult becomes a wizard navigation value. The Next handler checks the inputs,
' keeps them in shared fields that the shared properties expose after the form is disposed, and
' writes them back to DefaultValues. Combo box selections are pushed into the rack tray, and
' _initiating keeps those handlers idle while the lists are being filled.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms.RackTray

Public Class StartRunWizardStep
    Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region " Member Variables "

    ''' <summary>
    ''' True for the length of InitializeDialog, so the SelectedIndexChanged handlers ignore the
    ''' selections made while the combo boxes are filled.
    ''' </summary>
    Private _initiating As Boolean = False
    ''' <summary>
    ''' These are Shared so the values from the last accepted dialog outlive the disposed form; only
    ''' the Next handler writes them.
    ''' </summary>
    Private Shared _flow As Integer
    Private Shared _detectionMode As String
    Private Shared _flowpath As String

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds 0 until a Next click has written the flow.
    ''' </summary>
    Public Shared ReadOnly Property Flow() As Integer
        Get
            Return _flow
        End Get
    End Property

    ''' <summary>
    ''' Nothing until a Next click has stored the detection mode.
    ''' </summary>
    Public Shared ReadOnly Property DetectionMode() As String
        Get
            Return _detectionMode
        End Get
    End Property

    ''' <summary>
    ''' Nothing until a Next click has passed every check.
    ''' </summary>
    Public Shared ReadOnly Property Flowpath() As String
        Get
            Return _flowpath
        End Get
    End Property

#End Region

#Region " Constructor and Initialization "
    ''' <summary>
    ''' The form is disposed whether or not initialization or ShowDialog throws. OK maps to Next and
    ''' Retry to Back, and any other result, such as Cancel or closing the window, maps to Close.
    ''' </summary>
    Public Shared Function DoModal() As WizardReturnValue
        Dim dialog As StartRunWizardStep
        Dim r As DialogResult
        Dim result As WizardReturnValue

        dialog = New StartRunWizardStep
        Try
            dialog.InitializeDialog()

            ' Blocks until a handler sets DialogResult or the user closes the form.
            r = dialog.ShowDialog(ControlSoftware.MainForm)
        Finally
            dialog.Dispose()
        End Try

        Select Case r
            Case DialogResult.OK
                result = WizardReturnValue.[Next]
            Case DialogResult.Retry
                result = WizardReturnValue.Back
            Case Else
                result = WizardReturnValue.Close
        End Select

        Return result

    End Function

    Private Sub InitializeDialog()
        Dim im As InstrumentManager
        Dim rect As Rectangle
        Dim currentRack As Rack
        Dim usedSize As Size

        im = InstrumentManager.Instance

        _initiating = True 'To stop things from happening during load

        Me.Icon = ControlSoftware.MainForm.Icon

        _flowTextBox.Text = CStr(DefaultValues.Flow)

        _flowpathAndDetectionUserControl.EditDetectionMode = True
        _flowpathAndDetectionUserControl.DetectionMode = DefaultValues.Detection

        'Rack tray
        _rackTray.Location = New Point(_flowGroupBox.Left + _flowGroupBox.Width + 1, 0)
        _rackTray.ReservedReagentRackTitleHeight = _reagentRackComboBox.Height
        _rackTray.ReservedSampleRackTitleHeight = _sampleRackComboBox.Height
        ' The tray gets the whole client area above the button panel so that GetUsedSize can
        ' report what it needs; the form is then resized to fit that.
        _rackTray.Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - _buttonsPanel.Height)
        usedSize = _rackTray.GetUsedSize
        ' The flowpath control's right edge is added to the tray's used width: for example, a used
        ' width of 400 with the control at Left 10 and Width 200 gives 610.
        usedSize.Width = usedSize.Width + _flowpathAndDetectionUserControl.Left + _flowpathAndDetectionUserControl.Width
        ' Height is the taller of the tray and the control's bottom edge, plus the buttons: tray
        ' 300, control bottom 250 and panel 40 give 340.
        usedSize.Height = System.Math.Max(usedSize.Height, _flowpathAndDetectionUserControl.Top + _flowpathAndDetectionUserControl.Height)
        usedSize.Height = usedSize.Height + _buttonsPanel.Height
        Me.ClientSize = usedSize

        ' Each combo box sits over the title area the tray reserved for it. X is shifted by the
        ' tray's Left because the rectangle is in tray coordinates, while Y needs no shift because
        ' the tray is at Y 0.
        rect = _rackTray.GetObjectRectangle(RackObjectIds.ReagentRackTitle)
        _reagentRackComboBox.Location = New Point(rect.Location.X + _rackTray.Left, rect.Location.Y)
        _reagentRackComboBox.Size = rect.Size
        rect = _rackTray.GetObjectRectangle(RackObjectIds.SampleRackTitle)
        _sampleRackComboBox.Location = New Point(rect.Location.X + _rackTray.Left, rect.Location.Y)
        _sampleRackComboBox.Size = rect.Size

        _rackTray.SetRacks(im.InstrumentState.RackBase.Rack(InstrumentManagement.RackBase.RackPositionId.R1), im.InstrumentState.RackBase.Rack(InstrumentManagement.RackBase.RackPositionId.R2))

        'None choices
        currentRack = New Rack(RackType.Reagent)
        currentRack.ToStringValue = "None"
        _reagentRackComboBox.Items.Add(currentRack)
        If _rackTray.ReagentRack.IsEmpty() Then
            _reagentRackComboBox.SelectedItem = currentRack
        End If
        currentRack = New Rack(RackType.Sample)
        currentRack.ToStringValue = "None"
        _sampleRackComboBox.Items.Add(currentRack)
        If _rackTray.SampleRack.IsEmpty() Then
            _sampleRackComboBox.SelectedItem = currentRack
        End If

        'Supported racks
        For Each currentRack In im.InstrumentConfiguration.SupportedRacks
            currentRack.ClearContent()
            Select Case currentRack.RackType
                Case RackType.Reagent, RackType.SampleAndReagent
                    _reagentRackComboBox.Items.Add(currentRack)
                    If StrComp(currentRack.Name, _rackTray.ReagentRack.Name, CompareMethod.Text) = 0 Then
                        _reagentRackComboBox.SelectedItem = currentRack
                    End If
                Case RackType.Sample
                    _sampleRackComboBox.Items.Add(currentRack)
                    If StrComp(currentRack.Name, _rackTray.SampleRack.Name, CompareMethod.Text) = 0 Then
                        _sampleRackComboBox.SelectedItem = currentRack
                    End If

            End Select
        Next

        _initiating = False

    End Sub

#End Region

#Region " Called during form event "
    ''' <summary>
    ''' Disables every input while run setup is in progress, so nothing can change the racks
    ''' meanwhile.
    ''' </summary>
    Private Sub EnableUserInterface(ByVal enable As Boolean)
        _flowGroupBox.Enabled = enable
        _flowpathAndDetectionUserControl.Enabled = enable
        _buttonsPanel.Enabled = enable
        _reagentRackComboBox.Enabled = enable
        _sampleRackComboBox.Enabled = enable
        _rackTray.Enabled = enable
    End Sub
#End Region

#Region " Wizard navigation events "

    ''' <summary>
    ''' Checks run in order: flow, flow path/detection mode, then at least one non-empty rack. Each
    ''' failure warns, focuses the control at fault and leaves the dialog open, and only full
    ''' success sets OK.
    ''' </summary>
    Private Sub _nextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _nextButton.Click

        Dim runRackBase As RackBase

        Dim dmsg As String = Nothing

        Try
            If Not FlowCommand.ParseAndVerifyFlow(_flowTextBox.Text, _flow, dmsg) Then

                ControlSoftware.MessageBox(Me, dmsg, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _flowTextBox.Focus()
                Exit Sub
            End If

            ' Stored before the validity check, so a rejected selection still updates this field.
            _detectionMode = _flowpathAndDetectionUserControl.DetectionMode
            If Not _flowpathAndDetectionUserControl.IsSelectedSettingsValid() Then
                ControlSoftware.MessageBox(Me, "A flow path/detection mode must be selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _flowpathAndDetectionUserControl.Focus()
                Exit Sub
            End If
            _flowpath = _flowpathAndDetectionUserControl.FlowPath

            If _rackTray.SampleRack.IsEmpty() AndAlso _rackTray.ReagentRack.IsEmpty() Then
                ControlSoftware.MessageBox(Me, "At least one rack or microplate must be selected to start a run", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _reagentRackComboBox.Focus()
                Exit Sub
            End If


            runRackBase = New RackBase(_rackTray.SampleRack, _rackTray.ReagentRack)
            ' A False result from SetupRackBaseForRun re-enables the form so the user can change
            ' the selection and try again.
            EnableUserInterface(False)

            If ControlSoftware.SetupRackBaseForRun(Me, runRackBase) = False Then
                EnableUserInterface(True)
                Exit Sub
            End If

            ' The racks can change "permanently" before the run starts,
            ' so the only true reference always needs to be the racks
            ' known in the RackPopupForm.
            RackPopupForm.SetupRacks(_rackTray.RackR1, _rackTray.RackR2)

            ' Saved so that the next InitializeDialog starts from these values.
            DefaultValues.Flow = _flow
            DefaultValues.Detection = _detectionMode
            DefaultValues.FlowPath = _flowpathAndDetectionUserControl.FlowPath

            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            ' Any failure leaves the dialog open and the controls usable again.
            ControlSoftware.ShowExceptionMessage(Me, ex)
            EnableUserInterface(True)
        End Try
    End Sub

    ''' <summary>
    ''' Retry is the result that DoModal turns into Back.
    ''' </summary>
    Private Sub _backButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.DialogResult = DialogResult.Retry

    End Sub

#End Region

#Region " Wizard operation events "

    Private Sub _reagentRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _reagentRackComboBox.SelectedIndexChanged

        Dim selectedRack As Rack

        Try
            If _initiating Then
                Exit Sub
            End If
            ' The rack is cleared before it goes to the tray, so it is placed there empty.
            selectedRack = CType(_reagentRackComboBox.SelectedItem, Rack)
            selectedRack.ClearContent()
            _rackTray.ReagentRack = selectedRack
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    Private Sub _sampleRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _sampleRackComboBox.SelectedIndexChanged

        Dim selectedRack As Rack

        Try
            If _initiating Then
                Exit Sub
            End If

            selectedRack = CType(_sampleRackComboBox.SelectedItem, Rack)
            selectedRack.ClearContent()
            _rackTray.SampleRack = selectedRack
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' When the sample slot becomes visible, the handler is called directly so the current
    ''' selection is re-applied to the tray; the Nothing argument is never read there.
    ''' </summary>
    Private Sub _rackTray_SampleRackVisibleChanged(ByVal sender As Object, ByVal e As RackVisibleChangedEventArgs) Handles _rackTray.SampleRackVisibleChanged

        Try
            _sampleRackComboBox.Visible = e.Visible
            If e.Visible Then
                _sampleRackComboBox_SelectedIndexChanged(Me, Nothing)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    Private Sub _ejectRackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ejectRackButton.Click
        Try
            ControlSoftware.EjectRack(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.[StartRunWizardStep])
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

#End Region

End Class
