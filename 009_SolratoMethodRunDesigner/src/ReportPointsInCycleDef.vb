' Lets the user edit the report points of one method cycle in a Syncfusion grid, one point per
' row, and keeps that grid and the CycleAdapter model in step. Initialize binds an adapter and
' calls PopulateReportPointGrid, which reads the points through GetReportPoints and lays them out
' with one blank row left at the bottom for new entries. WriteReportPointDataToModel goes the
' other way: it empties the model's report points and re-adds one for each grid row that holds any
' value. Deleting rows, cutting rows and the control's Validating event all end in a model write,
' and a deletion then reloads the grid so the rows close up and carry fresh IDs. The flags
' _clearFromCode and _fillFromCode are raised around clears and fills done by the code, so the
' ClearingCells and CellsChanged handlers react only to user edits.
Option Strict On
Option Explicit On 

Imports Solrato.ExceptionManagement
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports System.ComponentModel

''' <summary>
''' This user control handles the definition of the report points
''' in a cycle of the method.
''' </summary>
Public Class ReportPointsInCycleDef
    ''' <summary>
    ''' Source and target of all report point data. It is Nothing until Initialize receives an
    ''' adapter, and every populate or write path dereferences it.
    ''' </summary>
    Private _cycleAdapter As CycleAdapter
    ''' <summary>
    ''' Column of the current cell as recorded by the KeyDown handler. The KeyPress handler compares
    ''' it with the column the cell is in afterwards, to tell whether Tab was pressed while already
    ''' in the baseline column.
    ''' </summary>
    Private _currentCellColIndex As Integer
    ''' <summary>
    ''' True only while this class clears cells itself. It stops the ClearingCells handler from
    ''' treating that clear as a user deleting rows, which would call DeleteReportPoints.
    ''' </summary>
    Private _clearFromCode As Boolean
    ''' <summary>
    ''' True while PopulateReportPointGrid writes cell values, so CellsChanged does not append rows
    ''' in response to the grid's own fill.
    ''' </summary>
    Private _fillFromCode As Boolean

    ' Column definitions
    Const COL_NAME As Integer = 1
    ''' <summary>
    ''' Visible columns run from COL_NAME to COL_BASELINE. Window sits before Baseline, so Baseline
    ''' is the last visible column, which the Tab handling and the copy ranges rely on.
    ''' </summary>
    Const COL_SECONDS As Integer = 2
    Const COL_BEFOREAFTER As Integer = 3
    Const COL_STARTEND As Integer = 4
    Const COL_INJECTNAME As Integer = 5
    Const COL_WINDOW As Integer = 6
    Const COL_BASELINE As Integer = 7
    ''' <summary>
    ''' The report point ID sits in this hidden column, and DeleteReportPoints uses it to remove
    ''' the point from the model.
    ''' </summary>
    Const COL_REPORTPOINTID As Integer = 8
    ''' <summary>
    ''' Equals COL_REPORTPOINTID, so the grid holds exactly the data columns plus the hidden ID
    ''' column. The paste check also uses it as the bound that keeps pasted data out of the ID
    ''' column.
    ''' </summary>
    Const MAX_NR_OF_COLUMNS As Integer = 8

    ''' <summary>
    ''' Created lazily in both the constructor path and Initialize. Its methods are used for the
    ''' header colouring and for appending a row after user edits.
    ''' </summary>
    Private _wrapper As GridWrapper

    ''' <summary>
    ''' Tha method initializes the user control with information
    ''' from the selected cycleAdapterItem
    ''' </summary>
    ''' <param name="cycleAdapterItem">Information about the selected cycle<param>
    Public Sub Initialize(ByVal cycleAdapterItem As CycleAdapter)
        ' Normally already set by PrepareReportPointGridLayout in the constructor; the check keeps
        ' Initialize from replacing the instance.
        If _wrapper Is Nothing Then
            _wrapper = New GridWrapper(_reportPointsGridControl)
        End If
        _fillFromCode = False
        ' The adapter is swapped before the grid is touched, because PopulateReportPointGrid and
        ' FillInjectionComboboxInGrid read it directly.
        _cycleAdapter = cycleAdapterItem
        ' A Nothing adapter only hides the grid. The old rows stay in the cells, and no write or
        ' populate may run until a real adapter is passed again.
        If _cycleAdapter Is Nothing Then
            _reportPointsGridControl.Visible = False
            Return
        End If
        _reportPointsGridControl.Visible = True
        PopulateReportPointGrid()
    End Sub


    ''' <summary>
    ''' The method use the data to fill the grid.
    ''' <summary>
    Public Sub PopulateReportPointWithData()
        ' Reloads the grid from the current adapter. It assumes Initialize has already received a
        ' non-Nothing adapter, because the populate path dereferences it.
        PopulateReportPointGrid()
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        ' The layout is prepared once, right after the designer builds the controls, so the grid
        ' already has its columns, header texts and combo lists before Initialize fills it.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        PrepareReportPointGridLayout()
    End Sub

