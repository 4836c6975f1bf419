' Reads the organisation, department and serial number recorded under a key in HKEY_LOCAL_MACHINE,
' once, when an instance is built, and exposes them read-only.
Imports Microsoft.Win32


Public Class SoftwareRegistration
	Private _organisation As String = "#NA"
	Private _department As String = "#NA"
	Private _serialNumber As String = "#NA"

	Private ReadOnly _registrationRegistryKeyName As String = "Software\Solrato\Solrato S200 Control Software"

	Public ReadOnly Property Organisation() As String
		Get
			Return Me._organisation
		End Get
	End Property

	Public ReadOnly Property Department() As String
		Get
			Return Me._department
		End Get
	End Property

	Public ReadOnly Property SerialNumber() As String
		Get
			Return Me._serialNumber
		End Get
	End Property

	''' <summary>
	''' A missing key or value leaves "#NA", because each field's current text is passed as
	''' GetValue's default. A registry error is shown in an exception dialog rather than thrown, and
	''' the Finally block closes the key either way.
	''' </summary>
	Public Sub New()
		Dim softwareInstallationKey As RegistryKey = Nothing
		Try
			' get registration information from registry
			softwareInstallationKey = Registry.LocalMachine.OpenSubKey(Me._registrationRegistryKeyName)
			If Not softwareInstallationKey Is Nothing Then
				Me._organisation = softwareInstallationKey.GetValue("Organisation", Me._organisation).ToString
				Me._department = softwareInstallationKey.GetValue("Department", Me._department).ToString
				Me._serialNumber = softwareInstallationKey.GetValue("SerialNo", Me._serialNumber).ToString
			End If

		Catch ex As Exception
			ExceptionDialogBox.ShowDialog(mainForm_gb, ex)

		Finally
			If Not softwareInstallationKey Is Nothing Then
				softwareInstallationKey.Close()
			End If
		End Try
	End Sub
End Class
