Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Solrato.ConfigurationManagement.Configuration

''' <summary>
''' The program's configuration: the running program's .config file (Program.exe.config) and,
''' for what that file does not hold, the .config file of the assembly that asks
''' (Some.Part.dll.config beside Some.Part.dll), so a part can ship its own sections. See
''' XmlConfiguration for the layout.
''' </summary>
Public NotInheritable Class ConfigurationManager

    Private Shared ReadOnly _instance As New ConfigurationManager
    Private ReadOnly _files As New Hashtable

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As ConfigurationManager
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>The object made from the section "group/name", or Nothing if no configuration declares it.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Function GetSection(ByVal path As String) As Object
        For Each configuration As XmlConfiguration In GetConfigurations(Assembly.GetCallingAssembly())
            Dim section As Object = configuration.GetSection(path)
            If section IsNot Nothing Then Return section
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A section of another configuration file, named relative to the program folder: for an
    ''' .ini file the section's lines as an ArrayList (Nothing if the section is missing), for
    ''' any other file as in GetSection(path).
    ''' </summary>
    Public Function GetSection(ByVal section As String, ByVal fileName As String) As Object
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName)
        If Path.GetExtension(file).ToLowerInvariant() = ".ini" Then
            Return New IniConfiguration(fileName, file, True).GetSection(section)
        End If
        Return GetConfiguration(file).GetSection(section)
    End Function

    ''' <summary>The appSettings value of the key, or Nothing.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Public Function GetSetting(ByVal key As String) As String
        For Each configuration As XmlConfiguration In GetConfigurations(Assembly.GetCallingAssembly())
            Dim value As String = configuration.GetSetting(key)
            If value IsNot Nothing Then Return value
        Next
        Return Nothing
    End Function

    Private Function GetConfigurations(ByVal caller As Assembly) As List(Of XmlConfiguration)
        Dim configurations As New List(Of XmlConfiguration)
        For Each file As String In New String() {AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, caller.Location & ".config"}
            If System.IO.File.Exists(file) Then configurations.Add(GetConfiguration(file))
        Next
        Return configurations
    End Function

    Private Function GetConfiguration(ByVal file As String) As XmlConfiguration
        file = Path.GetFullPath(file)
        SyncLock _files
            If Not _files.ContainsKey(file) Then _files(file) = New XmlConfiguration(file)
            Return CType(_files(file), XmlConfiguration)
        End SyncLock
    End Function

End Class
