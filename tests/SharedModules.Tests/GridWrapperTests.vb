' Checks two GridWrapper features on a bare 3-row, 2-column Syncfusion grid: pasting one copied
' value with fill-down on, and registering a named base style.
Imports Solrato.S200.SharedModules
Imports Syncfusion.Windows.Forms.Grid

Public Class GridWrapperTests

    <Fact>
    Public Sub GridWrapper_PastingOneCopiedValueFillsTheCurrentCellWithThePlainValue()
        Using grid As New GridControl With {.RowCount = 3, .ColCount = 2}
            Dim wrapper As New Grid.GridWrapper(grid)
            wrapper.CutPasteEnableFillDown = True
            grid.CurrentCell.MoveTo(2, 1)
            ' One cell copied: its value and a line break, with no range selected.
            Clipboard.SetText("25" & vbCrLf)
            ' The trailing line break does not reach the cell, so only the plain "25" lands at row
            ' 2, column 1.
            grid.Model.CutPaste.Paste()
            Assert.Equal("25", grid(2, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub GridWrapper_CreateBaseStyleAddsTheNamedStyleToTheGridsBaseStyles()
        Using grid As New GridControl With {.RowCount = 3, .ColCount = 2}
            Dim wrapper As New Grid.GridWrapper(grid)
            ' The new style is looked up by the same name in the grid's base style map.
            wrapper.CreateBaseStyle("CommandLabel")
            Assert.True(grid.BaseStylesMap.Contains("CommandLabel"))
        End Using
    End Sub

End Class
