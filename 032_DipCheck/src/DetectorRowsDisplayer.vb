''' <summary>
''' Puts the rows read from the instrument into the detector view. A page is one read of the
''' image: rows that a page leaves out are shown as unread (-1) when the page ends.
''' </summary>
Public Class DetectorRowsDisplayer

    Private _view As DetectorViewUserControl
    Private _rowsOfPage As New List(Of Short)

    Public Sub New(ByVal view As DetectorViewUserControl)
        _view = view
    End Sub

    ''' <summary>
    ''' Sizes the view to the settings' logical rows and pixels, every cell unread.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub Clear(ByVal settings As DipSettings)
        _view.NumberOfRows = CShort(settings.LogicalRowMax)
        _view.NumberOfPixels = CShort(settings.Pixels)
        For row As Short = 0 To CShort(_view.NumberOfRows - 1)
            SetUnread(row)
        Next
        _rowsOfPage.Clear()
    End Sub

    Public Sub BeginPage()
        _rowsOfPage.Clear()
    End Sub

    Public Sub EndPage()
        For row As Short = 0 To CShort(_view.NumberOfRows - 1)
            If Not _rowsOfPage.Contains(row) Then SetUnread(row)
        Next
        _view.Refresh()
    End Sub

    ''' <summary>
    ''' data holds the row's values separated as the view's Separator says.
    ''' </summary>
    Public Sub DisplayRow(ByVal row As Short, ByVal data As String)
        _view.SetRowData(row, data)
        _rowsOfPage.Add(row)
    End Sub

    Private Sub SetUnread(ByVal row As Short)
        _view.SetRowData(row, String.Join(_view.Separator, Enumerable.Repeat("-1", _view.NumberOfPixels)))
    End Sub
End Class
