Imports System.Collections
''' <summary>
''' Two-dimensional table kept as row lists and column lists that hold the same cells. Every write,
''' through Item or through a row or column, updates both.
''' </summary>
Public Class ItemMatrix
    Private _rows As MatrixRowList
    Private _columns As MatrixColumnList

    Public Sub New()
        _rows = New MatrixRowList(AddressOf UpdateItemReference)
        _columns = New MatrixColumnList(AddressOf UpdateItemReference)
    End Sub

    Public ReadOnly Property Rows() As MatrixRowList
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property Columns() As MatrixColumnList
        Get
            Return _columns
        End Get
    End Property

    Default Public Property Item(ByVal row As Integer, ByVal column As Integer) As Object
        Get
            Return _rows(row)(column)
        End Get
        Set(ByVal value As Object)
            _rows(row).InternalSetItem(column) = value
            _columns(column).InternalSetItem(row) = value
        End Set
    End Property

    ''' <summary>
    ''' Index of the first column with that name, or -1.
    ''' </summary>
    Public Function ColumnIndexByName(ByVal name As String) As Integer
        Return _columns.IndexOf(name)
    End Function

    ''' <summary>
    ''' A new list of the column names in column order.
    ''' </summary>
    Public Function GetIndexColumnNameMap() As ArrayList
        Dim names As New ArrayList
        For i As Integer = 0 To _columns.Count - 1
            names.Add(_columns.ColumnName(i))
        Next
        Return names
    End Function

    Public Sub AddRow()
        _rows.AddRow(_columns)
    End Sub

    Public Sub InsertRow(ByVal index As Integer)
        _rows.InsertRow(index, _columns)
    End Sub

    Public Sub RemoveRow(ByVal index As Integer)
        _rows.RemoveAt(index)
        For i As Integer = 0 To _columns.Count - 1
            _columns(i).RemoveAt(index)
        Next
    End Sub

    Public Sub AddColumn(ByVal name As String)
        _columns.AddColumn(_rows, name)
    End Sub

    Public Sub RemoveColumn(ByVal name As String)
        Dim index As Integer = _columns.IndexOf(name)
        _columns.RemoveAt(index)
        For i As Integer = 0 To _rows.Count - 1
            _rows(i).RemoveAt(index)
        Next
    End Sub

    Private Sub UpdateItemReference(ByVal updatedList As MatrixArrayList, ByVal index As Integer, ByVal newItem As Object)
        Dim row As Integer = CType(_rows, MatrixBaseList).IndexOf(updatedList)
        If row >= 0 Then
            Me(row, index) = newItem
        Else
            Me(index, CType(_columns, MatrixBaseList).IndexOf(updatedList)) = newItem
        End If
    End Sub
End Class
