' Holds a set of named XmlBag objects and moves them to and from one XML element, either in a file
' or in a string. Loading goes through LoadXML, which reads the fileType, subType and
' fallbackHandler attributes and rebuilds every xmlBag child. Saving goes through CreateXMLNode,
' which writes those attributes, a Properties block and then each bag in stored order. The dirty
' state is spread across two places: the collection's own flag and each bag's flag. Clearing the
' collection clears every bag, and successful Save or Load calls leave everything clean. Clone
' round-trips through XML and then copies the dirty flags back.
Imports System.Xml
Imports System.ComponentModel
Imports System.Globalization

Imports Solrato.ExceptionManagement
Imports Solrato.Enumerations
Imports Solrato.Utilities.OrderedKeyHashtable

Public Class XmlBagCollection
    Implements ICloneable
    Implements IEnumerable

#Region "Constants"

    ''' <summary>
    ''' Values meant for the fileType attribute. When a file has no such attribute, LoadXML uses
    ''' _DEFAULT_FILETYPE instead.
    ''' </summary>
    Public Const TEMPLATE_FILETYPE As String = "WizardTemplate"
    Public Const RESULTS_FILETYPE As String = "WizardResults"

    Private Const _XML_VERSION As String = "1.0"
    Private Const _XML_ENCODING As String = "iso8859-1"

    Private Const _XML_FILETAG As String = "xmlBagCollection"

    Private Const _FILETYPE_ATTRIBUTE As String = "fileType"
    Private Const _SUBTYPE_ATTRIBUTE As String = "subType"
    Private Const _FALLBACKHANDLER_ATTRIBUTE As String = "fallbackHandler"

    Private Const _DEFAULT_FILETYPE As String = "generic"

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Bag names are matched case-insensitively, so "Setup" and "SETUP" refer to the same bag. The
    ''' table also keeps insertion order, and CreateXMLNode writes bags in that order.
    ''' </summary>
    Private _hashtable As New OrderedKeyHashtable(StringComparer.InvariantCultureIgnoreCase)
    Private _dirty As Boolean = False

    Private _fileType As String = _DEFAULT_FILETYPE
    Private _subType As String = ""
    Private _fallbackHandler As String = ""
    Private _fileName As String = ""
    Private _displayTypeName As String = ""

    Private __software As String

    Private Property _software() As String
        Set(ByVal value As String)
            __software = value
        End Set
        Get
            Return __software
        End Get
    End Property

#End Region
#Region "Properties"

    Private _allowPublish As Boolean = False
    Private _templateExtension As String = ""
    Private _evaluationMethodIsOptional As Boolean = False

#End Region

#Region "Construction/Destruction/Loading"

    ''' <summary>
    ''' LoadXML already clears the dirty state, so setting Dirty to False here only confirms that a
    ''' collection parsed from a string starts clean.
    ''' </summary>
    Public Shared Function CreateFromXMLData(ByVal xmlData As String) As XmlBagCollection
        Dim xmlBagCollection As New XmlBagCollection
        Dim doc As New XmlDocument
        ' With no resolver, XmlDocument does not fetch external resources that the document refers
        ' to while it is parsed.
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlData)
        xmlBagCollection.LoadXML(doc.SelectSingleNode(_XML_FILETAG))
        xmlBagCollection.Dirty = False
        Return xmlBagCollection
    End Function

#End Region

#Region "Public Methods/Properties"

