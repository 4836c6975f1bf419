''' <summary>
''' Shows the license agreement as rich text loaded from an embedded resource, in one of two modes
''' chosen by the constructor flag. With the flag set, the window gets its own taskbar entry, and
''' the user must tick the terms checkbox before the accept button and the start-up checkbox can be
''' used; accepting stores the start-up choice and returns OK. Without the flag, the dialog is
''' view-only and the start-up choice is stored when it closes. EULASettings.HideLicenseAgreement
''' holds that choice, and LoadDialogDetails reads it to set the start-up checkbox.
''' </summary>
Public Class LicenseAgreementDialog

    Private _applicationName As String

    Private _showAcceptLicenseTermCheckboxBln As Boolean = False

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseAgreementDialog"/> class.
    ''' </summary>
    ''' <param name="showAcceptLicenseTermCheckbox">if set to <c>true</c> [show accept license term checkbox].</param>
    ''' <param name="applicationName">Name of the application.</param>
    ''' <remarks></remarks>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")> _
    Public Sub New(ByVal showAcceptLicenseTermCheckbox As Boolean, ByVal applicationName As String)
        InitializeComponent()

        If showAcceptLicenseTermCheckbox = True Then
            Me.ShowInTaskbar = True
            Me.ControlBox = True
            Me.ShowIcon = True

            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        End If

        ' _applicationName must be set before LoadDialogDetails runs, because that method compares
        ' it to decide what to append to the label.
        _applicationName = applicationName
        _showAcceptLicenseTermCheckboxBln = showAcceptLicenseTermCheckbox

        Call LoadDialogDetails()

        ' In accept mode both controls start disabled and only the terms checkbox's
        ' CheckStateChanged handler enables them; in view mode they are usable at once while the
        ' accept button stays hidden.
        _acceptButton.Enabled = Not _showAcceptLicenseTermCheckboxBln
        _startUpShowCheckBox.Enabled = Not _showAcceptLicenseTermCheckboxBln

        _acceptButton.Visible = _showAcceptLicenseTermCheckboxBln
        _acceptLicenseTermsCheckBox.Visible = _showAcceptLicenseTermCheckboxBln

        Call LoadLicenseFile()
    End Sub

#Region "Control events"

    Private Sub _closeButton_Click(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles _closeButton.Click
        ' Cancel still saves the start-up choice in view mode, through OnClosing; in accept mode
        ' nothing is saved.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub _acceptButton_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) Handles _acceptButton.Click
        ' Saves before setting DialogResult, because setting it closes the modal dialog and in
        ' accept mode OnClosing does not save.
        Call ShowHideLicenseAgreement(True)
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub _acceptLicenseTermsCheckBox_CheckStateChanged(ByVal sender As Object, _
                                                              ByVal e As System.EventArgs) Handles _acceptLicenseTermsCheckBox.CheckStateChanged
        If _acceptLicenseTermsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
            _acceptButton.Enabled = True
            _startUpShowCheckBox.Enabled = True
        Else
            _acceptButton.Enabled = False
            _startUpShowCheckBox.Enabled = False
        End If
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' In accept mode passing False makes the call do nothing, so closing without accepting
        ' leaves the stored setting untouched.
        If _showAcceptLicenseTermCheckboxBln = True Then
            Call ShowHideLicenseAgreement(False)
        Else
            Call ShowHideLicenseAgreement(True)
        End If
        MyBase.OnClosing(e)
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Loads the license file.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadLicenseFile()
        Dim _assem As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly
        Dim _file As System.IO.Stream
        Dim assemName As String = _assem.GetName().Name

        ' The name is built as the assembly's simple name, a dot, then the file name;
        ' GetManifestResourceStream returns Nothing when no resource has exactly that name.
        _file = _assem.GetManifestResourceStream(assemName + ".Mimera Software End User License " + _
                                                 "Agreement_Solrato S200.rtf")

        _licenseTextbox.LoadFile(_file, System.Windows.Forms.RichTextBoxStreamType.RichText)
    End Sub

    ''' <summary>
    ''' Saves whether the license agreement is hidden at start-up.
    ''' </summary>
    ''' <param name="blnSave">Whether to save the setting.</param>
    ''' <remarks></remarks>
    Private Sub ShowHideLicenseAgreement(ByVal blnSave As Boolean)
        If blnSave = True Then
            ' Checked means hide at start-up, so a user who ticks it and accepts gets
            ' HideLicenseAgreement = True.
            If _startUpShowCheckBox.CheckState = System.Windows.Forms.CheckState.Checked Then
                EULASettings.HideLicenseAgreement = True
            Else
                EULASettings.HideLicenseAgreement = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the dialog details.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadDialogDetails()
        ' An application name that matches none of the three resource names leaves the label text
        ' as designed.
        If _applicationName = My.Resources.APP_NAME_EVALUATION Then
            _licenseAgreementLabel.Text += My.Resources.APP_NAME_EVALUATION
        ElseIf _applicationName = My.Resources.APP_NAME_KINETICS Then
            _licenseAgreementLabel.Text += My.Resources.APP_NAME_KINETICS
        ElseIf _applicationName = My.Resources.APP_NAME_CONTROL Then
            _licenseAgreementLabel.Text += My.Resources.APP_NAME_CONTROL
        End If

        ' Reflects the stored setting so that reopening the dialog shows the last saved choice.
        If EULASettings.HideLicenseAgreement = True Then
            _startUpShowCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            _startUpShowCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
    End Sub
#End Region

End Class
