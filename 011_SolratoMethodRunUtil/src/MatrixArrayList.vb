' Wraps an ArrayList as one row or column of a matrix. Reads go straight to the inner list, but
' the public Item setter stores nothing itself: it passes the list, index and value to the
' callback supplied at construction. The callback can write through InternalSetItem, which
' bypasses it. Add, Insert and RemoveAt are Friend, so only code in the same assembly can change
' the line's length.
Imports System.Collections
Public Class MatrixArrayList
    Implements ICollection

#Region " Fields "
    Private _arrayList As ArrayList
    ''' <summary>
    ''' Invoked on every public Item set; if it is Nothing, setting a value throws.
    ''' </summary>
    Private _updateItemReference As UpdateItemReferenceDelegate
#End Region

    Public Sub New(ByVal updateItemReferenceCallback As UpdateItemReferenceDelegate)
        _updateItemReference = updateItemReferenceCallback
        _arrayList = New ArrayList
    End Sub

#Region " ArrayList facade "
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return _arrayList.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return _arrayList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return _arrayList.SyncRoot
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As Object
        Get
            Return _arrayList.Item(index)
        End Get
        Set(ByVal Value As Object)
            ' The value reaches _arrayList only if the callback writes it back, for example
            ' through InternalSetItem.
            _updateItemReference.Invoke(Me, index, Value)
        End Set
    End Property

    ''' <summary>
    ''' Writes directly to the inner list without triggering the callback.
    ''' </summary>
    Friend Property InternalSetItem(ByVal index As Integer) As Object
        Get
            Return _arrayList.Item(index)
        End Get
        Set(ByVal Value As Object)
            _arrayList.Item(index) = Value
        End Set
    End Property

    Public Function GetEnumerator() As IEnumerator Implements ICollection.GetEnumerator
        ' Enumerates the inner list directly; changing the list during enumeration invalidates the
        ' enumerator, as ArrayList does.
        Return _arrayList.GetEnumerator
    End Function

    Friend Sub Add(ByVal value As Object)
        _arrayList.Add(value)
    End Sub

    Friend Sub Insert(ByVal index As Integer, ByVal value As Object)
        _arrayList.Insert(index, value)
    End Sub

    Friend Sub RemoveAt(ByVal index As Integer)
        _arrayList.RemoveAt(index)
    End Sub

    Private Sub System_Collections_ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        _arrayList.CopyTo(array, index)
    End Sub
#End Region

    Public Delegate Sub UpdateItemReferenceDelegate(ByVal updatedList As MatrixArrayList, ByVal index As Integer, ByVal newItem As Object)
End Class
