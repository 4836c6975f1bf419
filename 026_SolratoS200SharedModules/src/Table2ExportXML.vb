' Turns a rectangular range of a Syncfusion grid into tab-separated text and wraps a table's name,
' column names, row names and a data string into one XML element. Both Grid2String overloads run
' the same loop over the range: each visible row becomes one line of visible cells joined by tabs,
' and lines are joined by line feeds. The overloads differ only in how a cell is judged numeric.
' Table2XML works on its own and takes the data as a ready string.
Imports System.Xml
Imports Solrato.XmlManagement
Imports Syncfusion.Windows.Forms.Grid

Public Class Table2ExportXML

    ' ----------------------------------------------------------------------------
    ' Method  : string Grid2String(Syncfusion.Windows.Forms.Grid.GridDataBoundGrid grid, int startRow, int startColumn, int endRow, int endColumn)
    ' Descripton : Receive the string value from table. The string value contains the specified row and column in the table.
    ' Argument: 
    '          grid - table
    '          startRow - The first row index
    '          startColumn - The first column index
    '          endRow - The ending row index
    '          endColumn - The ending column index
    ' Return     : The string value from the table
    ' ----------------------------------------------------------------------------
    Overloads Public Shared Function Grid2String(ByVal grid As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid, _
        ByVal startRow As Integer, _
        ByVal startColumn As Integer, _
        ByVal endRow As Integer, _
        ByVal endColumn As Integer) As String

        ' temp collects the current row's text, and firstCol decides whether a tab goes before the
        ' next cell, so a row of n visible cells gets n-1 tabs.
        Dim temp As String = ""
        Dim firstCol As Boolean = True
        Dim record As String = ""
        For i As Integer = startRow To endRow
            If Not grid.Model.Rows.Hidden(i) Then
                For j As Integer = startColumn To endColumn
                    If Not grid.Model.Cols.Hidden(j) Then
                        ' The numeric test uses the cell's declared value type. Doubles are
                        ' written with the invariant culture, so 1234.5 always becomes "1234.5"
                        ' whatever the user's locale; other cells use their displayed
                        ' FormattedText.
                        If grid(i, j).CellValueType Is GetType(Double) Then
                            If grid(i, j).Text.Length > 0 Then
                                If firstCol Then
                                    temp = (CType(grid(i, j).CellValue, Double).ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
                                Else
                                    temp = temp & vbTab & (CType(grid(i, j).CellValue, Double).ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
                                End If
                            Else
                                ' An empty numeric cell writes no value but still adds its
                                ' separator, so later cells keep their column position. For the
                                ' row (empty, 2, 3) the result is tab, 2, tab, 3, because firstCol
                                ' is cleared even for the empty first cell.
                                If Not firstCol Then temp = temp & vbTab
                            End If
                        Else
                            If firstCol Then
                                temp = grid(i, j).FormattedText
                            Else
                                temp = temp & vbTab & grid(i, j).FormattedText
                            End If
                        End If
                        firstCol = False
                    End If
                Next j
                ' Rows are joined with a bare line feed. If the first visible rows give empty
                ' text, record stays empty, so those rows are dropped rather than kept as blank
                ' lines. A range with no visible rows, or with startRow greater than endRow,
                ' returns "".
                If record.Length = 0 Then
                    record = temp
                Else
                    record = record & vbLf & temp
                End If
                ' The per-row state must be reset here; otherwise the next row would carry on the
                ' previous row's text.
                temp = ""
                firstCol = True
            End If
        Next i

        Return record

    End Function

    ''' <summary>
    ''' Same output as the overload above, but for a GridControl.
    ''' </summary>
    Overloads Public Shared Function Grid2String(ByVal grid As Syncfusion.Windows.Forms.Grid.GridControl, _
            ByVal startRow As Integer, _
            ByVal startColumn As Integer, _
            ByVal endRow As Integer, _
            ByVal endColumn As Integer) As String

        Dim temp As String = ""
        Dim firstCol As Boolean = True
        Dim record As String = ""
        For i As Integer = startRow To endRow
            If Not grid.Model.Rows.Hidden(i) Then
                For j As Integer = startColumn To endColumn
                    If Not grid.Model.Cols.Hidden(j) Then
                        ' Unlike the data-bound overload, this test checks the runtime type of the
                        ' stored value. A number stored as text therefore goes out through
                        ' FormattedText.
                        If TypeOf (grid(i, j).CellValue) Is Double Then
                            If grid(i, j).Text.Length > 0 Then
                                If firstCol Then
                                    temp = (CType(grid(i, j).CellValue, Double).ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
                                Else
                                    temp = temp & vbTab & (CType(grid(i, j).CellValue, Double).ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
                                End If
                            Else
                                If Not firstCol Then temp = temp & vbTab
                            End If
                        Else
                            If firstCol Then
                                temp = grid(i, j).FormattedText
                            Else
                                temp = temp & vbTab & grid(i, j).FormattedText
                            End If
                        End If
                        firstCol = False
                    End If
                Next j
                If record.Length = 0 Then
                    record = temp
                Else
                    record = record & vbLf & temp
                End If
                temp = ""
                firstCol = True
            End If
        Next i

        Return record

    End Function

    ' ----------------------------------------------------------------------------
    ' Method  : XmlElement Table2XML(string name, StringCollection columns, StringCollection rows, string data)
    ' Descripton : Build an XML element holding the table name, its column and row names and its data.
    ' Argument: 
    '          name - table name
    '          columns - columns
    '          rows - rows
    '          data - data
    ' Return     : XmlElement
    ' ----------------------------------------------------------------------------
    Public Shared Function Table2XML(ByVal name As String, ByVal columns As System.Collections.Specialized.StringCollection, ByVal rows As System.Collections.Specialized.StringCollection, ByVal data As String) As XmlElement
        Dim columncount As Integer = 0
        Dim rowcount As Integer = 0
        ' The result is a Table element whose Name attribute holds the table name.
        Dim xmlSec As New XmlSection("<Table></Table>")
        xmlSec.AddAttribute("Name", name)

        ' A Nothing collection adds no children. Otherwise the children are numbered from 1 in
        ' enumeration order, so columns {"A","B"} give Column1=A and Column2=B; rows are handled
        ' the same way as Row1, Row2 and so on.
        If Not columns Is Nothing Then
            Dim ptr As System.Collections.Specialized.StringEnumerator = columns.GetEnumerator
            Do While ptr.MoveNext
                Dim columnname As String = ptr.Current
                columncount = columncount + 1
                xmlSec.AddChildNode("Column" & columncount, columnname, XmlSectionValueNodeType.String)
            Loop
        End If

        If Not rows Is Nothing Then
            Dim ptr As System.Collections.Specialized.StringEnumerator = rows.GetEnumerator
            Do While ptr.MoveNext
                Dim rowname As String = ptr.Current
                rowcount = rowcount + 1
                xmlSec.AddChildNode("Row" & rowcount, rowname, XmlSectionValueNodeType.String)
            Loop
        End If
        ' The Data child is added last, after all Column and Row children, with the CData node
        ' type. This lets the tab and line-feed text be stored as one value.
        xmlSec.AddChildNode("Data", data, XmlSectionValueNodeType.CData)
        Return xmlSec.Root
    End Function

End Class