#Region "Methods related to the layout of the report point grid"
    ''' <summary>
    ''' This method will prepare the report point grid so it is ready to get data
    ''' <summary>
    Private Sub PrepareReportPointGridLayout()

        If _wrapper Is Nothing Then
            _wrapper = New GridWrapper(_reportPointsGridControl)
        End If

        ' Set the layout specific properties
        With _reportPointsGridControl
            ' Layout is suspended for the whole setup and resumed at the end, so the many style
            ' changes are applied together.
            .SuspendLayout()

            ' Clears cells inside the _clearFromCode guard so the ClearingCells handler ignores
            ' this clear.
            _clearFromCode = True
            .ClearCells(.GridCellsRange, False)
            _clearFromCode = False
            .WantTabKey = False

            ' zero headers
            .Rows.HeaderCount = 0
            ' With no header rows or columns configured, row 0 still holds the caption texts set
            ' below and is treated as read-only text by the key filtering, which blocks typing
            ' when the current row is 0.
            .Cols.HeaderCount = 0
            ' nr of columns and rows
            .ColCount = MAX_NR_OF_COLUMNS
            ' Starts with one empty data row, so the user has a row to type into before any data
            ' is loaded.
            .RowCount = 1
            ' The ID column stays hidden but is still read and cleared by DeleteReportPoints, and
            ' filled by PopulateReportPointGrid.
            .Cols.Hidden(COL_REPORTPOINTID) = True

            .BaseStylesMap("Standard").StyleInfo.TextColor = Color.Black
            .BaseStylesMap("Column Header").StyleInfo.TextColor = Color.Black
            .BaseStylesMap("Column Header").StyleInfo.TextAlign = GridTextAlign.Left
            ' Row 0 is made read-only through these base styles, so the captions cannot be edited.
            .BaseStylesMap("Column Header").StyleInfo.ReadOnly = True

            .BaseStylesMap("Header").StyleInfo.ReadOnly = True
            .BaseStylesMap("Header").StyleInfo.WrapText = False

            ' set the column headers
            _reportPointsGridControl(0, COL_NAME).Text = "Name"
            _reportPointsGridControl(0, COL_SECONDS).Text = "Sec"
            _reportPointsGridControl(0, COL_BEFOREAFTER).Text = "Before/After"
            _reportPointsGridControl(0, COL_STARTEND).Text = "Start of/End of"
            _reportPointsGridControl(0, COL_INJECTNAME).Text = "Inject"
            _reportPointsGridControl(0, COL_BASELINE).Text = "Baseline"
            _reportPointsGridControl(0, COL_WINDOW).Text = "Window"

            ' Align seconds column and window column to the right
            .ColStyles(COL_SECONDS).HorizontalAlignment = GridHorizontalAlignment.Right
            .ColStyles(COL_WINDOW).HorizontalAlignment = GridHorizontalAlignment.Right

            ' BeforeAfter column
            .ColStyles(COL_BEFOREAFTER).CellType = "ComboBox"
            Dim choicelistBeforeAfter As New System.Collections.Specialized.StringCollection
            choicelistBeforeAfter.Add("Before")
            choicelistBeforeAfter.Add("After")
            .ColStyles(COL_BEFOREAFTER).ChoiceList = choicelistBeforeAfter
            ' Exclusive lists restrict the cell to the listed texts. WriteReportPointDataToModel
            ' compares against exactly these strings ("Before"/"After", "Start of"/"End of",
            ' "Yes"/"No"), so the list entries and those comparisons must change together.
            .ColStyles(COL_BEFOREAFTER).ExclusiveChoiceList = True

            ' StartEnd column
            .ColStyles(COL_STARTEND).CellType = "ComboBox"
            Dim choicelistStartEnd As New System.Collections.Specialized.StringCollection
            choicelistStartEnd.Add("Start of")
            choicelistStartEnd.Add("End of")
            .ColStyles(COL_STARTEND).ChoiceList = choicelistStartEnd
            .ColStyles(COL_STARTEND).ExclusiveChoiceList = True

            ' Inject name column
            .ColStyles(COL_INJECTNAME).CellType = "ComboBox"
            ' The inject column has no fixed choice list. FillInjectionComboboxInGrid later gives
            ' it a DataSource of ComboBoxItemData objects, and visibleData is the property shown
            ' in the drop-down.
            .ColStyles(COL_INJECTNAME).ChoiceList = Nothing
            .ColStyles(COL_INJECTNAME).DisplayMember = "visibleData"
            ' Exclusive drop-down style keeps the cell value one of the DataSource objects. The
            ' write path casts the CellValue back to ComboBoxItemData.
            .ColStyles(COL_INJECTNAME).DropDownStyle = GridDropDownStyle.Exclusive

            'BaseLine column
            .ColStyles(COL_BASELINE).CellType = "ComboBox"
            Dim choicelistbaseLine As New System.Collections.Specialized.StringCollection
            choicelistbaseLine.Add("Yes")
            choicelistbaseLine.Add("No")
            .ColStyles(COL_BASELINE).ChoiceList = choicelistbaseLine
            .ColStyles(COL_BASELINE).ExclusiveChoiceList = True

            ' set the white background to cells
            .Model.Properties.BackgroundColor = Color.White

            ' options
            .ControllerOptions = .ControllerOptions And Not GridControllerOptions.OleDataSource
            .Model.Options.AllowSelection = GridSelectionFlags.Any
            .ResizeColsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
            .ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
            .VScrollBehavior = GridScrollbarMode.Automatic
            .HScrollBehavior = GridScrollbarMode.Automatic

            ' autosize grid
            AutoSizeGrid()
            ' Puts the caret on the name cell of the first data row, skipping the caption row.
            .CurrentCell.MoveTo(1, 1)


            Me._wrapper.RemoveYellowishColorToneInHeaders()

            .ResumeLayout()
        End With


    End Sub


    ''' <summary>
    ''' Resize the grid based on autosize of rows and columns
    ''' </summary>
    Private Sub AutoSizeGrid()
        With _reportPointsGridControl
            ' The ranges start at row 1, so the caption texts in row 0 do not drive the sizes.
            ' NoShrinkSize lets columns and rows only grow, so widths set by earlier, longer text
            ' are kept.
            .ColWidths.ResizeToFit(GridRangeInfo.Cells(1, 1, .RowCount, .ColCount), GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.ResizeCoveredCells)
            .RowHeights.ResizeToFit(GridRangeInfo.Cells(1, 1, .RowCount, .ColCount), GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.ResizeCoveredCells)
        End With
    End Sub
