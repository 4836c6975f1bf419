' Wraps ResourceManager so that a missing string is reported and replaced, not returned as
' Nothing. GetString logs the missing id, shows an error box and returns a marker string.
' GetStringWithNoErrorCheck gives the raw base result to callers that handle absence themselves.
Imports System
Imports System.Resources
Imports System.Reflection

Public Class MyResourceManager
    Inherits ResourceManager

    Private Shared _log As log4net.ILog = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    Public Sub New(ByVal resourceSource As System.Type)
        MyBase.New(resourceSource)
    End Sub 'New

    Public Sub New(ByVal baseName As String, ByVal baseAssembly As Assembly)
        MyBase.New(baseName, baseAssembly)
    End Sub 'New

    Public Overrides Function GetString(ByVal name As String) As String
        Dim value As String = MyBase.GetString(name)
        If value Is Nothing Then
            Dim message As String

            ' For a missing id "Foo", the log and the box name it, and the caller receives "#Foo".
            message = "Missing resource id '" & name & "' in " & Me.BaseName
            _log.Fatal(message)
            MessageBox.Show(message, "Solrato S200", MessageBoxButtons.OK, MessageBoxIcon.Error)
            value = "#" & name
        End If
        Return value
    End Function

    Public Function GetStringWithNoErrorCheck(ByVal name As String) As String
        Return MyBase.GetString(name)
    End Function
End Class
