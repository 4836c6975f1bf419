Imports Solrato.S200.SharedModules
Imports System.Text
Imports System.IO
Imports System.Xml


''' <summary>
''' The template used to define the Evaluation or the Run task.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Template

#Region " Fields "
    ''' <summary>
    ''' Empty means no template: IsAvailable is False and Open skips parsing.
    ''' </summary>
    Private _template As String = ""
    ''' <summary>
    ''' This default preview stays until an HtmlPreview node is parsed. Save does not store the
    ''' preview, so after Open it comes only from the template text.
    ''' </summary>
    Private _htmlPreview As String = "<HTML><BODY><FONT face=""Arial"" size=""2"">No preview available</FONT></BODY></HTML>"
    Private _originalFileName As String = ""
    Private _allowPublish As Boolean = False
    Private _evaluationMethodIsOptional As Boolean = False
    Private _typeName As String = ""
    Private _templateExtension As String = ""

    ''' <summary>
    ''' The reuse fields are not written by Save and stay empty after Open.
    ''' </summary>
    Private _isPreviousVersion As Boolean = False
    Private _resuseVersionNumber As String = ""

#End Region


    ''' <summary>
    ''' Gets the html presentation for the template.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Examples of data that may be stored are Html preview of XML data or a hyperlink to the original file name.</remarks>
    Public ReadOnly Property HTMLPreview() As String
        Get
            Return _htmlPreview
        End Get
    End Property

    ''' <summary>
    ''' Gets the original file name used when the template was published.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property OriginalFileName() As String
        Get
            Return _originalFileName
        End Get
    End Property

    ''' <summary>
    ''' Gets the template string.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Template() As String
        Get
            Return _template
        End Get
    End Property

    ''' <summary>
    ''' Gets if the template contains data or not.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsAvailable() As Boolean
        Get
            Return _template.Length > 0
        End Get
    End Property

    ''' <summary>
    ''' Gets whether this template should be used to publish this data collection task.
    ''' </summary>
    ''' <remarks>Relevant for templates defining ITC and Immobilization evaluation methods.</remarks>
    Public ReadOnly Property AllowPublish() As Boolean
        Get
            Return _allowPublish
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the evaluation method is optional.
    ''' </summary>
    ''' <remarks>Relevant for templates defining the Evaluation task.</remarks>
    Public ReadOnly Property EvaluationMethodIsOptional() As Boolean
        Get
            Return _evaluationMethodIsOptional
        End Get
    End Property

    Friend Property IsReuseLastVersion() As Boolean
        Get
            Return _isPreviousVersion
        End Get
        Set(ByVal value As Boolean)
            _isPreviousVersion = value
        End Set
    End Property

    Friend Property ReuseVersionNumber() As String
        Get
            Return _resuseVersionNumber
        End Get
        Set(ByVal value As String)
            _resuseVersionNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the Full Name of the type defined by the template.
    ''' </summary>
    ''' <remarks>Example type for a Run template: "Solrato.Runs.Welcome.Run, Version=1.0.0.0, Culture=neutral, PublicKeyToken=94474ff9d55d4c5c".</remarks>
    Public ReadOnly Property TypeName() As String
        Get
            Return _typeName
        End Get
    End Property

    ''' <summary>
    ''' Gets the extension used when this template will be written to a file.
    ''' </summary>
    ''' <remarks>Example: "run.", "eval.", "itc.eval." and so on.</remarks>
    Public ReadOnly Property TemplateExtension() As String
        Get
            Return _templateExtension
        End Get
    End Property

    ''' <summary>
    ''' Writes a template file to disk. This is mainly used for debugging purposes and troubleshooting.
    ''' </summary>
    ''' <param name="fileName">The file name for the template file, typically the original file name with a different extension.</param>
    ''' <remarks></remarks>
    Public Sub WriteTemplateToFile(ByVal fileName As String)
        Dim aStreamWriter As StreamWriter = Nothing
        Try
            ' Uses the same code page as LoadFromFile.
            aStreamWriter = New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding(1252))
            aStreamWriter.Write(_template)
        Finally
            If aStreamWriter IsNot Nothing Then
                aStreamWriter.Close()
            End If
        End Try
    End Sub

    Public Overrides Function ToString() As String
        If Me.IsReuseLastVersion Then
            ' Example: an original name of Welcome.run.xml shows as Welcome.run.
            Return "[Reuse of published version: " & _resuseVersionNumber & "]"
        End If
        Return Path.GetFileNameWithoutExtension(_originalFileName)
    End Function


#Region " Save / Open "
    ''' <summary>
    ''' Writes the template to an existing stream.
    ''' </summary>
    ''' <param name="storageHandle">Working storage file handle</param>
    ''' <param name="streamPrefix">Stream prefix {Run / Evaluation}</param>
    ''' <remarks></remarks>
    Friend Function Save(ByVal storageHandle As Integer, ByVal streamPrefix As String) As Integer

        'Write meta data
        Dim aTemplateProperty As New StringBuilder
        ' Metadata lines are separated by LF. Open reads only OriginalName; the Version line
        ' is written but never checked.
        aTemplateProperty.Append("Version=1")
        aTemplateProperty.Append(vbLf)
        aTemplateProperty.Append("OriginalName=")
        aTemplateProperty.Append(_originalFileName)
        ' The metadata and the template text are hashed as two separate streams, and Open
        ' removes each hash on its own.
        Dim textInformation As String = HashKeyManager.AddHashToString(aTemplateProperty.ToString)
        Dim returnValue As Integer = Bdata2.dStmSave(storageHandle, streamPrefix, textInformation, textInformation.Length)
        If returnValue <> 0 Then
            Return returnValue
        End If

        'Write Template
        textInformation = HashKeyManager.AddHashToString(_template)
        ' The template stream name is the prefix plus -template, for example Run-template;
        ' Open uses the same names.
        returnValue = Bdata2.dStmSave(storageHandle, streamPrefix & "-template", textInformation, textInformation.Length)
        If returnValue <> 0 Then
            Return returnValue
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Reads an template from an existing stream.
    ''' </summary>
    ''' <param name="storageHandle">Working storage file handle</param>
    ''' <param name="streamPrefix">Stream prefix {Run / Evaluation}</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Open(ByVal storageHandle As Integer, ByVal streamPrefix As String, _
        ByVal performHashVerification As Boolean) As Integer

        'Read the properties of this version from the file
        Dim size As Integer
        Dim returnValue As Integer = Bdata2.dStmGetSize(storageHandle, streamPrefix, size)
        Dim buffer As String = Space(size + 2)
        returnValue = Bdata2.dStmLoad(storageHandle, streamPrefix, buffer, buffer.Length, size)
        If returnValue <> 0 Then
            Return returnValue
        End If

        ' Trimmed to the loaded size, which drops the two extra characters allocated above.
        buffer = buffer.Substring(0, size)
        buffer = HashKeyManager.RemoveHashFromString(buffer, performHashVerification)
        Dim keys() As String = buffer.Split(vbLf.ToCharArray)

        For Each item As String In keys

            ' Every metadata line must contain '='. A line without one makes aItem(1) throw,
            ' and a value may itself hold '=' since only the first '=' splits the line.
            Dim aItem() As String = item.Split(New Char() {CChar("=")}, 2)
            Dim key As String = aItem(0)
            Dim data As String = aItem(1)

            Select Case key.ToUpper()
                Case "OriginalName".ToUpper()
                    _originalFileName = data
            End Select

        Next


        'Read template
        returnValue = Bdata2.dStmGetSize(storageHandle, streamPrefix & "-template", size)
        _template = Space(size + 2)
        returnValue = Bdata2.dStmLoad(storageHandle, streamPrefix & "-template", _template, _template.Length, size)
        If returnValue <> 0 Then
            Return returnValue
        End If

        _template = _template.Substring(0, size)
        _template = HashKeyManager.RemoveHashFromString(_template, performHashVerification)

        ' An empty template is not parsed, so AllowPublish, TypeName, TemplateExtension and
        ' the preview keep their current values.
        If _template.Length > 0 Then
            ParseTemplateInformation()
        End If

        Return 0

    End Function

