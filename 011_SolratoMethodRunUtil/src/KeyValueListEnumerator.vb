' Walks a KeyValueList by position and yields each pair through the list's integer indexer as a
' DictionaryEntry. It serves as its own enumerable by returning itself, so every For Each over one
' instance shares a single cursor.
Imports System.Collections

Public Class KeyValueListEnumerator
    Implements IEnumerator, IEnumerable

    Private _collection As KeyValueList
    Private _currentIndex As Integer

    Public Sub New(ByVal collection As KeyValueList)
        _collection = collection
        Me.Reset()
    End Sub

    Public Sub Reset() Implements IEnumerator.Reset
        _currentIndex = -1
    End Sub

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        _currentIndex = _currentIndex + 1
        If _currentIndex >= _collection.Count Then
            Return False
        Else
            Return True
        End If
    End Function

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Before the first MoveNext or after the end, the index is out of range and the
            ' indexer throws.
            Return _collection(_currentIndex)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me
    End Function
End Class
