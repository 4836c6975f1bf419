' Shows every block known to MethodManager as a read-only Syncfusion grid and reports which block
' the user has picked. Each block takes three rows: a spacer row, a name row and a details row, so
' rows 1 to 3 belong to the first block, 4 to 6 to the second, and so on, with one empty row after
' the last block. Hidden column 1 holds the block id on the name and details rows and "Blank" on
' the spacer row. The current-cell handlers work together to step the cursor a whole block at a
' time, store the chosen block in _selectedBlock and raise SelectedBlockChanged.
' PrepareViewStyleInfo then redraws the borders of that block's rows as a thick coloured frame.
' Initialize must run before RefreshAll, because RefreshAll uses the wrapper and the "ImageCell"
' cell model that Initialize creates.
Imports Solrato.MethodRun.Model
Imports log4net
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.MethodRun.Util
Imports Solrato.ExceptionManagement
Imports System.ComponentModel
Imports System.Drawing

Partial Public Class BlockLayoutControl 
    Inherits UserControl

    ''' <summary>
    ''' Raised from CurrentCellActivated on every activation that leaves a selected block, even when
    ''' the block did not change.
    ''' </summary>
    Friend Event SelectedBlockChanged(ByVal blockAdapterItem As BlockAdapter)
    Private Const UNKNOWN_RUN_ORDER_ENCOUNTERED As String = "An unknown run order was encountered: "
    Private Const UNKNOWN_REOCCURING_TYPE_ENCOUNTERED As String = "An unknown reoccurring type was encountered: "
    Private Const UNKNOWN_SENDER_IN As String = "Unknown/unexpected sender encountered in "
    Private Const _MESSAGE_SECTION As String = "enterVariablesViewMessages"

    Private Const _INVALID_VALUE_MESSAGE As String = "wrongDataFormat"

    Private Shared _log As ILog
    ''' <summary>
    ''' Block ids in display order; the grid rows are built from this list, and its first entry
    ''' becomes the default selection.
    ''' </summary>
    Private _blockIds As KeyValueList
    ''' <summary>
    ''' Kept across RefreshAll, so a refresh does not reset the user's choice; it is set to the
    ''' first block only while it is still Nothing.
    ''' </summary>
    Private _selectedBlock As BlockAdapter
    ''' <summary>
    ''' Top row (the name row) of the name/details pair that was last redrawn with the current-cell
    ''' frame, or -1 when there is none.
    ''' </summary>
    Private lastSpecialRow As Integer = -1
    ''' <summary>
    ''' Set to -1 by the Up key and 1 by the Down key in CurrentCellKeyDown, read by
    ''' CurrentCellActivating to pick the target row, then reset to 0; 0 means the move did not come
    ''' from an arrow key.
    ''' </summary>
    Private keyMove As Integer
    ''' <summary>
    ''' Marker text written into the hidden column of spacer rows and returned by GetActiveBlockId
    ''' for any row with no id, including the trailing empty row.
    ''' </summary>
    Private Const HIDDEN_ROW_INFO_BLANK As String = "Blank" 'For search for block.
    ''' <summary>
    ''' Column 1 carries the block id, columns 2 and 8 are empty margins, and columns 3 to 7 hold
    ''' the visible block content.
    ''' </summary>
    Private Const HIDDEN_COLUMN As Integer = 1
    Private Const LEFT_MARGIN_COLUMN As Integer = 2
    Private Const FIRST_COLUMN_TO_USE As Integer = 3
    Private Const RIGHT_MARGIN_COLUMN As Integer = 8
    Private Const CYCLE_NOT_CONNECTED As String = "NOT_CONNECTED"

    Private _wrapper As GridWrapper
    ''' <summary>
    ''' Indices into _imageList for the pictures placed in block rows.
    ''' </summary>
    Private Enum imageIndex
        Blank = 0
        ReoccurringBlock = 1
        NextBlock = 2
    End Enum

    ''' <summary>
    ''' Width of the empty column to the left of the block content; setting it changes the padding
    ''' without touching the content columns.
    ''' </summary>
    Friend Property LeftMarginWidht() As Integer
        Get
            Return _blocksGridControl.ColWidths.GetSize(LEFT_MARGIN_COLUMN)
        End Get
        Set(ByVal value As Integer)
            _blocksGridControl.ColWidths.SetSize(LEFT_MARGIN_COLUMN, value)
        End Set
    End Property

    Friend Property RightMarginWidht() As Integer
        Get
            Return _blocksGridControl.ColWidths.GetSize(RIGHT_MARGIN_COLUMN)
        End Get
        Set(ByVal value As Integer)
            _blocksGridControl.ColWidths.SetSize(RIGHT_MARGIN_COLUMN, value)
        End Set
    End Property

    ''' <summary>
    ''' Last block chosen in the grid, or the first block after a refresh that found none chosen;
    ''' Nothing until blocks exist.
    ''' </summary>
    Public ReadOnly Property SelectedBlock() As BlockAdapter
        Get
            Return _selectedBlock
        End Get
    End Property


    Public Sub SetFocusInGrid()
        Me._blocksGridControl.Focus()
    End Sub

    ''' <summary>
    ''' Registers the "ImageCell" cell type that PopulateBlocksSummaryGrid assigns to image cells,
    ''' and creates the wrapper that PrepareBlocksSummaryGridAppearance needs, so it must run once
    ''' before the first RefreshAll.
    ''' </summary>
    Friend Sub Initialize()
        Me._blocksGridControl.CellModels.Add("ImageCell", New ImageCellModel(Me._blocksGridControl.Model))
        Me._wrapper = New GridWrapper(_blocksGridControl)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: it resets the styles and clears all rows, refills the rows
    ''' from MethodManager, then scrolls so the current cell stays visible.
    ''' </summary>
    Friend Sub RefreshAll()
        Me.RefreshBlockIds()
        Me.PrepareBlocksSummaryGridAppearance(_blocksGridControl)
        Me.PopulateBlocksSummaryGrid(_blocksGridControl)

        'Make sure selected cell is visible.
        Me.ScrollCellInView()
    End Sub

    ''' <summary>
    ''' Moves the current cell to the first row whose hidden id matches, which is the block's name
    ''' row, because the name and details rows both carry the id; no match leaves the grid
    ''' unchanged. Moving the cell goes through the activation handlers, which update
    ''' _selectedBlock.
    ''' </summary>
    Friend Sub SetSelectedBlock(ByVal blockId As String)
        Dim i As Integer
        For i = 1 To _blocksGridControl.RowCount
            If String.Compare(_blocksGridControl(i, HIDDEN_COLUMN).Text, blockId) = 0 Then
                Me._blocksGridControl.Focus()
                _blocksGridControl.CurrentCell.MoveTo(i, FIRST_COLUMN_TO_USE)
                Me.ScrollCellInView()
                Exit Sub
            End If
        Next

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Replaces the cached block list with a fresh fetch from the MethodManager singleton.
    ''' </summary>
    Private Sub RefreshBlockIds()
        _blockIds = MethodManager.Instance.FetchAllBlocks()
    End Sub

    ''' <summary>
    ''' Resets the grid to an empty, non-editable sheet with no default borders. Only borders set
    ''' explicitly in PopulateBlocksSummaryGrid exist afterwards, which is what the framing in
    ''' PrepareViewStyleInfo depends on.
    ''' </summary>
    Private Sub PrepareBlocksSummaryGridAppearance(ByVal grid As GridControl)
        _wrapper.RemoveYellowishColorToneInHeaders()
        grid.RefreshCurrentCellBehavior = GridRefreshCurrentCellBehavior.RefreshRow
        grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
        grid.WantTabKey = False
        ' Static cells display text but cannot be edited; CurrentCellStartEditing also cancels
        ' editing.
        grid.BaseStylesMap("Standard").StyleInfo.CellType = "Static"

        'We want to hide the first column which is used for search key.
        grid.Cols.Hidden.Item(0) = True
        ' Hides the header row and header column and sets the row and column counts to zero, so
        ' all earlier content is gone before repopulating.
        grid.Rows.Hidden.Item(0) = True
        grid.Rows.HeaderCount = 0
        grid.Cols.HeaderCount = 0
        grid.ColCount = 0
        grid.RowCount = 0
        grid.BaseStylesMap("Standard").StyleInfo.TextColor = System.Drawing.Color.Black
        grid.BaseStylesMap("Column Header").StyleInfo.TextColor = System.Drawing.Color.Black
        grid.BaseStylesMap("Column Header").StyleInfo.TextAlign = GridTextAlign.Left

        grid.BaseStylesMap("Header").StyleInfo.WrapText = False

        grid.Model.Properties.BackgroundColor = System.Drawing.Color.White
        grid.BackColor = System.Drawing.Color.White
        ' Turns off cell selection so that only the current-cell frame marks where the user is.
        grid.ControllerOptions = grid.ControllerOptions And Not GridControllerOptions.SelectCells

        ' Removes all four borders from the standard style so that cells have none unless a border
        ' is set on them directly.
        Dim gb As New GridBorder(GridBorderStyle.None)
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Right = gb
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Bottom = gb
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Top = gb
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Left = gb
        grid.AllowSelection = GridSelectionFlags.None
    End Sub


    ''' <summary>
    ''' Writes three rows per block, appends one disabled empty row, then sizes rows and columns to
    ''' their content. It runs between BeginUpdate and EndUpdate so the grid repaints only once.
    ''' </summary>
    Private Sub PopulateBlocksSummaryGrid(ByVal grid As GridControl)

        grid.BeginUpdate()
        Dim blockSearchKeyDictionary As DictionaryEntry
        Dim row As Integer

        Dim methodName As String
        Dim thickBorder As New GridBorder(GridBorderStyle.Solid, Color.Black, GridBorderWeight.Medium)

        Dim adapter As BlockAdapter
        ' Eight columns: hidden id column 1, margin columns 2 and 8, and content in columns 3 to
        ' 7.
        grid.ColCount = 8
        grid.RowCount = 0
        grid.Cols.Hidden.Item(HIDDEN_COLUMN) = True
        row = 0


        'Refetch our block names.
        Me.RefreshBlockIds()

        ' Each block gets rows 3k+1, 3k+2 and 3k+3, where k is its zero-based position; the
        ' row-mod-3 arithmetic in the current-cell handlers depends on this layout.
        For Each blockSearchKeyDictionary In _blockIds
            'Fetch the block adapter.
            adapter = MethodManager.Instance.FetchBlockAdapter(CType(blockSearchKeyDictionary.Key, String))

            '1
            grid.RowCount = grid.RowCount + 3
            row += 1
            ' Spacer row: its hidden text is "Blank", so selecting it does not change the selected
            ' block.
            grid.Item(row, HIDDEN_COLUMN).Text = HIDDEN_ROW_INFO_BLANK 'Add an invisble cell item with search info.

            ' A non-reoccurring block other than the first one gets the "next block" image across
            ' columns 3 to 7 of its spacer row; the first block and reoccurring blocks get an
            ' empty spacer.
            If adapter.Reocurring = False And ((_blockIds.IndexOf(adapter.BlockId)) <> 0) Then
                grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(row, 3, row, 7))
                grid.Item(row, 3).Tag = _imageList.Images(imageIndex.NextBlock)
                grid.Item(row, 3).CellType = "ImageCell"
            End If

            '2
            row += 1
            grid.Item(row, HIDDEN_COLUMN).Text = CType(blockSearchKeyDictionary.Key, String) 'Here we set the invisble cell item with search info.
            If adapter.Reocurring Then
                ' The reoccurring image covers column 3 of both the name and details rows, so the
                ' name moves to column 4 and the frame runs from column 4 to 7; normal blocks are
                ' framed from column 3 to 7.
                grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(row, 3, row + 1, 3)) 'Reoccuring. Should span two rows.
                grid.Item(row, 3).ImageList = _imageList
                grid.Item(row, 3).Tag = _imageList.Images(imageIndex.ReoccurringBlock)
                grid.Item(row, 3).CellType = "ImageCell" 'Insert tag format in cell

                grid.Item(row, 4).Font.Bold = True
                grid.Item(row, 4).Text = adapter.BlockName
                grid.Item(row, 4).Borders.Top = thickBorder
                grid.Item(row, 5).Borders.Top = thickBorder
                grid.Item(row, 6).Borders.Top = thickBorder
                grid.Item(row, 7).Borders.Top = thickBorder
                grid.Item(row, 4).Borders.Left = thickBorder
                grid.Item(row, 7).Borders.Right = thickBorder

            Else
                grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(row, 3, row, 4)) 'Normal case. Should span two columns.
                grid.Item(row, 3).Font.Bold = True
                grid.Item(row, 3).Text = adapter.BlockName
                grid.Item(row, 3).Borders.Top = thickBorder
                grid.Item(row, 4).Borders.Top = thickBorder
                grid.Item(row, 5).Borders.Top = thickBorder
                grid.Item(row, 6).Borders.Top = thickBorder
                grid.Item(row, 7).Borders.Top = thickBorder
                grid.Item(row, 3).Borders.Left = thickBorder
                grid.Item(row, 7).Borders.Right = thickBorder
            End If


            '3
            row += 1
            grid.Item(row, HIDDEN_COLUMN).Text = CType(blockSearchKeyDictionary.Key, String) 'Add an invisble cell item with search info.
            ' A block without a cycle reference shows "Not connected" in red; otherwise the name
            ' of the referenced cycle is looked up.
            If String.IsNullOrEmpty(adapter.CycleReference) Then
                methodName = "Not connected"
            Else
                methodName = MethodManager.Instance.FetchCycleAdapter(adapter.CycleReference).Name
            End If

            ' Reoccurring blocks also show an interval summary in column 7, built from their
            ' First, Last and interval settings.
            If adapter.Reocurring Then
                grid.Item(row, 4).Text = "[" & adapter.BlockType & "]"
                grid.Item(row, 5).Text = methodName
                If methodName.Equals("Not connected") Then
                    grid.Item(row, 5).TextColor = Color.Red
                End If

                Dim intervalString As String
                intervalString = Nothing

                ' The parts are joined with " / ". For example, First and Last true, the "every"
                ' setting with Every = 2 gives "Before / after / every 2 cycles."; with none of
                ' these set the text ends up empty.
                If adapter.First Then
                    intervalString = "Before"
                End If

                If adapter.Last Then
                    If (intervalString Is Nothing) Then
                        intervalString = "After"
                    Else
                        intervalString &= " / after"
                    End If
                End If

                ' Only one of the two interval modes applies; any other IntervalSettings value
                ' adds nothing.
                If adapter.IntervalSettings = BlockAdapter.intervalStatus.statusEvery Then
                    If intervalString Is Nothing Then
                        If adapter.Every = 1 Then
                            intervalString = "Every " & adapter.Every & " cycle."
                        Else
                            intervalString = "Every " & adapter.Every & " cycles."
                        End If
                    Else
                        If adapter.Every = 1 Then
                            intervalString &= " / every " & adapter.Every & " cycle."
                        Else
                            intervalString &= " / every " & adapter.Every & " cycles."
                        End If
                    End If
                ElseIf adapter.IntervalSettings = BlockAdapter.intervalStatus.statusDistribute Then
                    If intervalString Is Nothing Then
                        If adapter.Distribute = 1 Then
                            intervalString = "Distribute " & adapter.Distribute & " time."
                        Else
                            intervalString = "Distribute " & adapter.Distribute & " times."
                        End If
                    Else
                        If adapter.Distribute = 1 Then
                            intervalString &= " / distribute " & adapter.Distribute & " time."
                        Else
                            intervalString &= " / distribute " & adapter.Distribute & " times."
                        End If
                    End If
                End If

                If intervalString Is Nothing Then
                    intervalString = ""
                End If
                grid.Item(row, 7).TextMargins.Left = 5
                grid.Item(row, 7).TextMargins.Right = 5
                grid.Item(row, 7).Text = intervalString

                grid.Item(row, 4).Borders.Bottom = thickBorder
                grid.Item(row, 5).Borders.Bottom = thickBorder
                grid.Item(row, 6).Borders.Bottom = thickBorder
                grid.Item(row, 7).Borders.Bottom = thickBorder
                grid.Item(row, 4).Borders.Left = thickBorder
                grid.Item(row, 7).Borders.Right = thickBorder

            Else
                ' Non-reoccurring detail row: the type covers columns 3 and 4 and the cycle name
                ' goes in column 5, inside the same thick frame.
                If String.IsNullOrEmpty(adapter.CycleReference) Then
                    methodName = "Not connected"
                Else
                    methodName = MethodManager.Instance.FetchCycleAdapter(adapter.CycleReference).Name
                End If

                grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(row, 3, row, 4))
                grid.Item(row, 3).Text = "[" & adapter.BlockType & "]"
                grid.Item(row, 5).Text = methodName
                If methodName.Equals("Not connected") Then
                    grid.Item(row, 5).TextColor = Color.Red
                End If

                grid.Item(row, 3).Borders.Bottom = thickBorder
                grid.Item(row, 4).Borders.Bottom = thickBorder
                grid.Item(row, 5).Borders.Bottom = thickBorder
                grid.Item(row, 6).Borders.Bottom = thickBorder
                grid.Item(row, 7).Borders.Bottom = thickBorder
                grid.Item(row, 3).Borders.Left = thickBorder
                grid.Item(row, 7).Borders.Right = thickBorder
            End If

            ' Repetition text for column 6. Times = 3 with the random run order gives "3 times
            ' random." When Times is below 1 the string is Nothing, and appending to it gives just
            ' the suffix, for example " order.".
            Dim timesString As String = Nothing
            If adapter.Times = 1 Then
                timesString = adapter.Times & " time"
            ElseIf adapter.Times > 1 Then
                timesString = adapter.Times & " times"
            End If


            ' A run order outside these three leaves only the times text, or Nothing.
            If adapter.RunOrder = BlockAdapter.runOrderDefinition.runOrderOrder Then

                timesString &= " order."

            ElseIf adapter.RunOrder = BlockAdapter.runOrderDefinition.runOrderStep Then

                timesString &= " as entered."

            ElseIf adapter.RunOrder = BlockAdapter.runOrderDefinition.runOrderRandom Then

                timesString &= " random."

            End If

            grid.Item(row, 6).TextMargins.Left = 5
            grid.Item(row, 6).TextMargins.Right = 5
            grid.Item(row, 6).Text = timesString
        Next
        ' Extra empty row after the last block; it is read-only and disabled, and GetActiveBlockId
        ' reads it as "Blank".
        grid.RowCount = grid.RowCount + 1
        row += 1
        grid.RowStyles.Item(row).ReadOnly = True
        grid.RowStyles.Item(row).Enabled = False

        ' Covered cells are included in the resize so that merged name and image cells get enough
        ' width and height.
        grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(1, 1, grid.RowCount, grid.ColCount), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.ResizeCoveredCells)
        grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(1, 1, grid.RowCount, grid.ColCount), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.ResizeCoveredCells)

        ' Picks the first listed block by default only when nothing is selected yet; an existing
        ' selection is kept even if that block is no longer in the list.
        If _selectedBlock Is Nothing AndAlso _blockIds.Count > 0 Then
            Me._selectedBlock = MethodManager.Instance.FetchBlockAdapter(CType(Me._blockIds.Item(0).Key, String))
        End If

        grid.EndUpdate()

        grid.Refresh()
    End Sub

    ''' <summary>
    ''' Updates _selectedBlock from the current row; spacer and trailing rows keep the previous
    ''' selection instead of clearing it.
    ''' </summary>
    Private Sub SetSelectedBlock()
        Dim blockId As String = GetActiveBlockId()
        If Not blockId.Equals(HIDDEN_ROW_INFO_BLANK) Then
            _selectedBlock = MethodManager.Instance.FetchBlockAdapter(blockId)
        End If
    End Sub

    ''' <summary>
    ''' Reads the hidden column of the current row and maps empty text to "Blank", so callers only
    ''' need to compare against one marker.
    ''' </summary>
    Private Function GetActiveBlockId() As String
        Dim currentCell As GridCurrentCell = _blocksGridControl.CurrentCell

        Dim blockId As String
        blockId = _blocksGridControl.Item(currentCell.RowIndex, 1).Text
        If String.IsNullOrEmpty(blockId) Then
            blockId = HIDDEN_ROW_INFO_BLANK
        End If
        Return blockId
    End Function

    'This function checks if a cell is visible and makes it visible
    'if necessary.
    Private Sub ScrollCellInView()
        Dim currentCell As GridCurrentCell = _blocksGridControl.CurrentCell
        ' Scrolls only when there is a current cell, meaning both indices are 0 or greater.
        If currentCell.RowIndex > -1 AndAlso currentCell.ColIndex > -1 Then
            _blocksGridControl.ScrollCellInView(currentCell.RowIndex, currentCell.ColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Same row search and cursor move as SetSelectedBlock(String), but any exception is shown in a
    ''' dialog instead of being passed to the caller.
    ''' </summary>
    Private Sub SetSelectedBlockFrame(ByVal blockId As String)
        Try
            Dim i As Integer
            For i = 1 To _blocksGridControl.RowCount
                If String.Compare(_blocksGridControl(i, HIDDEN_COLUMN).Text, blockId) = 0 Then
                    Me._blocksGridControl.Focus()
                    _blocksGridControl.CurrentCell.MoveTo(i, FIRST_COLUMN_TO_USE)
                    Me.ScrollCellInView()
                    Exit For
                End If
            Next

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    'Here the selected block is framed.
    Private Sub _blocksGridControl_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles _blocksGridControl.PrepareViewStyleInfo
        ' Runs for each cell as it is drawn and changes only the style used for drawing, not the
        ' stored cell style.
        Try
            Dim blockSummaryGrid As GridControl = CType(_blocksGridControl, GridControl)

            'this is to remove some of the margins
            If e.RowIndex > 0 And e.ColIndex > 0 Then
                e.Style.TextMargins.Left = 0
                e.Style.TextMargins.Right = 0
                e.Style.TextMargins.Top = 0
                e.Style.TextMargins.Bottom = 0
            End If


            ' The selected block's name and details rows both carry its id in column 1, so both
            ' rows are matched. Only sides that already have a border set in
            ' PopulateBlocksSummaryGrid are replaced by the extra-thick blue-grey border, so the
            ' outline of the block becomes the frame.
            If e.RowIndex > 0 And e.ColIndex > 0 Then
                Dim theBorder As New GridBorder(GridBorderStyle.Solid, Color.FromArgb(140, 155, 190), GridBorderWeight.ExtraExtraThick)

                'If selected block is equal
                If _selectedBlock IsNot Nothing AndAlso blockSummaryGrid.Item(e.RowIndex, 1).Text.Equals(_selectedBlock.BlockId) Then


                    'here we are going to grid the border of this cell if it already has a border
                    If Not blockSummaryGrid.Item(e.RowIndex, e.ColIndex).Borders.HasBottom = False _
                    Then
                        ' The stored border is checked rather than e.Style, because e.Style may
                        ' already include the changes made for this draw.
                        e.Style.Borders.Bottom = theBorder
                    End If
                    If Not blockSummaryGrid.Item(e.RowIndex, e.ColIndex).Borders.HasTop = False _
                    Then
                        e.Style.Borders.Top = theBorder
                    End If
                    If Not blockSummaryGrid.Item(e.RowIndex, e.ColIndex).Borders.HasLeft = False _
                    Then
                        e.Style.Borders.Left = theBorder
                    End If
                    If Not blockSummaryGrid.Item(e.RowIndex, e.ColIndex).Borders.HasRight = False _
                    Then
                        e.Style.Borders.Right = theBorder
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#Region "Event handlers for data grid."

    Private Sub _blocksGridControl_SelectionChanging(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridSelectionChangingEventArgs) Handles _blocksGridControl.SelectionChanging
        Try
            ' Cancels any selection larger than a single cell, so dragging cannot mark ranges.
            If e.Range.Height > 1 Or e.Range.Width > 1 Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the pair of rows for the current block redrawn and publishes the selection. When the
    ''' row changes, the previously framed pair is redrawn without the frame, and the current-cell
    ''' border is shown; landing on the same row again hides it.
    ''' </summary>
    Private Sub _blocksGridControl_CurrentCellActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _blocksGridControl.CurrentCellActivated
        Dim c As GridCurrentCell = _blocksGridControl.CurrentCell
        Try
            'If the current row has changed.
            If lastSpecialRow <> c.RowIndex Then
                ' lastSpecialRow is cleared first so that a new pair is stored only when the new
                ' row is a name or details row.
                Dim oldsp As Integer = lastSpecialRow
                lastSpecialRow = -1
                If oldsp > -1 Then
                    RefreshRowPair(oldsp)
                End If

                'Show the framing.
                _blocksGridControl.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible

                'Help to skip-lines.

                'If we goes up.
                If (c.RowIndex Mod 3) = 2 And oldsp <> c.RowIndex Then
                    ' Name row (row mod 3 = 2): it is the top of its pair. A details row (mod 0)
                    ' points back to the name row above it, unless the cursor has only moved down
                    ' from that name row.
                    lastSpecialRow = c.RowIndex
                    'If we goes down.
                ElseIf (c.RowIndex Mod 3) = 0 And (oldsp + 1) <> c.RowIndex Then
                    lastSpecialRow = c.RowIndex - 1
                End If 'Else None of the above; do not set on skip line.
            Else
                'Hide the framing.
                _blocksGridControl.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.HideAlways
            End If

            ' Redraws the new pair so PrepareViewStyleInfo can apply the frame to both rows.
            If lastSpecialRow > -1 Then 'Should we refresh?
                RefreshRowPair(lastSpecialRow)
            End If

            ' Sets the selection before raising the event, so listeners get the block for the row
            ' just activated.
            SetSelectedBlock()
            If _selectedBlock IsNot Nothing Then
                RaiseEvent SelectedBlockChanged(_selectedBlock)
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the given row and the row below it, which is the name/details pair of one block when
    ''' topRow is a name row.
    ''' </summary>
    Private Sub RefreshRowPair(ByVal topRow As Integer)
        _blocksGridControl.RefreshRange(GridRangeInfo.Rows(topRow, topRow + 1))
    End Sub

    'To do the correct jump of  three lines at the time in the method list...
    Private Sub _blocksGridControl_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles _blocksGridControl.CurrentCellActivating
        Try
            ' Forces the current cell into the hidden id column, whichever column was clicked or
            ' reached with the keyboard.
            e.ColIndex = 1

            Dim g As GridControl = CType(sender, GridControl)

            'keyMove contains the integer that specifies how much to move up or down.
            If keyMove = -1 Then
                ' Up arrow: a details row target becomes the name row above it, and a spacer
                ' target jumps two rows up to the previous block's name row; for example, from
                ' name row 5 the target row 4 becomes row 2.
                If (e.RowIndex Mod 3) = 0 Then
                    e.RowIndex = e.RowIndex - 1
                ElseIf (e.RowIndex Mod 3) = 1 Then
                    e.RowIndex = e.RowIndex - 2
                End If
            ElseIf keyMove = 1 Then
                ' Down arrow: a details row target jumps to the next block's name row, for example
                ' 3 becomes 5; a name row target moves on to its details row; row 1 becomes row 2.
                ' Other spacer rows are left as they are.
                If (e.RowIndex Mod 3) = 0 Then
                    e.RowIndex = e.RowIndex + 2
                ElseIf (e.RowIndex Mod 3) = 1 Then
                    If e.RowIndex = 1 Then
                        e.RowIndex = e.RowIndex + 1
                    End If
                ElseIf (e.RowIndex Mod 3) = 2 Then
                    e.RowIndex = e.RowIndex + 1
                End If
            ElseIf keyMove = 0 Then
                ' Any other move, such as a mouse click: clicking a details row selects that
                ' block's name row, and clicking a spacer row keeps the cursor where it is.
                If (e.RowIndex Mod 3) = 0 Then
                    e.RowIndex = e.RowIndex - 1
                ElseIf (e.RowIndex Mod 3) = 1 Then
                    e.RowIndex = g.CurrentCell.RowIndex
                End If
            End If

            'Security...
            If e.RowIndex <= 0 Then e.RowIndex = 0
            ' Clamps the target to the range 0 to RowCount, because the row arithmetic above can
            ' go past the last row.
            If e.RowIndex > g.RowCount Then e.RowIndex = g.RowCount

            ' Clears the arrow direction so that the next activation not caused by an arrow key is
            ' handled as a click.
            keyMove = 0
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    'So we get the key for the movement of three lines.
    Private Sub _blocksGridControl_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _blocksGridControl.CurrentCellKeyDown
        Try
            ' Only the vertical arrow keys are recorded; other keys leave keyMove unchanged.
            If e.KeyCode = Keys.Up Then
                keyMove = -1
            ElseIf e.KeyCode = Keys.Down Then
                keyMove = 1
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    'No editing is allowed in this grid.
    Private Sub _blocksGridControl_CurrentCellStartEditing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _blocksGridControl.CurrentCellStartEditing
        Try
            ' Cancels every edit attempt, whatever the cell.
            e.Cancel = True
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

End Class