#End Region


    ''' <summary>
    ''' Reads the template from file.
    ''' </summary>
    ''' <param name="templateFileName">Template file name</param>
    ''' <remarks></remarks>
    Friend Sub LoadFromFile(ByVal templateFileName As String)

        'Fill up the template
        Dim aStreamReader As StreamReader = Nothing
        Try
            aStreamReader = New StreamReader(templateFileName, System.Text.Encoding.GetEncoding(1252))
            _template = aStreamReader.ReadToEnd()
        Finally
            If aStreamReader IsNot Nothing Then
                aStreamReader.Close()
            End If
        End Try

        _originalFileName = templateFileName
        ParseTemplateInformation()

    End Sub
    ''' <summary>
    ''' Sets the current properties of the template.
    ''' </summary>
    ''' <param name="template"></param>
    ''' <param name="preview"></param>
    ''' <param name="originalFileName"></param>
    ''' <remarks>Typically called internaly from the BDK to setup an template.</remarks>
    Friend Sub SetTemplate(ByVal template As String, ByVal preview As String, ByVal originalFileName As String)
        ' Nothing is parsed here, so AllowPublish, TypeName and TemplateExtension keep their
        ' earlier values.
        _template = template
        _htmlPreview = preview
        _originalFileName = originalFileName
    End Sub

