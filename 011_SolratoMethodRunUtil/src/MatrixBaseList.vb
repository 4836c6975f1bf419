' Base for the row and column lists. It holds an ArrayList of MatrixArrayList lines, and every
' line is built with the same update callback that the subclass constructor passes in. Expand only
' creates empty lines; subclasses then fill each new line to match the crossing dimension.
Imports System.Collections
Public MustInherit Class MatrixBaseList
    Private myItems As ArrayList
    Private _updateItemReference As MatrixArrayList.UpdateItemReferenceDelegate

    Protected Sub New(ByVal updateItemReferenceCallback As MatrixArrayList.UpdateItemReferenceDelegate)
        _updateItemReference = updateItemReferenceCallback
        myItems = New ArrayList
    End Sub

    Default Protected ReadOnly Property Item(ByVal index As Integer) As MatrixArrayList
        Get
            Return CType(myItems.Item(index), MatrixArrayList)
        End Get
    End Property

    Protected ReadOnly Property Items() As ArrayList
        Get
            Return myItems
        End Get
    End Property

    Protected Sub Expand(ByVal space As Integer)
        Dim i As Integer
        For i = 1 To space
            myItems.Add(New MatrixArrayList(_updateItemReference))
        Next
    End Sub

    ''' <summary>
    ''' Each pass inserts at the same index. For example, with space 3 the new lines occupy
    ''' index..index+2, and existing lines from index onward shift right by 3.
    ''' </summary>
    Protected Sub Expand(ByVal space As Integer, ByVal index As Integer)
        Dim i As Integer
        For i = 1 To space
            myItems.Insert(index, New MatrixArrayList(_updateItemReference))
        Next
    End Sub

    Protected Sub Insert(ByVal index As Integer, ByVal item As MatrixArrayList)
        myItems.Insert(index, item)
    End Sub

    ''' <summary>
    ''' ArrayList.IndexOf uses Equals, which MatrixArrayList does not override, so a line is found
    ''' by reference.
    ''' </summary>
    Friend Function IndexOf(ByVal value As Object) As Integer
        Return myItems.IndexOf(value)
    End Function

    Friend Sub RemoveAt(ByVal index As Integer)
        myItems.RemoveAt(index)
    End Sub

End Class
