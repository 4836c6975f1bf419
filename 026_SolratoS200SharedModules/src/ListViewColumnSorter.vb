''' <summary>
''' Orders ListViewItem objects by the text of one sub-item column, compared case-insensitively, in
''' the direction set by Order. Callers set SortColumn and Order, then hand the sorter to a
''' ListView, which calls Compare on pairs of items; while Order is None, every pair compares equal.
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer


    Private ColumnToSort As Integer
    Private OrderOfSort As System.Windows.Forms.SortOrder
    Private ObjectCompare As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        ColumnToSort = 0

        OrderOfSort = System.Windows.Forms.SortOrder.None

        ObjectCompare = New System.Collections.CaseInsensitiveComparer

    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                                            Implements System.Collections.IComparer.Compare

        Dim compareResult As Integer = 0
        Dim currentValue As Boolean = True

        Dim listviewX As System.Windows.Forms.ListViewItem
        Dim listviewY As System.Windows.Forms.ListViewItem

        listviewX = CType(x, System.Windows.Forms.ListViewItem)
        listviewY = CType(y, System.Windows.Forms.ListViewItem)

        ' Items lacking the sort column are ordered before the others.
        If (ColumnToSort > listviewX.SubItems.Count - 1) Then
            compareResult -= 1
            currentValue = False
        End If

        ' If both items lack the column, the -1 and +1 cancel to 0; under Descending the sign
        ' flips, so items lacking the column move to the end.
        If (ColumnToSort > listviewY.SubItems.Count - 1) Then
            compareResult += 1
            currentValue = False
        End If

        If (currentValue <> False) Then
            ' Text is compared as strings, so "10" sorts before "9", and "abc" equals "ABC".
            compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, _
                                                  listviewY.SubItems(ColumnToSort).Text)
        End If

        If OrderOfSort = System.Windows.Forms.SortOrder.Ascending Then
            Return compareResult
        ElseIf OrderOfSort = System.Windows.Forms.SortOrder.Descending Then
            Return (-compareResult)
        Else
            Return 0
        End If

    End Function

    Public Property SortColumn() As Integer
        Get
            Return ColumnToSort
        End Get
        Set(ByVal value As Integer)
            ColumnToSort = value
        End Set
    End Property

    Public Property Order() As System.Windows.Forms.SortOrder
        Get
            Return OrderOfSort
        End Get
        Set(ByVal value As System.Windows.Forms.SortOrder)
            OrderOfSort = value
        End Set
    End Property

End Class
