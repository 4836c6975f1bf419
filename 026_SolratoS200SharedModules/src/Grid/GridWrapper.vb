' Wraps one Syncfusion GridControl and offers helpers for setup, styling, clipboard copy and
' paste, sorting, context menus and rendering to metafiles. The constructor subscribes to the
' grid's paste, column-resize, row-resize and copy events, and those handlers read the Boolean
' option fields that the properties set, so changing an option affects the next user action rather
' than changing the grid at once. Multi-column sort keeps the last sorted column and direction in
' fields and in the header cell's Tag, and each sort rebuilds the data rows through the private
' SortRow comparer. Context-menu items all go into one IGridContextMenu, created either by
' AddCopyPasteMenu or lazily from the first custom item, and ShowContextMenu needs it to exist.
' The shared metafile helpers split the grid into page-sized row and column ranges and draw each
' range separately.
Imports System.ComponentModel
Imports System.Text
Imports System.Drawing.Imaging
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Drawing

Namespace Grid

	''' <summary>
	''' A grid wrapper to make it easier to set up and work with the syncfusion grid
	''' </summary>
	Public Class GridWrapper

		''' <summary>
		''' The wrapped control; every instance method works on it, and the event handlers are
		''' attached to the control passed to the constructor.
		''' </summary>
		Private _grid As GridControl
		''' <summary>
		''' Read by ResizingColumnsEventHandler; when True, a double-click resize is replaced by a
		''' fit-to-contents resize.
		''' </summary>
		Private _columnsResizeEnableAutoResizeOnDoubleClick As Boolean
		''' <summary>
		''' Read by ResizingColumnsEventHandler; when True, a resize to width 0 is changed to width
		''' 5.
		''' </summary>
		Private _columnsResizePreventZeroSizeColumns As Boolean
		''' <summary>
		''' Read by ResizingRowsEventHandler on every row resize attempt; True cancels it.
		''' </summary>
		Private _preventRowHeightResize As Boolean
		''' <summary>
		''' Read by ClipboardPasteEventHandler to decide whether FillDown runs on paste.
		''' </summary>
		Private _cutPasteEnableFillDown As Boolean
		''' <summary>
		''' Stored from the constructor argument, which may be Nothing.
		''' </summary>
		Private _errorHandlerCallback As ErrorHandlerDelegate
		''' <summary>
		''' Raised once per cell that FillDown writes, with the grid as sender and the pasted text.
		''' </summary>
		Public Event GridCellTextChanged(sender As Object, row As Integer, col As Integer, text As String)
		''' <summary>
		''' Left-to-right gradient assigned to the "Row Header" base style by
		''' RemoveYellowishColorToneInHeaders.
		''' </summary>
		Private _cellHeaderInteriorHorizontalGradient As Syncfusion.Drawing.BrushInfo = New BrushInfo(GradientStyle.Horizontal, Color.FromArgb(203, 199, 184), Color.FromArgb(236, 234, 230))
		''' <summary>
		''' Top-to-bottom gradient with the same two colours, assigned to the "Header" and "Column
		''' Header" base styles.
		''' </summary>
		Private _cellHeaderInteriorvERTICALGradient As Syncfusion.Drawing.BrushInfo = New BrushInfo(GradientStyle.Vertical, Color.FromArgb(203, 199, 184), Color.FromArgb(236, 234, 230))
		''' <summary>
		''' The single menu that cut/copy/paste items, custom items and separators are added to;
		''' Nothing until AddCopyPasteMenu, GetMenuFor or GetContextMenuFrom sets it.
		''' </summary>
		Private _theGridContextMenu As IGridContextMenu
		''' <summary>
		''' Set by SetMultiColumnSortEnabled; every sort method does nothing while it is False.
		''' </summary>
		Private _multiColSortEnabled As Boolean
		''' <summary>
		''' Last column sorted by MultiColumnSortInternal; 0 means no column has been sorted yet, so
		''' calls without a column exit early.
		''' </summary>
		Private _multiSortedCol As Integer
		''' <summary>
		''' Direction of the last sort, passed to each SortRow built by MultiColumnSortInternal.
		''' </summary>
		Private _sortDirection As ListSortDirection

		'Grid utility methods
		Public Delegate Sub ErrorHandlerDelegate(message As String, e As Exception)

		''' <summary>
		''' Default options: no auto-fit on double-click, zero-width columns allowed, row resizing
		''' blocked, fill-down off, and pasting may not add rows or columns.
		''' </summary>
		Public Sub New(grid As GridControl, Optional errorHandler As ErrorHandlerDelegate = Nothing)
			_grid = grid
			_errorHandlerCallback = errorHandler
			_columnsResizeEnableAutoResizeOnDoubleClick = False
			_columnsResizePreventZeroSizeColumns = False
			_preventRowHeightResize = True
			_cutPasteEnableFillDown = False

			'default = appending rows not allowed during paste
			AllowAppendRowsDuringPaste = False
			AllowAppendColsDuringPaste = False

			' The handlers are attached to this grid only; assigning another control to Grid later
			' does not move them.
			AddHandler _grid.ClipboardPaste, AddressOf ClipboardPasteEventHandler
			AddHandler _grid.ResizingColumns, AddressOf ResizingColumnsEventHandler
			AddHandler _grid.ResizingRows, AddressOf ResizingRowsEventHandler
			' Copy requests from the grid itself go through GridClipboardCopy, so keyboard copy
			' and the menu's Copy item produce the same text.
			AddHandler _grid.ClipboardCopy, AddressOf GridClipboardCopy
		End Sub


		''' <summary>
		''' Each assignment of True adds another ColsHiding subscription and each False removes one,
		''' so repeated True values need the same number of False values to detach fully.
		''' </summary>
		Public WriteOnly Property PreventHiddenColumsFromShowingOnDoubleClick As Boolean
			Set(prevent As Boolean)
				If (prevent) Then
					' Uses the Grid property, so the handler goes to whatever control Grid holds
					' at the time of setting.
					AddHandler Grid.ColsHiding, AddressOf ColsHiding
				Else
					RemoveHandler Grid.ColsHiding, AddressOf ColsHiding
				End If
			End Set
		End Property


		''' <summary>
		''' The setter only swaps the reference; options stored in the previous control (selection,
		''' clipboard flags, cell models) are not copied over.
		''' </summary>
		Public Property Grid As GridControl
			Get
				Return _grid
			End Get
			Set(value As GridControl)
				_grid = value
			End Set
		End Property

		''' <summary>
		''' When set to true, doubleclick on the divider line between columns
		''' causes the column to autoresize to fit its contents.
		''' When set to false (the default), the grid's own doubleclick behaviour applies.
		''' </summary>
		Public Property ColumnsResizeEnableAutoResizeOnDoubleClick As Boolean
			Get
				Return _columnsResizeEnableAutoResizeOnDoubleClick
			End Get
			Set(value As Boolean)
				_columnsResizeEnableAutoResizeOnDoubleClick = value
			End Set
		End Property

		''' <summary>
		''' When setting to true, column resizing to width zero will be set to a default width of 5.
		''' </summary>
		Public Property ColumnsResizePreventZeroSizeColumns As Boolean
			Get
				Return _columnsResizePreventZeroSizeColumns
			End Get
			Set(value As Boolean)
				_columnsResizePreventZeroSizeColumns = value
			End Set
		End Property

		''' <summary>
		''' When set to true (the default), the user cannot resize row heights.
		''' </summary>
		Public Property PreventRowHeightResize As Boolean
			Get
				Return _preventRowHeightResize
			End Get
			Set(value As Boolean)
				_preventRowHeightResize = value
			End Set
		End Property

		''' <summary>
		''' When True, pasting a single clipboard value into a selection fills every selected cell
		''' (see FillDown).
		''' </summary>
		Public Property CutPasteEnableFillDown As Boolean
			Get
				Return _cutPasteEnableFillDown
			End Get
			Set(value As Boolean)
				_cutPasteEnableFillDown = value
			End Set
		End Property


		''' <summary>
		''' Pass-through to the grid model's selection options; nothing is cached here.
		''' </summary>
		Public Property AllowedCellSelection As GridSelectionFlags
			Get
				Return _grid.Model.Options.AllowSelection
			End Get
			Set(value As GridSelectionFlags)
				_grid.Model.Options.AllowSelection = value
			End Set
		End Property

		''' <summary>
		''' The default value is set to left (only). IMPORTANT to note that the default value is NOT {Left + Right}
		''' </summary>
		''' <remarks></remarks>
		Public Property UsedMouseButtonsForCellSelection As MouseButtons
			Get
				Return _grid.Model.Options.SelectCellsMouseButtonsMask
			End Get
			Set(value As MouseButtons)
				_grid.Model.Options.SelectCellsMouseButtonsMask = value
			End Set
		End Property

		''' <summary>
		''' Reads and writes the NoAppendRows bit of the model's clipboard flags directly, so its
		''' value reflects any other code that changes those flags.
		''' </summary>
		Public Property AllowAppendRowsDuringPaste As Boolean
			Get
				' Bit 512 (NoAppendRows) set blocks row appending, so appending counts as allowed only when the
				' bit is clear.
				Return (_grid.Model.CutPaste.ClipboardFlags And GridDragDropFlags.NoAppendRows) = 0
			End Get
			Set(allow As Boolean)
				' Setting the bit with Or is harmless when it is already set.
				If Not allow Then
					_grid.Model.CutPaste.ClipboardFlags = _
					   _grid.Model.CutPaste.ClipboardFlags Or GridDragDropFlags.NoAppendRows
				Else
					' Subtraction clears the bit only when it is set; subtracting an unset bit
					' would change other flags, hence the guard.
					If (_grid.Model.CutPaste.ClipboardFlags And GridDragDropFlags.NoAppendRows) > 0 Then
						_grid.Model.CutPaste.ClipboardFlags = _grid.Model.CutPaste.ClipboardFlags - GridDragDropFlags.NoAppendRows
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Same read/write scheme as AllowAppendRowsDuringPaste, on the NoAppendCols bit.
		''' </summary>
		Public Property AllowAppendColsDuringPaste As Boolean
			Get
				' Same scheme as for rows, with bit 1024 (NoAppendCols).
				Return (_grid.Model.CutPaste.ClipboardFlags And GridDragDropFlags.NoAppendCols) = 0
			End Get
			Set(allow As Boolean)
				If Not allow Then
					_grid.Model.CutPaste.ClipboardFlags = _
					   _grid.Model.CutPaste.ClipboardFlags Or GridDragDropFlags.NoAppendCols
				Else
					' Guarded for the same reason as the row version: the bit is only subtracted
					' when present.
					If (_grid.Model.CutPaste.ClipboardFlags And GridDragDropFlags.NoAppendCols) > 0 Then
						_grid.Model.CutPaste.ClipboardFlags = _grid.Model.CutPaste.ClipboardFlags - GridDragDropFlags.NoAppendCols
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Turns multicolumn sort on/off.  If the header cell has a tag, then if it is sorting on that header
		''' for the first time, it will sort ascending.  Clicking on the same header again will reverse the direction
		''' as this is the behviour that multi column sort should be implemented for.
		''' </summary>
		''' <param name="enabled">Indicates whether multicolumn sorting should be enabled</param>
		Public Sub SetMultiColumnSortEnabled(enabled As Boolean)
			' Registers or removes the cell model named "SortColumnHeader", the name
			' MultiColumnSortInternal assigns to the sorted header cell, so the model must be
			' registered before a sort marks a header with it.
			_multiColSortEnabled = enabled
			If (_multiColSortEnabled) Then
				_grid.CellModels.Add("SortColumnHeader", New GridSortColumnHeaderCellModel(_grid.Model))
			Else
				_grid.CellModels.Remove("SortColumnHeader")
			End If
		End Sub

		''' <summary>
		''' Multicolumn sort the grid. The sort is performed by updating the CellModel to SortColumnHeader and back again.
		''' </summary>
		''' <param name="useSameDirection">If True, grid is sorted in the same direction that the col was last sorted in, otherwise a new sort is performed.  This is a temporary fix.. see comment in code.</param>
		''' <param name="col">Column number. Optional. If it is not specified or if it is negative, then the method determines the default value. </param>
		Public Sub MultiColumnSort(Optional ByVal useSameDirection As Boolean = False, Optional ByVal col As Integer = -1, _
			Optional ByVal userDefinedDirection As GridSortDirection = GridSortDirection.Flip)

			' Chosen below from the header cell's Tag or from userDefinedDirection, then handed to
			' MultiColumnSortInternal.
			Dim sortdirection As ListSortDirection

			If (_multiColSortEnabled) Then
				Dim sortcol As Integer
				' A column of 0 or less means resort the last sorted column; if there is none yet,
				' nothing happens.
				If (col <= 0) Then
					If (_multiSortedCol > 0) Then
						sortcol = _multiSortedCol
					Else
						Exit Sub
					End If
				Else
					sortcol = col
				End If

				' Reads the direction stored in the header cell's Tag at row Rows.HeaderCount;
				' with no Tag it falls back to Ascending.
				If (useSameDirection) Then
					If (_grid.Item(_grid.Rows.HeaderCount, sortcol).HasTag) Then
						'This currently will not be called since MultiColumnSort is only called with its default value as 'false'
						'If in the future, useSameDirection needs to be sent as 'true' then this should be handled explicitly
						'and the way it should be currently the grid gets sorted the first time in decending and then it just 
						'flips between the two modes.. it should be changed so that the second click is always a decending click
						sortdirection = CType(_grid.Item(_grid.Rows.HeaderCount, sortcol).Tag, Integer)
					Else
						sortdirection = ListSortDirection.Ascending
					End If
				ElseIf (userDefinedDirection = GridSortDirection.Flip) Then
					If (_grid.Item(_grid.Rows.HeaderCount, sortcol).HasTag) Then
						If (CType(_grid.Item(_grid.Rows.HeaderCount, sortcol).Tag, Integer) = ListSortDirection.Ascending) Then
							sortdirection = ListSortDirection.Descending
						Else
							sortdirection = ListSortDirection.Ascending
						End If
					Else
						sortdirection = ListSortDirection.Ascending
					End If
				Else
					' An explicit direction ignores the Tag; any value other than Ascending is
					' treated as Descending.
					If (userDefinedDirection = GridSortDirection.Ascending) Then
						sortdirection = ListSortDirection.Ascending
					Else
						sortdirection = ListSortDirection.Descending
					End If
				End If

				' The chosen direction is stored into the header Tag again by
				' MultiColumnSortInternal, which is what the next Flip reads.
				MultiColumnSortInternal(sortdirection, sortcol)
			End If
		End Sub

		''' <summary>
		''' Same as MultiColumnSort with Flip, but the direction Tag is read from and written to
		''' sortHeaderRow instead of the default header row.
		''' </summary>
		Public Sub MultiColumnSortForMultipleHeaderRows(sortHeaderRow As Integer, Optional ByVal col As Integer = -1)
			If (_multiColSortEnabled) Then
				Dim sortColumn As Integer
				Dim sortDirection As ListSortDirection

				' As in MultiColumnSort, 0 or less reuses the last sorted column and exits when
				' none exists.
				If (col <= 0) Then
					If (_multiSortedCol > 0) Then
						sortColumn = _multiSortedCol
					Else
						Exit Sub
					End If
				Else
					sortColumn = col
				End If

				' No Tag on the header cell means first sort on this column, so it starts
				' Ascending; otherwise the stored direction is reversed.
				If (_grid.Item(sortHeaderRow, sortColumn).HasTag) Then
					If (CType(_grid.Item(sortHeaderRow, sortColumn).Tag, Integer) = ListSortDirection.Ascending) Then
						sortDirection = ListSortDirection.Descending
					Else
						sortDirection = ListSortDirection.Ascending
					End If
				Else
					sortDirection = ListSortDirection.Ascending
				End If

				MultiColumnSortInternal(sortDirection, sortColumn, sortHeaderRow)
			End If
		End Sub

		''' <summary>
		''' Sorts data rows by physically rewriting them in sorted order; the header cells in
		''' headerRow are retyped so only the sorted column shows the sort header.
		''' </summary>
		Private Sub MultiColumnSortInternal(direction As ListSortDirection, Optional ByVal col As Integer = -1, Optional ByVal headerRow As Integer = 0)
			If (_multiColSortEnabled) Then
				' The ReadOnly state is saved and cleared so the header cells and row contents can
				' be rewritten, then restored on both exit paths below.
				Dim currentReadOnly As Boolean = _grid.[ReadOnly]
				' Sorting starts after the header rows; for example HeaderCount 1 gives startrow
				' 2, so rows 0 and 1 keep their place.
				Dim startrow As Integer = _grid.Rows.HeaderCount + 1

				_grid.[ReadOnly] = False
				_grid.BeginUpdate()
				_grid.Focus()

				' With a column given, every header cell in headerRow from 0 to ColCount is reset
				' to "Header" before the sorted one is marked, so at most one column carries the
				' sort header and its direction Tag.
				If (col > 0) Then
					_multiSortedCol = col
					_sortDirection = direction
					For i As Integer = 0 To _grid.ColCount
						_grid.Item(headerRow, i).CellType = "Header"
					Next
					_grid.Item(headerRow, _multiSortedCol).CellType = "SortColumnHeader"
					_grid.Item(headerRow, _multiSortedCol).Tag = _sortDirection
				End If

				' Without a column argument and without an earlier sort there is nothing to order,
				' so only the refresh and state restore run.
				If (_multiSortedCol <= 0) Then
					_grid.Refresh()
					_grid.[ReadOnly] = currentReadOnly
					_grid.EndUpdate()
					Return
				End If
				' One SortRow per data row; cell values are taken from columns 1 to ColCount,
				' which is why SortRow indexes them with column - 1.
				Dim sorting As ArrayList = New ArrayList
				For i As Integer = startrow To _grid.RowCount
					Dim cells As ArrayList = New ArrayList
					For j As Integer = 1 To _grid.ColCount
						cells.Add(_grid.Item(i, j).CellValue)
					Next
					' GetCells(i, i) takes the whole stored row so the row's styles and values
					' move together when it is written back.
					Dim sortrow As SortRow = New SortRow(cells, _grid.RowStyles.Item(i), _multiSortedCol, i, _sortDirection, _grid.Rows.GetCells(i, i))
					sorting.Add(sortrow)
				Next
				' ArrayList.Sort uses SortRow.CompareTo, which ends in a row-number comparison so
				' rows with equal keys keep their original order.
				sorting.Sort()
				' Writes sorted entries back from the first data row on; with startrow 2, sorted
				' entry 1 goes to row 2, entry 2 to row 3, and so on.
				For i As Integer = 1 To sorting.Count
					Dim sortrow As SortRow = CType(sorting(i - 1), SortRow)
					_grid.Rows.SetCells(i + startrow - 1, sortrow.Row)
				Next
				_grid.Refresh()
				_grid.[ReadOnly] = currentReadOnly
				_grid.EndUpdate()
			End If

		End Sub

		''' <summary>
		''' Snapshot of one data row used only as a sort key: the captured values, the original row
		''' number and the stored row, ordered by the value in one column.
		''' </summary>
		Private Class SortRow
			Implements IComparable

			Private _rowValues As ArrayList
			''' <summary>
			''' Original grid row, used as the final tie-breaker.
			''' </summary>
			Private _rowNumber As Integer 'Keeps sort stable if equal values
			''' <summary>
			''' One-based grid column; CompareTo reads index _sortedCol - 1 in the value list.
			''' </summary>
			Private _sortedCol As Integer
			Private _sortDirection As ListSortDirection
			Private _rowStyle As GridStyleInfo
			Private _row As GridStyleInfoStoreTable

			Public ReadOnly Property Row As GridStyleInfoStoreTable
				Get
					Return _row
				End Get
			End Property

			Public ReadOnly Property Values As ArrayList
				Get
					Return _rowValues
				End Get
			End Property

			Public ReadOnly Property RowStyle As GridStyleInfo
				Get
					Return _rowStyle
				End Get
			End Property

			Public ReadOnly Property RowNumber As Integer
				Get
					Return _rowNumber
				End Get
			End Property

			Public Sub New(rowValues As ArrayList, styleInfo As GridStyleInfo, sortedCol As Integer, rowNumber As Integer, sortDirection As ListSortDirection, row As GridStyleInfoStoreTable)
				_rowValues = rowValues
				_rowNumber = rowNumber
				_sortedCol = sortedCol
				_sortDirection = sortDirection
				_rowStyle = styleInfo
				_row = row
			End Sub

			'Sorting        
			Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
				' obj is cast to SortRow without a check; ArrayList.Sort here only compares
				' SortRow entries with each other.
				Dim compareValues As ArrayList = CType(obj, SortRow).Values

				Dim compareResult As Integer
				' Key values for both rows from the same column.
				Dim obj1 As Object = _rowValues.Item(_sortedCol - 1)
				Dim obj2 As Object = compareValues.Item(_sortedCol - 1)

				' Mixed types: a Double orders before a String, so numbers come before text when
				' ascending.
				If (obj1 IsNot Nothing AndAlso obj2 IsNot Nothing) AndAlso (obj1.GetType() Is GetType(Double) And obj2.GetType() Is GetType(String)) Then
					compareResult = -1
				ElseIf (obj1 IsNot Nothing AndAlso obj2 IsNot Nothing) AndAlso (obj1.GetType() Is GetType(String) And obj2.GetType() Is GetType(Double)) Then
					compareResult = 1
				ElseIf _rowValues(_sortedCol - 1) Is Nothing And compareValues(_sortedCol - 1) Is Nothing Then
					compareResult = 0
				ElseIf _rowValues(_sortedCol - 1) Is Nothing Then
					compareResult = 1
				ElseIf compareValues(_sortedCol - 1) Is Nothing Then
					compareResult = -1
				Else
					' Same-type values use their own IComparable; this cast assumes both values
					' implement it and are comparable with each other.
					compareResult = CType(_rowValues(_sortedCol - 1), IComparable).CompareTo(compareValues(_sortedCol - 1))
				End If

				' Descending negates the whole result, so the number/text and empty-cell rules
				' reverse too: with Descending, empty cells come first.
				If compareResult <> 0 Then
					If (_sortDirection = ListSortDirection.Ascending) Then
						Return compareResult
					Else
						Return compareResult * -1
					End If
				End If

				' Equal keys fall back to the original row number in ascending order whatever the
				' direction, e.g. rows 7 and 4 with equal keys always end up 4 then 7.
				Return _rowNumber.CompareTo(CType(obj, SortRow).RowNumber)

			End Function

		End Class

		''' <summary>
		''' Adds menu items for copy, cut and paste
		''' </summary>
		Public Sub AddCopyPasteMenu(theGridContexMenu As ContextMenu, copyEnabled As Boolean, pasteEnabled As Boolean, cutEnabled As Boolean, deleteEnabled As Boolean, copyTableEnabled As Boolean)
			' Wraps a classic ContextMenu in an adapter so both menu kinds share the private
			' overload.
			If ReferenceEquals(theGridContexMenu, Nothing) Then
				Throw New ArgumentNullException("theGridContexMenu")
			End If

			Dim adapter As IGridContextMenu = New GridContextMenuAdapter(theGridContexMenu)
			AddCopyPasteMenu(adapter, copyEnabled, pasteEnabled, cutEnabled, deleteEnabled, copyTableEnabled)
		End Sub

		Public Sub AddCopyPasteMenu(theGridContexMenu As ContextMenuStrip, copyEnabled As Boolean, pasteEnabled As Boolean, cutEnabled As Boolean, deleteEnabled As Boolean, copyTableEnabled As Boolean)
			If ReferenceEquals(theGridContexMenu, Nothing) Then
				Throw New ArgumentNullException("theGridContexMenu")
			End If

			' Same as the ContextMenu overload, for a ContextMenuStrip.
			Dim adapter As IGridContextMenu = New GridContextMenuStripAdapter(theGridContexMenu)
			AddCopyPasteMenu(adapter, copyEnabled, pasteEnabled, cutEnabled, deleteEnabled, copyTableEnabled)
		End Sub

		''' <summary>
		''' Always creates all five items; the Boolean flags only enable or disable them, so
		''' disabled items still appear in the menu.
		''' </summary>
		Private Sub AddCopyPasteMenu(theGridContexMenu As IGridContextMenu, copyEnabled As Boolean, pasteEnabled As Boolean, cutEnabled As Boolean, deleteEnabled As Boolean, copyTableEnabled As Boolean)
			Dim cutItem As IGridContextMenuItem = theGridContexMenu.CreateItem("Cu&t", AddressOf CutMenuItem_Click, Shortcut.CtrlX)
			Dim copyItem As IGridContextMenuItem = theGridContexMenu.CreateItem("&Copy", AddressOf CopyMenuItem_Click, Shortcut.CtrlC)
			Dim pasteItem As IGridContextMenuItem = theGridContexMenu.CreateItem("&Paste", AddressOf PasteMenuItem_Click, Shortcut.CtrlV)
			Dim deleteItem As IGridContextMenuItem = theGridContexMenu.CreateItem("Delete...", AddressOf DeleteMenuItem_Click)
			Dim copyTableItem As IGridContextMenuItem = theGridContexMenu.CreateItem("Copy Table", AddressOf CopyTableMenuItem_Click)

			' Replaces any earlier menu; items added before this call stay on the old menu.
			_theGridContextMenu = theGridContexMenu
			AddCustomMenu(cutItem, cutEnabled)
			AddCustomMenu(copyItem, copyEnabled)
			AddCustomMenu(pasteItem, pasteEnabled)

			' A separator before Delete is added only when Delete is enabled, so a disabled Delete
			' sits directly below Paste.
			If deleteEnabled Then
				_theGridContextMenu.AddItem("-")
			End If

			AddCustomMenu(deleteItem, deleteEnabled)
			AddCustomMenu(copyTableItem, copyTableEnabled)


		End Sub

		''' <summary>
		''' Lazily creates the shared menu from the first item if none exists yet, letting
		''' AddCustomMenu run before any copy/paste setup.
		''' </summary>
		Private Function GetMenuFor(item As IGridContextMenuItem) As IGridContextMenu
			If _theGridContextMenu Is Nothing Then
				_theGridContextMenu = item.CreateMenu()
			End If
			Return _theGridContextMenu
		End Function

		Private Sub AddCustomMenu(item As IGridContextMenuItem, isEnabled As Boolean)
			' The enabled state is set before the item is added to the menu.
			item.IsEnabled = isEnabled
			item.AddTo(GetMenuFor(item))
		End Sub

		''' <summary>
		''' A CustomMenuStripItem is passed as an IGridContextMenuItem, so it uses the same lazy
		''' menu creation.
		''' </summary>
		Public Sub AddCustomMenu(item As CustomMenuStripItem)
			item.AddTo(GetMenuFor(item))
		End Sub

		Public Sub AddSeparator()
			' Unlike AddCustomMenu, a separator cannot create the menu, so a menu must already
			' exist.
			If _theGridContextMenu Is Nothing Then
				Throw New InvalidOperationException("No context menu has been created.")
			End If
			_theGridContextMenu.AddSeparator()
		End Sub

		Public Sub ShowContextMenu(sender As Object, e As MouseEventArgs)

			' Only a right-click opens the menu; other buttons are ignored.
			If (e.Button = MouseButtons.Right) Then

				Dim tempGridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = _grid.CurrentCell
				Dim point As Point = New Point(e.X, e.Y)
				Dim control As Control
				Dim rowIndex As Integer
				Dim columnIndex As Integer

				' When the sender is not a grid, the menu is anchored to the control of the
				' current cell's renderer instead.
				Dim clickedGrid As GridControlBase = TryCast(sender, GridControlBase)

				If clickedGrid Is Nothing Then
					control = tempGridCurrentCell.Renderer.Control
					rowIndex = tempGridCurrentCell.RowIndex
					columnIndex = tempGridCurrentCell.ColIndex
				Else
					control = clickedGrid
					clickedGrid.PointToRowCol(point, rowIndex, columnIndex)
				End If
				' Shows the menu at the mouse position relative to the chosen control;
				' _theGridContextMenu must already be set.
				_theGridContextMenu.Show(control, point)
			End If
		End Sub

		Private Sub CutMenuItem_Click(sender As Object, e As EventArgs)
			_grid.CutPaste.Cut()
		End Sub

		Private Sub CopyMenuItem_Click(sender As Object, e As EventArgs)
			' Copies the active selection in the same text format as keyboard copy.
			ClipboardCopy(False)
		End Sub

		''' <summary>
		''' Only the first entry of e.Values is checked; when it is False the whole hide/show change
		''' is cancelled.
		''' </summary>
		Private Sub ColsHiding(ByVal sender As Object, ByVal e As GridRowColHidingEventArgs)
			If (Not e.Values(0)) Then
				e.Cancel = True
			End If
		End Sub
		Private Sub PasteMenuItem_Click(sender As Object, e As EventArgs)
			_grid.CutPaste.Paste()
		End Sub

		''' <summary>
		''' Clears the selected ranges (including the current cell) and passes True to ClearCells,
		''' the opposite of the False used by SetupDefaultWizardGrid.
		''' </summary>
		Private Sub DeleteMenuItem_Click(sender As Object, e As EventArgs)
			Dim list As GridRangeInfoList = Nothing
			_grid.Selections.GetSelectedRanges(list, True)
			_grid.ClearCells(list, True)
		End Sub

		Private Sub CopyTableMenuItem_Click(sender As Object, e As EventArgs)
			' Copies the whole grid, headers included, instead of only the selection.
			ClipboardCopy(True)
		End Sub

		''' <summary>
		''' Perform the actual copy - equivalent of GridClipboardCopy method
		''' </summary>
		''' <param name="fulltable">Copy full table to the clipboard</param>
		''' <remarks></remarks>
		Public Sub ClipboardCopy(ByVal fulltable As Boolean)
			' Builds tab-separated text with one line per visible row and puts it on the
			' clipboard.
			Dim objrange As GridRangeInfo
			Dim first As Boolean
			Dim clipboardstr As StringBuilder = New StringBuilder
			Dim cellstr As StringBuilder = New StringBuilder

			' The active range may cover whole rows, columns or the table; ExpandRange turns it
			' into cell bounds within 0..RowCount and 0..ColCount.
			If Not fulltable Then
				objrange = Grid.Selections.Ranges.ActiveRange
				objrange = objrange.ExpandRange(0, 0, Grid.RowCount, Grid.ColCount)
			Else
				objrange = New GridRangeInfo()
				' Full-table copy starts at row 0 and column 0, so header cells are included.
				objrange = CreateCellRange(0, 0, Grid.RowCount, Grid.ColCount)
			End If

			' An empty range (nothing selected) leaves the clipboard unchanged.
			If objrange.IsEmpty Then
				Return
			End If

			' A wait cursor is shown on the parent form during the copy and restored in Finally;
			' without a parent form the cursor is not touched.
			Dim parentForm As Form = Grid.FindForm()
			Dim initialCursor As Cursor = Nothing
			If Not parentForm Is Nothing Then
				initialCursor = parentForm.Cursor
				parentForm.Cursor = Cursors.WaitCursor
			End If
			Try
				For row As Integer = objrange.Top To objrange.Bottom
					' Hidden rows are skipped entirely and get no line break.
					If Not Grid.Rows.Hidden(row) Then
						first = True
						For col As Integer = objrange.Left To objrange.Right
							' Hidden and zero-width columns are both skipped, and the tab is
							' written only between cells that are kept, so no empty fields appear
							' for them.
							If Not Grid.Cols.Hidden(col) And Grid.ColWidths(col) > 0 Then
								If Not first Then
									clipboardstr.Append(ControlChars.Tab)
								Else
									first = False
								End If

								'get the formatted string (aka FormattedText)
								cellstr.Length = 0
								' FormattedText gives the text as displayed, so numeric formats
								' set by SetCellNumericalFormat and similar apply.
								cellstr.Append(Grid.Item(row, col).FormattedText)

								' Check box cells with a value are written as Yes or No instead of
								' their stored text, followed by ", " and the description when one
								' exists.
								If (Grid.Item(row, col).CellType = "CheckBox" And Not (Grid.Item(row, col).CellValue Is Nothing)) Then
									' Show "Yes" or "No" for checkbox cells.
									Try
										' A value that CBool cannot convert lands in the Catch and
										' is written as No.
										If (CBool(Grid(row, col).CellValue)) Then
											cellstr.Length = 0
											cellstr.Append("Yes")
										Else
											cellstr.Length = 0
											cellstr.Append("No")
										End If
									Catch ex As Exception
										cellstr.Length = 0
										cellstr.Append("No")
									End Try

									'the check box has a description field, does it have any text?
									If Grid.Item(row, col).Description IsNot Nothing AndAlso Grid.Item(row, col).Description.Length > 0 Then
										cellstr.Append(", ")
										cellstr.Append(Grid.Item(row, col).Description)
									End If
								End If

								'check for line feeds in the cell text
								If cellstr.ToString.Contains(ControlChars.Lf) Then
									'add quotes to the start/end of the string
									cellstr.Insert(0, """"c)
									cellstr.Append(""""c)
								End If

								clipboardstr.Append(cellstr.ToString)

							End If
						Next
						'add carriage return to the end of the row
						clipboardstr.Append(Environment.NewLine)
					End If
				Next

				' The text is placed as plain string data on the clipboard.
				Clipboard.SetDataObject(clipboardstr.ToString)
			Finally
				If Not initialCursor Is Nothing Then
					' initialCursor is only non-Nothing when parentForm was found, so parentForm
					' is set here.
					parentForm.Cursor = initialCursor
				End If
			End Try

		End Sub

		' It also needs to be included here in the grid wrapper class to make the copy
		' table menu work properly as well.
		Private Sub GridClipboardCopy(sender As Object, e As GridCutPasteEventArgs)
			' Setting Handled stops the grid's own copy, so this text replaces the grid's default
			' clipboard output.
			ClipboardCopy(False)
			e.Handled = True
		End Sub

		Public Sub SetCellNumericalFormat(rowIndex As Integer, columnIndex As Integer, numericalFormat As String)
			' Sets the format on the single cell through the model; row and column styles have
			' their own setters below.
			_grid.Model.Item(rowIndex, columnIndex).Format = numericalFormat
		End Sub

		Public Sub SetRowNumericalFormat(rowIndex As Integer, numericalFormat As String)
			_grid.Model.RowStyles(rowIndex).Format = numericalFormat
		End Sub

		Public Sub SetColumnNumericalFormat(columnIndex As Integer, numericalFormat As String)
			_grid.Model.ColStyles(columnIndex).Format = numericalFormat
		End Sub

		''' <summary>
		''' Creates a new GridRangeInfo object holding  the specified cell range
		''' </summary>
		''' <param name="top">Initial row</param>
		''' <param name="left">Initial column </param>
		''' <param name="bottom">End row</param>
		''' <param name="right">End column</param>
		''' <returns> A new GridRangeInfo object holding the specified cell range</returns>
		Public Shared Function CreateCellRange(top As Integer, left As Integer, bottom As Integer, right As Integer) As GridRangeInfo
			' Builds a cell range; ClipboardCopy uses it for the full table.
			Return GridRangeInfo.Cells(top, left, bottom, right)
		End Function

		Public Sub SetBackgroundColor(col As Color)
			_grid.Model.Properties.BackgroundColor = col
		End Sub

		Public Sub RemoveRow(row As Integer)
			' Removes one row by passing the same index as start and end.
			_grid.Model.Rows.RemoveRange(row, row)
		End Sub

		Public Sub RemoveRows(startRow As Integer, endRow As Integer)
			_grid.Model.Rows.RemoveRange(startRow, endRow)
		End Sub

		Public Sub RemoveColumn(col As Integer)
			_grid.Model.Cols.RemoveRange(col, col)
		End Sub

		Public Sub RemoveColumns(startCol As Integer, endCol As Integer)
			_grid.Model.Cols.RemoveRange(startCol, endCol)
		End Sub

		Public Sub SetCheckBoxOptions(valueWhenChecked As String, valueWhenUnchecked As String, valueWhenUnderemined As String, flatlook As Boolean)
			' Replaces the check box options on the table style, which applies to every cell that
			' does not override them.
			_grid.TableStyle.CheckBoxOptions = New GridCheckBoxCellInfo(valueWhenChecked, valueWhenUnchecked, valueWhenUnderemined, flatlook)
		End Sub

		Public Sub SetCoveredCell(top As Integer, left As Integer, bottom As Integer, right As Integer, text As String)
			' Registers the covered range, then writes the text into its top-left cell, the one
			' shown for the whole range.
			_grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(top, left, bottom, right))
			_grid.Item(top, left).Text = text
		End Sub

		Public Function ClearCellsInGrid(onlyText As Boolean) As Boolean
			' The second argument is the inverse of onlyText, so onlyText True passes False.
			Return _grid.ClearCells(_grid.GridCellsRange, Not onlyText)
		End Function

		Public Sub DisableDragNDrop()
			' Clears only the DragSelectRowOrColumn bit and keeps the other controller options.
			_grid.ControllerOptions = _grid.ControllerOptions And (Not GridControllerOptions.DragSelectRowOrColumn)
		End Sub

		Public Sub HideCurrentCellSelectionBorder()
			_grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.HideAlways
		End Sub

		Public Sub ResizeColumnsToFitContents(top As Integer, left As Integer, bottom As Integer, right As Integer, includeHeaders As Boolean, includeCoveredCells As Boolean)
			' Picks the option flags from the two Booleans; with both False the plain overload is
			' used.
			If includeHeaders And includeCoveredCells Then
				_grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
			ElseIf includeHeaders Then
				_grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeHeaders)
			ElseIf includeCoveredCells Then
				_grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeCoveredCells)
			Else
				_grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right))
			End If
		End Sub

		Public Sub ResizeRowsToFitContents(top As Integer, left As Integer, bottom As Integer, right As Integer, includeHeaders As Boolean, includeCoveredCells As Boolean)
			' Same option selection as ResizeColumnsToFitContents, applied to row heights.
			If includeHeaders And includeCoveredCells Then
				_grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
			ElseIf includeHeaders Then
				_grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeHeaders)
			ElseIf includeCoveredCells Then
				_grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), GridResizeToFitOptions.IncludeCoveredCells)
			Else
				_grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right))
			End If
		End Sub

		Public Sub CreateBaseStyle(baseStyleName As String)
			' Adds a new base style under the given name; the SetBaseStyle... methods below look
			' it up by the same name.
			_grid.BaseStylesMap.Add(New GridBaseStyle(baseStyleName, False))
		End Sub

		Public Sub SetBaseStyleCheckBoxDefaultValue(baseStyleName As String, defaultValue As String)
			' Each SetBaseStyle... method indexes BaseStylesMap by name, so the style must exist
			' first, for example through CreateBaseStyle.
			_grid.BaseStylesMap(baseStyleName).StyleInfo.CellValue = defaultValue
		End Sub

		Public Sub SetBaseStyleCheckBoxTristate(baseStyleName As String, useTristate As Boolean)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.TriState = useTristate
		End Sub

		Public Sub SetBaseStyleWrapText(baseStyleName As String, enabled As Boolean)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.WrapText = enabled
		End Sub

		Public Sub SetBaseStyleTextColor(baseStyleName As String, col As Color)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.TextColor = col
		End Sub

		Public Sub SetBaseStyleAutosize(baseStyleName As String, autoSize As Boolean)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.AutoSize = autoSize
		End Sub

		Public Sub SetBaseStyleEnabled(baseStyleName As String, enabled As Boolean)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.Enabled = enabled
		End Sub

		Public Sub SetBaseStyleReadOnly(baseStyleName As String, onlyread As Boolean)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.ReadOnly = onlyread
		End Sub

		Public Sub SetBaseStyleBackColor(baseStyleName As String, col As Color)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.BackColor = col
		End Sub

		Public Sub SetBaseStyleTextAlignment(baseStyleName As String, textAlignment As GridTextAlign)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.TextAlign = textAlignment
		End Sub

		Public Sub SetBaseStyleHorizontalAlignment(baseStyleName As String, alignment As GridHorizontalAlignment)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.HorizontalAlignment = alignment
		End Sub

		Public Sub SetBaseStyleVerticalAlignment(baseStyleName As String, alignment As GridVerticalAlignment)
			_grid.BaseStylesMap(baseStyleName).StyleInfo.VerticalAlignment = alignment
		End Sub

		Public Sub SetBaseStyleCellBorders(baseStyleName As String, border As GridBorderStyle)
			' Applies the same border to all sides of the style.
			_grid.BaseStylesMap(baseStyleName).StyleInfo.Borders.All = New GridBorder(border)
		End Sub

		Public Sub SetBaseStyleCellType(baseStyleName As String, celltype As GridCellType)
			' The wrapper enum is turned into the grid's cell type name by CellTypeAsString.
			_grid.BaseStylesMap(baseStyleName).StyleInfo.CellType = CellTypeAsString(celltype)
		End Sub

		''' <summary>
		''' Sets the CellType - CellType should support this
		''' </summary>
		''' <param name="row"></param>
		''' <param name="col"></param>
		''' <param name="celltype">grid wrapper cell type</param>
		Public Sub SetCellType(row As Integer, col As Integer, celltype As GridCellType)
			' Sets the type on one cell, overriding the row and column styles set by
			' SetRowCellType and SetColumnCellType.
			_grid.Item(row, col).CellType = CellTypeAsString(celltype)
		End Sub

		Public Sub SetColumnCellType(col As Integer, cellType As GridCellType)
			_grid.ColStyles(col).CellType = CellTypeAsString(cellType)
		End Sub

		Public Sub SetRowCellType(row As Integer, cellType As GridCellType)
			_grid.RowStyles(row).CellType = CellTypeAsString(cellType)
		End Sub

		Public Sub HideDefaultHeaderRow(hide As Boolean)
			' Row 0 and column 0 are the grid's default header row and column.
			_grid.Rows.Hidden(0) = hide
		End Sub

		Public Sub HideDefaultHeaderColumn(hide As Boolean)
			_grid.Cols.Hidden(0) = hide
		End Sub

		Public Sub SetRowEnabled(row As Integer, enabled As Boolean)
			_grid.RowStyles(row).Enabled = enabled
		End Sub

		Public Sub SetRowReadOnly(row As Integer, onlyRead As Boolean)
			_grid.RowStyles(row).ReadOnly = onlyRead
		End Sub

		Public Sub SetColumnEnabled(col As Integer, enabled As Boolean)
			_grid.ColStyles(col).Enabled = enabled
		End Sub

		Public Sub SetColumnReadOnly(col As Integer, onlyRead As Boolean)
			_grid.ColStyles(col).ReadOnly = onlyRead
		End Sub

		Public Sub HiddenColumn(col As Integer, hide As Boolean)
			_grid.Cols.Hidden(col) = hide
		End Sub

		Public Sub HiddenRow(row As Integer, hide As Boolean)
			_grid.Rows.Hidden(row) = hide
		End Sub

		Public Sub BeginUpdate()
			_grid.BeginUpdate()
		End Sub

		Public Sub EndUpdate(doRefresh As Boolean)
			' The refresh runs after EndUpdate so the repaint sees all changes made during the
			' update.
			_grid.EndUpdate()
			If (doRefresh) Then
				_grid.Refresh()
			End If
		End Sub

		Public Sub AddRowToGridModel()
			' Grows the model by one empty row, then ResetVolatileData makes the grid recompute
			' its cached data.
			_grid.Model.Data.RowCount += 1
			_grid.ResetVolatileData()
		End Sub

		Public Sub AddColToGridModel()
			_grid.Model.Data.ColCount += 1
			_grid.ResetVolatileData()
		End Sub

		Public Sub SetWrapRow()
			_grid.Model.Options.WrapCellBehavior = GridWrapCellBehavior.WrapRow
		End Sub

		''' <summary>
		''' Sets where the current cell moves when Enter is pressed.
		''' </summary>
		Public Sub SetEnterKeyBehaviour(direction As GridDirectionType)
			_grid.EnterKeyBehavior = direction
		End Sub

		''' <summary>
		''' applyOnCol is not read: columns are changed whenever applyOnRow is False, and reset
		''' clears the given flags with And Not instead of adding them with Or.
		''' </summary>
		Public Sub SetResizeOption(resizeOption As GridResizeCellsBehavior, applyOnRow As Boolean, applyOnCol As Boolean, reset As Boolean)
			If applyOnRow Then
				If Not reset Then
					_grid.ResizeRowsBehavior = _grid.ResizeRowsBehavior Or resizeOption
				Else
					_grid.ResizeRowsBehavior = _grid.ResizeRowsBehavior And Not resizeOption
				End If
			Else
				If Not reset Then
					_grid.ResizeColsBehavior = _grid.ResizeColsBehavior Or resizeOption
				Else
					_grid.ResizeColsBehavior = _grid.ResizeColsBehavior And Not resizeOption
				End If
			End If
		End Sub

		''' <summary>
		''' Unlike SetResizeOption, this drops every resize flag on the chosen axis (called by 009).
		''' </summary>
		Public Sub SetResizeOptionNone(applyOnRow As Boolean, applyOnCol As Boolean)
			' Unlike SetResizeOption, both axes can be set in one call, each by its own flag.
			If applyOnRow Then
				_grid.ResizeRowsBehavior = GridResizeCellsBehavior.None
			End If
			If applyOnCol Then
				_grid.ResizeColsBehavior = GridResizeCellsBehavior.None
			End If
		End Sub

		Public Sub AllowResizeColumnsInsideGrid()
			' Passes applyOnRow False, which makes SetResizeOption act on columns.
			SetResizeOption(GridResizeCellsBehavior.InsideGrid, False, True, False)
		End Sub

		Public Sub EnableExcelLikeGrid()
			' Selects the cell's whole content when it becomes current and turns on the
			' spreadsheet-style current cell and selection frame; DisableExcelLikeGrid turns all
			' three back off.
			_grid.ActivateCurrentCellBehavior = GridCellActivateAction.SelectAll
			_grid.ExcelLikeCurrentCell = True
			_grid.ExcelLikeSelectionFrame = True
		End Sub

		Public Sub DisableExcelLikeGrid()
			_grid.ActivateCurrentCellBehavior = GridCellActivateAction.None
			_grid.ExcelLikeCurrentCell = False
			_grid.ExcelLikeSelectionFrame = False
		End Sub

		Public Sub FreezeHeaderRows()
			' Freezes exactly the header rows, so they stay visible while scrolling.
			_grid.Rows.FrozenCount = _grid.Rows.HeaderCount
		End Sub

		Public Sub ForceTextOnlyPasteWhenCopyingMultipleCells()
			' Assigns the whole flag word, so bits set earlier, including the constructor's append
			' restrictions, are replaced.
			_grid.Model.CutPaste.ClipboardFlags = 8
		End Sub

		Public Sub RemoveYellowishColorToneInHeaders()
			' remove == assign a new GradientColor with gray tones
			_grid.BaseStylesMap("Header").StyleInfo.Interior = _cellHeaderInteriorvERTICALGradient
			' Row headers get the horizontal gradient, while "Header" and "Column Header" get the
			' vertical one.
			_grid.BaseStylesMap("Row Header").StyleInfo.Interior = _cellHeaderInteriorHorizontalGradient
			_grid.BaseStylesMap("Column Header").StyleInfo.Interior = _cellHeaderInteriorvERTICALGradient
		End Sub

		Public Sub SetupDefaultWizardGrid()
			' For performance consideration the SetupDefaultWizardGrid() is only called during the
			' InitializeComponent() of the correspondent wizard and not during the wizard flow.
			' In fact for every wizard there are also function calls in the wizard code (additionally to SetupDefaultWizardGrid())
			' that are a little bit fine-tuning for the correspondent wizard.

			' default settings that should be in every grid wizard have to be included in this function
			RemoveYellowishColorToneInHeaders()
			' The steps below assign settings, so calling this again later resets any per-wizard
			' tuning done after the first call.
			EnableExcelLikeGrid()
			SetBackgroundColor(Color.White)
			CutPasteEnableFillDown = True
			ColumnsResizeEnableAutoResizeOnDoubleClick = True
			ColumnsResizePreventZeroSizeColumns = True
			' Replaces the clipboard flags before the Or with 3 further down adds bits on top of
			' them.
			ForceTextOnlyPasteWhenCopyingMultipleCells()
			' The grid's cell contents are cleared below, so this is meant for setup before data
			' is loaded.
			UsedMouseButtonsForCellSelection = MouseButtons.Left
			With _grid
				.WantTabKey = False
				' Same ClearCells call as ClearCellsInGrid(True).
				.ClearCells(_grid.GridCellsRange, False)
				.HorizontalThumbTrack = True
				.VerticalThumbTrack = True
				.Model.Options.AllowSelection = GridSelectionFlags.Any
				' Both resize behaviours are set to None after the resize options above, so
				' resizing starts disabled until SetResizeOption or AllowResizeColumnsInsideGrid
				' re-enables it.
				.ResizeColsBehavior = GridResizeCellsBehavior.None
				.ResizeRowsBehavior = GridResizeCellsBehavior.None
				.VScrollBehavior = GridScrollbarMode.Automatic
				.HScrollBehavior = GridScrollbarMode.Automatic
				.EnterKeyBehavior = GridDirectionType.Down
				' Adds bits to the value set by ForceTextOnlyPasteWhenCopyingMultipleCells instead
				' of replacing it.
				.Model.CutPaste.ClipboardFlags = _grid.Model.CutPaste.ClipboardFlags Or 3
			End With
		End Sub

		''' <summary>
		''' Reverses SetDisabledStyle: enables the control, restores spreadsheet-style editing,
		''' white backgrounds and black text.
		''' </summary>
		Public Sub SetEnabledStyle()
			With _grid
				.Enabled = True

				EnableExcelLikeGrid()
				'Set background color		
				.Model.Properties.BackgroundColor = Color.White
				.BackColor = Color.White

				' Recolours the text of every base style, skipping null entries and styles without
				' StyleInfo.
				For Each baseStyle As GridBaseStyle In .BaseStylesMap
					If (baseStyle Is Nothing = False AndAlso baseStyle.StyleInfo Is Nothing = False) Then
						baseStyle.StyleInfo.TextColor = System.Drawing.Color.Black
					End If
				Next
			End With
		End Sub

		''' <summary>
		''' Disables the control, turns off spreadsheet-style editing and uses the system control
		''' colour plus grey text in every base style.
		''' </summary>
		Public Sub SetDisabledStyle()
			'Set disabled look and feel
			With _grid
				.Enabled = False
				DisableExcelLikeGrid()
				'Set background color		
				.Model.Properties.BackgroundColor = SystemColors.Control
				.BackColor = SystemColors.Control

				For Each baseStyle As GridBaseStyle In .BaseStylesMap
					If (baseStyle Is Nothing = False AndAlso baseStyle.StyleInfo Is Nothing = False) Then
						baseStyle.StyleInfo.TextColor = Color.FromArgb(255, 180, 180, 180)
					End If
				Next
			End With
		End Sub

		Public Sub GetContextMenuFrom(otherGridWrapper As GridWrapper)
			If otherGridWrapper IsNot Nothing Then
				' Shares the same menu instance, so items added later through either wrapper
				' appear in both.
				_theGridContextMenu = otherGridWrapper._theGridContextMenu
			End If
		End Sub

		' in case a new celltype should be added, just add it to the CellType enumeration and put the right
		' string to return into the properly case block (in alphabetical order)
		Private Function CellTypeAsString(celltype As GridCellType) As String
			' Values not listed in the Select Case return an empty string.
			Dim typeName As String = ""
			Select Case celltype
				Case GridCellType.checkBoxCell
					typeName = "CheckBox"
				Case GridCellType.comboBoxCell
					typeName = "ComboBox"
				Case GridCellType.controlCell
					typeName = "Control"
				Case GridCellType.formulaCell
					typeName = "Formula"
				Case GridCellType.maskEditCell
					typeName = "MaskEdit"
				Case GridCellType.numericUpDownCell
					typeName = "NumericUpDown"
				Case GridCellType.progressBarCell
					typeName = "ProgressBar"
				Case GridCellType.pushButtonCell
					typeName = "PushButton"
				Case GridCellType.richTextCell
					typeName = "RichText"
				Case GridCellType.sortColumnHeaderCell
					typeName = "SortColumnHeader"
				Case GridCellType.staticCell
					typeName = "Static"
				Case GridCellType.textBoxCell
					typeName = "TextBox"
			End Select
			Return typeName
		End Function

		''' <summary>
		''' Runs on each paste; without fill-down the grid's own paste handling applies.
		''' </summary>
		Private Sub ClipboardPasteEventHandler(sender As Object, e As GridCutPasteEventArgs)
			If (_cutPasteEnableFillDown) Then
				FillDown(sender, e)
			End If
		End Sub

		''' <summary>
		''' Fills a multi-cell selection with one pasted value; anything other than exactly one
		''' value on the clipboard is left to the grid's normal paste.
		''' </summary>
		Private Sub FillDown(sender As Object, e As GridCutPasteEventArgs)
			' The clipboard object is cast to DataObject before checking for text.
			Dim clipboardData As DataObject = CType(Clipboard.GetDataObject(), DataObject)
			If clipboardData.GetDataPresent(DataFormats.Text) Then
				Dim dataStr As String = CStr(clipboardData.GetData(DataFormats.Text))
				' Splits on line feeds; text ending in a line break gives a final empty entry,
				' which is dropped below, e.g. "42" + CrLf splits into "42" + Cr and "", so rows
				' becomes 1.
				Dim dataStrRows As String() = dataStr.Split(vbLf.ToCharArray())

				Dim rows As Integer = dataStrRows.GetLength(0)
				If rows > 0 And dataStrRows(rows - 1).Length = 0 Then
					rows -= 1
				End If

				Dim cols As Integer = 0
				If rows > 0 Then
					' Columns are counted on the first line only by splitting on tabs.
					Dim dataColumns As String() = dataStrRows(0).Split(vbTab.ToCharArray())
					cols = dataColumns.GetLength(0)
				End If

				'fill down performed if multicell selection. Also, if possible, do not fill down related to text boxes. Paste should be sufficient for such cases
				If rows = 1 And cols = 1 AndAlso Not e.RangeList Is Nothing AndAlso e.RangeList.Count > 0 Then
					'begin grid update
					_grid.BeginUpdate()
					Dim range As GridRangeInfo
					' This fills every range of e.RangeList with the value less its line break.
					dataStr = dataStr.TrimEnd(ControlChars.Cr, ControlChars.Lf)
					' Every cell of every range is written, and GridCellTextChanged is raised once
					' per cell.
					For Each range In e.RangeList
						Dim i As Integer = range.Top
						While i <= range.Bottom
							Dim j As Integer = range.Left
							While j <= range.Right

								_grid(i, j).Text = dataStr
								RaiseEvent GridCellTextChanged(_grid, i, j, dataStr)
								j += 1
							End While
							i += 1
						End While
					Next
					'end grid update
					_grid.EndUpdate()

					'Autorefresh grid
					_grid.Refresh()

					'Indicate to the _grid that the code has taken care of it 
					e.Handled = True
					' Handled and Result tell the grid the paste is done, so it does not paste the
					' value again over the filled cells.
					e.Result = True
				End If
			End If
		End Sub

		Private Sub ResizingColumnsEventHandler(sender As Object, e As GridResizingColumnsEventArgs)

			' A column dragged to width 0 gets width 5 instead, so it stays visible and can be
			' dragged wider again.
			If _columnsResizePreventZeroSizeColumns AndAlso e.Width = 0 Then
				e.Width = 5
			End If

			' A double-click resize is replaced by fitting the columns to their contents, headers
			' and covered cells included, and cancelling the grid's own action.
			If _columnsResizeEnableAutoResizeOnDoubleClick AndAlso e.Reason = GridResizeCellsReason.DoubleClick Then
				'auto-width column to fit the contents of the selected column
				Me._grid.ColWidths.ResizeToFit(e.Columns, GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
				e.Cancel = True
			End If

		End Sub

		Private Sub ResizingRowsEventHandler(sender As Object, e As GridResizingRowsEventArgs)
			' Assigns Cancel in both branches, so the option decides every row resize attempt.
			If _preventRowHeightResize Then
				e.Cancel = True
			Else
				e.Cancel = False
			End If
		End Sub

		''' <summary>
		''' Draws the given cell range into a new metafile sized imgSize; used by CreateMetafiles
		''' for each page.
		''' </summary>
		Public Shared Function CreateMetafile(grid As GridControl, range As GridRangeInfo, imgSize As Size) As Metafile
			Dim top As Integer
			' Pixel offsets of the range: total width of columns 0 to Left - 1 and total height of
			' rows 0 to Top - 1.
			Dim left As Integer = grid.Model.ColWidths.GetTotal(0, range.Left - 1)
			top = grid.Model.RowHeights.GetTotal(0, range.Top - 1)

			Dim height As Integer
			Dim width As Integer

			Dim cells_top As Integer
			Dim cells_left As Integer

			' When the range starts below row 0, the height of rows 0 through HeaderCount is
			' added, e.g. one 20 px header with six 18 px rows gives 6 * 18 + 20 = 128.
			If range.Top > 0 Then
				cells_top = grid.Model.RowHeights.GetTotal(0, grid.Model.Rows.HeaderCount)
			Else
				cells_top = 0
			End If

			' The row-header column's width is added only when it is visible and the range starts
			' after column 0.
			If Not grid.Model.Cols.Hidden(0) And range.Left > 0 Then
				cells_left = grid.Model.ColWidths.GetTotal(0, 0)
			Else
				cells_left = 0
			End If

			width = grid.Model.ColWidths.GetTotal(range.Left, range.Right) + cells_left
			height = grid.Model.RowHeights.GetTotal(range.Top, range.Bottom) + cells_top

			' A screen device context serves only as the reference for the metafile and is
			' released before drawing.
			Dim g As Graphics = grid.CreateGraphics
			Dim hdc As IntPtr = g.GetHdc

			Dim gridMetafile As New Imaging.Metafile(hdc, New Rectangle(0, 0, imgSize.Width, imgSize.Height), MetafileFrameUnit.Pixel)
			g.ReleaseHdc(hdc)
			g.Dispose()

			Dim sourceBounds As New Rectangle(0, 0, width, height)
			' The grid's bounds and scroll position are moved temporarily so DrawGrid paints the
			' requested range; ResetGridBounds restores the bounds, while TopRowIndex and
			' LeftColIndex stay at the range.
			grid.GridBounds = New Rectangle(left, top, width, height)
			grid.TopRowIndex = range.Top
			grid.LeftColIndex = range.Left

			g = Graphics.FromImage(gridMetafile)
			g.PageUnit = GraphicsUnit.Pixel
			grid.DrawGrid(g, sourceBounds, False)
			g.Dispose()
			grid.ResetGridBounds()
			Return gridMetafile
		End Function

		''' <summary>
		''' objectWidth and objectHeight are treated as hundredths of a centimetre and converted to
		''' pixels with the screen DPI, e.g. 2000 at 96 DPI gives Floor(96 / 2.54 * 20) = 755.
		''' </summary>
		Public Shared Function CreateMetafiles(grid As GridControl, objectWidth As Integer, objectHeight As Integer) As ArrayList
			Dim col As Integer = 0
			Dim row As Integer = 0

			Dim metafiles As New ArrayList
			Dim g As Graphics = grid.CreateGraphics
			Dim width As Integer = CInt(Math.Floor(g.DpiX / 2.54 * (objectWidth / 100)))
			Dim height As Integer = CInt(Math.Floor(g.DpiY / 2.54 * (objectHeight / 100)))

			' Pages run left to right across columns, then continue below; the loop ends once the
			' row index passes RowCount.
			Do While row <= grid.RowCount AndAlso col <= grid.ColCount

				' Both fit helpers return at least the start index, so col and row always advance
				' and the loop ends.
				Dim range As GridRangeInfo = GridWrapper.FitColumnsToPage(grid, col, width)
				Dim rowRange As GridRangeInfo = GridWrapper.FitRowsToPage(grid, row, height)

				Dim pageMetafile As Imaging.Metafile = CreateMetafile(grid, GridRangeInfo.Cells(row, col, rowRange.Bottom, range.Right), New Size(width, height))
				metafiles.Add(pageMetafile)

				' After the last column the column resets to 0 and the row moves past the rows
				' just drawn, starting the next band of pages.
				col = range.Right + 1
				If col > grid.ColCount Then
					col = 0
					row = rowRange.Bottom + 1
				End If
			Loop
			g.Dispose()
			Return metafiles
		End Function

		''' <summary>
		''' Extends a column range from startOnColumn while the total width, plus the row-header
		''' width when not starting at column 0, stays below maxWidth.
		''' </summary>
		Public Shared Function FitColumnsToPage(grid As GridControl, startOnColumn As Integer, maxWidth As Integer) As GridRangeInfo
			Dim cells_left As Integer
			If startOnColumn = 0 Then
				cells_left = 0
			Else
				cells_left = grid.Model.ColWidths.GetTotal(0, 0)
			End If

			Dim i As Integer = 1
			' Scanning starts at column 1 or startOnColumn, whichever is larger, so a range
			' starting at 0 always includes column 1.
			If startOnColumn > i Then
				i = startOnColumn
			End If

			Dim lastModelColumn As Integer = i

			' E.g. start 3, header width 40, columns 100 wide, maxWidth 350: columns 3, 4 and 5
			' reach 340 and column 6 would reach 440, so Cols(3, 5) is returned.
			For i = i To grid.Model.ColCount
				If grid.Model.ColWidths.GetTotal(startOnColumn, i) + cells_left < maxWidth Then
					lastModelColumn = i
				Else
					Exit For
				End If
			Next

			' A starting column wider than maxWidth is still returned alone, since lastModelColumn
			' starts at that column.
			Return GridRangeInfo.Cols(startOnColumn, lastModelColumn)
		End Function

		''' <summary>
		''' Row version of FitColumnsToPage; the header rows' height counts against maxHeight when
		''' the page starts below row 0.
		''' </summary>
		Public Shared Function FitRowsToPage(grid As GridControl, startOnRow As Integer, maxHeight As Integer) As GridRangeInfo
			Dim i As Integer = 1
			If startOnRow > i Then
				i = startOnRow
			End If

			Dim cells_top As Integer
			If startOnRow > 0 Then
				cells_top = grid.Model.RowHeights.GetTotal(0, grid.Model.Rows.HeaderCount)
			Else
				cells_top = 0
			End If

			Dim lastModelRow As Integer = i

			' E.g. start 10, header rows 0..1 summing 40, rows 20 high, maxHeight 150: rows 10 to
			' 14 total 140 and row 15 would reach 160, so Rows(10, 14) is returned.
			For i = i To grid.Model.RowCount
				If grid.Model.RowHeights.GetTotal(startOnRow, i) + cells_top < maxHeight Then
					lastModelRow = i
				Else
					Exit For
				End If
			Next

			Return GridRangeInfo.Rows(startOnRow, lastModelRow)
		End Function


		Public Sub SelectRow(row As Integer)
			Dim rangeInfoList As New GridRangeInfo()
			Dim rangeInfo As New GridRangeInfo()
			' Selects the whole row; the True argument adds it to the current selection.
			rangeInfo = GridRangeInfo.Row(row)
			_grid.Selections.SelectRange(rangeInfo, True)
		End Sub

		Public Sub ClearSelections()
			' Removes all selected ranges from the grid.
			_grid.Selections.Clear()
		End Sub

	End Class

End Namespace
