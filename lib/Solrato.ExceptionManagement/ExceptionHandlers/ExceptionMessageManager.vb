Imports System.IO
Imports System.Xml

Namespace ExceptionHandlers

    ''' <summary>
    ''' Reads exception messages from an assembly's .config file (the assembly file name plus
    ''' ".config", beside it):
    ''' <code>
    ''' &lt;configuration&gt;
    '''   &lt;exceptionManagement handler="Namespace.Handler, Assembly"&gt;
    '''     &lt;exception type="Namespace.SomeException"&gt;
    '''       &lt;message id="FileNotFound" caption="..." code="12" measure="..."&gt;The file {0} was not found.&lt;/message&gt;
    ''' </code>
    ''' The handler attribute is optional. A type or id with no entry gets a sentence made
    ''' from the id with the exception's arguments.
    ''' </summary>
    Public NotInheritable Class ExceptionMessageManager

        Private Shared ReadOnly _instance As New ExceptionMessageManager
        Private ReadOnly _documents As New Hashtable

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance() As ExceptionMessageManager
            Get
                Return _instance
            End Get
        End Property

        Public Function GetMessage(ByVal configFile As String, ByVal configPath As String, ByVal exceptionTypeName As String, ByVal type As String, ByVal exception As Exception) As ExceptionMessage
            Dim arguments As String() = New String() {}
            If TypeOf exception Is SolratoException Then arguments = CType(exception, SolratoException).Arguments
            Dim root As XmlElement = GetSection(Path.Combine(configPath, configFile))
            If root IsNot Nothing Then
                Dim node As XmlElement = CType(root.SelectSingleNode(String.Format("exception[@type='{0}']/message[@id='{1}']", exceptionTypeName, type)), XmlElement)
                If node IsNot Nothing Then
                    Dim message As New ExceptionMessage(Attribute(node, "caption"), node.InnerText, Attribute(node, "code"), Attribute(node, "measure"))
                    message.ReplaceInMessage(exception, arguments)
                    Return message
                End If
            End If
            Return New ExceptionMessage(Nothing, SolratoException.FormatMessage(type, arguments), Nothing, Nothing)
        End Function

        ''' <summary>The handler type named in the file, or Nothing.</summary>
        Friend Function GetHandlerTypeName(ByVal file As String) As String
            Dim root As XmlElement = GetSection(file)
            If root Is Nothing Then Return Nothing
            Return Attribute(root, "handler")
        End Function

        Private Function GetSection(ByVal file As String) As XmlElement
            SyncLock _documents
                If Not _documents.ContainsKey(file) Then
                    Dim root As XmlElement = Nothing
                    If System.IO.File.Exists(file) Then
                        Dim document As New XmlDocument
                        document.Load(file)
                        root = CType(document.SelectSingleNode("/configuration/exceptionManagement"), XmlElement)
                    End If
                    _documents(file) = root
                End If
                Return CType(_documents(file), XmlElement)
            End SyncLock
        End Function

        Private Shared Function Attribute(ByVal node As XmlElement, ByVal name As String) As String
            If Not node.HasAttribute(name) Then Return Nothing
            Return node.GetAttribute(name)
        End Function

    End Class

End Namespace
