''' <summary>
''' Keeps two license-agreement preferences in My.Settings, saving the settings store right after
''' every property set. CanShowEULA stores the current time as the acceptance time when none is
''' stored yet, then returns False only when HideLicenseAgreement is set.
''' </summary>
Public Module EULASettings
    Public Property HideLicenseAgreement As Boolean
        Get
            Return My.Settings.HideLicenseAgreementOnStartup
        End Get
        Set(hideLicAgreement As Boolean)
            My.Settings.HideLicenseAgreementOnStartup = hideLicAgreement
            My.Settings.Save()
        End Set
    End Property

    Public Property EULAAcceptanceTime As String
        Get
            Return My.Settings.EULAAcceptanceTime
        End Get
        Set(acceptanceTime As String)
            My.Settings.EULAAcceptanceTime = acceptanceTime
            My.Settings.Save()
        End Set
    End Property

    Public Function CanShowEULA() As Boolean
        If EULAAcceptanceTime Is Nothing OrElse EULAAcceptanceTime = "" Then
            EULAAcceptanceTime = DateTime.Now.ToString("dd/MM/yyyy hh:mm", System.Globalization.DateTimeFormatInfo.InvariantInfo)
        End If
        If HideLicenseAgreement Then
            Return False
        End If
        Return True
    End Function
End Module
