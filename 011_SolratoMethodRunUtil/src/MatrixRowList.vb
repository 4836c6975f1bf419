''' <summary>
''' Keeps the rows of a matrix in step with its columns. Adding or inserting a row grows this list
''' by one row, fills that row with one Nothing item per column, then gives each of the row's items
''' to the matching column at the same position.
''' </summary>
Public Class MatrixRowList
    Inherits MatrixBaseList

    Public Sub New(ByVal updateItemReferenceCallback As MatrixArrayList.UpdateItemReferenceDelegate)
        MyBase.New(updateItemReferenceCallback)
    End Sub

    Default Public Shadows ReadOnly Property Row(ByVal index As Integer) As MatrixArrayList
        Get
            Return Me.Item(index)
        End Get
    End Property

    Public Shadows ReadOnly Property Count() As Integer
        Get
            ' Counts the underlying Items directly, shadowing the base Count.
            Return Items.Count
        End Get
    End Property

    Friend Sub AddRow(ByVal columns As MatrixColumnList)
        Dim i As Integer
        Me.Expand(1)
        ' Expand(1) with no index is read back from the last position, so the new row is taken as
        ' appended.
        Dim newRow As MatrixArrayList = CType(Items.Item(Items.Count - 1), MatrixArrayList)

        For i = 0 To columns.Count - 1
            newRow.Add(Nothing)
        Next

        ' Runs to newRow.Count, not columns.Count, so every item in the row needs a matching
        ' columns(i). With zero columns, nothing is added.
        For i = 0 To newRow.Count - 1
            columns(i).Add(newRow.Item(i))
        Next
    End Sub

    Friend Sub InsertRow(ByVal index As Integer, ByVal columns As MatrixColumnList)
        Dim i As Integer
        Me.Expand(1, index)
        Dim newRow As MatrixArrayList = CType(Items.Item(index), MatrixArrayList)

        For i = 0 To columns.Count - 1
            newRow.Add(Nothing)
        Next

        For i = 0 To newRow.Count - 1
            ' Inserting at the same index in every column keeps position index matching between
            ' rows and columns.
            columns(i).Insert(index, newRow.Item(i))
        Next
    End Sub
End Class
