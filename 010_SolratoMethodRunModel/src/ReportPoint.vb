''' <summary>
''' Holds the settings of one report point and moves them to and from an XML document. Save writes a
''' reportPoint element under a given parent, with name and reportPointId as attributes and one
''' child element per remaining field. Enum fields are written as their integer values. Load reads
''' back the same layout, so both methods depend on the shared tag-name constants and on the enum
''' numbering staying fixed. Load expects every attribute and child element to be present, and a
''' missing one makes the read fail.
''' </summary>
Friend Class ReportPoint
    Private _id As String
    Private _name As String
    Private _time As Integer
    ''' <summary>
    ''' Stored in XML as its numeric enum value, so -1 means undefined.
    ''' </summary>
    Private _beforeAfter As TypeBeforeAfter
    Private _startEnd As TypeStartEnd
    Private _commandId As String
    Private _commandSubset As String
    Private _commandName As String
    Private _windowSet As Integer
    ''' <summary>
    ''' Same numeric storage as the other enum fields, for example yes is written as "0".
    ''' </summary>
    Private _baseline As TypeBaseLine
    Private _relativeTo As String


    ' XML element tags
    Private Const _REPORT_POINT_SECTION_NAME As String = "reportPoint"
    ''' <summary>
    ''' Only this name and reportPointId become XML attributes; the time through relativeTo names
    ''' below are used as child element tag names, not attributes.
    ''' </summary>
    Private Const _REPORT_POINT_ATTRIBUTE_NAME As String = "name"
    Private Const _REPORT_POINT_ID_ATTRIBUTE_NAME As String = "reportPointId"
    Private Const _REPORT_POINT_TIME_ATTRIBUTE_NAME As String = "time"
    Private Const _REPORT_POINT_BEFORE_AFTER_ATTRIBUTE_NAME As String = "beforeAfter"
    Private Const _REPORT_POINT_START_END_ATTRIBUTE_NAME As String = "startEnd"
    Private Const _REPORT_POINT_COMMAND_ID_ATTRIBUTE_NAME As String = "commandId"
    Private Const _REPORT_POINT_COMMAND_SUBSET_ATTRIBUTE_NAME As String = "commandSubSet"
    Private Const _REPORT_POINT_COMMAND_NAME_ATTRIBUTE_NAME As String = "commandName"
    Private Const _REPORT_POINT_WINDOW_SET_ATTRIBUTE_NAME As String = "windowSet"
    Private Const _REPORT_POINT_BASELINE_ATTRIBUTE_NAME As String = "baseline"
    Private Const _REPORT_POINT_RELATIVE_TO_ATTRIBUTE_NAME As String = "relativeTo"
    Private Const _REPORT_POINT_PLOT_ABLE_ATTRIBUTE_NAME As String = "plotAble"

    ''' <summary>
    ''' These numbers are the persisted format, because Save writes CInt of the enum. Renumbering a
    ''' member changes how files that are already saved load.
    ''' </summary>
    Friend Enum TypeBeforeAfter
        undefined = -1
        before = 0
        after = 1

    End Enum
    Friend Enum TypeStartEnd
        undefined = -1
        injectStart = 0
        injectEnd = 1
    End Enum
    Friend Enum TypeBaseLine
        undefined = -1
        yes = 0
        no = 1
    End Enum

    Friend Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal Value As String)
            _id = Value
        End Set

    End Property
    Friend Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set

    End Property
    Friend Property time() As Integer
        Get
            Return _time
        End Get
        Set(ByVal Value As Integer)
            _time = Value
        End Set
    End Property
    Friend Property beforeAfter() As TypeBeforeAfter
        Get
            Return _beforeAfter
        End Get
        Set(ByVal Value As TypeBeforeAfter)
            _beforeAfter = Value
        End Set
    End Property
    Friend Property startEnd() As TypeStartEnd
        Get
            Return _startEnd
        End Get
        Set(ByVal Value As TypeStartEnd)
            _startEnd = Value
        End Set
    End Property
    Friend Property commandSubSet() As String
        Get
            Return _commandSubset
        End Get
        Set(ByVal Value As String)
            _commandSubset = Value
        End Set
    End Property
    Friend Property commandId() As String
        Get
            Return _commandId
        End Get
        Set(ByVal Value As String)
            _commandId = Value
        End Set
    End Property
    Friend Property commandName() As String
        Get
            Return _commandName
        End Get
        Set(ByVal Value As String)
            _commandName = Value
        End Set
    End Property
    Friend Property windowSet() As Integer
        Get
            Return _windowSet
        End Get
        Set(ByVal Value As Integer)
            _windowSet = Value
        End Set
    End Property
    Friend Property baseline() As TypeBaseLine
        Get
            Return _baseline
        End Get
        Set(ByVal Value As TypeBaseLine)
            _baseline = Value
        End Set
    End Property
    Friend Property relativeTo() As String
        Get
            Return _relativeTo
        End Get
        Set(ByVal Value As String)
            _relativeTo = Value
        End Set
    End Property


    ''' <summary>
    ''' The element is created by method, which must be the document that owns node, and is attached
    ''' to node before its children are added. Appending to a live element means the order is
    ''' harmless, and children appear in the order written here.
    ''' </summary>
    Friend Sub Save(ByVal method As Xml.XmlDocument, ByVal node As Xml.XmlNode)

        Dim reportPointSection As Xml.XmlElement

        reportPointSection = method.CreateElement(_REPORT_POINT_SECTION_NAME)
        AppendAttribute(method, reportPointSection, _REPORT_POINT_ATTRIBUTE_NAME, _name)
        AppendAttribute(method, reportPointSection, _REPORT_POINT_ID_ATTRIBUTE_NAME, _id)
        node.AppendChild(reportPointSection)

        With reportPointSection
            Dim tmp As Xml.XmlElement

            tmp = method.CreateElement(_REPORT_POINT_TIME_ATTRIBUTE_NAME)
            tmp.InnerText = CStr(_time)
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_BEFORE_AFTER_ATTRIBUTE_NAME)
            ' Converts to Integer before String so the text is the number, for example after
            ' becomes "1" instead of the member name.
            tmp.InnerText = CStr(CInt(_beforeAfter))
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_START_END_ATTRIBUTE_NAME)
            tmp.InnerText = CStr(CInt(_startEnd))
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_COMMAND_ID_ATTRIBUTE_NAME)
            tmp.InnerText = _commandId
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_COMMAND_SUBSET_ATTRIBUTE_NAME)
            tmp.InnerText = _commandSubset
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_COMMAND_NAME_ATTRIBUTE_NAME)
            tmp.InnerText = _commandName
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_WINDOW_SET_ATTRIBUTE_NAME)
            tmp.InnerText = CStr(_windowSet)
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_BASELINE_ATTRIBUTE_NAME)
            ' Follows the same pattern, so a baseline of no is written as "1".
            tmp.InnerText = CStr(CInt(_baseline))
            .AppendChild(tmp)

            tmp = method.CreateElement(_REPORT_POINT_RELATIVE_TO_ATTRIBUTE_NAME)
            tmp.InnerText = _relativeTo
            .AppendChild(tmp)

        End With

    End Sub

    ''' <summary>
    ''' Reads what Save writes. The two attributes come from node.Attributes, and each other field
    ''' comes from a direct child element located by tag name. A missing attribute or child yields
    ''' Nothing, and reading Value or InnerText on it throws.
    ''' </summary>
    Friend Sub Load(ByVal node As Xml.XmlNode, ByVal version As String)

        _name = node.Attributes(_REPORT_POINT_ATTRIBUTE_NAME).Value()
        _id = node.Attributes(_REPORT_POINT_ID_ATTRIBUTE_NAME).Value()

        Dim tmp As Xml.XmlNode
        tmp = node.SelectSingleNode(_REPORT_POINT_TIME_ATTRIBUTE_NAME)
        ' CInt parses the element text, so "250" gives 250. Empty or non-numeric text throws
        ' InvalidCastException.
        _time = CInt(tmp.InnerText)

        tmp = node.SelectSingleNode(_REPORT_POINT_BEFORE_AFTER_ATTRIBUTE_NAME)
        ' CType does not check that the number is a defined member. A stored "7" loads as the
        ' value 7 rather than failing.
        _beforeAfter = CType(CInt(tmp.InnerText), TypeBeforeAfter)

        tmp = node.SelectSingleNode(_REPORT_POINT_START_END_ATTRIBUTE_NAME)
        _startEnd = CType(CInt(tmp.InnerText), TypeStartEnd)

        tmp = node.SelectSingleNode(_REPORT_POINT_COMMAND_ID_ATTRIBUTE_NAME)
        ' Text fields are taken as written, so an empty element loads as an empty string.
        _commandId = CStr(tmp.InnerText)

        tmp = node.SelectSingleNode(_REPORT_POINT_COMMAND_SUBSET_ATTRIBUTE_NAME)
        _commandSubset = CStr(tmp.InnerText)

        tmp = node.SelectSingleNode(_REPORT_POINT_COMMAND_NAME_ATTRIBUTE_NAME)
        _commandName = CStr(tmp.InnerText)

        tmp = node.SelectSingleNode(_REPORT_POINT_WINDOW_SET_ATTRIBUTE_NAME)
        _windowSet = CInt(tmp.InnerText)

        tmp = node.SelectSingleNode(_REPORT_POINT_BASELINE_ATTRIBUTE_NAME)
        _baseline = CType(CInt(tmp.InnerText), TypeBaseLine)

        tmp = node.SelectSingleNode(_REPORT_POINT_RELATIVE_TO_ATTRIBUTE_NAME)
        _relativeTo = CStr(tmp.InnerText)
    End Sub

    ''' <summary>
    ''' Creates the attribute from document before appending it. The attribute must come from the
    ''' document that owns workElement, because the attribute collection rejects an attribute
    ''' created by a different document.
    ''' </summary>
    Private Shared Sub AppendAttribute(ByVal document As Xml.XmlDocument, ByVal workElement As Xml.XmlElement, _
      ByVal attributeName As String, ByVal value As String)

        Dim xmlAttr As Xml.XmlAttribute
        xmlAttr = document.CreateAttribute(attributeName)
        xmlAttr.Value() = value
        workElement.Attributes.Append(xmlAttr)

    End Sub


End Class
