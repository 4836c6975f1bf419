Imports System.Configuration
Imports System.Xml

Namespace Configuration

    ''' <summary>
    ''' A configuration file in the layout of a .NET .config file. A section "group/name" is the
    ''' element configuration/group/name; configSections declares it with the type that reads it
    ''' (an IConfigurationSectionHandler, e.g. Solrato.ConfigurationManagement.XmlSectionHandler).
    ''' Each section is read once and the object made from it is kept. appSettings holds the
    ''' settings (&lt;add key="..." value="..."/&gt;).
    ''' </summary>
    Public Class XmlConfiguration

        Private ReadOnly _document As New XmlDocument
        Private ReadOnly _sections As New Hashtable

        Public Sub New(ByVal fileName As String)
            _document.Load(fileName)
        End Sub

        ''' <summary>The object the section's handler makes, or Nothing when the file has no such declared section.</summary>
        Public Function GetSection(ByVal path As String) As Object
            SyncLock _sections
                If Not _sections.ContainsKey(path) Then _sections(path) = ReadSection(path)
                Return _sections(path)
            End SyncLock
        End Function

        ''' <summary>The appSettings value of the key, or Nothing.</summary>
        Public Function GetSetting(ByVal key As String) As String
            For Each node As XmlElement In _document.SelectNodes("/configuration/appSettings/add")
                If node.GetAttribute("key") = key Then Return node.GetAttribute("value")
            Next
            Return Nothing
        End Function

        Private Function ReadSection(ByVal path As String) As Object
            Dim names As String() = path.Split("/"c)
            Dim node As XmlNode = _document.SelectSingleNode("/configuration")
            Dim declaration As XmlNode = _document.SelectSingleNode("/configuration/configSections")
            For i As Integer = 0 To names.Length - 1
                If node Is Nothing OrElse declaration Is Nothing Then Return Nothing
                node = FindChild(node, "*", names(i))
                If i < names.Length - 1 Then
                    declaration = FindChild(declaration, "sectionGroup", names(i))
                Else
                    declaration = FindChild(declaration, "section", names(i))
                End If
            Next
            If node Is Nothing OrElse declaration Is Nothing Then Return Nothing
            Dim typeName As String = CType(declaration, XmlElement).GetAttribute("type")
            Try
                Dim handler As IConfigurationSectionHandler = CType(Activator.CreateInstance(Type.GetType(typeName, True)), IConfigurationSectionHandler)
                Return handler.Create(Nothing, Nothing, node)
            Catch ex As ConfigurationErrorsException
                Throw
            Catch ex As Exception
                Throw New ConfigurationErrorsException("Section " & path & " could not be read by " & typeName & ": " & ex.Message, ex, node)
            End Try
        End Function

        Private Shared Function FindChild(ByVal parent As XmlNode, ByVal elementName As String, ByVal name As String) As XmlNode
            For Each child As XmlNode In parent.ChildNodes
                If TypeOf child Is XmlElement AndAlso (elementName = "*" OrElse child.Name = elementName) Then
                    If elementName = "*" AndAlso child.Name = name Then Return child
                    If elementName <> "*" AndAlso CType(child, XmlElement).GetAttribute("name") = name Then Return child
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
