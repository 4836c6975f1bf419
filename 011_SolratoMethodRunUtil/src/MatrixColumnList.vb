' Column side of a matrix. It keeps _columnNames aligned position by position with the column
' lines. Adding or inserting a column creates a line with one Nothing cell per existing row, then
' adds a matching cell to each row at the same column position. The name list receives "" or the
' given name at that position. RemoveAt removes both the line and its name.
Imports System.Collections
Public Class MatrixColumnList
    Inherits MatrixBaseList
    Private _columnNames As ArrayList

    Public Sub New(ByVal updateItemReferenceCallback As MatrixArrayList.UpdateItemReferenceDelegate)
        MyBase.New(updateItemReferenceCallback)
        _columnNames = New ArrayList
    End Sub

    Default Public Shadows ReadOnly Property Column(ByVal index As Integer) As MatrixArrayList
        Get
            Return Me.Item(index)
        End Get
    End Property

    Public Shadows ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property ColumnName(ByVal index As Integer) As String
        Get
            Return CStr(_columnNames.Item(index))
        End Get
    End Property

    Friend Overloads Sub AddColumn(ByVal rows As MatrixRowList)
        Dim i As Integer
        Me.Expand(1)
        ' After Expand(1), the new column is the last item.
        Dim col As MatrixArrayList = CType(Me.Items.Item(Items.Count - 1), MatrixArrayList)

        For i = 0 To rows.Count - 1
            col.Add(Nothing)
        Next

        ' col.Count equals rows.Count here. For example, 3 rows of 2 cells each give a column of 3
        ' Nothing cells, and each row grows to 3 cells.
        For i = 0 To col.Count - 1
            rows(i).Add(col.Item(i))
        Next

        _columnNames.Add("")
    End Sub

    Friend Overloads Sub AddColumn(ByVal rows As MatrixRowList, ByVal name As String)
        AddColumn(rows)
        _columnNames.Item(_columnNames.Count - 1) = name
    End Sub

    Friend Overloads Sub InsertColumn(ByVal index As Integer, ByVal rows As MatrixRowList)
        Dim i As Integer
        Me.Expand(1, index)
        Dim col As MatrixArrayList = CType(Me.Items.Item(index), MatrixArrayList)

        For i = 0 To rows.Count - 1
            col.Add(Nothing)
        Next

        For i = 0 To col.Count - 1
            ' The column index doubles as the position within each row, so index must not exceed
            ' any row's Count.
            rows(i).Insert(index, col.Item(i))
        Next
        _columnNames.Insert(index, "")
    End Sub

    Friend Overloads Sub InsertColumn(ByVal index As Integer, ByVal rows As MatrixRowList, ByVal name As String)
        InsertColumn(index, rows)
        _columnNames.Item(index) = name
    End Sub

    ''' <summary>
    ''' Returns the first column with that name, or -1. Unnamed columns all hold "", so looking up
    ''' "" finds the first of them.
    ''' </summary>
    Friend Function IndexOf(ByVal name As String) As Integer
        Return _columnNames.IndexOf(name)
    End Function

    Friend Shadows Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _columnNames.RemoveAt(index)
    End Sub
End Class
