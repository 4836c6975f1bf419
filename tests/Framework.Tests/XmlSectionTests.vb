' Builds a section with an attribute, a child section and three value nodes of different node
' types. It serialises the section with ToXml(True), parses that text into a new section and reads
' each value back from the parsed copy.
Imports Solrato.XmlManagement

Public Class XmlSectionTests

    <Fact>
    Public Sub SectionWrittenAsXmlIsReadBack()
        Dim section As New XmlSection("<AuditTrail></AuditTrail>")
        section.AddAttribute("Name", "run 1")
        Dim version As XmlSection = section.AddChildSection(section.CreateChildSection("Versions"))
        version.AddChildNode("Version", "3", XmlSectionValueNodeType.String)
        version.AddChildNode("User", "Anna", XmlSectionValueNodeType.Attribute)
        ' The value holds < and &, so it checks that a CData node carries them through unescaped,
        ' as the Contains check on the serialised text shows.
        version.AddChildNode("Data", "a < b & c", XmlSectionValueNodeType.CData)

        Dim copy As New XmlSection(section.ToXml(True))
        Assert.Equal("run 1", copy.GetString("Name"))
        Dim versions As Xml.XmlNodeList = copy.GetChildNodes("Versions")
        Assert.Equal(1, versions.Count)
        Dim read As New XmlSection(versions(0))
        Assert.Equal(3, New XmlSection(read.GetNode("Version")).GetInteger())
        Assert.Equal("Anna", read.GetString("User"))
        Assert.Equal("a < b & c", read.GetString("Data"))
        Assert.Contains("<![CDATA[a < b & c]]>", copy.ToXml())
        ' A name with no matching node reads as an empty string rather than throwing.
        Assert.Equal(String.Empty, read.GetString("Missing"))
    End Sub

End Class
