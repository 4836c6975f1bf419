' Loads message definitions from the XML file in the program folder on the first lookup and turns
' each lookup into a new Message. GetMessageText and both ShowDialog overloads that take a group
' and id follow the same path: fetch the Message, fill its placeholders with ReplaceInText, then
' return the text or show it in a message box. The XML document is created once and kept by the
' single shared instance. If the file is absent, the document stays empty, so every lookup falls
' back to a sentence built from the id.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' The program's messages, read from Messages.xml in the program folder:
''' <code>
''' &lt;messages&gt;
'''   &lt;group name="DipCheckMessages"&gt;
'''     &lt;message id="LedSetNotExisting" caption="DipCheck" buttons="OK" icon="Exclamation" defaultButton="Button1"&gt;The LED set does not exist.&lt;/message&gt;
''' </code>
''' Attributes left out take OK, Information, Button1 and the caption "Solrato". A group or id
''' that the file lacks gives a sentence made from the id.
''' </summary>
Public NotInheritable Class MessageManager

    Private Const _FILE_NAME As String = "Messages.xml"
    ''' <summary>
    ''' Created when the type is first used; the private constructor leaves Instance as the only way
    ''' to reach it.
    ''' </summary>
    Private Shared ReadOnly _instance As New MessageManager
    Private _messages As XmlDocument

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As MessageManager
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>A new Message for the id; the caller may fill in arguments with ReplaceInText.</summary>
    Public Function GetMessage(ByVal group As String, ByVal id As String) As Message
        Dim node As XmlElement = FindMessage(group, id)
        If node Is Nothing Then
            Return New Message(Sentence(id), "Solrato", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, String.Empty)
        End If
        ' Enum.Parse matches member names case-sensitively and throws ArgumentException for a
        ' value that names no member. The help topic is always empty here.
        Return New Message(node.InnerText, Attribute(node, "caption", "Solrato"), _
            CType([Enum].Parse(GetType(MessageBoxButtons), Attribute(node, "buttons", "OK")), MessageBoxButtons), _
            CType([Enum].Parse(GetType(MessageBoxIcon), Attribute(node, "icon", "Information")), MessageBoxIcon), _
            CType([Enum].Parse(GetType(MessageBoxDefaultButton), Attribute(node, "defaultButton", "Button1")), MessageBoxDefaultButton), _
            String.Empty)
    End Function

    Public Function GetMessageText(ByVal group As String, ByVal id As String, ByVal ParamArray arguments() As Object) As String
        Dim message As Message = GetMessage(group, id)
        message.ReplaceInText(arguments)
        Return message.Text
    End Function

    Public Function ShowDialog(ByVal owner As Object, ByVal group As String, ByVal id As String, ByVal ParamArray arguments() As Object) As DialogResult
        Dim message As Message = GetMessage(group, id)
        message.ReplaceInText(arguments)
        Return ShowDialog(owner, message)
    End Function

    Public Function ShowDialog(ByVal owner As Object, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal helpTopic As String) As DialogResult
        Return ShowDialog(owner, New Message(text, caption, buttons, icon, defaultButton, helpTopic))
    End Function

    Public Function ShowDialog(ByVal owner As Object, ByVal message As Message) As DialogResult
        ' An owner that is not an IWin32Window, including Nothing, becomes Nothing, so the box is
        ' shown without an owner window.
        Return MessageBox.Show(TryCast(owner, IWin32Window), message.Text, message.Caption, message.Buttons, message.Icon, message.DefaultButton)
    End Function

    Private Function FindMessage(ByVal group As String, ByVal id As String) As XmlElement
        ' Only the creation and loading of the document is locked, so concurrent first calls load
        ' the file once; after that _messages is never replaced.
        SyncLock Me
            If _messages Is Nothing Then
                _messages = New XmlDocument
                Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _FILE_NAME)
                If System.IO.File.Exists(file) Then _messages.Load(file)
            End If
        End SyncLock
        ' Scans every message in document order and compares id and group name case-sensitively;
        ' with duplicate pairs, the first one wins.
        For Each node As XmlElement In _messages.SelectNodes("/messages/group/message")
            If node.GetAttribute("id") = id AndAlso CType(node.ParentNode, XmlElement).GetAttribute("name") = group Then Return node
        Next
        Return Nothing
    End Function

    Private Shared Function Attribute(ByVal node As XmlElement, ByVal name As String, ByVal defaultValue As String) As String
        If node.HasAttribute(name) Then Return node.GetAttribute(name)
        Return defaultValue
    End Function

    ''' <summary>"NoConnectionWithInstrument" gives "No connection with instrument."</summary>
    Private Shared Function Sentence(ByVal id As String) As String
        ' Underscores become spaces, then a space is put between a lowercase letter or digit and
        ' an uppercase one, and before the last capital of an acronym. For example, "LEDSet" gives
        ' "LED Set", which is finally returned as "Led set.".
        Dim text As String = Regex.Replace(id.Replace("_", " "), "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ").Trim()
        ' An empty or underscore-only id gives an empty string without a period, and the Substring
        ' calls below are never reached with no characters.
        If text.Length = 0 Then Return text
        Return text.Substring(0, 1).ToUpper() & text.Substring(1).ToLower() & "."
    End Function

End Class
