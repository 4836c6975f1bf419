' Collects the vial position, contact time and high-viscosity flag for a regeneration command,
' either for a new command or for editing an existing one. Each shared entry point builds the
' dialog and seeds it through InitializeDialog with the flow for that command. It then shows the
' dialog modally and reads the private fields, which the OK handler fills only after validation
' passes. While the user edits, the change handlers recompute a required-volume label from the
' flow, the contact time, an injection volume and the vial's dead volume. New commands start from
' stored defaults, and accepting one writes the values back to those defaults.
Imports System.Globalization
Imports Solrato.S200.Control.ApplicationManagement

Partial Public Class RegenerationDialogBox
	Inherits Solrato.Windows.Forms.CloseableBaseForm

       ''' <summary>
       ''' Decides both how the controls are seeded and whether accepting the dialog overwrites the
       ''' stored defaults.
       ''' </summary>
       Private _createNew As Boolean = True
       Private _vialPosition As String
       Private _contactTime As Integer
       Private _highViscousity As Boolean
       ''' <summary>
       ''' Stays Nothing until InitializeDialog runs, so UpdateUserInterface does nothing for change
       ''' events raised before then.
       ''' </summary>
       Private _requiredVolumeTextTemplate As String
       ''' <summary>
       ''' Flow used in the volume estimate and contact-time check; it is 30 only until
       ''' InitializeDialog replaces it.
       ''' </summary>
       Private _useFlow As Integer = 30

       Public Sub New()
           MyBase.New()

           InitializeComponent()
       End Sub

#Region " Public Methods  "

       ''' <summary>
       ''' Returns Nothing when the dialog is cancelled; otherwise builds the command from fields
       ''' the OK handler set.
       ''' </summary>
       Public Shared Function CreateNewCommand(ByVal parent As System.Windows.Forms.Form, ByVal index As Integer) As Solrato.S200.Control.ManualRun.RegenerationCommand
           Using dialog As RegenerationDialogBox = New RegenerationDialogBox

           Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(index)
           dialog.InitializeDialog(True, flow, "", 0, False)

           If dialog.ShowDialog(parent) = DialogResult.OK Then
               Return New RegenerationCommand(dialog._vialPosition, dialog._contactTime, dialog._highViscousity)
           Else
               Return Nothing
           End If
           End Using
       End Function

       ''' <summary>
       ''' The ByRef outputs are assigned only on OK; on cancel they keep their incoming values and
       ''' the result is False.
       ''' </summary>
       Public Shared Function EditCommand(ByVal parent As System.Windows.Forms.Form, ByVal command As Solrato.S200.Control.ManualRun.RegenerationCommand, ByRef returnedVialPosition As String, ByRef returnedContactTime As Integer, ByRef returnedHighViscousity As Boolean) As Boolean
           Using dialog As RegenerationDialogBox = New RegenerationDialogBox

           Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(command)
           dialog.InitializeDialog(False, flow, command.VialPosition, command.ContactTime, command.HighViscousSolution)

           If (dialog.ShowDialog(parent) = DialogResult.OK) Then
               returnedVialPosition = dialog._vialPosition
               returnedContactTime = dialog._contactTime
               returnedHighViscousity = dialog._highViscousity

               Return True
           End If
           End Using

           Return False
       End Function

