' Modal dialog that turns a typed password into a service mode level. DoModal creates and shows
' the dialog, owned by the main form when one exists. The OK handler passes the text to
' ServiceModeLogin, which hashes it with GetHashForString and compares the result against fixed
' digests. A match sets the level on the shared StateManager and logs a usage count. The user
' interface and any sensorgram forms are then refreshed so they reflect the new level.
Imports System.Windows.Forms
Imports System.Text
Imports System.Security.Cryptography
Imports Solrato.LogManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports log4net

Public Class ServiceModeLoginDialogBox
    Inherits System.Windows.Forms.Form

#Region "Constructors and Destructors"
    ''' <summary>
    ''' Shared by all instances and used only to log failed logins.
    ''' </summary>
    Shared _log_st As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    ''' <summary>
    ''' With no main form the dialog has no owner, so it is shown in the taskbar to stay reachable;
    ''' ShowDialog blocks until the dialog closes.
    ''' </summary>
    Public Shared Sub DoModal()
        Dim box As ServiceModeLoginDialogBox = New ServiceModeLoginDialogBox()
        If (mainForm_gb Is Nothing) Then
            box.ShowInTaskbar = True
            box.ShowDialog()
        Else
            box.ShowDialog(mainForm_gb)
        End If
        ' A form shown with ShowDialog is hidden, not disposed, on close, so it is released here.
        box.Dispose()
    End Sub
    ''' <summary>
    ''' Returns False and leaves the current level unchanged when nothing matches; every outcome
    ''' logs its own usage count.
    ''' </summary>
    Public Shared Function ServiceModeLogin(password As String) As Boolean
        Dim hash As String = GetHashForString(password)
        Select Case hash
            Case "DE88B1D1ABF69A8537AED23F7F62A8F0" 'for User mode
                StateManager.Instance.ServiceModeLevel = ServiceModeLevels.User
                UsageLog.LogUsage("ServiceMode-User", LogClass.Usage, LogType.COUNT)
            Case "492858F336018192AFDE7B41BF8D4D1D" 'for Advanced mode
                StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Advanced
                UsageLog.LogUsage("ServiceMode-Advanced", LogClass.Usage, LogType.COUNT)
            Case "7D6C4D0B263294B1CA73CFE0C7FD1A2F" 'for Service mode
                StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Service
                UsageLog.LogUsage("ServiceMode-Service", LogClass.Usage, LogType.COUNT)
            Case "77E69C137812518E359196BB2F5E9BB9" 'internal service mode
                ' The internal digest is accepted only when this setting is on; otherwise it fails
                ' like a wrong password but is logged separately.
                If S200Settings.DebugFullServiceMenu Then
                    StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal
                    UsageLog.LogUsage("ServiceMode-Internal", LogClass.Usage, LogType.COUNT)
                Else
                    UsageLog.LogUsage("ServiceMode-Internal-NotInstalled", LogClass.Usage, LogType.COUNT)
                    Return False
                End If
            Case Else
                UsageLog.LogUsage("ServiceMode-LoginFailure", LogClass.Usage, LogType.COUNT)
                Return False
        End Select
        Return True
    End Function
    ''' <summary>
    ''' BitConverter gives uppercase pairs joined by dashes, so the 16-byte MD5 becomes 47
    ''' characters, then 32 after the dashes are removed, matching the case labels.
    ''' </summary>
    Private Shared Function GetHashForString(text As String) As String
        Dim md5Provider As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        Dim textBytes() As Byte
        Dim hash As String
        ' Change the string into an array of bytes.
        textBytes = Encoding.UTF8.GetBytes(text)
        ' Compute the hash. 
        hash = BitConverter.ToString(md5Provider.ComputeHash(textBytes))
        md5Provider.Dispose()
        Console.WriteLine("bytes lenght = " + CStr(textBytes.Length) + ",       hash = " + hash)
        hash = hash.Replace("-", "")
        Return (hash)
    End Function
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _passwordTextBox.Text = ""
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Exceptions are shown in a dialog and DialogResult is not set, so the form stays open.
    ''' </summary>
    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            If ServiceModeLogin(_passwordTextBox.Text) Then
                StateManager.Instance.UpdateUserInterface()
                If mainForm_gb IsNot Nothing Then
                    For Each form As SensorgramForm In mainForm_gb.GetSensorgramForms()
                        form.UpdateAll()
                    Next
                End If
            Else
                _log_st.Fatal("Service mode login with incorrect password")
                MyMessageBox.Show(Me, MessageResourceId.InvalidPassword, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Set after success or failure alike, so the dialog closes and a retry needs a new
            ' DoModal call.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' display error message
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

End Class
