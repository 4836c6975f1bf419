Imports System.Globalization
Imports System.Xml

Public Enum XmlSectionValueNodeType
    ''' <summary>An attribute of the section's root.</summary>
    Attribute
    ''' <summary>A child element holding the value as text.</summary>
    [String]
    ''' <summary>A child element holding the value in a CDATA block, kept literally.</summary>
    CData
End Enum

''' <summary>
''' A piece of XML: a root node with child nodes and attributes that hold values, and child
''' sections. Sections made from a string have a document of their own; sections made from a
''' node work on that node.
''' </summary>
Public Class XmlSection

    Private ReadOnly _root As XmlNode

    Public Sub New(ByVal xml As String)
        Dim document As New XmlDocument
        document.LoadXml(xml)
        _root = document.DocumentElement
    End Sub

    Public Sub New(ByVal node As XmlNode)
        _root = node
    End Sub

    Public ReadOnly Property Root() As XmlNode
        Get
            Return _root
        End Get
    End Property

    Private ReadOnly Property Document() As XmlDocument
        Get
            Return _root.OwnerDocument
        End Get
    End Property

    Public Function AddChildNode(ByVal name As String, ByVal value As String, Optional ByVal nodeType As XmlSectionValueNodeType = XmlSectionValueNodeType.String) As XmlNode
        If nodeType = XmlSectionValueNodeType.Attribute Then Return AddAttribute(name, value)
        Dim element As XmlElement = Document.CreateElement(name)
        If nodeType = XmlSectionValueNodeType.CData Then
            element.AppendChild(Document.CreateCDataSection(value))
        Else
            element.InnerText = value
        End If
        Return _root.AppendChild(element)
    End Function

    Public Function AddAttribute(ByVal name As String, ByVal value As String) As XmlNode
        Dim attribute As XmlAttribute = Document.CreateAttribute(name)
        attribute.Value = value
        Return _root.Attributes.Append(attribute)
    End Function

    ''' <summary>A new, not yet added section in this section's document.</summary>
    Public Function CreateChildSection(ByVal name As String) As XmlSection
        Return New XmlSection(Document.CreateElement(name))
    End Function

    ''' <summary>Adds a copy of the section as child and returns the added copy.</summary>
    Public Function AddChildSection(ByVal section As XmlSection) As XmlSection
        Return New XmlSection(_root.AppendChild(Document.ImportNode(section.Root, True)))
    End Function

    Public Function GetChildNodes(ByVal name As String) As XmlNodeList
        Return _root.SelectNodes(name)
    End Function

    ''' <summary>The child element, or else the attribute, of that name; Nothing if neither exists.</summary>
    Public Function GetNode(ByVal name As String) As XmlNode
        Dim node As XmlNode = _root.SelectSingleNode(name)
        If node Is Nothing AndAlso _root.Attributes IsNot Nothing Then node = _root.Attributes.GetNamedItem(name)
        Return node
    End Function

    ''' <summary>The text of the named child node or attribute ("" if missing), or without a name the section's own text.</summary>
    Public Function GetString(Optional ByVal name As String = Nothing) As String
        Dim node As XmlNode = _root
        If name IsNot Nothing Then node = GetNode(name)
        If node Is Nothing Then Return String.Empty
        Return node.InnerText
    End Function

    Public Function GetInteger(Optional ByVal name As String = Nothing) As Integer
        Return Integer.Parse(GetString(name).Trim(), CultureInfo.InvariantCulture)
    End Function

    Public Function ToXml(Optional ByVal indented As Boolean = False) As String
        If Not indented Then Return _root.OuterXml
        Dim text As New IO.StringWriter(CultureInfo.InvariantCulture)
        Using writer As New XmlTextWriter(text)
            writer.Formatting = Formatting.Indented
            _root.WriteTo(writer)
        End Using
        Return text.ToString()
    End Function

End Class
