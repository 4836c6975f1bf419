' Fixes the behaviour of KeyValueList and ItemMatrix: case rules and duplicate handling for keys,
' the order in which entries enumerate, and how the matrix keeps its row and column views in step
' through inserts and removals.
Imports Solrato.MethodRun.Util

Public Class UtilListTests

    <Fact>
    Public Sub KeyValueListKeepsPairsAndRefusesDuplicates()
        ' With these flags, "FLOW" is refused as a duplicate of "Flow" and "flow" finds it, so
        ' keys are unique and case-insensitive.
        Dim list As New KeyValueList(False, True)
        Assert.Equal(0, list.Add("Flow", 30))
        ' Add returns the new index, 0 here, or -1 when it refuses the key.
        Assert.Equal(-1, list.Add("FLOW", 40))
        Assert.True(list.Insert(0, "Time", 120))
        Assert.False(list.Insert(1, "time", 5))

        Assert.Equal(30, list("flow"))
        Assert.Equal("Time", list(0).Key)
        ' A missing key reads as Nothing and raises no exception.
        Assert.Null(list("missing"))

        list.ItemValue("Flow") = 50
        Dim keys As New List(Of String)
        For Each entry As DictionaryEntry In list
            keys.Add(CStr(entry.Key) & "=" & CStr(entry.Value))
        Next
        ' Enumeration follows list position: Time, inserted at 0, comes before Flow.
        Assert.Equal(New String() {"Time=120", "Flow=50"}, keys.ToArray())
    End Sub

    <Fact>
    Public Sub KeyValueListWithDuplicatesRemovesFirstMatchOnly()
        ' Duplicates are allowed here, and Remove("A") fails, so keys in this list are
        ' case-sensitive.
        Dim list As New KeyValueList(True)
        list.Add("a", 1)
        list.Add("b", 2)
        list.Add("a", 3)
        Assert.True(list.Remove("a"))
        Assert.Equal(2, list.Count)
        ' Only the first "a" (value 1) was removed, so lookup now finds the later one, 3.
        Assert.Equal(3, list("a"))
        Assert.False(list.Remove("A"))
    End Sub

    <Fact>
    Public Sub ItemMatrixKeepsRowsAndColumnsInStep()
        Dim matrix As New ItemMatrix
        matrix.AddColumn("conc")
        matrix.AddColumn("time")
        matrix.AddRow()
        matrix.AddRow()
        matrix(1, 0) = 2.5
        ' A write through a row goes through the callback and reaches the column too.
        matrix.Rows(0)(1) = 60
        Assert.Equal(60, matrix.Columns(1)(0))
        Assert.Equal(2.5, matrix.Columns(0)(1))

        ' Inserting at 0 shifts every row down: the 60 from row 0 is now read at row 1.
        matrix.InsertRow(0)
        Assert.Equal(3, matrix.Rows.Count)
        Assert.Null(matrix(0, 1))
        Assert.Equal(60, matrix(1, 1))
        Assert.Equal(3, matrix.Columns(1).Count)

        Dim names = matrix.GetIndexColumnNameMap()
        matrix.RemoveColumn("conc")
        ' The map taken before RemoveColumn still lists both names afterwards.
        Assert.Equal(New Object() {"conc", "time"}, names.ToArray())
        ' After "conc" is removed, "time" moves down to index 0.
        Assert.Equal(0, matrix.ColumnIndexByName("time"))
        Assert.Equal(-1, matrix.ColumnIndexByName("conc"))
        Assert.Equal(1, matrix.Rows(1).Count)

        matrix.RemoveRow(0)
        ' Removing row 0 moves the 60 back to row 0 in the only column left.
        Assert.Equal(60, matrix(0, 0))
        Assert.Equal(2, matrix.Columns(0).Count)
    End Sub
End Class
