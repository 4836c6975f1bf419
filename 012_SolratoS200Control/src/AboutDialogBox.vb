Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules


Public Class AboutDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm
    ''' <summary>
    ''' Shared instance used by every static entry point; only HideSplashScreen and ShowDialog
    ''' replace it.
    ''' </summary>
    Private Shared _instance_st As AboutDialogBox
    ''' <summary>
    ''' ShowInstrumentInformation uses this only as a switch: when it is Nothing, the instrument
    ''' fields are left blank.
    ''' </summary>
    Private _parentForm As System.Windows.Forms.Form


    Public Shared Sub ShowSplashScreen(ByVal parentForm As System.Windows.Forms.Form)
        ' An existing instance is reused, so a second call rebinds the parent and refreshes the
        ' instrument fields without restarting the timer.
        If Not (_instance_st Is Nothing) Then
            _instance_st._parentForm = parentForm
            _instance_st.ShowInstrumentInformation()
        Else
            _instance_st = New AboutDialogBox()
            With _instance_st
                .StartPosition = FormStartPosition.CenterScreen
                ' False leaves the instrument fields unfilled here; they are filled only by a
                ' later call that finds this instance.
                .Initialize(False)
                .Text = ""
                ._parentForm = parentForm
                ._closeButton.Visible = False
                ._licenseAgreementButton.Visible = False
                .Show()
                .Refresh()
                ' 5000 ms, after which the Tick handler closes the splash.
                ._splashTimer.Interval = 5000
                ._splashTimer.Enabled = True
            End With
        End If
    End Sub

    Private _closeIfLosingFocus As Boolean
    Public Shared Sub CloseWhenFocusIsLost()
        If Not (_instance_st Is Nothing) Then
            ' Focus is given first so that a later loss of focus reaches OnLostFocus; any error
            ' from it is swallowed so the flag below is still set.
            Try
                _instance_st.Focus()
            Catch exp As Exception

            End Try
            _instance_st._closeIfLosingFocus = True
        End If
    End Sub

    Public Shared Sub HideSplashScreen()
        If Not (_instance_st Is Nothing) Then
            _instance_st.Close()
            _instance_st = Nothing
        End If
    End Sub

    Public Shared Sub ShowDialog(ByVal parentForm As System.Windows.Forms.Form)
        ' Any splash or earlier About instance is closed before a new one replaces the shared
        ' reference.
        If Not (_instance_st Is Nothing) Then
            _instance_st.Close()
        End If
        _instance_st = New AboutDialogBox()
        With _instance_st
            ._parentForm = parentForm
            .Text = "About Solrato S200 Control Software"
            ._closeButton.Visible = True
            .StartPosition = FormStartPosition.CenterParent
            .Initialize(True)
            ' The cast selects the base form's ShowDialog(owner) instead of this class's shared
            ' ShowDialog of the same name.
            CType(_instance_st, Solrato.Windows.Forms.CloseableBaseForm).ShowDialog(parentForm)
        End With
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Adds a separating space only when the designer text lacks a trailing one; text already
        ' ending in a space gets the version appended directly.
        If Not _GxPmoduleLabel.Text.EndsWith(" ") Then
            _GxPmoduleLabel.Text &= " " & InstalledAddonPackages.GxpPackageVersion
        Else
            _GxPmoduleLabel.Text &= InstalledAddonPackages.GxpPackageVersion
        End If

    End Sub

    Private Sub ShowRegistrationInformation()
        _registeredDepartmentLabel.Text = softwareRegistration_gb.Department
        _registeredOrganizationLabel.Text = softwareRegistration_gb.Organisation
        _registeredSerialLabel.Text = softwareRegistration_gb.SerialNumber
    End Sub

    Private Sub ShowInstrumentInformation()
        If (_parentForm Is Nothing) Then
            _instrumentId.Text = ""
            _configuration.Text = ""
        Else
            ' Values come from the shared InstrumentManager; the parent form is only checked for
            ' Nothing.
            _instrumentId.Text = InstrumentManager.Instance.InstrumentConfiguration.InstrumentId.ToString()
            _configuration.Text = InstrumentManager.Instance.InstrumentConfiguration.IFC.Name
        End If

    End Sub

    Private Sub Initialize(ByVal includeInstrumentInformation As Boolean)
        ' Sets the product version.
        _versionLabel.Text = _versionLabel.Text.Replace("#", applicationVersion_gb) + " (Build: " & GetCurrentBuildNumber() & ")"
        ShowRegistrationInformation()

        If includeInstrumentInformation Then
            ShowInstrumentInformation()
        End If

        If SoftwareUpdates.IsAvailable Then
            'Fill updates listbox 
            With _updatesListBox.Items
                .Clear()
                For Each updateItem As SoftwareUpdates.UpdateItem In SoftwareUpdates.Updates
                    .Add(updateItem.Description)
                Next
            End With
        Else
            'Remove updates field.
            _updatesPanel.Visible = False
            ' Moving the details panel to the hidden updates panel's position closes the gap;
            ' OnResize repeats this on every resize.
            _detailsPanel.Location = _updatesPanel.Location
        End If

        _GxPmoduleLabel.Visible = InstalledAddonPackages.GxpPackagedInstalled

    End Sub

    Private Function GetCurrentBuildNumber() As String
        Dim fullName As String = String.Empty
        Try
            fullName = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.MinorRevision.ToString()
        Catch exp As Exception
            fullName = Application.ProductVersion.Substring(Application.ProductVersion.LastIndexOf(".") + 1)
        End Try

        Return fullName
    End Function

    Private Sub _splashTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _splashTimer.Tick
        ' The timer is disabled before closing so the tick acts only once.
        _splashTimer.Enabled = False
        Try
            Me.Close()
        Catch exp As Exception
            'Do nothing.
        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            ' Setting DialogResult on a modal form closes it and returns OK to ShowDialog.
            DialogResult = System.Windows.Forms.DialogResult.OK
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        Try
            MyBase.OnLostFocus(e)
            If _closeIfLosingFocus Then
                ' Cleared first: Mono raises LostFocus again while the closing window is destroyed.
                _closeIfLosingFocus = False
                Me.Close()
            End If
        Catch exp As Exception
            ExceptionDialogBox.ShowDialog(Me, exp)
        End Try

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        If Not InstalledAddonPackages.GxpPackagedInstalled Then
            ' Without the GxP label, the updates panel moves up to sit directly under the version
            ' label.
            _updatesPanel.Top = _versionLabel.Top + _versionLabel.Height
        End If
        If Not SoftwareUpdates.IsAvailable Then
            _detailsPanel.Location = _updatesPanel.Location()
        End If
        Me.Height = Me.Height - Me.ClientSize.Height + (Me._copyrightPanel.Location.Y + Me._copyrightPanel.Height)
    End Sub

    Private Sub _licenseAgreementButton_Click(sender As Object, e As EventArgs) Handles _licenseAgreementButton.Click
        ' Using disposes the license dialog once it closes, and setting Owner keeps it above this
        ' form.
        Using myLicenseagreementDialog = New LicenseAgreementDialog(False, "Solrato S200 Control Software")
            myLicenseagreementDialog.Owner = Me
            myLicenseagreementDialog.ShowDialog()
        End Using
    End Sub

End Class