#End Region


       Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal useFlow As Integer, ByVal position As String, ByVal contactTime As Integer, ByVal highViscousity As Boolean)
           ' Flow and template are set before the controls are filled, because those assignments
           ' raise change events that compute the label from them.
           _useFlow = useFlow

           ' Normalising "#v" to "#V" lets UpdateUserInterface substitute the volume with a single
           ' Replace.
           _requiredVolumeTextTemplate = _requiredVolumeLabel.Text.Replace("#v", "#V")

           _createNew = createNew

           If createNew Then
               _contactTimeTextBox.Text = DefaultValues.RegenerationContactTime.ToString()
               _vialPicker.Text = DefaultValues.RegenerationVialPosition
               _highViscousityCheckBox.Checked = DefaultValues.RegenerationHighViscousity
           Else
               _contactTimeTextBox.Text = contactTime.ToString()
               _vialPicker.Text = position
               _highViscousityCheckBox.Checked = highViscousity
           End If

           ' Called explicitly because assigning a value equal to the current one raises no change
           ' event.
           UpdateUserInterface()
       End Sub

       Private Sub UpdateUserInterface()
           Dim volume As String = "#NA"

           If (_requiredVolumeTextTemplate IsNot Nothing) Then

               ' Static locals persist per dialog instance, caching the injection volume so it is
               ' fetched again only on the first call or after the viscosity box toggles; the
               ' other two outputs are discarded.
               Static previousInjectionVolume As Integer = -1
               Static previousViscousity As Boolean
               Dim totalVolume As Integer
               Dim vialVolume As Integer

               If (previousInjectionVolume = -1) OrElse (previousViscousity <> _highViscousityCheckBox.Checked) Then
                   previousViscousity = _highViscousityCheckBox.Checked
                   RegenerationCommand.GetCommandInformation(previousViscousity, totalVolume, vialVolume, previousInjectionVolume)
               End If

               Dim contactTime As Double

               ' NumberStyles.Integer rejects decimals and signs, so such text leaves the label
               ' showing "#NA".
               If Double.TryParse(_contactTimeTextBox.Text, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, contactTime) = True Then
                   ' With flow 30 and contact time 120 the flow part is 30 * 120 / 60 = 60, and
                   ' CInt rounds it to the nearest integer.
                   Dim tmpVolume As Integer

                   ' injection volume
                   tmpVolume = CInt(_useFlow * contactTime / 60)
                   ' An injection volume of 50 brings the example to 110.
                   tmpVolume += previousInjectionVolume

                   ' A dead volume of 20 would give "130"; with an unrecognised vial the label
                   ' shows "110+??" instead.
                   If _vialPicker.IsVialNameValid Then
                       tmpVolume += _vialPicker.GetVialDeadVolume()

                       volume = tmpVolume.ToString()
                   Else
                       volume = tmpVolume.ToString & "+??"
                   End If
               End If

               'Update label
               _requiredVolumeLabel.Text = _requiredVolumeTextTemplate.Replace("#V", volume)
           End If
       End Sub

       ''' <summary>
       ''' Any failed check returns without setting DialogResult, so the dialog stays open for
       ''' correction.
       ''' </summary>
       Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
           Try
               ' verify entered values
               If Not _vialPicker.IsVialNameValid() Then
                   ControlSoftware.MessageBox(Me, "Invalid position", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   _vialPicker.Focus()
                   _vialPicker.ShowPopup()

                   Return
               End If

               ' Stored before the contact-time check because that check depends on viscosity and
               ' flow.
               _highViscousity = _highViscousityCheckBox.Checked

               Dim contactTimeErrorMessage As String = Nothing
               If Not RegenerationCommand.ParseAndVerifyContactTime(_contactTimeTextBox.Text, _highViscousity, _useFlow, _contactTime, contactTimeErrorMessage) Then
                   ControlSoftware.MessageBox(Me, contactTimeErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                   _contactTimeTextBox.Focus()

                   Return
               End If

               _vialPosition = _vialPicker.Text

               If _createNew Then
                   ' Only new commands update the defaults; edits leave them untouched.
                   DefaultValues.RegenerationVialPosition = _vialPosition
                   DefaultValues.RegenerationContactTime = _contactTime
                   DefaultValues.RegenerationHighViscousity = _highViscousity
               End If

               ' Setting DialogResult closes the modal dialog and makes ShowDialog return OK to
               ' the caller.
               DialogResult = DialogResult.OK
           Catch ex As Exception
               ' An exception leaves DialogResult unset, so the dialog remains open after the
               ' error is shown.
               Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
           End Try
       End Sub

       ''' <summary>
       ''' Each input change recomputes the required-volume label and reports any exception instead
       ''' of letting it escape the event.
       ''' </summary>
       Private Sub _contactTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged
           Try
               UpdateUserInterface()
           Catch ex As Exception
               Solrato.S200.Control.ApplicationManagement.ControlSoftware.ShowExceptionMessage(Me, ex)
           End Try
       End Sub

       Private Sub _vialPicker_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _vialPicker.TextChanged
           Try
               UpdateUserInterface()
           Catch ex As Exception
               Solrato.S200.Control.ApplicationManagement.ControlSoftware.ShowExceptionMessage(Me, ex)
           End Try
       End Sub

       Private Sub _highViscousityCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _highViscousityCheckBox.CheckedChanged
           Try
               UpdateUserInterface()
           Catch ex As Exception
               Solrato.S200.Control.ApplicationManagement.ControlSoftware.ShowExceptionMessage(Me, ex)
           End Try
       End Sub

       Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
           Try
               ' Opens the help topic for this dialog, and any failure is reported through the
               ' shared exception message.
               MyShowHelpTopic(Me, HelpTopics.RegenerationDialogBox)
           Catch ex As Exception
               Solrato.S200.Control.ApplicationManagement.ControlSoftware.ShowExceptionMessage(Me, ex)
           End Try
       End Sub
End Class