#Region "Public/Other"

    Public Property Software() As String
        Set(ByVal value As String)
            _software = value
        End Set
        Get
            Return _software
        End Get
    End Property

    ''' <summary>
    ''' The setter and getter are not symmetric. Setting False clears this flag and every bag's
    ''' flag, but setting True only marks the collection itself. Reading returns True if the
    ''' collection flag or any single bag flag is set.
    ''' </summary>
    Public Property Dirty() As Boolean
        Set(ByVal Value As Boolean)
            _dirty = Value
            If Not Value Then
                For Each bag As XmlBag In _hashtable.Values
                    bag.Dirty = False
                Next
            End If
        End Set
        Get
            If _dirty Then Return True
            For Each bag As XmlBag In _hashtable.Values
                If bag.Dirty Then Return True
            Next
            Return False
        End Get
    End Property

    Public Property FileType() As String
        Set(ByVal value As String)
            ' Nothing, "" and whitespace-only values such as "  " are rejected with an exception,
            ' so the file type is never blank.
            If value IsNot Nothing AndAlso value.Trim().Length > 0 Then
                _fileType = value
            Else
                Throw New SolratoException(XmlBagCollectionExceptionType.InvalidXmlFileType.ToString())
            End If
        End Set
        Get
            Return _fileType
        End Get
    End Property

    Public Property SubType() As String
        Set(ByVal value As String)
            ' In Visual Basic, comparing a String to Nothing with = is also true for "". Both
            ' Nothing and an empty string therefore end up stored as "".
            If value = Nothing Then
                _subType = ""
            Else
                _subType = value
            End If
        End Set
        Get
            Return _subType
        End Get
    End Property

    Public Property AllowPublish() As Boolean
        Set(ByVal value As Boolean)
            _allowPublish = value
        End Set
        Get
            Return _allowPublish
        End Get
    End Property

    Public Property TemplateExtension() As String
        Protected Set(ByVal value As String)
            _templateExtension = value
        End Set
        Get
            Return _templateExtension
        End Get
    End Property

    Public Property EvaluationMethodIsOptional() As Boolean
        Protected Set(ByVal value As Boolean)
            _evaluationMethodIsOptional = value
        End Set
        Get
            Return _evaluationMethodIsOptional
        End Get
    End Property

    Public Property FallbackHandler() As String
        Set(ByVal value As String)
            _fallbackHandler = value
        End Set
        Get
            Return _fallbackHandler
        End Get
    End Property

    Public Property FileName() As String
        Protected Set(ByVal value As String)
            _fileName = value
        End Set
        Get
            Return _fileName
        End Get
    End Property

    Dim _memberOfResultFile As String
    Public Property MemberOfResultFileName() As String
        Set(ByVal value As String)
            _memberOfResultFile = value
        End Set
        Get
            Return _memberOfResultFile
        End Get
    End Property

    ''' <summary>
    ''' True for any non-Nothing value, an empty string included. Save and ClearFileName reset the
    ''' value to Nothing, but Load leaves it as it was.
    ''' </summary>
    Public ReadOnly Property IsMemberOfResultFile() As Boolean
        Get
            Return _memberOfResultFile IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property Count() As Integer
        Get
            Return _hashtable.Count
        End Get
    End Property

    ''' <summary>
    ''' This indexer does no existence check of its own, unlike GetXmlBag, which throws a described
    ''' exception when the bag is missing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As XmlBag
        Get
            Return _hashtable.Item(name)
        End Get
    End Property

    Public Sub New()
        ' Default Constructor
    End Sub

    Public Sub New(ByVal node As XmlNode)
        LoadXML(node)
    End Sub

    ''' <summary>
    ''' Any failure while reading or parsing the file is wrapped in one exception that carries the
    ''' file name. The Software value comes from the Properties block that LoadXML finds.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Try
            doc.Load(fileName)
            Software = LoadXML(doc.SelectSingleNode(_XML_FILETAG))
            _fileName = fileName
        Catch exception As System.Exception
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadXMLBagCollection, _
                    New String() {fileName}, exception)
        End Try
    End Sub

    Public Sub New(ByVal fileType As String, ByVal subType As String)
        Me.FileType = fileType
        Me.SubType = subType
    End Sub

    ''' <summary>
    ''' Throws an exception that names both the bag and the current file name, which helps to trace
    ''' where a lookup failed.
    ''' </summary>
    Public Function GetXmlBag(ByVal name As String) As XmlBag
        If _hashtable.ContainsKey(name) Then
            Return _hashtable(name)
        Else
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagDoesNotExist, _
                  New String() {name, _fileName})
        End If
    End Function

    ''' <summary>
    ''' Adding a new empty bag does not set the collection's own dirty flag. Dirty only becomes True
    ''' if the bag later reports itself dirty.
    ''' </summary>
    Public Function GetOrCreateXmlBag(ByVal name As String) As XmlBag
        If _hashtable.ContainsKey(name) Then
            Return _hashtable(name)
        Else
            Dim result As New XmlBag(name)
            _hashtable.Add(name, result)
            Return result
        End If
    End Function

    Public Sub RemoveBag(ByVal name As String)
        If Not _hashtable.ContainsKey(name) Then
            Throw New SolratoException(XmlBagCollectionExceptionType.BagDoesNotExist.ToString())
        End If
        ' The collection flag is set because the removed bag's own flag can no longer make Dirty
        ' return True.
        _hashtable.Remove(name)
        _dirty = True
    End Sub

    Public Overloads Function ContainsBag(ByVal name As String) As Boolean
        Return _hashtable.ContainsKey(name)
    End Function
    Public Overloads Function ContainsKey(ByVal bagName As String, ByVal keyName As String) As Boolean
        ' The bag is checked first so that a missing bag returns False instead of reaching the
        ' exception in GetXmlBag.
        If Not _hashtable.ContainsKey(bagName) Then
            Return False
        End If
        Return GetXmlBag(bagName).ContainsKey(keyName)
    End Function

    ''' <summary>
    ''' After this call the parameterless Save throws until a file name is set again.
    ''' </summary>
    Public Sub ClearFileName()
        _fileName = ""
        _memberOfResultFile = Nothing
    End Sub

