Imports System.Configuration
Imports System.Xml
Imports Solrato.XmlManagement

''' <summary>Reads a configuration section as an XmlSection over the section's element.</summary>
Public Class XmlSectionHandler
    Implements IConfigurationSectionHandler

    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
        Return New XmlSection(section)
    End Function

End Class

''' <summary>Reads a configuration section of &lt;add key="..." value="..."/&gt; lines as an XmlHashTable.</summary>
Public Class XmlHashTableHandler
    Implements IConfigurationSectionHandler

    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
        Dim table As New XmlHashTable
        For Each node As XmlElement In section.SelectNodes("add")
            table(node.GetAttribute("key")) = node.GetAttribute("value")
        Next
        Return table
    End Function

End Class