#End Region

    ''' <summary>
    ''' This method will add a new row to the grids datamodel
    ''' <summary>
    Private Sub AddNewReportPointRow()
        With _reportPointsGridControl.Model.Data
            ' Grows the grid model by one row. ResetVolatileData then drops cached cell data so
            ' the new row renders, and the autosize includes it.
            .RowCount += 1
        End With
        _reportPointsGridControl.ResetVolatileData()
        AutoSizeGrid()
    End Sub


    ''' <summary>
    ''' This method just fills the injection combobox in the grid.
    ''' </summary>
    ''' <returns>A hashtable containing the data for the combobox</returns>
    Private Function FillInjectionComboboxInGrid() As Hashtable
        ' Must run after _cycleAdapter is set, because the combo contents come from
        ' GetRefereableCommandParts.
        Dim injections As KeyValueList
        Dim datasourList As New ArrayList()
        ' Keys have the form "commandId:commandSubSet". PopulateReportPointGrid looks them up
        ' by joining commandIds and commandSubSets with ":", and WriteReportPointDataToModel
        ' splits itemData on ":" and keeps only parts 0 and 1. Add throws on a duplicate key,
        ' including one that differs only by case.
        Dim itemDataHash As New Hashtable(System.StringComparer.OrdinalIgnoreCase)

        _reportPointsGridControl.SuspendLayout()
        injections = _cycleAdapter.GetRefereableCommandParts()
        Dim i As Integer
        For i = 0 To injections.Count - 1
            Dim itemData As New ComboBoxItemData()
            itemData.itemData = CStr(injections.Item(i).Key)
            itemData.visibleData = CStr(injections.Item(i).Value)
            datasourList.Add(itemData)
            ' The same ComboBoxItemData instance goes into both the DataSource list and the
            ' returned table. A cell value looked up in the table is therefore one of the
            ' drop-down's own items.
            itemDataHash.Add(injections.Item(i).Key.ToString(), itemData)
        Next

        ' Replacing the DataSource on every populate keeps the drop-down in step with the cycle's
        ' current command parts.
        _reportPointsGridControl.ColStyles(COL_INJECTNAME).DataSource = datasourList
        _reportPointsGridControl.ResumeLayout()
        ' Example: a key "7:2" maps to the item whose itemData is "7:2", and
        ' PopulateReportPointGrid finds it by joining commandId 7 and subset 2.
        Return itemDataHash
    End Function

    ''' <summary>
    ''' Fill the report point grid with data
    ''' <summary>
    Private Sub PopulateReportPointGrid()
        Dim reportPointNames As String()
        Dim reportPointIDs As String()
        Dim seconds As Integer()
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter()
        Dim startEnd As CycleAdapter.TypeStartEnd()
        Dim description As String()
        Dim commandIds As String()
        Dim commandSubSets As String()
        Dim baseLine As CycleAdapter.TypeBaseLine()
        Dim windows As Integer()
        Dim relativeTo As String()

        Dim nrOfReportPoint As Integer
        Dim row As Integer

        Dim injectUID As String
        Dim injectHashTable As Hashtable

        With _reportPointsGridControl
            .SuspendLayout()
            ' Guarded clear, so the ClearingCells handler does not mistake the reload for a user
            ' row deletion.
            _clearFromCode = True
            .ClearCells(.GridCellsRange, False)
            _clearFromCode = False
            ' BeginUpdate and EndUpdate bracket the fill, so the grid repaints once after all the
            ' cells are set.
            .BeginUpdate()

            ' The arrays come back filled, indexed from 0 to nrOfReportPoint - 1. The order of
            ' commandIds, description and commandSubSets here differs from the order used by
            ' AddReportPoint.
            nrOfReportPoint = _cycleAdapter.GetReportPoints(reportPointIDs, reportPointNames, seconds, beforeAfter, startEnd,
                                                            commandIds, description, commandSubSets, windows, baseLine, relativeTo)

            ' Data rows start at 1 because row 0 holds the captions.
            Dim rowStart = 1
            ' One extra row is left blank for new input. Example: 3 points give RowCount 4, with
            ' data in rows 1 to 3 and row 4 empty.
            .RowCount = nrOfReportPoint + 1
            ' The combo source must be set before the inject cells receive their CellValue objects
            ' below.
            injectHashTable = FillInjectionComboboxInGrid()
            ' Raised only after RowCount and the combo source are set, and lowered after the last
            ' cell. Every cell write in between is ignored by CellsChanged.
            _fillFromCode = True
            For row = 0 To nrOfReportPoint - 1
                .Item(rowStart + row, COL_REPORTPOINTID).Text = reportPointIDs(row)
                .Item(rowStart + row, COL_NAME).Text = reportPointNames(row)
                ' For the seconds the value -1 mean an empty cell
                If seconds(row) <> -1 Then
                    .Item(rowStart + row, COL_SECONDS).Text = CStr(seconds(row))
                End If
                If beforeAfter(row) = CycleAdapter.TypeBeforeAfter.beforeInject Then
                    .Item(rowStart + row, COL_BEFOREAFTER).Text = "Before"
                ElseIf beforeAfter(row) = CycleAdapter.TypeBeforeAfter.afterInject Then
                    .Item(rowStart + row, COL_BEFOREAFTER).Text = "After"
                End If
                If startEnd(row) = CycleAdapter.TypeStartEnd.injectStart Then
                    .Item(rowStart + row, COL_STARTEND).Text = "Start of"
                ElseIf startEnd(row) = CycleAdapter.TypeStartEnd.injectEnd Then
                    .Item(rowStart + row, COL_STARTEND).Text = "End of"
                End If
                injectUID = commandIds(row) + ":" + commandSubSets(row)
                ' Hashtable indexing returns Nothing for an unknown key, so a point that refers to
                ' a command part not offered by the adapter shows an empty inject cell.
                .Item(rowStart + row, COL_INJECTNAME).CellValue = injectHashTable(injectUID)
                ' Enum values other than the two handled ones leave the cell blank; the write path
                ' then turns a blank cell back into the -1 value.
                If baseLine(row) = CycleAdapter.TypeBaseLine.Yes Then
                    .Item(rowStart + row, COL_BASELINE).Text = "Yes"
                ElseIf baseLine(row) = CycleAdapter.TypeBaseLine.No Then
                    .Item(rowStart + row, COL_BASELINE).Text = "No"
                End If
                ' For the window the value -1 mean an empty cell
                If windows(row) <> -1 Then
                    .Item(rowStart + row, COL_WINDOW).Text = CStr(windows(row))
                End If

            Next
            _fillFromCode = False

            .EndUpdate()
            .ResumeLayout()
        End With
        ' Sized after layout resumes so the new texts are measured.
        AutoSizeGrid()
    End Sub


    ''' <summary>
    ''' Delete the report points selected in the grid.
    ''' </summary>
    Private Sub DeleteReportPoints()
        ' GetSelectedRanges fills this list. When nothing is selected its Count is 0 and the
        ' method does nothing.
        Dim selection As GridRangeInfoList = Nothing
        Dim bottomRowIndex As Integer
        Dim topRowIndex As Integer

        _reportPointsGridControl.Selections.GetSelectedRanges(selection, False)

        If selection.Count > 0 Then
            ' For each of the selections
            For selRange As Integer = 0 To selection.Count - 1

                topRowIndex = selection(selRange).Top
                bottomRowIndex = selection(selRange).Bottom
                ' For each row in the selections
                For row As Integer = topRowIndex To bottomRowIndex
                    ' Row 0 is the caption row and is never deleted.
                    If row > 0 Then
                        ' Remove it from the method
                        If String.Compare(_reportPointsGridControl.Item(row, COL_REPORTPOINTID).Text, "") <> 0 Then
                            If Not (_cycleAdapter.RemoveReportPoint(_reportPointsGridControl.Item(row, COL_REPORTPOINTID).Text)) Then
                                ' On failure the row keeps its cells, so the following write
                                ' re-adds that point to the model.
                                MessageManager.Instance.ShowDialog(Me.ParentForm, "It was not possible to remove the selected report point.", "Method Builder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                            Else
                                ' A cell range rather than a row range is cleared here, so the
                                ' ClearingCells handler's row and table branches do not fire
                                ' again. The hidden ID is cleared along with the data.
                                _reportPointsGridControl.ClearCells(GridRangeInfo.Cells(row, COL_NAME, row, COL_REPORTPOINTID), False)
                            End If
                        Else
                            _reportPointsGridControl.ClearCells(GridRangeInfo.Cells(row, COL_NAME, row, COL_REPORTPOINTID), False)
                        End If
                    End If
                Next
            Next selRange
            ' Write to model
            WriteReportPointDataToModel()
            PopulateReportPointGrid()
        End If
    End Sub

    ''' <summary>
    ''' The method writes the information stored in the grid to the model.
    ''' </summary>
    Private Sub WriteReportPointDataToModel()
        Dim row As Integer
        Dim name As String
        Dim seconds As Integer
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter
        Dim startEnd As CycleAdapter.TypeStartEnd
        Dim description As String
        Dim commandId, commandSubSet As String
        Dim baseLine As CycleAdapter.TypeBaseLine
        Dim windows As Integer

        Dim comboBoxData As ComboBoxItemData
        Dim tempString As String()

        With _reportPointsGridControl
            ' Ends any edit in progress so the text being typed is committed to the cell before it
            ' is read.
            .EndEdit()
            ' Clear the arrays in the model
            _cycleAdapter.RemoveAllReportPoints()

            ' Loops up to RowCount inclusive, so the trailing blank row is read too. It adds
            ' nothing because all its values come out empty.
            For row = 1 To .RowCount
                ' -----------------------------------------
                ' Check name
                If String.Compare(.Item(row, COL_NAME).Text, "") = 0 Then
                    name = Nothing
                ElseIf (.Item(row, COL_NAME).Text.Length > 20) Then
                    name = Nothing
                ElseIf (Not (CycleAdapter.VerifyReportPointName(.Item(row, COL_NAME).Text))) Then
                    name = Nothing
                Else
                    name = .Item(row, COL_NAME).Text
                End If

                ' -----------------------------------------
                ' Check seconds
                If String.Compare(.Item(row, COL_SECONDS).Text, "") = 0 Then
                    seconds = -1
                Else
                    Try
                        ' Text that CInt cannot convert, for example "1e99" or "abc", turns into
                        ' the empty value -1 instead of an error.
                        seconds = CInt(.Item(row, COL_SECONDS).Text)
                    Catch ex As Exception
                        seconds = -1
                    End Try
                End If

                ' -----------------------------------------
                ' Check BeforeAfter
                beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
                If String.Compare(.Item(row, COL_BEFOREAFTER).Text, "Before") = 0 Then
                    beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
                ElseIf String.Compare(.Item(row, COL_BEFOREAFTER).Text, "After") = 0 Then
                    beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
                Else
                    ' -1 is the "not set" value for each of the three enum fields, mirroring -1
                    ' for the empty numbers. Any text other than the two list entries maps to it.
                    beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)
                End If

                ' -----------------------------------------
                ' Check StartEnd
                startEnd = CycleAdapter.TypeStartEnd.injectStart
                If String.Compare(.Item(row, COL_STARTEND).Text, "Start of") = 0 Then
                    startEnd = CycleAdapter.TypeStartEnd.injectStart
                ElseIf String.Compare(.Item(row, COL_STARTEND).Text, "End of") = 0 Then
                    startEnd = CycleAdapter.TypeStartEnd.injectEnd
                Else
                    startEnd = CType(-1, CycleAdapter.TypeStartEnd)
                End If

                ' ------------------------------------------
                ' Check InjectName
                If String.Compare(.Item(row, COL_INJECTNAME).Text, "") = 0 Then
                    description = Nothing
                    commandId = Nothing
                    commandSubSet = Nothing
                Else
                    comboBoxData = CType(.Item(row, COL_INJECTNAME).CellValue, ComboBoxItemData)
                    description = comboBoxData.visibleData
                    ' itemData has the form "commandId:commandSubSet". Example: "7:2" gives
                    ' commandId "7" and commandSubSet "2", and any further ":" parts are ignored.
                    tempString = CStr(comboBoxData.itemData).Split(CChar(":"))
                    commandId = tempString(0)
                    commandSubSet = tempString(1)
                End If

                ' ------------------------------------------
                ' Check BaseLine
                If String.Compare(.Item(row, COL_BASELINE).Text, "Yes") = 0 Then
                    baseLine = CycleAdapter.TypeBaseLine.Yes
                ElseIf String.Compare(.Item(row, COL_BASELINE).Text, "No") = 0 Then
                    baseLine = CycleAdapter.TypeBaseLine.No
                Else
                    baseLine = CType(-1, CycleAdapter.TypeBaseLine)
                End If

                If String.Compare(.Item(row, COL_WINDOW).Text, "") = 0 Then
                    windows = -1
                Else
                    Try
                        windows = CInt(.Item(row, COL_WINDOW).Text)
                    Catch ex As Exception
                        windows = -1
                    End Try
                End If

                ' Times to add new data into the model
                ' if any of the values are not empty
                If name IsNot Nothing _
                OrElse seconds <> -1 _
                OrElse Not (beforeAfter = CType(-1, CycleAdapter.TypeBeforeAfter)) _
                OrElse Not (startEnd = CType(-1, CycleAdapter.TypeStartEnd)) _
                OrElse description IsNot Nothing _
                OrElse Not (baseLine = CType(-1, CycleAdapter.TypeBaseLine)) _
                OrElse windows <> -1 Then

                    ' AddReportPoint takes commandId, description and commandSubSet in that order,
                    ' which differs from the order GetReportPoints fills them. The last argument
                    ' is always an empty string here.
                    If _cycleAdapter.AddReportPoint(name, seconds, beforeAfter, startEnd, commandId, description, commandSubSet, windows, baseLine, "") Is Nothing Then
                        ' The error text uses the name; when that name is Nothing the message ends
                        ' after the colon.
                        Throw New ModelException("It was not possible to add the report point: " + name)
                    End If
                End If
            Next
        End With
    End Sub


    ''' <summary>
    ''' We need to handle the tab KeyPress (KeyChar = \t) 
    ''' <summary>
    Private Sub _reportPointsGridControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _reportPointsGridControl.KeyPress
        Try
            ' KeyDown has already stored the column before the grid acted on Tab. Requiring both
            ' columns to be Baseline means Tab was pressed in the last visible column, so the
            ' caret wraps to the name cell of the next row.
            If CStr(e.KeyChar) = vbTab AndAlso (Me._reportPointsGridControl.CurrentCell.ColIndex = COL_BASELINE And Me._currentCellColIndex = COL_BASELINE) Then
                Me._reportPointsGridControl.CurrentCell.MoveTo(Me._reportPointsGridControl.CurrentCell.RowIndex + 1, COL_NAME)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Remembers the column of the current cell when a key goes down.
    ''' <summary>
    Private Sub _reportPointsGridControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _reportPointsGridControl.KeyDown
        Try
            ' Runs before the KeyPress handler for the same key, which reads this value.
            Me._currentCellColIndex = Me._reportPointsGridControl.CurrentCell.ColIndex
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Event handler for delete button, will delete selected report points.
    ''' <summary>
    Private Sub _DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _DeleteButton.Click
        Try
            ' Deletion talks to the model and may throw; errors are shown in a dialog instead of
            ' escaping the click.
            DeleteReportPoints()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handle tabing between rows
    ''' <summary>
    Private Sub _reportPointsGridControl_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _reportPointsGridControl.CurrentCellKeyPress
        Try
            ' Backspace, Tab and Return always pass through, so editing and navigation keys are
            ' never filtered.
            If e.KeyChar = Chr(Keys.Back) Or CStr(e.KeyChar) = vbTab Or CStr(e.KeyChar) = Chr(Keys.Return) Then
                Return
            End If

            ' Combo columns are left to the drop-down itself, whose exclusive lists already
            ' restrict the values.
            If Me._reportPointsGridControl.ColStyles(Me._reportPointsGridControl.CurrentCell.ColIndex).CellType = "ComboBox" Then
                Return
            End If

            If Not Me._reportPointsGridControl.CurrentCell.RowIndex = 0 Then
                If Me._reportPointsGridControl.CurrentCell.ColIndex = COL_NAME Then
                    ' Each typed character is checked on its own with the same
                    ' VerifyReportPointName used when writing the full name.
                    If Not CycleAdapter.VerifyReportPointName(CStr(e.KeyChar)) Then
                        e.Handled = True
                        Beep()
                    Else
                        If Not Me._reportPointsGridControl.CurrentCell.Model.GetActiveText(Me._reportPointsGridControl.CurrentCell.RowIndex, Me._reportPointsGridControl.CurrentCell.ColIndex) Is Nothing Then
                            ' The active text is the text before this key. At 19 characters the
                            ' key is accepted, making 20; at 20 it is refused, matching the write
                            ' path's 20-character limit.
                            If Me._reportPointsGridControl.CurrentCell.Model.GetActiveText(Me._reportPointsGridControl.CurrentCell.RowIndex, Me._reportPointsGridControl.CurrentCell.ColIndex).Length > 19 Then
                                e.Handled = True
                                Beep()
                            End If
                        End If
                    End If
                End If

                If Me._reportPointsGridControl.CurrentCell.ColIndex = COL_SECONDS Then
                    ' Digits only, so a minus sign cannot be typed and the -1 "empty" value cannot
                    ' come from the keyboard.
                    If "0123456789".IndexOf(e.KeyChar) = -1 Then
                        e.Handled = True
                        Beep()
                    End If
                End If

                If Me._reportPointsGridControl.CurrentCell.ColIndex = COL_WINDOW Then
                    If "0123456789".IndexOf(e.KeyChar) = -1 Then
                        e.Handled = True
                        Beep()
                    Else
                        Dim numberStr As String
                        numberStr = Me._reportPointsGridControl.CurrentCell.Model.GetActiveText(Me._reportPointsGridControl.CurrentCell.RowIndex, Me._reportPointsGridControl.CurrentCell.ColIndex)
                        numberStr &= CStr(e.KeyChar)
                        ' The new digit is appended to the current text before the range check.
                        ' Example: "3240" plus "1" gives 32401, which exceeds 32400, so the key is
                        ' refused with a beep; "3240" plus "0" is accepted.
                        If CInt(numberStr) < 0 Or CInt(numberStr) > 32400 Then
                            e.Handled = True
                            Beep()
                        End If
                    End If
                End If

            Else
                ' Keys typed while the current row is the caption row are swallowed.
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Resizes on every caret move, so text typed into the cell being left is fitted before moving
    ''' on.
    ''' </summary>
    Private Sub _reportPointsGridControl_CurrentCellMoving(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) Handles _reportPointsGridControl.CurrentCellMoving
        Try
            AutoSizeGrid()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Add validation and write the report point information to the model.
    ''' <summary>
    Private Sub ReportPointsInCycleDef_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Try
            ' Runs whenever the control is validated, for example when focus leaves it. The event
            ' is never cancelled, so focus still leaves even when the write throws and the dialog
            ' is shown.
            WriteReportPointDataToModel()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Event handler that handles what should happen when the selection
    ''' on the grid has been changed.
    ''' <summary>
    Private Sub _reportPointsGridControl_SelectionChanged(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridSelectionChangedEventArgs) Handles _reportPointsGridControl.SelectionChanged
        Try
            ' Delete is offered only for whole-row selections, the same range type that
            ' DeleteReportPoints and the clear and cut handlers act on.
            If (e.Range.RangeType = GridRangeInfoType.Rows) Then
                Me._DeleteButton.Enabled = True
            Else
                Me._DeleteButton.Enabled = False
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Event handler that handles clearing of cells in the grid.
    ''' <summary>
    Private Sub _reportPointsGridControl_ClearingCells(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridClearingCellsEventArgs) Handles _reportPointsGridControl.ClearingCells
        Try
            ' Clears started by this class pass straight through. A user clear of whole rows
            ' becomes a model deletion, a clear of the whole table is swallowed, and any other
            ' range is cleared by the grid as usual.
            If Not (_clearFromCode) Then
                If e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Rows Then
                    e.Handled = True
                    DeleteReportPoints()
                ElseIf e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Table Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Row copies take only the visible columns from Name to Baseline, so the hidden report point
    ''' ID never reaches the clipboard. Column copies include the caption row 0, and a table copy
    ''' spans rows 0 to RowCount and columns 0 to Baseline.
    ''' </summary>
    Private Sub _reportPointsGridControl_ClipboardCopy(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _reportPointsGridControl.ClipboardCopy
        Dim copyRanges As GridRangeInfoList
        Try
            If e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Rows Then
                ' The active range is a row range
                e.Handled = True
                copyRanges = New GridRangeInfoList
                Dim bottomRowIndex As Integer
                Dim topRowIndex As Integer
                For selrange As Integer = 0 To e.RangeList.Count - 1
                    topRowIndex = e.RangeList(selrange).Top
                    bottomRowIndex = e.RangeList(selrange).Bottom
                    For i As Integer = topRowIndex To bottomRowIndex
                        copyRanges.Add(GridRangeInfo.Cells(i, COL_NAME, i, COL_BASELINE))
                    Next
                Next
                _reportPointsGridControl.CutPaste.CopyRange(copyRanges)
            ElseIf e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Cols Then
                ' The active range is a column range
                e.Handled = True
                copyRanges = New GridRangeInfoList
                Dim leftColIndex As Integer
                Dim rightColIndex As Integer
                For selrage As Integer = 0 To e.RangeList.Count - 1
                    leftColIndex = e.RangeList(selrage).Left
                    rightColIndex = e.RangeList(selrage).Right
                    For i As Integer = leftColIndex To rightColIndex
                        copyRanges.Add(GridRangeInfo.Cells(0, i, _reportPointsGridControl.RowCount, i))
                    Next
                Next
                _reportPointsGridControl.CutPaste.CopyRange(copyRanges)
            ElseIf e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Table Then
                ' The active range is the table range
                e.Handled = True
                copyRanges = New GridRangeInfoList
                copyRanges.Add(GridRangeInfo.Cells(0, 0, _reportPointsGridControl.RowCount, COL_BASELINE))
                _reportPointsGridControl.CutPaste.CopyRange(copyRanges)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Cutting whole rows copies their visible columns and then deletes the rows through
    ''' DeleteReportPoints, so the model is updated at once. A table cut is swallowed, and any other
    ''' range falls to the grid's default cut.
    ''' </summary>
    Private Sub _reportPointsGridControl_ClipboardCut(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _reportPointsGridControl.ClipboardCut
        Try
            If e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Rows Then
                ' The active range is a row range
                e.Handled = True
                Dim copyRanges As GridRangeInfoList
                copyRanges = New GridRangeInfoList
                Dim bottomRowIndex As Integer
                Dim topRowIndex As Integer
                For selRage As Integer = 0 To e.RangeList.Count - 1
                    topRowIndex = e.RangeList(selRage).Top
                    bottomRowIndex = e.RangeList(selRage).Bottom
                    For i As Integer = topRowIndex To bottomRowIndex
                        copyRanges.Add(GridRangeInfo.Cells(i, COL_NAME, i, COL_BASELINE))
                    Next
                Next
                _reportPointsGridControl.CutPaste.CopyRange(copyRanges)
                DeleteReportPoints()
            ElseIf e.RangeList.ActiveRange.RangeType = GridRangeInfoType.Table Then
                ' The active range is the table range
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    Private Sub _reportPointsGridControl_ClipboardPaste(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _reportPointsGridControl.ClipboardPaste
        Dim dataObj As New DataObject()
        Dim selection As GridRangeInfoList = Nothing
        Dim strCB, strFirstRow As String
        Dim firstReturnIndex, nrOfColumns As Integer

        Try
            ' Check how many columns of data we try to paste
            strCB = CStr(CType(Clipboard.GetDataObject(), DataObject).GetData(DataFormats.StringFormat))
            ' Cut the first row of data
            firstReturnIndex = strCB.IndexOf(vbCrLf)
            If firstReturnIndex = -1 Then
                strFirstRow = strCB
            Else
                strFirstRow = strCB.Substring(0, firstReturnIndex)
            End If
            ' The column count comes from the first line alone. Example: "a" Tab "b" Tab "c"
            ' followed by CRLF gives 3 columns.
            nrOfColumns = strFirstRow.Split(CChar(vbTab)).Length

            _reportPointsGridControl.Selections.GetSelectedRanges(selection, False)
            Dim leftColIndex As Integer
            If selection.Count > 0 Then
                For rangeNr As Integer = 0 To selection.Count - 1
                    If selection.ActiveRange.RangeType = GridRangeInfoType.Table Then
                        e.Handled = True
                        MessageManager.Instance.ShowDialog(Me.ParentForm, "It is not possible to paste over the whole table!", "Method Builder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                    End If
                    leftColIndex = selection(rangeNr).Left
                    If leftColIndex = 0 Then
                        ' A selection starting at column 0 is treated as starting at the name
                        ' column.
                        leftColIndex = 1
                    End If
                    ' The last pasted column is leftColIndex plus nrOfColumns minus 1, and it must
                    ' stay at or below Baseline so the hidden ID column is never written. Example:
                    ' left 5 with 3 columns gives 8, which is accepted (columns 5 to 7); left 6
                    ' with 3 columns gives 9, which is refused.
                    If leftColIndex + nrOfColumns > MAX_NR_OF_COLUMNS Then
                        e.Handled = True
                        MessageManager.Instance.ShowDialog(Me.ParentForm, "The area are to small for the paste content!", "Method Builder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                    End If
                Next rangeNr
            Else
                ' With no selection, the current cell's column is the paste anchor.
                leftColIndex = Me._reportPointsGridControl.CurrentCell.ColIndex
                If leftColIndex + nrOfColumns > MAX_NR_OF_COLUMNS Then
                    e.Handled = True
                    MessageManager.Instance.ShowDialog(Me.ParentForm, "The area are to small for the paste content!", "Method Builder", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _reportPointsGridControl_CurrentCellChanging(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _reportPointsGridControl.CurrentCellChanging
        Try
            ' Leaving a cell in the last row first appends another row, so there is always an
            ' empty row below the one being edited.
            If Me._reportPointsGridControl.CurrentCell.RowIndex = Me._reportPointsGridControl.RowCount Then
                AddNewReportPointRow()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' After a user edit, the last row is tested for content by joining the texts of the visible
    ''' columns. If any text is present, another row is appended so a blank entry row stays at the
    ''' bottom. The check is skipped entirely during PopulateReportPointGrid's fill.
    ''' </summary>
    Private Sub _reportPointsGridControl_CellsChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellsChangedEventArgs) Handles _reportPointsGridControl.CellsChanged
        Dim checkemptyness As New System.Text.StringBuilder()
        If Not (_fillFromCode) Then
            Try
                Dim col As Integer
                For col = COL_NAME To COL_BASELINE
                    checkemptyness.Append(Me._reportPointsGridControl.Item(Me._reportPointsGridControl.RowCount, col).Text)
                Next

                If checkemptyness.Length > 0 Then
                    Me._wrapper.AddRowToGridModel()
                    AutoSizeGrid()
                End If
            Catch ex As Exception
                ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
            End Try
        End If

    End Sub

End Class
