' Modal dialog that asks for a vial position and a contact time for an Inject command, either to
' create a new command or to edit an existing one. The shared CreateNewCommand and EditCommand
' build and dispose the dialog, call InitializeDialog with the flow for the command, and read the
' checked values back after OK. While the user types, the required-volume label is recalculated
' from flow, contact time, sample overhead and vial dead volume. OK checks the value through
' InjectCommand.ParseAndVerifyContactTime, so the dialog and the command text use the same range
' rule. Only new commands update the stored defaults.
Imports System.Globalization
Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms

Partial Public Class InjectDialogBox

#Region "Member variables"
    Private _createNew As Boolean = True
    Private _vialPosition As String
    Private _contactTime As Integer
    ''' <summary>
    ''' Label text captured once, with "#v" changed to "#V". It stays Nothing until InitializeDialog
    ''' runs, which skips label updates fired while the form is still being built.
    ''' </summary>
    Private _requiredVolumeTextTemplate As String
    ''' <summary>
    ''' Replaced by the caller's flow in InitializeDialog; the contact-time check and the volume
    ''' estimate both use it.
    ''' </summary>
    Private _useFlow As Integer = 30

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "Non-public functions"

    Private Sub InitializeDialog(ByVal createNew As Boolean, ByVal useFlow As Integer, ByVal position As String, ByVal contactTime As Integer)
        _useFlow = useFlow
        _requiredVolumeTextTemplate = _requiredVolumeLabel.Text.Replace("#v", "#V")
        _createNew = createNew
        ' New commands start from the last values accepted when a command was created; edits start
        ' from the command's own values.
        If createNew Then
            _contactTimeTextBox.Text = DefaultValues.InjectContactTime.ToString()
            _vialPicker.Text = DefaultValues.InjectVialPosition
        Else
            _contactTimeTextBox.Text = contactTime.ToString()
            _vialPicker.Text = position
        End If
        UpdateUserInterface()
    End Sub

    ''' <summary>
    ''' Updates the min required volume.
    ''' </summary>
    Private Sub UpdateUserInterface()
        Dim requiredVolume As String = "#NA"
        If (Not _requiredVolumeTextTemplate Is Nothing) Then
            Dim contactTimeAsDouble As Double
            If Double.TryParse(_contactTimeTextBox.Text, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, contactTimeAsDouble) Then
                ' Example: flow 30 and contact time 120 give 60 µl, and with an overhead of 25 and
                ' a vial dead volume of 15 the label shows 100. Unlike the injected volume in the
                ' command, this figure is not clamped to the volume range.
                Dim volumeWithInjectionOverhead As Integer = CType((_useFlow * contactTimeAsDouble / 60D), Integer)
                volumeWithInjectionOverhead += InjectCommand.SampleOverhead
                If (_vialPicker.IsVialNameValid()) Then
                    volumeWithInjectionOverhead += _vialPicker.GetVialDeadVolume()
                    requiredVolume = volumeWithInjectionOverhead.ToString()
                Else
                    ' Without a valid vial the dead volume is unknown, so the label shows, for
                    ' example, "85+??"; text that does not parse as an integer leaves "#NA".
                    requiredVolume = volumeWithInjectionOverhead.ToString() + "+??"
                End If
            End If
            _requiredVolumeLabel.Text = _requiredVolumeTextTemplate.Replace("#V", requiredVolume)
        End If
    End Sub

#End Region

#Region "Public Functions"

    Public Shared Function CreateNewCommand(ByVal parent As System.Windows.Forms.Form, ByVal index As Integer) As InjectCommand
        ' Using disposes the dialog after its fields have been read.
        Using dlg As New InjectDialogBox()
        Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(index)
        dlg.InitializeDialog(True, flow, "", 0)
        If (dlg.ShowDialog(parent) = DialogResult.OK) Then
            ' The fields hold the values that the OK handler checked and stored.
            Return New InjectCommand(dlg._vialPosition, dlg._contactTime)
        Else
            Return Nothing
        End If
        End Using
    End Function

    Public Shared Function EditCommand(ByVal parent As System.Windows.Forms.Form, ByVal command As InjectCommand, ByRef returnedVialPosition As String, ByRef returnedContactTime As Integer) As Boolean
        Using dlg As New InjectDialogBox()
        Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(command)
        dlg.InitializeDialog(False, flow, command.VialPosition, command.ContactTime)
        ' The ByRef outputs are written only when OK is chosen, so the caller's values are
        ' unchanged on cancel.
        If (dlg.ShowDialog(parent) = DialogResult.OK) Then
            returnedVialPosition = dlg._vialPosition
            returnedContactTime = dlg._contactTime
            Return True
        Else
            Return False
        End If
        End Using
    End Function

#End Region

#Region "Control Event Handlers"

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            ' For an invalid position, the handler warns, focuses the picker, opens its popup and
            ' leaves the dialog open.
            If (Not _vialPicker.IsVialNameValid()) Then
                ControlSoftware.MessageBox(Me, "Invalid position", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                _vialPicker.Focus()
                _vialPicker.ShowPopup()
                Exit Sub
            Else
                Dim errorMessage As String = Nothing
                ' _contactTime is passed ByRef and is set only when the value lies within the
                ' range for this dialog's flow.
                If Not InjectCommand.ParseAndVerifyContactTime(_contactTimeTextBox.Text, _useFlow, _contactTime, errorMessage) Then
                    ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    _contactTimeTextBox.Focus()
                    Exit Sub
                End If
                _vialPosition = _vialPicker.Text

                ' Defaults change only when creating, so editing a command does not alter the
                ' starting values of the next new command.
                If (_createNew) Then
                    DefaultValues.InjectVialPosition = _vialPosition
                    DefaultValues.InjectContactTime = _contactTime
                End If
                ' Setting DialogResult closes the modal dialog, and ShowDialog returns OK.
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both text handlers refresh the volume estimate on each change to the contact time or the
    ''' vial.
    ''' </summary>
    Private Sub _contactTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _contactTimeTextBox.TextChanged
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _vialPicker_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _vialPicker.TextChanged
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.InjectDialogBox)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

End Class
