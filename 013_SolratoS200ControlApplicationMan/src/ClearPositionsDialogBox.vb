' Dialog to clear the rack positions
Imports Solrato.Windows.Forms.RackTray

Friend Class ClearPositionsDialogBox

  ' results of the dialog box
  Protected _clearReagentRack As Boolean = False
  Protected _clearMicroplate As Boolean = False

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Creates the dialog, presets its check boxes from the rack tray and shows it modally. The ByRef
  ''' flags are written only when the user confirms with OK, and then the function returns True. On
  ''' any other close the caller's variables keep their old values and the function returns False.
  ''' The Using block disposes the dialog after the result fields have been copied out.
  ''' </summary>
  Public Shared Function DoModal(ByVal parentForm As Form, _
        ByVal rackTray As RackTray, _
        ByRef clearReagentRack As Boolean, ByRef clearMicroplate As Boolean) As Boolean

    Using dialog As New ClearPositionsDialogBox
    dialog.InitializeDialog(rackTray)

    ' Needed because InitializeDialog fires CheckedChanged only when a Checked value actually
    ' changes. If neither rack is available, both boxes stay unchecked, no event runs, and the OK
    ' button would keep its designer state instead of being disabled.
    dialog.UpdateUserInterface()
    If dialog.ShowDialog(parentForm) = DialogResult.OK Then
      clearReagentRack = dialog._clearReagentRack
      clearMicroplate = dialog._clearMicroplate
      Return True
    End If
    End Using

    Return False
  End Function

  ''' <summary>
  ''' A rack that is not available gets a disabled, unchecked box, so it can never be selected. Each
  ''' available rack starts out checked and can still be unchecked by the user.
  ''' </summary>
  Private Sub InitializeDialog(ByVal rackTray As RackTray)
    _reagentRackCheckBox.Enabled = rackTray.ReagentRack.IsAvailable()
    _reagentRackCheckBox.Checked = rackTray.ReagentRack.IsAvailable()
    _microplateCheckBox.Enabled = rackTray.SampleRack.IsAvailable()
    _microplateCheckBox.Checked = rackTray.SampleRack.IsAvailable()
  End Sub

  ''' <summary>
  ''' OK is enabled only while at least one box is checked. For example, with the microplate
  ''' unchecked and the reagent rack unchecked, OK is disabled, so the dialog cannot confirm an
  ''' empty selection.
  ''' </summary>
  Private Sub UpdateUserInterface()
    If _reagentRackCheckBox.Checked OrElse _microplateCheckBox.Checked Then
      _okButton.Enabled = True
    Else
      _okButton.Enabled = False
    End If
  End Sub

#Region "Event Handlers"

  Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
    Try
      _clearReagentRack = _reagentRackCheckBox.Checked
      _clearMicroplate = _microplateCheckBox.Checked
      ' Setting DialogResult on a modal form closes it, and ShowDialog in DoModal returns OK. The
      ' result fields above are therefore already set when DoModal reads them.
      Me.DialogResult = DialogResult.OK
    Catch exception As Exception
      ControlSoftware.ShowExceptionMessage(Me, exception)
    End Try
  End Sub

  Private Sub AllCheckBoxes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reagentRackCheckBox.CheckedChanged, _microplateCheckBox.CheckedChanged
    Try
      UpdateUserInterface()
    Catch exception As Exception
      ControlSoftware.ShowExceptionMessage(Me, exception)
    End Try
  End Sub

  Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
    Try
      MyShowHelpTopic(Me, HelpTopics.ClearPositions)
    Catch exception As Exception
      ControlSoftware.ShowExceptionMessage(Me, exception)
    End Try
  End Sub

#End Region

End Class 'ClearPositionsDialogBox
