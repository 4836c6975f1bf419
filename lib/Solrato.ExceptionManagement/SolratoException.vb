Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions

''' <summary>
''' Base of the program's exceptions. Type names what went wrong (usually the name of a member
''' of the thrower's exception type enumeration) and Arguments carry the values that fill in
''' the message.
''' </summary>
<Serializable()> _
Public Class SolratoException
    Inherits ApplicationException

    Private _type As String
    Private _arguments As String()
    Private _level As log4net.Core.Level = log4net.Core.Level.Error

    Public Sub New()
        Me.New(String.Empty, New String() {}, Nothing)
    End Sub

    Public Sub New(ByVal type As String)
        Me.New(type, New String() {}, Nothing)
    End Sub

    Public Sub New(ByVal exception As Exception)
        Me.New(exception.GetType().Name, New String() {exception.Message}, exception)
    End Sub

    Public Sub New(ByVal type As String, ByVal innerException As Exception)
        Me.New(type, New String() {}, innerException)
    End Sub

    Public Sub New(ByVal type As String, ByVal arguments As String())
        Me.New(type, arguments, Nothing)
    End Sub

    Public Sub New(ByVal type As String, ByVal level As log4net.Core.Level)
        Me.New(type, New String() {}, Nothing)
        _level = level
    End Sub

    Public Sub New(ByVal type As String, ByVal arguments As String(), ByVal innerException As Exception)
        MyBase.New(type, innerException)
        _type = type
        _arguments = arguments
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _type = info.GetString("Type")
        _arguments = CType(info.GetValue("Arguments", GetType(String())), String())
    End Sub

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Type", _type)
        info.AddValue("Arguments", _arguments)
    End Sub

    Public ReadOnly Property Type() As String
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property Arguments() As String()
        Get
            If _arguments Is Nothing Then Return New String() {}
            Return _arguments
        End Get
    End Property

    Protected Property MyArguments() As String()
        Get
            Return _arguments
        End Get
        Set(ByVal value As String())
            _arguments = value
        End Set
    End Property

    ''' <summary>The log level LogException writes this exception at.</summary>
    Public ReadOnly Property Level() As log4net.Core.Level
        Get
            Return _level
        End Get
    End Property

    ''' <summary>
    ''' The type as a sentence with the arguments filled in: "{n}" places take argument n, and
    ''' arguments without a place follow after a colon. "FileNotFound" with "a.txt" gives
    ''' "File not found: a.txt".
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return FormatMessage(_type, Arguments)
        End Get
    End Property

    Friend Shared Function FormatMessage(ByVal text As String, ByVal arguments As String()) As String
        If text Is Nothing Then text = String.Empty
        If text.Length > 0 AndAlso Not text.Contains(" ") AndAlso Not text.Contains("{") Then
            ' An identifier such as "FileNotFound" or "File_not_found" becomes a sentence.
            text = Regex.Replace(text.Replace("_", " "), "(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " ").Trim()
            text = text.Substring(0, 1).ToUpper() & text.Substring(1).ToLower()
        End If
        Dim unused As New List(Of String)
        For i As Integer = 0 To arguments.Length - 1
            Dim place As String = "{" & i.ToString() & "}"
            If text.Contains(place) Then
                text = text.Replace(place, arguments(i))
            ElseIf arguments(i) IsNot Nothing Then
                unused.Add(arguments(i))
            End If
        Next
        If unused.Count > 0 Then text &= ": " & String.Join(", ", unused.ToArray())
        Return text
    End Function

End Class
