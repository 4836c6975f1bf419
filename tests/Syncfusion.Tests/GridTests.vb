' Tests of the grid library behaviour the application depends on: model values and how they are
' drawn, style fallback, removing and copying rows, clearing cells, events while the current cell
' is edited, switching cell types, and a data-bound grid with sorting and a filter bar. NewGrid
' builds grids with fixed 60 x 20 cells on a 400 x 300 control. This lets Render and InkPixels
' locate a cell by arithmetic: Render paints the grid into a bitmap of the same size, and
' InkPixels counts the dark pixels inside one cell. The editing tests place the grid on a shown
' form before moving the current cell.
Imports System.ComponentModel
Imports System.Globalization
Imports Syncfusion.Windows.Forms.Grid

' The grid tests create Windows Forms controls; they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GridTests

    ''' <summary>
    ''' InkPixels and the red-pixel check assume the 60 x 20 cells and the 400 x 300 size set here;
    ''' changing either moves the pixels they look at.
    ''' </summary>
    Private Shared Function NewGrid(rows As Integer, cols As Integer) As GridControl
        Dim grid As New GridControl With {.Size = New Size(400, 300)}
        grid.DefaultColWidth = 60
        grid.DefaultRowHeight = 20
        grid.RowCount = rows
        grid.ColCount = cols
        Return grid
    End Function

    Private Shared Function Render(grid As GridControl) As Bitmap
        Dim bmp As New Bitmap(400, 300)
        Using g As Graphics = Graphics.FromImage(bmp)
            grid.DrawGrid(g, New Rectangle(0, 0, 400, 300), False)
        End Using
        Return bmp
    End Function

    Private Shared Function InkPixels(bmp As Bitmap, row As Integer, col As Integer) As Integer
        ' Cells are 60 x 20 with the headers at row 0 and column 0; the grid lines are left out.
        Dim count As Integer = 0
        ' Traced for row 2, column 2: x runs from 122 to 176 and y from 42 to 57, so 55 x 16
        ' pixels are checked. The area is inset from the cell edges so that grid lines are never
        ' counted.
        For x = col * 60 + 2 To col * 60 + 56
            For y = row * 20 + 2 To row * 20 + 17
                ' A pixel counts as ink when its brightness is below 0.5, so black text counts and
                ' a white background does not.
                If bmp.GetPixel(x, y).GetBrightness() < 0.5F Then count += 1
            Next
        Next
        Return count
    End Function

    <Fact>
    Public Sub CellValuesSetThroughTheModel_AreReadBackAndDrawn()
        Using grid As GridControl = NewGrid(4, 3)
            ' The Model indexer and the control's indexer reach the same cell data, so values set
            ' through one are read back through the other.
            grid.Model(1, 1).Text = "Alpha"
            grid.Model(2, 2).CellValue = 2.5
            grid.Model(2, 2).Format = "0.000"
            AddHandler grid.PrepareViewStyleInfo,
                Sub(sender, e)
                    If e.RowIndex = 3 AndAlso e.ColIndex = 2 Then e.Style.BackColor = Color.Red
                End Sub

            Assert.Equal("Alpha", grid(1, 1).Text)
            Assert.Equal(2.5, grid(2, 2).CellValue)
            ' The expected text is built with the current culture, so the check holds whether the
            ' decimal separator is a point or a comma.
            Assert.Equal((2.5).ToString("0.000", CultureInfo.CurrentCulture), grid(2, 2).FormattedText)
            Using bmp As Bitmap = Render(grid)
                Assert.True(InkPixels(bmp, 1, 1) > 10, "the text of cell 1,1 is drawn")
                Assert.True(InkPixels(bmp, 2, 2) > 10, "the number of cell 2,2 is drawn")
                ' Empty cell 1,3 has no dark pixels, which confirms that grid lines fall outside
                ' the counted area.
                Assert.Equal(0, InkPixels(bmp, 1, 3))
                ' Pixel (150,70) is the middle of row 3, column 2: 2 x 60 + 30 and 3 x 20 + 10.
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(2 * 60 + 30, 3 * 20 + 10).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CellStyles_FallBackToRowColumnTableAndBaseStyles_AndTextIsConvertedOrHandled()
        Using grid As GridControl = NewGrid(3, 3)
            grid.TableStyle.TextColor = Color.Blue
            grid.ColStyles(2).TextColor = Color.Green
            grid(1, 2).TextColor = Color.Red
            grid.BaseStylesMap("Header").StyleInfo.Font.Bold = True
            ' Fallback order: a cell's own value wins, then its column, then the table style. Cell
            ' 1,1 gets blue from the table, cell 2,2 green from column 2, and cell 1,2 keeps its
            ' own red.
            Assert.Equal(Color.Blue, grid(1, 1).TextColor)
            Assert.Equal(Color.Green, grid(2, 2).TextColor)
            Assert.Equal(Color.Red, grid(1, 2).TextColor)
            ' Header cells in row 0 use the "Header" base style, so Bold set on that style reaches
            ' them but not body cells.
            Assert.Equal("Header", grid(0, 1).CellType)
            Assert.True(grid(0, 1).Font.Bold)
            Assert.False(grid(1, 1).Font.Bold)

            ' With Double as the value type, text that parses is stored as a Double, and text that
            ' does not parse is kept as a string.
            grid(1, 1).CellValueType = GetType(Double)
            grid(1, 1).Text = (3.5).ToString(CultureInfo.CurrentCulture)
            Assert.IsType(Of Double)(grid(1, 1).CellValue)
            grid(1, 1).Text = "abc"
            Assert.Equal("abc", grid(1, 1).CellValue)

            AddHandler grid.SaveCellText,
                Sub(sender, e)
                    ' Setting Handled drops the save for column 3, so that cell stays Nothing. For
                    ' other columns the handler rewrites e.Text before it is stored.
                    If e.Style.CellIdentity.ColIndex = 3 Then e.Handled = True Else e.Text = e.Text.ToUpperInvariant()
                End Sub
            grid(2, 3).Text = "kept out"
            grid(2, 1).Text = "upper"
            Assert.Null(grid(2, 3).CellValue)
            Assert.Equal("UPPER", grid(2, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RemovedAndCopiedRows_KeepTheirCells_AndHidingCanBeCancelled()
        Using grid As GridControl = NewGrid(3, 2)
            For r = 1 To 3
                grid(r, 1).Text = "r" & r
            Next
            grid(2, 1).BackColor = Color.Yellow
            ' Removing row 1 moves the rows below it up together with their styles, so the yellow
            ' "r2" is now row 1.
            grid.Rows.RemoveRange(1, 1)
            Assert.Equal(2, grid.RowCount)
            Assert.Equal("r2", grid(1, 1).Text)
            Assert.Equal(Color.Yellow, grid(1, 1).BackColor)

            ' Row 1's cells are written into row 2, and the row count is raised only afterwards.
            ' Row 3 then ends up empty, so the copy replaced "r3" rather than pushing it down.
            grid.Rows.SetCells(2, grid.Rows.GetCells(1, 1))
            grid.Model.Data.RowCount += 1
            Assert.Equal("r2", grid(2, 1).Text)
            Assert.Equal(Color.Yellow, grid(2, 1).BackColor)
            Assert.Equal("", grid(3, 1).Text)

            ' The handler cancels whenever the first value is False. Hiding column 2 goes through,
            ' but showing it again is cancelled, so the column stays hidden with width 0.
            AddHandler grid.ColsHiding, Sub(sender, e) e.Cancel = Not CBool(e.Values(0))
            grid.Cols.Hidden(2) = True
            grid.Cols.Hidden(2) = False
            Assert.True(grid.Cols.Hidden(2))
            Assert.Equal(0, grid.ColWidths(2))
        End Using
    End Sub

    <Fact>
    Public Sub ClearCells_StopsWhenHandled_AndKeepsReadOnlyCellsAndStyles()
        Using grid As GridControl = NewGrid(2, 2)
            grid(1, 1).Text = "a"
            grid(1, 1).BackColor = Color.Yellow
            grid(1, 2).Text = "locked"
            grid(1, 2).ReadOnly = True
            ' The lambda captures this variable, so changing it later switches the handler's
            ' answer.
            Dim handle As Boolean = True
            AddHandler grid.ClearingCells, Sub(sender, e) e.Handled = handle

            ' A handled ClearingCells event stops the whole clear, and ClearCells returns False.
            Assert.False(grid.ClearCells(grid.GridCellsRange, False))
            Assert.Equal("a", grid(1, 1).Text)

            handle = False
            ' With False only values are cleared: the back colour stays and the read-only cell
            ' keeps its text.
            Assert.True(grid.ClearCells(grid.GridCellsRange, False))
            Assert.Equal("", grid(1, 1).Text)
            Assert.Equal(Color.Yellow, grid(1, 1).BackColor)
            Assert.Equal("locked", grid(1, 2).Text)

            ' With True the styles are cleared as well.
            grid.ClearCells(GridRangeInfo.Cell(1, 1), True)
            Assert.NotEqual(Color.Yellow, grid(1, 1).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub EditingTheCurrentCell_RaisesTheCellEvents_AndSavesTheText()
        Using form As New Form(), grid As GridControl = NewGrid(3, 3)
            form.Controls.Add(grid)
            form.Show()
            Dim events As New List(Of String)
            AddHandler grid.CurrentCellActivating,
                Sub(sender, e)
                    events.Add("Activating " & e.RowIndex & "," & e.ColIndex)
                    ' Activation of row 3 is cancelled, so MoveTo(3,2) returns False and the
                    ' current cell stays at 1,2.
                    e.Cancel = e.RowIndex = 3
                End Sub
            AddHandler grid.CurrentCellActivated, Sub(sender, e) events.Add("Activated")
            AddHandler grid.CurrentCellChanging, Sub(sender, e) events.Add("Changing")
            AddHandler grid.SaveCellFormattedText, Sub(sender, e) events.Add("Save " & e.Text)
            AddHandler grid.CurrentCellEditingComplete, Sub(sender, e) events.Add("Complete")

            Assert.True(grid.CurrentCell.MoveTo(1, 2))
            Assert.False(grid.CurrentCell.MoveTo(3, 2))
            Assert.Equal(1, grid.CurrentCell.RowIndex)
            Assert.True(grid.CurrentCell.BeginEdit())
            ' ControlText stands in for what a user would type into the editor.
            grid.CurrentCell.Renderer.ControlText = "typed"
            Assert.True(grid.CurrentCell.EndEdit())

            Assert.Equal("typed", grid(1, 2).Text)
            Assert.False(grid.CurrentCell.IsEditing)
            ' Order traced: each MoveTo records an Activating entry, but only the successful one
            ' adds Activated. Changing the editor text raises Changing, and EndEdit saves the text
            ' and then completes the edit.
            Assert.Equal(New String() {"Activating 1,2", "Activated", "Activating 3,2", "Changing", "Save typed", "Complete"}, events.ToArray())

            grid(2, 2).ReadOnly = True
            grid.CurrentCell.MoveTo(2, 2)
            ' A read-only cell refuses to begin editing.
            Assert.False(grid.CurrentCell.BeginEdit())
        End Using
    End Sub

    <Fact>
    Public Sub CellTurnedIntoATextBox_GivesItsTextBoxBeforeEditing_AndComboCellsShowTheHeldItemsDisplayMember()
        Using form As New Form(), grid As GridControl = NewGrid(3, 3)
            form.Controls.Add(grid)
            form.Show()
            grid(1, 1).CellType = GridCellTypeName.Static
            grid(1, 1).Text = "Cycle 1"
            grid.CurrentCell.MoveTo(1, 1)
            ' The cell type is switched after the cell has become current, and the renderer then
            ' gives its TextBox at once, before any edit starts.
            grid(1, 1).CellType = GridCellTypeName.OriginalTextBox
            Dim box As TextBox = CType(grid.CurrentCellRenderer.Control, TextBox)
            Assert.True(grid.CurrentCell.BeginEdit(True))
            Assert.Equal("Cycle 1", box.Text)
            ' BeginEdit(True) selects the whole text, and 7 is the length of "Cycle 1".
            Assert.Equal(7, box.SelectionLength)

            Dim items As New ArrayList From {New KeyValuePair(Of String, String)("1:1", "Sample"), New KeyValuePair(Of String, String)("2:1", "Buffer")}
            grid.ColStyles(2).CellType = GridCellTypeName.ComboBox
            grid.ColStyles(2).DisplayMember = "Value"
            grid.ColStyles(2).DataSource = items
            ' The cell holds the key/value pair itself. With DisplayMember "Value" the editor
            ' shows "Sample", and ending the edit leaves the same pair in the cell.
            grid(1, 2).CellValue = items(0)
            grid.CurrentCell.MoveTo(1, 2)
            Assert.True(grid.CurrentCell.BeginEdit())
            Assert.Equal("Sample", grid.CurrentCell.Renderer.ControlText)
            grid.CurrentCell.EndEdit()
            Assert.Equal(items(0), grid(1, 2).CellValue)
        End Using
    End Sub

    <Fact>
    Public Sub DataBoundGrid_ShowsAndWritesItsTable_SortsAndFilters()
        Dim table As New DataTable()
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Conc", GetType(Double))
        table.Rows.Add("b", 2.0)
        table.Rows.Add("a", 1.0)
        table.Rows.Add("c", 3.0)
        Using grid As New GridDataBoundGrid()
            grid.DataSource = table
            ' Counts exclude the header row and column: 3 data rows, and 2 columns named after the
            ' table's columns.
            Assert.Equal(3, grid.Model.RowCount)
            Assert.Equal(2, grid.Model.ColCount)
            Assert.Equal("Conc", grid(0, 2).Text)
            Assert.Equal(GetType(Double), grid(1, 2).CellValueType)

            grid(2, 1).Text = "changed"
            ' Before sorting, grid row 2 is table row 1, so an edit in the grid writes straight
            ' into the DataTable.
            Assert.Equal("changed", table.Rows(1)("Name"))

            ' The first sort on Conc is ascending (1.0 first), and the second sort on the same
            ' column is descending (3.0 first).
            grid.SortColumn(2)
            Assert.Equal(1.0, grid(1, 2).CellValue)
            grid.SortColumn(2)
            Assert.Equal(3.0, grid(1, 2).CellValue)

            ' The apostrophe in O'Neil survives the round trip through the filter text, and two
            ' filters joined with " and " parse back as two key/value entries in order.
            Dim filter As String = GridFilterParser.CreateRowFilter("Name", "O'Neil")
            Dim parsed = GridFilterParser.ParseRowFilter(filter & " and " & GridFilterParser.CreateRowFilter("Conc", "2"))
            Assert.Equal("Name", parsed(0).Key)
            Assert.Equal("O'Neil", parsed(0).Value)
            Assert.Equal("2", parsed(1).Value)

            Dim bar As New GridFilterBar()
            Dim changed As Integer = 0
            AddHandler bar.FilterBarTextChanged, Sub(sender, e) changed += 1
            bar.WireGrid(grid)
            ' Wiring the filter bar adds one filter row above the 3 data rows. Its choice list is
            ' built from the column's values.
            Assert.Equal(1 + 3, grid.Model.RowCount)
            Assert.Contains("c", grid(1, 1).ChoiceList.Cast(Of String)())
            grid(1, 1).Text = "c"
            ' Choosing "c" leaves a single data row, and the text change is reported once.
            Assert.Equal(1 + 1, grid.Model.RowCount)
            Assert.Equal(3.0, grid(2, 2).CellValue)
            Assert.Equal(1, changed)
            ' The bar's first string is the choice that removes the filter, after which RowFilter
            ' is empty and all three rows return.
            grid(1, 1).Text = bar.GridFilterBarStrings(0)
            Assert.Equal("", bar.RowFilter)
            Assert.Equal(1 + 3, grid.Model.RowCount)
        End Using
    End Sub

End Class
