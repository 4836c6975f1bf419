Imports System.ComponentModel

''' <summary>
''' The licence provider named by RackTray's LicenseProvider attribute. Nothing in the program
''' validates a RackTray licence; a validation would get no licence from this provider.
''' </summary>
Public Class SolratoLicenseProvider
    Inherits LicenseProvider

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        Return Nothing
    End Function
End Class
