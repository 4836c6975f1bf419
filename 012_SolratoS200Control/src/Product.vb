' Holds product name constants and a version string built from the entry assembly's
' Major.Minor.Build, computed once and cached in _applicationVersion; the module constructor
' stores it after passing it through SoftwareUpdates.MergeVersionNumberAndEdition.
Option Strict On
Option Explicit On

Module Product

    Public Const applicationName_gb As String = "Solrato S200 Control Software"
    Public Const messageBoxTitle_gb As String = "Solrato S200"

    Private _applicationVersion As String = String.Empty

    Public applicationVersion_gb As String

    Private Function APPLICATION_VERSION() As String
        If Not String.IsNullOrEmpty(_applicationVersion) Then
            Return _applicationVersion
        End If

        Dim applicationAssemblyVersion As Version = System.Reflection.Assembly.GetEntryAssembly().GetName().Version
        _applicationVersion = applicationAssemblyVersion.Major & "." & applicationAssemblyVersion.Minor & "." & applicationAssemblyVersion.Build

        Return _applicationVersion
    End Function

    Sub New()
        applicationVersion_gb = APPLICATION_VERSION()
        applicationVersion_gb = SoftwareUpdates.MergeVersionNumberAndEdition(APPLICATION_VERSION())
    End Sub

End Module