#End Region

#Region "Save & Load time related"

    Public Function CreateXMLNode(ByVal xmlDocument As XmlDocument) As XmlNode

        Dim node As XmlElement

        node = xmlDocument.CreateElement(_XML_FILETAG)
        node.SetAttribute(_FILETYPE_ATTRIBUTE, _fileType)

        ' Empty subType and fallbackHandler values are left out of the XML. LoadXML turns a
        ' missing attribute back into "", so both values survive a round trip.
        If _subType Is Nothing = False AndAlso _subType <> "" Then
            node.SetAttribute(_SUBTYPE_ATTRIBUTE, _subType)
        End If

        If _fallbackHandler Is Nothing = False AndAlso _fallbackHandler <> "" Then
            node.SetAttribute(_FALLBACKHANDLER_ATTRIBUTE, _fallbackHandler)
        End If

        node.AppendChild(CreateTemplatePropertiesXMLNode(xmlDocument))

        ' Handlers get the element after Properties has been appended but before any bag is added.
        ' Any children they append therefore come between Properties and the bags.
        RaiseEvent Saving(Me, New SavingXmlBagCollectionEventArgs(node))

        For Each xmlBag As XmlBag In _hashtable.OrderedValues
            node.AppendChild(xmlBag.CreateXMLNode(xmlDocument))
        Next

        Return node

    End Function

    Public Sub Save(ByVal fileName As String)
        Dim doc As New XmlDocument

        ' Every document starts with a version 1.0 declaration that names the iso8859-1 encoding.
        ' Save, GetXMLData and Clone all build it the same way.
        doc.AppendChild(doc.CreateXmlDeclaration(_XML_VERSION, _XML_ENCODING, String.Empty))
        doc.AppendChild(CreateXMLNode(doc))
        doc.Save(fileName)
        _fileName = fileName

        ' The dirty state is cleared only after doc.Save returns. If writing throws, the file name
        ' and dirty flags stay as they were.
        Me.Dirty = False
        _memberOfResultFile = Nothing
    End Sub

    Public Sub Save()
        If _fileName = "" Then
            Throw New SolratoException(XmlBagCollectionExceptionType.NoFileNameIsAvailable.ToString())
        End If

        Save(_fileName)
    End Sub

    ''' <summary>
    ''' Builds the same document as Save but returns it as text. It leaves the file name, the dirty
    ''' flags and the result-file name untouched.
    ''' </summary>
    Public Function GetXMLData() As String

        Dim doc As New XmlDocument

        doc.AppendChild(doc.CreateXmlDeclaration(_XML_VERSION, _XML_ENCODING, String.Empty))
        doc.AppendChild(CreateXMLNode(doc))

        Return doc.OuterXml
    End Function

    ''' <summary>
    ''' Unlike the file-name constructor, this method lets parsing errors pass through unwrapped.
    ''' </summary>
    Public Sub Load(ByVal fileName As String)
        Dim doc As New XmlDocument

        doc.XmlResolver = Nothing
        doc.Load(fileName)
        Software = LoadXML(doc.SelectSingleNode(_XML_FILETAG))
        _fileName = fileName
        Me.Dirty = False
    End Sub

    Event Saving(ByVal sender As Object, ByVal e As SavingXmlBagCollectionEventArgs)

#End Region

#Region "Cloning"

    ''' <summary>
    ''' The copy is built by serializing to a fresh document and loading that element back, so every
    ''' bag is rebuilt from XML. That also raises the Saving event.
    ''' </summary>
    Public Function Clone() As XmlBagCollection
        Dim xmlDocument As New XmlDocument
        xmlDocument.AppendChild(xmlDocument.CreateXmlDeclaration(_XML_VERSION, _XML_ENCODING, String.Empty))
        Dim result As New XmlBagCollection(CreateXMLNode(xmlDocument))

        ' LoadXML leaves the new collection clean, so the file name and dirty flags have to be
        ' copied after it is built.
        result._fileName = Me._fileName
        result._dirty = Me._dirty

        For Each xmlBag As XmlBag In _hashtable.Values
            ' Each copied bag is found by name in the new collection and receives the original
            ' bag's dirty flags.
            xmlBag.CloneCopyDirtyFlagsRecursiveTo(result.Item(xmlBag.Name))
        Next

        Return result
    End Function

#End Region

#Region "Get from Bag Methods"

    ''' <summary>
    ''' The stored value must already be a String. No conversion is attempted. A missing bag, a
    ''' missing or Nothing value and a value of another type each throw their own exception.
    ''' </summary>
    Public Function GetString(ByVal xmlBagName As String, ByVal key As String) As String
        Dim result As Object = GetXmlBag(xmlBagName).GetValue(key)
        If result Is Nothing Then
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, _
                         New String() {xmlBagName, key, _fileName})
        End If
        If TypeOf result Is String Then
            Return result
        Else
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, _
                         New String() {xmlBagName, key, "String <> " + result.GetType().ToString, _fileName})
        End If
    End Function

    Public Function GetBoolean(ByVal xmlBagName As String, ByVal key As String) As Boolean
        Dim result As Object = GetXmlBag(xmlBagName).GetValue(key)
        If result Is Nothing Then
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, _
                         New String() {xmlBagName, key, _fileName})
        End If

        If TypeOf result Is Boolean Then
            Return result
        Else
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, _
                         New String() {xmlBagName, key, "String <> " + result.GetType().ToString, _fileName})
        End If
    End Function

    Public Function GetInteger(ByVal xmlBagName As String, ByVal key As String) As Integer
        Dim result As Object = GetXmlBag(xmlBagName).GetValue(key)
        If result Is Nothing Then
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, _
                         New String() {xmlBagName, key, _fileName})
        End If

        ' The type check is exact: a stored Short or Long value of 5 fails here with a type
        ' mismatch instead of being widened to Integer.
        If TypeOf result Is Integer Then
            Return result
        Else
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, _
                         New String() {xmlBagName, key, "String <> " + result.GetType().ToString, _fileName})
        End If
    End Function

    Public Function GetDouble(ByVal xmlBagName As String, ByVal key As String) As Double
        Dim result As Object = GetXmlBag(xmlBagName).GetValue(key)
        If result Is Nothing Then
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, _
                         New String() {xmlBagName, key, _fileName})
        End If
        ' An Integer stored as 5 is not returned as 5.0. TypeOf only accepts a boxed Double, so
        ' this throws a type mismatch.
        If TypeOf result Is Double Then
            Return result
        Else
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, _
                         New String() {xmlBagName, key, "Double <> " + result.GetType().ToString, _fileName})
        End If
    End Function

#End Region

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' The name is used only when saving, as the text of the TypeName element in the Properties
    ''' block.
    ''' </summary>
    Public Sub SetTemplatePropertyTypeName(ByVal typeName As String)
        Me._displayTypeName = typeName
    End Sub

#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Copies only the publish flag, the optional-evaluation flag and the template extension. File
    ''' type, subtype, bags and file name keep their current values.
    ''' </summary>
    Friend Sub CopyPropertiesInheritedFromWizardDefinitionToThisTemplate( _
                ByVal wizardDefinition As XmlBagCollection)
        Me._allowPublish = wizardDefinition._allowPublish
        Me._evaluationMethodIsOptional = wizardDefinition._evaluationMethodIsOptional
        Me._templateExtension = wizardDefinition._templateExtension
    End Sub

#End Region

#Region "Private Methods"

    Private Function LoadXML(ByVal node As XmlNode) As String
        Dim xmlBagCollectionNode As XmlNode
        Dim fileTypeAttribute As XmlAttribute
        Dim subTypeAttribute As XmlAttribute
        Dim fallbackHandlerAttribute As XmlAttribute
        Dim xmlBagNode As XmlNode
        Dim xmlBag As XmlBag
        Dim counter As Integer

        ' Accepts either the xmlBagCollection element itself or a parent that contains it, such as
        ' a whole XmlDocument.
        If node.Name = _XML_FILETAG Then
            xmlBagCollectionNode = node
        Else
            xmlBagCollectionNode = node.SelectSingleNode(_XML_FILETAG)
        End If

        Dim res As String = ""
        ' The Software text is read from a Properties child of the node that was passed in. If
        ' there is none, the result is "".
        If node("Properties") IsNot Nothing Then
            res = node("Properties")("Software").InnerText
        End If

        fileTypeAttribute = xmlBagCollectionNode.Attributes(_FILETYPE_ATTRIBUTE)
        If fileTypeAttribute Is Nothing Then
            Me._fileType = _DEFAULT_FILETYPE
        Else
            Me._fileType = fileTypeAttribute.Value
        End If

        subTypeAttribute = xmlBagCollectionNode.Attributes(_SUBTYPE_ATTRIBUTE)
        If subTypeAttribute Is Nothing Then
            Me._subType = ""
        Else
            Me._subType = subTypeAttribute.Value
        End If

        fallbackHandlerAttribute = xmlBagCollectionNode.Attributes(_FALLBACKHANDLER_ATTRIBUTE)
        If fallbackHandlerAttribute Is Nothing Then
            Me._fallbackHandler = ""
        Else
            Me._fallbackHandler = fallbackHandlerAttribute.Value
        End If

        ' Existing bags are dropped before reading, so loading replaces the contents instead of
        ' merging with them.
        _hashtable.Clear()
        counter = 1
        Try
            ' Children that are not named xmlBag, such as Properties, are skipped.
            For Each xmlBagNode In xmlBagCollectionNode.ChildNodes
                If xmlBagNode.Name = "xmlBag" Then
                    xmlBag = New XmlBag(xmlBagNode)
                    Me._hashtable.Add(xmlBag.Name, xmlBag)
                End If
                ' The counter advances for every child, skipped ones included. It starts at 1, so
                ' when Properties comes first, a failure in the first xmlBag is reported as Bag
                ' Number=2.
                counter = counter + 1
            Next
        Catch ex As Exception
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadXMLBag, _
                                    New String() {"Bag Number=" + counter.ToString()}, ex)
        End Try

        Me.Dirty = False
        Return res
    End Function

    ''' <summary>
    ''' The flags are written as lowercase "true" or "false". The timestamp uses the invariant
    ''' culture, so its format does not depend on the machine's regional settings.
    ''' </summary>
    Private Function CreateTemplatePropertiesXMLNode(ByVal xmlDocument As XmlDocument) As XmlNode
        Dim node As XmlElement
        Dim temp As XmlElement

        node = xmlDocument.CreateElement("Properties")

        temp = xmlDocument.CreateElement("TypeName")
        temp.InnerText = _displayTypeName
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("AllowPublish")
        If _allowPublish Then
            temp.InnerText = "true"
        Else
            temp.InnerText = "false"
        End If
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("TemplateExtension")
        temp.InnerText = _templateExtension
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("EvaluationMethodIsOptional")
        If _evaluationMethodIsOptional Then
            temp.InnerText = "true"
        Else
            temp.InnerText = "false"
        End If
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("User")
        temp.InnerText = System.Environment.UserName
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("Timestamp")
        temp.InnerText = DateTime.Now.ToString(DateTimeFormatInfo.InvariantInfo)
        node.AppendChild(temp)

        ' The value written here is the running application's product name, not the Software
        ' property. A file that is loaded and saved again therefore records the application that
        ' saved it last.
        temp = xmlDocument.CreateElement("Software")
        temp.InnerText = System.Windows.Forms.Application.ProductName
        node.AppendChild(temp)

        temp = xmlDocument.CreateElement("SoftwareVersion")
        temp.InnerText = ControlSoftware.ProductVersion
        node.AppendChild(temp)
        Return node

    End Function

#End Region

#Region "IEnumerable Implementation"

    ''' <summary>
    ''' Enumerates Values directly, while CreateXMLNode walks OrderedValues. Each item is an XmlBag.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator _
            Implements System.Collections.IEnumerable.GetEnumerator
        Return _hashtable.Values.GetEnumerator()
    End Function

#End Region

#Region "ICloneable Implementation"

    ''' <summary>
    ''' Lets callers that only know ICloneable get the same XML-based copy, with dirty flags, that
    ''' the public Clone returns.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

#End Region

End Class
