' Detects the optional GxP and Internal Tools packages once, from keys under
' HKEY_LOCAL_MACHINE\SOFTWARE\Solrato. The module's shared constructor runs before any member is
' first used, so the read-only properties return values fixed at that moment. Later registry
' changes are not seen. Each package key is opened read-only. A missing key leaves that package
' reported as not installed.
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Module InstalledAddonPackages

	'---GxPPackage---
	Private _isGxpPackageInstalled As Boolean = False
	''' <summary>
	''' Stays an empty string when the GxP key is absent, and GxpPackageVersion then returns that.
	''' </summary>
	Private _GxPPackageVersion As String = ""

	'---InternalTools---
	Private _isInternalToolsPackageInstalled As Boolean

	Public ReadOnly Property GxpPackagedInstalled() As Boolean
		Get
			Return _isGxpPackageInstalled
		End Get
	End Property

	Public ReadOnly Property GxpPackageVersion As String
		Get
			Return _GxPPackageVersion
		End Get
	End Property

	Public ReadOnly Property InternalToolsPackagedInstalled() As Boolean
		Get
			Return _isInternalToolsPackageInstalled
		End Get
	End Property

	''' <summary>
	''' The trailing backslash lets a package key name be appended directly to form the subkey path.
	''' </summary>
	Const REGISTRY_SOLRATO_PATH As String = "SOFTWARE\Solrato\"
	Const REGISTRY_GXP_KEY As String = "Solrato S200 GxP Package"
	Const REGISTRY_INTERNALTOOLS_KEY As String = "Solrato S200 Internal Tools Package"
	Const ACCEPTED_GXP_VERSION As String = "2.0"
	Const GxP_REGISTRY_VALUE As Integer = 9
	Const INTERNALTOOLS_REGISTRY_VALUE As Integer = 2

	Sub New()
		' OpenSubKey returns Nothing for a missing key instead of throwing, which the Nothing
		' check below handles.
		Using solratoKey As RegistryKey = Registry.LocalMachine.OpenSubKey(REGISTRY_SOLRATO_PATH & REGISTRY_INTERNALTOOLS_KEY, False)

			If solratoKey IsNot Nothing Then
				' A missing value falls back to 0. For example, a stored 2 gives True, and a 1 or
				' no value gives False.
				_isInternalToolsPackageInstalled = CInt(solratoKey.GetValue("Internal Tools", 0)) = INTERNALTOOLS_REGISTRY_VALUE
			Else
				_isInternalToolsPackageInstalled = False
			End If
		End Using

		' The GxP package counts as installed when its key holds "GxP" = 9 and the accepted
		' "Version" 2.0, read the same way as the Internal Tools package above.
		Using gxpKey As RegistryKey = Registry.LocalMachine.OpenSubKey(REGISTRY_SOLRATO_PATH & REGISTRY_GXP_KEY, False)
			If gxpKey IsNot Nothing Then
				_GxPPackageVersion = CStr(gxpKey.GetValue("Version", ""))
				' Both tests must pass. For example, GxP = 9 with Version "2.1" reports not
				' installed, though GxpPackageVersion still returns "2.1".
				_isGxpPackageInstalled = CInt(gxpKey.GetValue("GxP", 0)) = GxP_REGISTRY_VALUE AndAlso _GxPPackageVersion = ACCEPTED_GXP_VERSION
			End If
		End Using

	End Sub

End Module
