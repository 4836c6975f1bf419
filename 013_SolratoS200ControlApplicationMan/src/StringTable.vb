' Looks up localized UI strings from the resources embedded for this module, keyed by name. The
' typed overloads turn an enum member's name into the key. The enum type chosen also sets how many
' String.Format arguments the text takes, from none up to five. The overload that takes a plain
' name reports a missing key instead of returning Nothing.
Imports Solrato.LogManagement
Imports System.Resources

Module StringTable

    '--------------------------------------------------------------------------------------------------------
#Region " Declarations "

    ''' <summary>
    ''' GetCurrentMethod.DeclaringType resolves to this module, so the resource base name is the
    ''' module's full type name. The logger is named the same way.
    ''' </summary>
    Private _resourceManager As ResourceManager = New ResourceManager(Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    Private _log As log4net.ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod.DeclaringType)

#End Region


    '--------------------------------------------------------------------------------------------------------
#Region " Get String "

    '--------------------------------------------------------------------------------------------------------
    Public Function GetString(ByVal resourceId As StringResourceId) As String
        ' resourceId.ToString gives the enum member's name, which must match a resource key
        ' exactly.
        Return _resourceManager.GetString(resourceId.ToString)
    End Function

    Public Function GetString(ByVal resourceId As OneParameterStringResourceId, ByVal argument0 As Object) As String
        ' The resource text is used as a format string, so its {0} placeholder receives argument0.
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0)
    End Function

    Public Function GetString(ByVal resourceId As TwoParameterStringResourceId, ByVal argument0 As Object, ByVal argument1 As Object) As String
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0, argument1)
    End Function

    Public Function GetString(ByVal resourceId As ThreeParameterStringResourceId, ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object) As String
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0, argument1, argument2)
    End Function

    Public Function GetString(ByVal resourceId As FourParameterStringResourceId, ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object, ByVal argument3 As Object) As String
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0, argument1, argument2, argument3)
    End Function

    Public Function GetString(ByVal resourceId As FiveParameterStringResourceId, ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object, ByVal argument3 As Object, ByVal argument4 As Object) As String
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0, argument1, argument2, argument3, argument4)
    End Function


    '--------------------------------------------------------------------------------------------------------
    Public Function GetString(ByVal name As String) As String
        ' ResourceManager.GetString returns Nothing for an unknown key. That case is logged, shown
        ' in a stop dialog, and replaced below.
        Dim result As String = _resourceManager.GetString(name)
        If result Is Nothing Then

            Dim message As String = "Missing resource id '" & name & "' in " & _resourceManager.BaseName
            _log.Fatal(message)
            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)

            ' Returns a visible "#name" marker, so callers always get a non-null string and the
            ' missing id shows up in the UI.
            result = "#" & name
        End If
        Return result
    End Function


#End Region

End Module
