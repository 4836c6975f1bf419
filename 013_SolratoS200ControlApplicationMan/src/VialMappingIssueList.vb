'---
' List of vial mapping issues
'---
Public Class VialMappingIssueList : Implements System.Collections.IEnumerable
  ''' <summary>
  ''' Issues are kept in the order they were added; the indexer and the enumerator both read this
  ''' list.
  ''' </summary>
  Private _arrayList As System.Collections.ArrayList = New System.Collections.ArrayList

  Public ReadOnly Property Count() As Integer
    Get
      Return _arrayList.Count
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal index As Integer) As VialMappingIssue
    Get
      ' An index outside 0 to Count - 1 raises the ArrayList's out-of-range exception.
      Return CType(_arrayList(index), VialMappingIssue)
    End Get
  End Property

  Public Sub Add(ByVal issue As VialMappingIssue)
    _arrayList.Add(issue)
  End Sub

  Public Sub Clear()
    ' Clear swaps in a new list instead of emptying this one, so an enumerator taken earlier still
    ' walks the old items.
    _arrayList = New System.Collections.ArrayList
  End Sub

  Public Function IsEmpty() As Boolean
    Return _arrayList.Count = 0
  End Function

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return _arrayList.GetEnumerator
  End Function

End Class