#Region " Xml parsing "
    ''' <summary>
    ''' Extracts general template information from the template.
    ''' </summary>
    ''' <remarks>Only xml templates are parsed, other templates are handled silently.</remarks>
    Private Sub ParseTemplateInformation()
        Dim properties As XmlNode
        Dim xmlDoc As New XmlDocument()
        ' With no resolver, external DTDs and entities referenced by the template are not
        ' fetched while loading.
        xmlDoc.XmlResolver = Nothing
        Try
            'Load template XML code to XmlDocument.
            xmlDoc.LoadXml(_template)
            ' Properties are looked for under xmlBagCollection first, then under
            ' EvaluationMethod.
            properties = xmlDoc.SelectSingleNode("xmlBagCollection/Properties")
            If properties Is Nothing Then
                'Try for evaluation method
                properties = xmlDoc.SelectSingleNode("EvaluationMethod/Properties")
            End If
        Catch
            ' Text that is not XML is kept as an opaque template: it is not publishable, and
            ' TypeName falls back to the original file name.
            _allowPublish = False
            _typeName = _originalFileName
            Exit Sub
        End Try

        If properties Is Nothing Then
            _allowPublish = False
            _typeName = _originalFileName
            Exit Sub
        End If

        Dim aNode As XmlNode
        'Get AllowPublish
        aNode = properties.SelectSingleNode("AllowPublish")
        If Not aNode Is Nothing Then
            ' Any text starting with T in either case counts as true, for example True or t;
            ' everything else, including empty text, is false.
            _allowPublish = aNode.InnerText.ToUpper.StartsWith("T")
        Else
            _allowPublish = False
        End If

        'Get EvaluationMethodIsOptional
        aNode = properties.SelectSingleNode("EvaluationMethodIsOptional")
        If Not aNode Is Nothing Then
            _evaluationMethodIsOptional = aNode.InnerText.ToUpper.StartsWith("T")
        Else
            _evaluationMethodIsOptional = False
        End If

        'Get TypeName
        aNode = properties.SelectSingleNode("TypeName")
        If Not aNode Is Nothing Then
            ' Unlike the two flags, a missing TypeName, TemplateExtension or HtmlPreview node
            ' leaves the earlier value in place.
            _typeName = aNode.InnerText
        End If

        'Get TemplateExtension
        aNode = properties.SelectSingleNode("TemplateExtension")
        If Not aNode Is Nothing Then
            _templateExtension = aNode.InnerText
        End If

        'Get html presentation
        aNode = properties.SelectSingleNode("HtmlPreview")
        If Not aNode Is Nothing Then
            ' InnerText is used, so markup in the preview must be escaped or placed in CDATA
            ' within the template.
            _htmlPreview = aNode.InnerText
        End If

    End Sub

#End Region

End Class
