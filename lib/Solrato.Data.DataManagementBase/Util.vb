Imports Solrato.ExceptionManagement

Public Class Util

    ''' <summary>
    ''' Converts a fixed-length buffer filled by the engine to a string: the text up to the first
    ''' null character, or the whole buffer without trailing blanks when it holds none.
    ''' </summary>
    Public Shared Function Convert2BasicString(ByVal buffer As String) As String
        If buffer Is Nothing Then Return ""
        Dim i As Integer = buffer.IndexOf(ControlChars.NullChar)
        If i >= 0 Then Return buffer.Substring(0, i)
        Return buffer.TrimEnd(" "c)
    End Function

End Class

''' <summary>A failure of the result-file engine; BDataError holds the engine's return code.</summary>
Public Class BDataException
    Inherits SolratoException

    Private _bDataError As Integer

    Public Sub New(ByVal type As BDataExceptionType, ByVal bDataError As Integer)
        MyBase.New(type.ToString(), New String() {bDataError.ToString()})
        _bDataError = bDataError
    End Sub

    Public Shadows ReadOnly Property Type() As BDataExceptionType
        Get
            Return CType([Enum].Parse(GetType(BDataExceptionType), MyBase.Type), BDataExceptionType)
        End Get
    End Property

    Public ReadOnly Property BDataError() As Integer
        Get
            Return _bDataError
        End Get
    End Property

End Class

''' <summary>
''' Items kept in insertion order and found by key (without case) or by position. Enumerating
''' gives the items.
''' </summary>
Public MustInherit Class ItemCollectionBase
    Implements IEnumerable

    Protected ReadOnly _items As New OrderedDictionary(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Public Function ContainsKey(ByVal key As String) As Boolean
        Return _items.Contains(key)
    End Function

    Default Public ReadOnly Property Item(ByVal key As String) As Object
        Get
            Return _items(key)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            Return _items(index)
        End Get
    End Property

    Protected Sub Add(ByVal key As String, ByVal item As Object)
        _items.Add(key, item)
    End Sub

    Protected Sub Remove(ByVal key As String)
        _items.Remove(key)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.Values.GetEnumerator()
    End Function

End Class
