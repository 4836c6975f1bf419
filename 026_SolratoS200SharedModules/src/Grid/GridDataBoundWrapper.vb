Imports System.ComponentModel
Imports System.Globalization
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.S200.SharedModules.Grid.FilterStatus

Namespace Grid
    ''' <summary>
    ''' Wraps a GridDataBoundGrid and adds filtering, sorting, clipboard, validation and metafile
    ''' export. Grid column 0 is the row header, so grid column n shows data column n - 1
    ''' throughout. Column 3 is kept from being cleared, emptied or pasted into. Most table lookups
    ''' go through the GetDataTable event.
    ''' </summary>
    Public Class GridDataBoundWrapper

#Region " Class Variables "
        Private _grid As GridDataBoundGrid
        Private _theFilterBar As GridFilterBar
        Private _columnsResizePreventZeroSizeColumns As Boolean
        Private _selectedFilterString As String
        Private _selectedSortString As String
        Private _dataTypeOfLastCopiedCells As String
        Private _currentFilterText As String
        Private _cellHeaderInteriorHorizontalGradient As New  _
                     Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.Horizontal, _
                                                  Color.FromArgb(203, 199, 184), _
                                                  Color.FromArgb(236, 234, 230))
        Private _cellHeaderInteriorvERTICALGradient As New _
            Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.Vertical, _
                                         System.Drawing.Color.FromArgb(203, 199, 184), _
                                         System.Drawing.Color.FromArgb(236, 234, 230))
        Private _disabledColumnColour As Color = Color.FromArgb(236, 234, 230)
        ''' <summary>
        ''' Entries are a mapping name plus " ASC" or " DESC", in click order. The last entry is the
        ''' primary sort key.
        ''' </summary>
        Private _sortingColumns As New ArrayList
        ''' <summary>
        ''' Tags from column 1 of the rows that were selected at the last right click.
        ''' </summary>
        Private _selectedRowsTag As New ArrayList
        Private _theGridContextMenu As New ContextMenu
        Private _contextMenuContainsPaste As Boolean
        ''' <summary>
        ''' True while code sets RowFilter, so FilterBarListChanged skips the events this causes.
        ''' </summary>
        Private _filterIsUpdating As Boolean = False
        Private _theDataTable As DataTable
        Private _rowNumberOfFilter As Integer
        Private Const SORT_ASC As String = " ASC"
        Private Const SORT_DESC As String = " DESC"
        Private Const SYSTEM_TYPE_DOUBLE As String = "System.Double"
        Private Const SYSTEM_TYPE_STRING As String = "System.String"
        Private Const COLUMN_CYCLE_TYPE As Integer = 3
        Private Const ROW_FIRST_HEADER As Integer = 0
        Private Const ROW_SECOND_HEADER As Integer = 1
        Private Const MENUITEM_COPY As String = "&Copy"
        Private Const MENUITEM_CUT As String = "Cu&t"
        Private Const MENUITEM_PASTE As String = "&Paste"
        Private Const MENUITEM_DELETE As String = "Delete..."
        Private Const MENUITEM_COPYTABLE As String = "Copy table"
        Private Const TOOLTIP_AUTO_POP_DELAY As Integer = 5000
        Private Const TOOLTIP_INITIAL_DELAY As Integer = 1000
        Private Const TOOLTIP_RESHOW_DELAY As Integer = 500
        ''' <summary>
        ''' -1 means no cell has been hovered yet, so the first mouse move always updates the
        ''' tooltip.
        ''' </summary>
        Private _hooverRow As Integer = -1
        Private _hooverColumn As Integer = -1
        Private _toolTip As ToolTip
        ''' <summary>
        ''' Maps a mapping name to a sort direction. After a header click it holds only that column.
        ''' </summary>
        Private _theTagSortingHashtable As Hashtable = New Hashtable
        Private _columnsToNotDisable As Hashtable = New Hashtable
        Private _numericalDecimalRoundOff As String
        ''' <summary>
        ''' Parallel to _filterTag: entry i holds the filter row text of grid column i + 1.
        ''' </summary>
        Public _filterText As Specialized.StringCollection = New Specialized.StringCollection
        ''' <summary>
        ''' Entry i holds the filter row tag of grid column i + 1, or Nothing when the saved filter
        ''' does not use it.
        ''' </summary>
        Public _filterTag As Specialized.StringCollection = New Specialized.StringCollection
        ''' <summary>
        ''' Grid column indexes above 3 that were clicked for sorting, kept in ascending order for
        ''' CheckAllowedPaste.
        ''' </summary>
        Private _sortedColumns As New ArrayList

        Private _cutMenuItem As New MenuItem()
        Private _copyMenuItem As New MenuItem()
        Private _pasteMenuItem As New MenuItem()
        Private _lineMenuItem As New MenuItem()
        Private _deleteMenuItem As New MenuItem()
        Private _copyTableMenuItem As New MenuItem()
#End Region

#Region " Enumerations "
        'enumeration needed to assign the proper column after the column positions are changed.
        Enum ColumnCorretions
            none
            addColumn
            removeColumn
            renameColumn
        End Enum

        'enumeration needed to update the filter dropwon lists. 
        Private Enum UpdateStatus
            addColumn
            removeColumn
            updateColumn
        End Enum
#End Region

#Region " Events "
        ''' <summary>
        ''' The handler must set currentDataTable to the table bound to the grid named gridName.
        ''' Many methods use the result without checking for Nothing.
        ''' </summary>
        Public Event GetDataTable(ByRef currentDataTable As DataTable, ByVal gridName As String)
        ''' <summary>
        ''' currentToolTip is ByRef. A handler that leaves it unchanged shows an empty tooltip.
        ''' </summary>
        Public Event GetToolTipText(ByRef currentToolTip As String, ByVal currentColumn As Integer, ByVal cellTag As String)
        Public Event FailedPasteSortedColumn(ByVal message As String)
        Public Event FilterTextUpdated As EventHandler(Of GridFilterBarTextChangedEventArgs)
#End Region

#Region " Properties "
        Public ReadOnly Property Grid() As GridDataBoundGrid
            Get
                Return _grid
            End Get
        End Property

        Public ReadOnly Property FilterBar() As GridFilterBar
            Get
                Return _theFilterBar
            End Get
        End Property

        Public Property NumericalDecimalRoundOff() As String
            Get
                Return _numericalDecimalRoundOff
            End Get
            Set(ByVal value As String)
                _numericalDecimalRoundOff = value
            End Set
        End Property
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Only the column resize guard is wired here. Every other behaviour is attached by calling
        ''' the matching Event method, and each call adds a new handler.
        ''' </summary>
        Public Sub New(ByVal grid As GridDataBoundGrid)
            _grid = grid
            AddHandler _grid.ResizingColumns, AddressOf ResizingColumnsEventHandler
        End Sub
#End Region

#Region " Public Methodes "

        ''' <summary> 
        ''' This procedure fill the grid and prepared the filter dropdown lists.	
        ''' </summary>
        Public Sub FillGridAndWireFilterBar(ByVal table As DataTable, ByVal rowNumberOfFilter As Integer)
            Try
                ' The filter row index is stored first. Filtering, pasting, deleting and key
                ' checks all compare against it.
                _rowNumberOfFilter = rowNumberOfFilter
                ' The old bar's filter is cleared before unwiring, so the data view is not left
                ' filtered by a bar that is no longer wired.
                If Not _theFilterBar Is Nothing Then
                    If _theFilterBar.Wired Then
                        'A filter on the grid ensures that the filter bar stays up to date		
                        _theFilterBar.RowFilter = ""
                        _theFilterBar.UnwireGrid()
                    End If
                End If

                'fill current grid.		
                SetDataSource(table)

                'a filter result can be applied by calling the ApplyFilter method		
                'the ApplyFilter method assumes that the filter has a filter drop-down list		
                _grid.Model.Rows.HeaderCount = 1
                _theFilterBar = New GridFilterBar
                ' A new GridFilterBar is created on every call, so its strings are set each time.
                _theFilterBar.GridFilterBarStrings(0) = "(All)"
                _theFilterBar.GridFilterBarStrings(1) = ""

                _theFilterBar.WireGrid(_grid)
                ' False keeps _selectedFilterString and puts the saved filter row texts and tags
                ' back onto the new bar.
                SetFilteringSelection(False)

                ' A new bar is created per call, so the forwarding handler for FilterTextUpdated
                ' is attached once per bar.
                EventFilterBarSelectionChanged()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>	
        ''' applies a filter on the grid. the filter is applied on the grid and the	
        ''' filter bar.	
        ''' </summary>
        ''' <returns> If no filter is given it returns NO_DATA_TABLE.</returns>
        ''' <remarks> We use a _filterIsUpdating to indicate if the filter	
        ''' is applied by ApplyFilter or as a result of a change in the filter bar. If	
        ''' ApplyFilter is called the filter bar updates itself based on the	
        ''' _filterIsUpdating state variable. 	
        ''' this filter checks if the grid contains the filter value for a column, if no, the	
        ''' filter of that column is removed.	
        ''' </remarks>
        Public Function ApplyFilter(ByVal filter As String) As FilterStatus
            Dim filterValidationResult As FilterStatus = FilterStatus.SUCCESS
            ' Nothing returns NO_DATA_TABLE. An empty string applies nothing and returns SUCCESS.
            If filter Is Nothing Then
                ApplyFilter = FilterStatus.NO_DATA_TABLE
            Else
                If filter.Length > 0 Then
                    If _theDataTable Is Nothing Then
                        RaiseEvent GetDataTable(_theDataTable, _grid.Name)
                    End If
                    filterValidationResult = validateFilterString(filter, _theDataTable)
                    ' MISSING_DATA still applies the reduced filter. Only FAILURE is excluded
                    ' here, and validateFilterString does not return it.
                    If filterValidationResult <> FilterStatus.FAILURE Then
                        If Not _theFilterBar Is Nothing Then
                            ' While the flag is set, FilterBarListChanged ignores any ListChanged
                            ' raised by this assignment, so the applied filter is not merged into
                            ' _selectedFilterString.
                            _filterIsUpdating = True
                            _theFilterBar.RowFilter = filter
                            _filterIsUpdating = False
                        End If
                        ' Writing each value into the filter row makes the filter bar cells show
                        ' the applied selection. Every column named in filter must exist in
                        ' _theDataTable, or GetColumnNoOfColumnName fails; the validation above
                        ' keeps only conditions on existing columns.
                        For Each nameValue As KeyValuePair(Of String, String) In GridFilterParser.ParseRowFilter(filter)
                            Dim colIndex As Integer = GetColumnNoOfColumnName(nameValue.Key, _theDataTable)
                            _grid.Model(_rowNumberOfFilter, colIndex).Text = nameValue.Value
                        Next
                    End If
                End If
                ApplyFilter = filterValidationResult
            End If
        End Function

        ''' <summary>
        ''' Removes from filter (ByRef) every condition whose column is not in the table or whose
        ''' value matches no row, and returns MISSING_DATA if any condition was removed. This
        ''' function only returns SUCCESS or MISSING_DATA. For example, with conditions on A and B
        ''' and no row matching B's value, only A's condition remains.
        ''' </summary>
        Private Function validateFilterString(ByRef filter As String, ByVal _theDataTable As DataTable) As FilterStatus
            Dim success As FilterStatus = FilterStatus.SUCCESS
            Dim itemsFound As Boolean = True
            Dim removeTagSelectionList As List(Of String) = New List(Of String)
            Dim isDataPresent As Boolean
            If filter.Length > 0 Then
                For Each nameValue As KeyValuePair(Of String, String) In GridFilterParser.ParseRowFilter(filter)
                    ' The table parameter is ByVal and hides the field of the same name, so a
                    ' table fetched here stays local to this call.
                    If _theDataTable Is Nothing Then
                        RaiseEvent GetDataTable(_theDataTable, _grid.Name)
                    End If
                    If IsColumnPresent(nameValue.Key, _theDataTable) Then
                        isDataPresent = IsDataPresentInRows(nameValue.Key, nameValue.Value, _theDataTable)
                        If Not isDataPresent Then
                            removeTagSelectionList.Add(nameValue.Key)
                            itemsFound = False
                        End If
                    Else
                        'May be the end user removed a column from the grid/table:		
                        removeTagSelectionList.Add(nameValue.Key)
                        itemsFound = False
                    End If
                Next
            End If
            'The filters which have no data to be filtered will be removed
            For Each item As String In removeTagSelectionList
                ' Removal waits until the loop is done, so the list being walked stays the one
                ' parsed from the original filter. Each removal re-parses the current string and
                ' rebuilds it.
                RemoveTagFromFilterString(filter, item)
            Next
            If Not itemsFound Then
                success = FilterStatus.MISSING_DATA
            End If
            Return success
        End Function

        Private Function IsColumnPresent(ByVal columnnName As String, ByVal _table As DataTable) As Boolean

            Dim result As Boolean = False
            If _table Is Nothing Then
                Return result
            End If
            If _table.Columns(columnnName) IsNot Nothing Then
                result = True
            End If
            Return result
        End Function

        Private Function IsDataPresentInRows(ByVal columnnName As String, ByVal filterData As String, ByVal _table As DataTable) As Boolean
            Dim result As Boolean = False
            Dim selectionStringForRows As String = GridFilterParser.CreateRowFilter(columnnName, filterData)
            If _table Is Nothing Then
                Return result
            End If
            If (_table.Select(selectionStringForRows).Length > 0) Then
                result = True
            End If
            Return result
        End Function

        ''' <summary>	
        ''' Removes the selection tag of a column e.g. "RefLevel_RU",	
        ''' without removing the selection	
        ''' </summary>		
        ''' <param name="filterString"></param>		
        ''' <param name="nameOfColumn"></param>		
        ''' <remarks></remarks>		
        Private Sub RemoveTagFromFilterString(ByRef filterString As String, ByVal nameOfColumn As String)
            Dim tempFilterString As String = ""
            ' An empty input is returned as it is. Every other condition is rebuilt with
            ' GridFilterParser.CreateRowFilter and joined with " and ", and the trailing " and "
            ' (5 characters) is cut off. Removing the only condition leaves "".
            If filterString.Length > 0 Then
                For Each nameValue As KeyValuePair(Of String, String) In GridFilterParser.ParseRowFilter(filterString)
                    If nameValue.Key <> nameOfColumn Then
                        tempFilterString = tempFilterString & GridFilterParser.CreateRowFilter(nameValue.Key, nameValue.Value) & " and "
                    End If
                Next
                If tempFilterString.Length > 0 Then
                    If tempFilterString.Substring(tempFilterString.Length - 5, 5) = " and " Then
                        tempFilterString = tempFilterString.Substring(0, tempFilterString.Length - 5)
                    End If
                End If
                filterString = tempFilterString
            End If
        End Sub

        ''' <summary>	
        ''' We get a grey color tone for the title cell. A gradient style is applied and	
        ''' we chance the gradient style back!	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub RemoveYellowishColorToneInHeaders()
            _grid.BaseStylesMap("Header").StyleInfo.Interior = _cellHeaderInteriorvERTICALGradient
            _grid.BaseStylesMap("Row Header").StyleInfo.Interior = _cellHeaderInteriorHorizontalGradient
            _grid.BaseStylesMap("Column Header").StyleInfo.Interior = _cellHeaderInteriorvERTICALGradient
        End Sub

        ''' <summary>	
        '''  Only the grid  stores information needed for its own handling of undo functionality.	
        '''   The option to undo modifications in data must be turned on.	
        ''' </summary>		    
        ''' <remarks></remarks>		
        Public Sub TurnOnUndo()
            _grid.Model.CommandStack.Enabled = True
        End Sub

        ''' <summary>		
        ''' Displays current cell border	
        ''' </summary>		
        ''' <param name="boardBehavior"></param>		
        Public Sub SetCurrentCellBorderBehavior(ByVal boardBehavior As GridShowCurrentCellBorder)
            _grid.ShowCurrentCellBorderBehavior = boardBehavior
        End Sub

        ''' <summary>		
        ''' Do not select columns in the grid.		
        ''' </summary>		
        Public Sub TurnOffColumnSelection()
            ' AllowSelection keeps every flag except Column.
            _grid.AllowSelection = CType(GridSelectionFlags.Any And Not GridSelectionFlags.Column, GridSelectionFlags)
        End Sub

        ''' <summary>		
        ''' Scroll immediately instead of scroll each cell		
        ''' </summary>		
        Public Sub ScrollImmediately()
            _grid.VerticalThumbTrack = True
        End Sub

        ''' <summary>		
        ''' This procedure turns off drag and drop	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub DisableDragAndDrop()
            Grid.ControllerOptions = Grid.ControllerOptions And Not CType(4, GridControllerOptions)
        End Sub

        ''' <summary>	
        ''' Prevents dragging the selected columns	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub DisableDragColumns()
            _grid.AllowDragSelectedCols = False
        End Sub

        ''' <summary>		
        ''' Necessary for copy pasting and creating a table in word		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetToCopyRowsAndHeaders()
            ' Text and style flags are added to the clipboard flags, and the flags already set are
            ' kept.
            _grid.Model.CutPaste.ClipboardFlags = _grid.Model.CutPaste.ClipboardFlags Or _
                GridDragDropFlags.Text Or _
                GridDragDropFlags.Styles
        End Sub

        Public Sub EventUpdateFilterBar()
            AddHandler _grid.CurrentCellActivating, AddressOf UpdateFilterBar
        End Sub

        ''' <summary>		
        ''' Sorting Event when clicking on column header	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventColumnSortHandler()
            AddHandler _grid.CellClick, AddressOf ColumnSortHandler
            AddHandler _grid.GridControlMouseDown, AddressOf CancelFirstHeaderSelection
        End Sub

        ''' <summary>	
        ''' Applies the Header style to the first row	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventSetViewStyle()
            AddHandler _grid.PrepareViewStyleInfo, AddressOf SetViewStyleInfo
        End Sub

        ''' <summary>	
        ''' checks if the text contains letters or other invalid characters. it also checks if	
        ''' the text of the grid is not an empty string (deleted)	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventValidateInput()
            AddHandler _grid.CurrentCellValidateString, AddressOf ValidateString
            AddHandler _grid.KeyDown, AddressOf ValidateKey
        End Sub

        ''' <summary>	
        ''' Shows a user defined context menu.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventShowContextMenu()
            AddHandler _grid.MouseDown, AddressOf MouseDown
        End Sub

        ''' <summary>	
        ''' Deleting and clearing of cells must be cancelled in protected areas of the grid	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventCancelClear()
            Dim gridBaseModel As New GridModel
            AddHandler _grid.CurrentCellDeleting, AddressOf InterruptDeletingCurrentCell
            AddHandler _grid.Model.ClearingCells, AddressOf InterruptClearingSelectedCells
        End Sub

        ''' <summary>	
        ''' Paste event	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventPasteEvent()
            AddHandler _grid.Model.PasteCellText, AddressOf ValidatePaste
            AddHandler _grid.Model.ClipboardPaste, AddressOf FillDown
            AddHandler _grid.Model.ClipboardCanPaste, AddressOf CheckAllowedPaste
        End Sub

        ''' <summary>	
        ''' Filtering on the grid only (not the list!).	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventFilterBarSelectionChanged()
            ' FillGridAndWireFilterBar already calls this for each new bar. Calling it again on
            ' the same bar makes FilterTextUpdated fire twice per change.
            AddHandler _theFilterBar.FilterBarTextChanged, AddressOf EventFilterBarSelectionChanged
        End Sub

        ''' <summary>	
        ''' Listens to the filter bar changes.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventFilterBarListChanged()
            Dim bindingContext As New BindingContext
            ' The data source must be bound before this call, and its list must be a DataView, or
            ' the cast throws.
            Dim dataView As DataView = CType(CType(bindingContext(_grid.DataSource, _grid.DataMember), CurrencyManager).List(), DataView)
            AddHandler dataView.ListChanged, AddressOf FilterBarListChanged
        End Sub

        ''' <summary>		
        ''' Shows the Tooltip	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EventToolTip()
            _toolTip = New ToolTip
            _toolTip.AutoPopDelay = TOOLTIP_AUTO_POP_DELAY
            _toolTip.InitialDelay = TOOLTIP_INITIAL_DELAY
            _toolTip.ReshowDelay = TOOLTIP_RESHOW_DELAY
            AddHandler _grid.MouseMove, AddressOf ShowToolTip
        End Sub

        ''' <summary>	
        ''' Resize the column width on a corresponding header of the column on clicking	
        ''' </summary>		
        Public Sub EventResizeColumnOnDblClickOnHeader()
            AddHandler _grid.CellClick, AddressOf ResizeColumnWidthEventHandler
        End Sub

        ''' <summary>	
        ''' Hides a column of the grid.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub HideColumn(ByVal columnNumber As Integer)
            _grid.Model.Cols.Hidden(columnNumber) = True
        End Sub

        ''' <summary>	
        ''' Hides a row of the grid.	
        ''' </summary>
        Public Sub HideRow(ByVal rowNumber As Integer)
            _grid.Model.Rows.Hidden(rowNumber) = True
        End Sub

        ''' <summary>		
        ''' Set the header text of a column.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetHeaderTextOfColumn(ByVal column As Integer, ByVal newHeaderText As String)
            _grid.Binder.InternalColumns(column).HeaderText = newHeaderText
        End Sub


        ''' <summary>	
        ''' Allows the text to be read fully, not cropped.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub AllowResizeToFit(ByVal resizeToFit As Boolean)
            _grid.AllowResizeToFit = resizeToFit
        End Sub

        ''' <summary>		
        ''' This procedure allows the handling of merged cells.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub AllowToResizeOnAnyCellBorder()
            _grid.ResizeColsBehavior = CType(4, GridResizeCellsBehavior)
        End Sub

        ''' <summary>		
        ''' Set the row height of the row with the current row index	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetRowHeight(ByVal newHeight As Integer, ByVal currentRow As Integer)
            _grid.Model.RowHeights(currentRow) = newHeight
        End Sub

        ''' <summary>		
        ''' Add covered range on the header cells.		
        ''' </summary>		
        ''' <remarks>	
        ''' This procedure merges the columns at the given row.	
        ''' </remarks>		
        Public Sub MergeColumns(ByVal currentRow As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer)
            _grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(currentRow, firstColumn, currentRow, lastColumn))
        End Sub

        ''' <summary>	
        ''' This procedure removes the merged columns at the given row.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub RemoveMergedColumns(ByVal currentRow As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer)
            ' Remove needs the same row and columns that were passed to MergeColumns.
            _grid.Model.CoveredRanges.Remove(GridRangeInfo.Cells(currentRow, firstColumn, currentRow, lastColumn))
        End Sub

        ''' <summary>		
        ''' When you initilize a grid, you must begin the initilization process with BeginInit		
        ''' to turn off other messages.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub BeginInit()
            _grid.BeginInit()
        End Sub

        ''' <summary>		
        ''' At the end of the initilization process, call EndInit		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EndInit()
            _grid.EndInit()
        End Sub

        ''' <summary>		
        ''' Begin the update process for the grid model using BeginUpdate.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub BeginUpdate()
            _grid.Model.BeginUpdate()
        End Sub

        ''' <summary>		
        ''' When you are done updating the grid model, you call EndUpdate.	
        ''' </summary>
        ''' <remarks></remarks>		
        Public Sub EndUpdate()
            _grid.Model.EndUpdate()
        End Sub

        ''' <summary>		
        ''' Unwire the grid from the filter bar.	
        ''' </summary>		
        Public Sub UnwireGrid()
            ' _theFilterBar is Nothing afterwards. WireGrid and EventFilterBarSelectionChanged
            ' need a bar, so FillGridAndWireFilterBar has to run before them again.
            _theFilterBar.UnwireGrid()
            _theFilterBar = Nothing
        End Sub

        ''' <summary>		
        ''' Wire the grid with the filter bar.	
        ''' </summary>		
        Public Sub WireGrid()
            _theFilterBar.WireGrid(_grid)
        End Sub

        ''' <summary>		
        ''' Change the colour of a column.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub ChangeColourOfColumn(ByVal columnNumber As Integer, ByVal newColour As Color)
            _grid.Model.ColStyles(columnNumber).BackColor = newColour
        End Sub

        ''' <summary>	
        ''' Disable a column.	
        ''' </summary>
        Public Sub DisableColumns(ByVal columnNumber As Integer)
            _grid.Model.ColStyles(columnNumber).Enabled = False
        End Sub

        ''' <summary>		
        ''' Enable or disable the base style of a given grid style name.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetBaseStyleEnabled(ByVal baseStyleName As String, ByVal enabled As Boolean)
            _grid.BaseStylesMap(baseStyleName).StyleInfo.Enabled = enabled
        End Sub

        ''' <summary>	
        ''' This procedures creates a base style with a given style name	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub CreateBaseStyle(ByVal baseStyleName As String)
            Dim setBaseStyle As New GridBaseStyle(baseStyleName, False)
            _grid.BaseStylesMap.Add(setBaseStyle)
        End Sub

        ''' <summary>		
        ''' This procedure set the correct layout of the read-only columns.		
        ''' </summary>		
        ''' <remarks>		
        ''' It is used to layout the read-only columns of the grid.		
        ''' </remarks>		
        Public Sub SetLayoutOfReadOnlyColumns(ByVal theDataTable As DataTable)
            Dim columnNumber As Integer
            For columnNumber = 0 To theDataTable.Columns.Count - 1
                If theDataTable.Columns(columnNumber).ReadOnly Then
                    ' Data column n is grid column n + 1, since grid column 0 is the row header.
                    DisableColumns(columnNumber + 1)
                    ChangeColourOfColumn(columnNumber + 1, _disabledColumnColour)
                End If
            Next
        End Sub

        ''' <summary>		
        ''' Prevents columns from being resized to a width of 0.	
        ''' </summary>		
        ''' <value></value>		
        ''' <remarks>		
        ''' If you set this to true and you resize a column to a width 0 the column keeps a width of 5.		
        ''' </remarks>		
        Public Property ColumnsResizePreventZeroSizeColumns() As Boolean
            Get
                Return _columnsResizePreventZeroSizeColumns
            End Get
            Set(ByVal Value As Boolean)
                _columnsResizePreventZeroSizeColumns = Value
            End Set
        End Property

        Public WriteOnly Property SetSelectedFilterString() As String
            Set(ByVal value As String)
                _selectedFilterString = value
            End Set
        End Property

        Public Property FilterText() As Specialized.StringCollection
            Get
                Return _filterText
            End Get
            Set(ByVal value As Specialized.StringCollection)
                _filterText = New Specialized.StringCollection
                ' The caller's collection itself is stored, not a copy, so later changes made by
                ' the caller show up here.
                _filterText = value
            End Set
        End Property
        Public Property FilterTag() As Specialized.StringCollection
            Get
                Return _filterTag
            End Get
            Set(ByVal value As Specialized.StringCollection)
                _filterTag = New Specialized.StringCollection
                _filterTag = value
            End Set
        End Property

        ''' <summary>		
        ''' Filtering is recreated.	
        ''' </summary>
        Public Sub SetFilteringSelection(ByVal resetRowFilter As Boolean)
            Dim beforeFilterBarModified As Hashtable = New Hashtable
            If _theFilterBar IsNot Nothing Then
                ' With resetRowFilter set, both the live filter and the saved string are cleared.
                ' The filter row cells are not rewritten from _filterText or _filterTag.
                If resetRowFilter Then
                    _theFilterBar.RowFilter = ""
                    _selectedFilterString = ""
                Else
                    ' While _filterIsUpdating is set, the ListChanged events raised by clearing
                    ' and reapplying RowFilter do not re-enter FilterBarListChanged, which calls
                    ' this method itself.
                    _filterIsUpdating = True
                    _theFilterBar.RowFilter = ""
                    _theFilterBar.RowFilter = Nothing
                    ' Saved entry i - 1 belongs to model column i, because column 0 is the row
                    ' header. When both collections hold entries, each must have at least ColCount
                    ' of them, or the StringCollection index throws.
                    If _filterText.Count <> 0 And _filterTag.Count <> 0 Then
                        For i As Integer = 1 To _grid.Model.ColCount
                            If _grid.Model(_rowNumberOfFilter, i) IsNot Nothing Then
                                _grid.Model(_rowNumberOfFilter, i).Text = _filterText(i - 1)
                                _grid.Model(_rowNumberOfFilter, i).Tag = _filterTag(i - 1)
                            End If
                        Next
                    End If

                    ' The saved string is applied last, after the cells hold their saved texts and
                    ' tags, so the view shows exactly the saved filter.
                    _theFilterBar.RowFilter = _selectedFilterString
                    _filterIsUpdating = False
                End If
            End If
        End Sub

        Private Sub RemoveTagFromSelectedFilter(ByVal nameOfColumn As String)
            RemoveTagFromFilterString(_selectedFilterString, nameOfColumn)
        End Sub

        ''' <summary>	
        ''' Rename a tag e.g. from "RefLevel_RU" to "RU "	
        ''' </summary>		
        ''' <param name="oldNameOfColumn">e.g."RefLevel_RU"</param>		
        ''' <param name="newNameOfColumn">e.g. "RU "</param>		
        ''' <remarks>		
        ''' when a column name changes the tag name also changes.		
        ''' </remarks>		
        Private Sub RenameTagInSelectedFilter(ByVal oldNameOfColumn As String, ByVal newNameOfColumn As String)
            Dim tempFilterString As String = ""
            ' This is the same rebuild as RemoveTagFromFilterString, but every condition is kept
            ' and only the matching column name is replaced. Values are carried over unchanged.
            If _selectedFilterString.Length > 0 Then
                Dim columnName As String
                For Each nameValue As KeyValuePair(Of String, String) In GridFilterParser.ParseRowFilter(_selectedFilterString)
                    If nameValue.Key <> oldNameOfColumn Then
                        columnName = nameValue.Key
                    Else
                        columnName = newNameOfColumn
                    End If
                    tempFilterString = tempFilterString & GridFilterParser.CreateRowFilter(columnName, nameValue.Value) & " and "
                Next
                If tempFilterString.Length > 0 Then
                    If tempFilterString.Substring(tempFilterString.Length - 5, 5) = " and " Then
                        tempFilterString = tempFilterString.Substring(0, tempFilterString.Length - 5)
                    End If
                End If
                _selectedFilterString = tempFilterString
            End If
        End Sub

        ''' <summary>		
        ''' Get the saved filter string of the grid.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Function GetSavedFilterSelection() As String
            Return _selectedFilterString
        End Function

        Public Function GetCurrentFilterSelection() As String
            Dim theDataTable As DataTable = Nothing
            ' The GetDataTable handler must supply a table. The result is the live filter on its
            ' DefaultView, not the saved string.
            RaiseEvent GetDataTable(theDataTable, Me._grid.Name)
            Return theDataTable.DefaultView.RowFilter
        End Function

        ''' <summary>		
        ''' Save the current Filter.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SaveCurrentRowFilter(ByVal columnCorrection As ColumnCorretions, _
                                   Optional ByVal selectedFilterString As String = "", _
                                   Optional ByVal columnToRemove As String = "", _
                                   Optional ByVal newNameOfColumn As String = "")
            Dim correctionValue As Integer
            Dim columnNameIndex As Integer = 1
            ' Without a filter bar, the caller's string becomes the saved filter. With a bar, the
            ' bar's live RowFilter is used and selectedFilterString is ignored.
            If _theFilterBar Is Nothing Then
                _selectedFilterString = selectedFilterString
            Else
                _selectedFilterString = _theFilterBar.RowFilter
            End If

            ' A removed or renamed column is corrected in the saved filter text first, so the tag
            ' checks below test against the corrected string.
            If _selectedFilterString <> "" Then
                If columnCorrection = ColumnCorretions.removeColumn Then
                    RemoveTagFromSelectedFilter(columnToRemove)
                ElseIf columnCorrection = ColumnCorretions.renameColumn Then
                    RenameTagInSelectedFilter(columnToRemove, newNameOfColumn)
                End If
            End If
            If _grid.Model.ColCount > 0 Then
                ' addColumn reads one more filter row cell. removeColumn and renameColumn leave
                ' correctionValue at its default 0, the same as none.
                Select Case columnCorrection
                    Case ColumnCorretions.none : correctionValue = 0
                    Case ColumnCorretions.addColumn : correctionValue = 1
                End Select
                ' Index i is stored from model column i + 1. The collections grow on the first
                ' save and are overwritten in place afterwards, so their size only increases.
                For i As Integer = 0 To _grid.Model.ColCount + correctionValue
                    If _filterText.Count <= i Then
                        _filterText.Add(_grid.Model(_rowNumberOfFilter, i + 1).Text)
                        If _grid.Model(_rowNumberOfFilter, i + 1).Tag IsNot Nothing Then
                            ' A cell tag is kept only when its text occurs in the saved filter
                            ' string (InStr returns a position above 0). Tags of columns not in
                            ' the filter are saved as Nothing.
                            If InStr(_selectedFilterString, _grid.Model(_rowNumberOfFilter, i + 1).Tag.ToString) Then
                                _filterTag.Add(_grid.Model(_rowNumberOfFilter, i + 1).Tag.ToString)
                            Else
                                _filterTag.Add(Nothing)
                            End If
                        Else
                            _filterTag.Add(Nothing)
                        End If
                    Else
                        _filterText(i) = Nothing
                        _filterTag(i) = Nothing
                        _filterText(i) = _grid.Model(_rowNumberOfFilter, i + 1).Text
                        If _grid.Model(_rowNumberOfFilter, i + 1).Tag IsNot Nothing Then
                            If InStr(_selectedFilterString, _grid.Model(_rowNumberOfFilter, i + 1).Tag.ToString) Then
                                _filterTag(i) = _grid.Model(_rowNumberOfFilter, i + 1).Tag.ToString
                            Else
                                _filterTag(i) = Nothing
                            End If
                        Else
                            _filterTag(i) = Nothing
                        End If
                    End If
                Next
            End If
        End Sub

        Public Sub SaveCurrentSorting()
            Dim theDatatable As DataTable = Nothing
            RaiseEvent GetDataTable(theDatatable, _grid.Name)
            ' Saves the DefaultView sort of the table from GetDataTable. SetSorting writes such a
            ' string back the same way.
            _selectedSortString = theDatatable.DefaultView.Sort
        End Sub

        Public Sub SetSorting(ByVal sortingString As String)
            Dim theDatatable As DataTable = Nothing
            RaiseEvent GetDataTable(theDatatable, _grid.Name)
            theDatatable.DefaultView.Sort = sortingString
        End Sub

        Public Function GetSavedSorting() As String
            Return _selectedSortString
        End Function

        ''' <summary>		
        ''' Prepare the grid for changes (filtering, ...). This turns off the thumb tracking		
        ''' of the horizontal scroll bar.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub PrepareGridForChanges()
            ' UnPrepareGridForChanges turns these three settings back on and should follow the
            ' changes.
            _grid.HorizontalThumbTrack = False
            'for efficient coding, we set the following property to false when changes are made to the rowheight.		
            _grid.OptimizeInsertRemoveCells = False
            'This call disables the internal ListChanged function.		
            _grid.UseListChangedEvent = False
        End Sub

        ''' <summary>		
        ''' Unprepare the grid after changes (filtering, ...).		
        ''' Meaning: to be able to use thumb tracking of the horizontal scroll bar.	
        ''' </summary>		
        Public Sub UnPrepareGridForChanges()
            _grid.HorizontalThumbTrack = True
            _grid.OptimizeInsertRemoveCells = True
            'This call enables the internal ListChanged function.		
            _grid.UseListChangedEvent = True
        End Sub

        ''' <summary>		
        ''' Method that defines the combobox of a column and fills it with the given items	
        ''' </summary>		
        ''' <param name="columnName"></param>		
        ''' <param name="comboBoxCollection"></param>		
        ''' <remarks></remarks>		
        Public Sub SetComboBoxOfColumn(ByVal columnName As String, ByVal comboBoxCollection As Specialized.StringCollection)
            Dim columnStyleInfo = _grid.Binder.InternalColumns.Item(columnName).StyleInfo
            columnStyleInfo.CellType = "ComboBox"
            columnStyleInfo.CellValueType = System.Type.GetType(SYSTEM_TYPE_STRING)
            columnStyleInfo.ChoiceList = comboBoxCollection
            columnStyleInfo.DisplayMember = "DisplayValue"
            columnStyleInfo.ValueMember = "id"
            columnStyleInfo.DropDownStyle = GridDropDownStyle.Exclusive
            columnStyleInfo.ShowButtons = CType(4, GridShowButtons) ' without this parameter the drop down arrow is switched off	
        End Sub

        ''' <summary>		
        ''' Insert a checkbox into a column	
        ''' </summary>		
        ''' <param name="columnName"></param>		
        ''' <remarks></remarks>		
        Public Sub SetCheckBoxInColumn(ByVal columnName As String)
            Dim gridBoundColumn As GridBoundColumn = _grid.Binder.InternalColumns(columnName)
            If Not gridBoundColumn Is Nothing Then
                Dim stylinf = gridBoundColumn.StyleInfo
                stylinf.CellType = "CheckBox"
                stylinf.HorizontalAlignment = GridHorizontalAlignment.Center
                stylinf.VerticalAlignment = GridVerticalAlignment.Middle
            End If
        End Sub

        ''' <summary>	
        ''' Set the column width of the column with a given column number	
        ''' </summary>		
        ''' <param name="columnNo">number of the model column to set the width of. </param>		
        Public Sub SetColumnWidth(ByVal columnNo As Integer, ByVal columnWidth As Integer)
            'Specifies the width of the column in pixels.		
            _grid.Model.ColWidths(columnNo) = columnWidth
        End Sub

        ''' <summary>	
        '''Set the default coulmn width	
        ''' </summary>
        Public Sub SetDefaultColumnWidth(ByVal columnWidth As Integer)
            'Specifies the default width of all columns in pixels		
            _grid.DefaultColWidth = columnWidth
        End Sub

        ''' <summary>		
        ''' Function that gets the No of Rows of the grid.		
        ''' </summary>		
        ''' <returns>Integer: the Row Number of the grid</returns>		
        ''' <remarks></remarks>		
        Public Function GetNoOfRowsOfGrid() As Integer
            Return _grid.Model.RowCount
        End Function

        ''' <summary>		
        ''' Function that gets the No of Columns of the grid.		
        ''' </summary>		
        ''' <returns></returns>		
        ''' <remarks></remarks>		
        Public Function GetNoOfColcOfGrid() As Integer
            Return _grid.Model.ColCount
        End Function


        ''' <summary>		
        ''' Loads a datasource in the grid.	
        ''' </summary>		
        Public Sub SetDataSource(ByVal currentDataTable As DataTable)
            _grid.DataSource = currentDataTable
        End Sub

        ''' <summary>	
        ''' Adding copy paste menu	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub AddCopyPasteMenu(ByRef theGridContexMenu As ContextMenu, _
                                    Optional ByVal copyEnabled As Boolean = True, _
                                    Optional ByVal pasteEnabled As Boolean = True, _
                                    Optional ByVal cutEnabled As Boolean = True, _
                                    Optional ByVal deleteEnabled As Boolean = True, _
                                    Optional ByVal copyTableEnabled As Boolean = True)
            Dim theArrayOfMenuItems(2) As MenuItem
            _contextMenuContainsPaste = False
            _cutMenuItem.Text = MENUITEM_CUT
            _cutMenuItem.Shortcut = Shortcut.CtrlX
            _copyMenuItem.Text = MENUITEM_COPY
            _copyMenuItem.Shortcut = Shortcut.CtrlC
            _pasteMenuItem.Text = MENUITEM_PASTE
            _pasteMenuItem.Shortcut = Shortcut.CtrlV
            _deleteMenuItem.Text = MENUITEM_DELETE
            _copyTableMenuItem.Text = "Copy Table"

            ' The menu items are fields reused across calls. Calling this again adds each Click
            ' handler another time, so one click would run its action twice. Items are added in
            ' the order Copy, Cut, Paste, separator, Delete, Copy Table, and disabled ones are
            ' left out.
            If copyEnabled Then
                Dim gridBaseModel As New GridModel
                gridBaseModel = _grid.Model
                AddHandler _copyMenuItem.Click, AddressOf CopyMenuItem_Click
                AddHandler gridBaseModel.ClipboardCopy, AddressOf Grid_ClipboardCopy
                theGridContexMenu.MenuItems.Add(_copyMenuItem)
            End If
            If cutEnabled Then
                AddHandler _cutMenuItem.Click, AddressOf CutMenuItem_Click
                theGridContexMenu.MenuItems.Add(_cutMenuItem)
            End If
            If pasteEnabled Then
                AddHandler _pasteMenuItem.Click, AddressOf PasteMenuItem_Click
                theGridContexMenu.MenuItems.Add(_pasteMenuItem)
                _contextMenuContainsPaste = True
            End If
            If deleteEnabled Then
                AddHandler _deleteMenuItem.Click, AddressOf DeleteMenuItem_Click
                theGridContexMenu.MenuItems.Add("-")
                theGridContexMenu.MenuItems.Add(_deleteMenuItem)
            End If
            If copyTableEnabled Then
                AddHandler _copyTableMenuItem.Click, AddressOf CopyTableMenuItem_Click
                theGridContexMenu.MenuItems.Add(_copyTableMenuItem)
            End If
            _theGridContextMenu = theGridContexMenu
        End Sub

        ''' <summary>	
        ''' Creates a range of cell from the top left to the bottom right location of the cell	
        ''' </summary>		
        ''' <returns>GridRangeInfo: Range of cell</returns>		
        ''' <remarks></remarks>		
        Public Shared Function CreateCellRange(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer) As GridRangeInfo
            Return GridRangeInfo.Cells(top, left, bottom, right)
        End Function

        ''' <summary>		
        ''' Add empty row.	
        ''' </summary>
        Public Sub EnableAddNewRow(ByVal addRow As Boolean)
            _grid.Binder.EnableAddNew = addRow
        End Sub

        ''' <summary>		
        ''' Set the border style of the grid	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetBorderStyle(ByVal theBorderStyle As BorderStyle)
            _grid.BorderStyle = theBorderStyle
        End Sub

        ''' <summary>		
        ''' Set a new Background colour.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetBackgroundColour(ByVal newColour As Color)
            _grid.Model.Properties.BackgroundColor = newColour
        End Sub

        ''' <summary>		
        ''' Procedure that defines the sorting behaviour of the grid.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetSortBehavior(ByVal theSortBehavior As GridSortBehavior)
            _grid.SortBehavior = theSortBehavior
        End Sub

        ''' <summary>		
        ''' Enable the XPThemes	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetXPThemes()
            'enable themes		
            _grid.ThemesEnabled = True
        End Sub

        ''' <summary>		
        ''' Defines the direction to move the current cell when the ENTER key is pressed.		
        ''' </summary>		
        ''' <param name="direction">if GridDirectionType.Down then the current cell will move down when the ENTER key is pressed.</param>		
        Public Sub SetEnterKeyBehaviour(ByVal direction As GridDirectionType)
            _grid.Model.Options.EnterKeyBehavior = direction
        End Sub

        ''' <summary>		
        ''' With the wrap cell behavior enabled, the keys that move the current cell index automatically wrap to		
        ''' the next line when moving past the end of the row or to previous line when the cell cursor passes		
        ''' the beginning of the row.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetWrapRow()
            _grid.Model.Options.WrapCellBehavior = GridWrapCellBehavior.WrapRow
        End Sub

        ''' <summary>	
        ''' Define the format of the data of the column using numbers.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetColumnNumericalFormat(ByVal columnIndex As Integer, ByVal numericalFormat As String)
            _grid.Binder.InternalColumns(columnIndex).StyleInfo.Format = numericalFormat
        End Sub

        ''' <summary>		
        ''' Returns the current top row index.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Function GetTopRowIndex() As Integer
            Return _grid.TopRowIndex
        End Function

        ''' <summary>		
        ''' Scrolls the grid so indicated row index is at the top of the current window of cells.	
        ''' </summary>
        ''' <param name="topRowIndex">Index of cell.</param>		
        Public Sub SetTopRowIndex(ByVal topRowIndex As Integer)
            _grid.TopRowIndex = topRowIndex
        End Sub

        ''' <summary>		
        ''' Get the column number of the left most cell displayed in the current scrolled window of cells.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Function GetLeftColumnIndex() As Integer
            Return _grid.LeftColIndex
        End Function

        ''' <summary>		
        ''' Scrolls the grid so indicated column's left side is at the left of the current window of cells.		
        ''' </summary>		
        ''' <param name="leftColumnIndex">Index of cell.</param>		
        ''' <remarks></remarks>		
        Public Sub SetLeftColumnIndex(ByVal leftColumnIndex As Integer)
            _grid.LeftColIndex = leftColumnIndex
        End Sub

        ''' <summary>		
        ''' Freezing a row marks it so that it does not scroll.	
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetFrozenRows(ByVal numberOfFrozenCells As Integer)
            _grid.Model.Rows.FrozenCount = numberOfFrozenCells
        End Sub

        ''' <summary>		
        ''' Set the number of frozen columns of the grid.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetFrozenColumns(ByVal numberOfFrozenColumns As Integer)
            _grid.Model.Cols.FrozenCount = numberOfFrozenColumns
        End Sub

        ''' <summary>		
        ''' Enables the ExcelLikeGrid.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub EnableExcelLikeGrid()
            _grid.ActivateCurrentCellBehavior = GridCellActivateAction.DblClickOnCell
            _grid.ExcelLikeCurrentCell = True
            _grid.ExcelLikeSelectionFrame = True
        End Sub

        ''' <summary>		
        ''' Set the selection key for the selection of the grid cells to the left button of the mouse.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetLeftButtonForSelection()
            _grid.Model.Options.SelectCellsMouseButtonsMask = MouseButtons.Left
        End Sub

        ''' <summary>		
        ''' Turning off sorting.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub TurnOffSorting()
            _grid.SortBehavior = GridSortBehavior.None
        End Sub

        ''' <summary>	
        ''' Disable the cells of the grid, except for the given columns.	
        ''' </summary>
        Public Sub SetGridDisabled(Optional ByVal columnsToNotDisable As Hashtable = Nothing)
            _columnsToNotDisable = columnsToNotDisable
            ' Each call adds another PrepareViewStyleInfo handler, and all of them read the table
            ' passed last.
            AddHandler _grid.PrepareViewStyleInfo, AddressOf SetDBGridDisabled
        End Sub

        ''' <summary>		
        ''' A cell is not activated when it is clicked.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub GridCellActivateActionNone()
            _grid.ActivateCurrentCellBehavior = GridCellActivateAction.None
        End Sub

        ''' <summary>	
        ''' Add a given tag to a cell.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub AddTagToCell(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal tagString As String)
            _grid(rowIndex, columnIndex).Tag = tagString
        End Sub

        ''' <summary>		
        ''' Add a given tag to a cell.		
        ''' </summary>		
        ''' <remarks>		
        ''' It adds a hahstable into the tag of a Cell.		
        ''' </remarks>		
        Public Sub AddTagToCell(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal theHashtable As Hashtable)
            _grid(rowIndex, columnIndex).Tag = theHashtable
        End Sub


        ''' <summary>		
        ''' Get the tag string of a cell.		
        ''' </summary>		
        ''' <param name="rowIndex"></param>		
        ''' <param name="columnIndex"></param>		
        ''' <returns>tag string of the cell.</returns>		
        ''' <remarks></remarks>		
        Public Function GetCellTag(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
            Return _grid(rowIndex, columnIndex).Tag
        End Function

        ''' <summary>		
        ''' Get the tag string from a specific column out of a hashtable.		
        ''' </summary>		
        ''' <param name="columnIndex">Index of Grid column</param>		
        ''' <param name="rowIndexOfHashTable">Row of cell containing the hahstable.</param>		
        ''' <param name="colIndexOfHashTable">Column of cell containing the hahstable'</param>		
        ''' <returns></returns>		
        ''' <remarks></remarks>		
        Public Function GetCellTagOutOfHashtable(ByVal columnIndex As Integer, ByVal rowIndexOfHashTable As Integer, ByVal colIndexOfHashTable As Integer) As String
            Dim theHashtable As New Hashtable
            Dim iOrdinal As Integer
            Dim mappingName As String
            Dim cellTag As System.String = ""
            ' The cell's Tag must be a Hashtable or Nothing. A string tag, as set by the other
            ' AddTagToCell overload, makes DirectCast throw. No hashtable or an empty one returns
            ' "", and a missing key returns Nothing.
            theHashtable = DirectCast(_grid(rowIndexOfHashTable, colIndexOfHashTable).Tag, Hashtable)
            If Not theHashtable Is Nothing AndAlso theHashtable.Count <> 0 Then
                iOrdinal = _grid.Binder.ColIndexToField(columnIndex)
                If iOrdinal >= 0 Then
                    mappingName = _grid.Binder.InternalColumns(iOrdinal).MappingName
                    cellTag = CStr(theHashtable(mappingName))
                End If
            End If
            Return cellTag
        End Function

        ''' <summary>	
        ''' Selects the column with the given index	
        ''' </summary>
        Public Sub SelectColumn(ByVal column As Integer)
            Dim rangeInfo As New GridRangeInfo
            rangeInfo = New GridRangeInfo
            rangeInfo = GridRangeInfo.Col(column)
            _grid.Selections.SelectRange(rangeInfo, True)
        End Sub

        ''' <summary>		
        ''' Get the current number of columns of the grid	
        ''' </summary>		
        Public Function NumberOfColumns() As Integer
            Return _grid.Model.ColCount
        End Function

        ''' <summary>		
        ''' Refresh the Grid	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub RefreshGrid()
            _grid.Refresh()
        End Sub

        ''' <summary>		
        ''' gets the row index of the current cell		
        ''' </summary>		
        Public Function GetCurrentRow() As Integer
            Return (_grid.CurrentCell.RowIndex)
        End Function

        ''' <summary>		
        ''' gets the column index of the current cell	
        ''' </summary>		
        Public Function GetCurrentColumn() As Integer
            Return (_grid.CurrentCell.ColIndex)
        End Function

        ''' <summary>		
        ''' Move the current cell to defined position		
        ''' </summary>		
        ''' <param name="currentRow">new row of the current cell</param>		
        ''' <param name="currentColumn">new column of current cell </param>		
        Public Sub SetCurrentCell(ByVal currentRow As Integer, ByVal currentColumn As Integer)
            _grid.CurrentCell.MoveTo(currentRow, currentColumn)
        End Sub


        ''' <summary>	
        ''' turn on or off the optimization of the list changed event	
        ''' </summary>		
        Public Sub SetOptimizeListChangedEvent(ByVal optimize As Boolean)
            _grid.Binder.OptimizeListChangedEvent = optimize
        End Sub

        ''' <summary>		
        ''' Set read only property of the grid.	
        ''' </summary>
        Public Sub SetGridReadOnly(ByVal setToReadOnly As Boolean)
            ' True turns editing off, and False turns it back on.
            _grid.Binder.EnableEdit = Not setToReadOnly
        End Sub

        ''' <summary>		
        ''' Store the sorting direction of the given column.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub UpdateTagSortingHashtable(ByVal currentColumn As Integer, ByVal removeColumn As Boolean, _
                                             Optional ByVal sortingDirection As ListSortDirection = ListSortDirection.Ascending)
            Dim theHashtable As New Hashtable
            Dim mappingName As String
            Dim iOrdinal As Integer

            ' ColIndexToField converts the grid column index to the bound field index. The field's
            ' MappingName is the hashtable key.
            iOrdinal = _grid.Binder.ColIndexToField(currentColumn)
            mappingName = _grid.Binder.InternalColumns(iOrdinal).MappingName
            Dim hasAlreadyBeenSorted As Boolean = _theTagSortingHashtable.ContainsKey(mappingName)
            If Not removeColumn Then
                If hasAlreadyBeenSorted Then
                    theHashtable(mappingName) = sortingDirection
                Else
                    theHashtable.Add(mappingName, sortingDirection)
                End If
                ' The hashtable is replaced by a new one that holds only this column, so an
                ' earlier column's direction is dropped. With removeColumn set, the table is
                ' emptied only if this column was in it.
                _theTagSortingHashtable = theHashtable

            ElseIf removeColumn And _
                 hasAlreadyBeenSorted Then
                'If the column is not anymore in the datatable we have to take it out of the sorting array.		
                _theTagSortingHashtable = theHashtable
            End If
        End Sub

        ''' <summary>		
        ''' Set the sorting tags of the column headers from the sorting hashtable.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SetSortingTagsOfColumnsFormHashtable(ByVal headerRow As Integer)
            Dim currentColumnNumber As Integer
            Dim currentDataTable As DataTable = Nothing
            ' Every key of the hashtable must still be a column of the table that GetDataTable
            ' returns, or GetColumnNoOfColumnName fails. The tags of headerRow are set to
            ' SortOrder.None first, then set again from the hashtable.
            RaiseEvent GetDataTable(currentDataTable, _grid.Name)
            'this procedure resets the sorting sign on the header of all columns			
            For columnNumber As Integer = 1 To _grid.Model.ColCount
                _grid.Model(headerRow, columnNumber).Tag = SortOrder.None
            Next
            'This procedure sets the sorting sign where needed.		
            If Not _theTagSortingHashtable Is Nothing Then
                For Each tag As String In _theTagSortingHashtable.Keys
                    currentColumnNumber = GetColumnNoOfColumnName(tag, currentDataTable)
                    _grid.Model(headerRow, currentColumnNumber).Tag = _theTagSortingHashtable.Item(tag)
                Next
            End If

        End Sub

        ''' <summary>		
        ''' Sort a the grid column.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub SortColumn(ByVal columnIndex As Integer)
            _grid.SortColumn(columnIndex)
        End Sub

        ''' <summary>		
        ''' Function that return back the column no of a column name	
        ''' </summary>		
        ''' <param name="columnName"></param>		
        ''' <param name="theDataTable"></param>		
        ''' <returns></returns>		
        ''' <remarks></remarks>		
        Public Function GetColumnNoOfColumnName(ByVal columnName As String, ByVal theDataTable As DataTable) As Integer
            Dim iOrdinal As Integer
            ' Columns(columnName) returns Nothing for an unknown name, and .Ordinal then throws,
            ' so callers must pass a name that exists in theDataTable. FieldToColIndex converts
            ' the table ordinal to the grid column index.
            iOrdinal = theDataTable.Columns(columnName).Ordinal
            Return _grid.Binder.FieldToColIndex(iOrdinal)
        End Function

        ''' <summary>		
        ''' Remove the column from the arraylist used to sort the columns		
        ''' </summary>		
        ''' <param name="sortingColumn"></param>		
        ''' <remarks></remarks>		
        Public Sub RemoveColumnFromSortingArrayList(ByVal sortingColumn As String)
            'This procedure removes the given column name from the list of sorting column list.		
            Dim newSortingArray As New ArrayList
            Dim i As Integer
            Dim changedContent As Boolean = False
            'we check if it contains the given column name, if yes the column is removed.		
            If _sortingColumns.Contains(sortingColumn & SORT_DESC) Then
                ' Entries are a name plus " ASC" or " DESC". A name appears with at most one
                ' direction, because UpdateSortingOrder removes the old entry before adding the
                ' new one. The rebuild below also drops blank entries.
                _sortingColumns.Remove(sortingColumn & SORT_DESC)
                changedContent = True
            ElseIf _sortingColumns.Contains(sortingColumn & SORT_ASC) Then
                _sortingColumns.Remove(sortingColumn & SORT_ASC)
                changedContent = True
            End If

            If changedContent Then
                For i = 0 To _sortingColumns.Count - 1
                    If _sortingColumns(i).ToString.Trim <> "" Then
                        newSortingArray.Add(_sortingColumns(i))
                    End If
                Next
                _sortingColumns = newSortingArray
            End If
        End Sub

        ''' <summary>		
        ''' Rename the sort colums.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub RenameColumnsForSorting(ByVal oldName As String, ByVal newName As String)
            Dim theHashtable As New Hashtable
            Dim sortingOrder As SortOrder

            If _sortingColumns.Contains(oldName & SORT_DESC) Then
                _sortingColumns.Item(_sortingColumns.IndexOf(oldName & SORT_DESC)) = newName & SORT_DESC
            ElseIf _sortingColumns.Contains(oldName & SORT_ASC) Then
                _sortingColumns.Item(_sortingColumns.IndexOf(oldName & SORT_ASC)) = newName & SORT_ASC
            End If

            If _theTagSortingHashtable.ContainsKey(oldName) Then
                ' The stored value may be a ListSortDirection (from UpdateTagSortingHashtable) or
                ' a SortOrder (from this method). Both have a member named Ascending, so this text
                ' test covers either.
                If _theTagSortingHashtable.Item(oldName).ToString = "Ascending" Then
                    sortingOrder = SortOrder.Ascending
                Else
                    sortingOrder = SortOrder.Descending
                End If
                _theTagSortingHashtable.Remove(oldName)
                _theTagSortingHashtable.Add(newName, sortingOrder)

                ' Copies every key except "" into a new table, which then replaces the old one.
                For Each key As String In _theTagSortingHashtable.Keys
                    'Clone the hashtable and remove all unwanted sorting:		
                    If key <> "" Then
                        theHashtable.Add(key, _theTagSortingHashtable.Item(CStr(key)))
                    End If
                Next
                _theTagSortingHashtable = theHashtable
            End If


        End Sub

        Public Function GetDataSource() As Object
            Return _grid.DataSource
        End Function

#End Region

#Region " Event handlers "


        ''' <summary>
        ''' Pastes the clipboard content into the selected cells below the filter row
        ''' </summary>
        Public Sub PasteMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            'This is to prevent an error in the grid control, which is raised otherwise		
            Dim selectedCellRangeToBePasted As GridRangeInfoList = GridRangeInfoList.Empty
            Try
                _grid.Selections.GetSelectedRanges(selectedCellRangeToBePasted, True)
                ' Paste runs only when the active range starts below the filter row, so header and
                ' filter rows are never pasted into.
                If selectedCellRangeToBePasted.ActiveRange.Top > _rowNumberOfFilter Then
                    _grid.Model.CutPaste.Paste()
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>		
        ''' Sort the grid ascending by the given column		
        ''' </summary>		
        ''' <param name="columnName"></param>		
        ''' <remarks></remarks>		
        Public Sub SortAscending(ByVal columnName As String)
            Dim bc As BindingContext = _grid.BindingContext
            Dim theCurrency As CurrencyManager = _
                CType(bc(_grid.DataSource, _grid.DataMember), CurrencyManager)
            Dim theDataView As DataView = CType(theCurrency.List, DataView)

            ' Replaces the whole view sort with one ascending column. _sortingColumns and the
            ' header signs are not updated.
            theDataView.Sort = columnName & SORT_ASC
        End Sub

        ''' <summary>	
        ''' Clear the array list that used the sort column.	
        ''' </summary>		
        Public Sub ClearSortingColumns()
            _sortingColumns.Clear()
            ' Sort signs are reset in header row 1, matching ColumnSortHandler.
            For columnIndex As Integer = 1 To _grid.Model.ColCount
                _grid.Model(1, columnIndex).Tag = SortOrder.None
            Next
        End Sub
#End Region

#Region " Private Methodes "
        ''' <summary>		
        ''' Create a popup menu when we right click on a cel	
        ''' </summary>		
        Private Sub ShowContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim currentDataTable As DataTable = Nothing
            Dim enableCopy As Boolean = True
            Dim enablePaste As Boolean = True
            If e.Button = MouseButtons.Right Then
                Dim current As GridCurrentCell = _grid.CurrentCell
                Dim mouse As Point = New Point(e.X, e.Y)

                'Determine coordinates of current cell since MouseEventArgs does not provide these.		
                Dim ctrl As GridControlBase = CType(sender, GridControlBase)
                Dim rowIndex As Integer, colIndex As Integer
                Dim control_ctrl As Control
                If ctrl Is Nothing Then
                    Debug.Assert(Not current Is Nothing)
                    control_ctrl = current.Renderer.Control
                    rowIndex = current.RowIndex : colIndex = current.ColIndex
                Else
                    control_ctrl = ctrl
                    ctrl.PointToRowCol(mouse, rowIndex, colIndex, -1)
                End If
                'For Combo boxes we don't need to show the copy cell option		

                If Not current Is Nothing AndAlso current.HasCurrentCell AndAlso _grid.Binder.InternalColumns.Item(current.ColIndex - 1).StyleInfo.CellType = "ComboBox" Then
                    ' ColIndex - 1 maps the grid column to the binder column, since column 0 is
                    ' the row header. Combo box cells hide both copy and paste.
                    enableCopy = False
                    enablePaste = False
                End If
                'if the context menu containes the copy menu	
                If _theGridContextMenu.MenuItems.Count > 2 Then
                    'or the column type is double		
                    'then the cell copy is disabled.		
                    RaiseEvent GetDataTable(currentDataTable, _grid.Name)
                    ' Double columns hide copy. The current cell must lie on a data column for
                    ' this lookup.
                    If currentDataTable.Columns(current.ColIndex - 1).DataType Is Type.GetType(SYSTEM_TYPE_DOUBLE) Then
                        enableCopy = False
                    End If
                    ' The Copy and Paste items added by AddCopyPasteMenu are addressed directly,
                    ' so their position in the menu does not matter.
                    _copyMenuItem.Visible = enableCopy
                    _pasteMenuItem.Visible = enablePaste
                End If
                ' show the popup menu		
                _theGridContextMenu.Show(control_ctrl, mouse)
            End If
        End Sub

        ''' <summary>		
        ''' When we right click on the grid, we make sure that the cell is selected.		
        ''' </summary>		
        ''' <param name="sender"></param>		
        ''' <param name="e"></param>		
        ''' <remarks></remarks>		
        Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim currentRange As New GridRangeInfo
            Dim RowIndex As Integer, columnIndex As Integer
            Dim currentSelection As New GridRangeInfoList
            Dim tagSelectedRows As New GridRangeInfoList

            ' A right click outside the current selection first moves the selection to the clicked
            ' cell, so the menu acts on the cell that was clicked.
            If e.Button = MouseButtons.Right Then
                _grid.Update()
                _grid.PointToRowCol(New Point(e.X, e.Y), RowIndex, columnIndex)
                ' A click outside any cell (row or column -1) shows no menu.
                If Not (RowIndex = -1 Or columnIndex = -1) Then
                    _grid.Selections.GetSelectedRanges(currentSelection, True)
                    'Determine cell range by coordinates		
                    If Not currentSelection.AnyRangeIntersects(CreateCellRange(RowIndex, columnIndex, RowIndex, columnIndex)) Then
                        ' If preselected cells are not in cellrange selection,make our new cell range selection current.		
                        _grid.Selections.Clear()
                        _grid.CurrentCell.MoveTo(RowIndex, columnIndex)
                        _grid.Selections.GetSelectedRanges(currentSelection, True)
                        _grid.Refresh()
                    End If
                    ' On every right click, _selectedRowsTag is rebuilt from the column 1 tags of
                    ' all selected rows.
                    _selectedRowsTag.Clear()
                    'Get all the tags of the selected rows		
                    currentSelection = _grid.Selections.GetSelectedRows(False, True)
                    For selectedRowsCounter As Integer = 0 To currentSelection.Count - 1
                        Dim range As GridRangeInfo = currentSelection(selectedRowsCounter)
                        For RowCounter As Integer = range.Top To range.Bottom
                            _selectedRowsTag.Add(_grid(RowCounter, 1).Tag)
                        Next
                    Next
                    _grid.EndUpdate()
                    ShowContextMenu(sender, e)
                End If
            End If
        End Sub

        ''' <summary>		
        ''' We update the grids drop down lists when a filter bar cell is selected.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub UpdateFilterBar(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs)
            Dim currentDataTable As New DataTable
            Dim filterDataTable As New DataTable
            Dim round As String
            Dim uniqueDataforFilterBox As New Hashtable
            Dim i As Integer
            Dim newRow As DataRow
            Dim iNextFilterListRow As Integer = 1
            'if is the filter bar			
            If e.RowIndex = _rowNumberOfFilter Then
                ' EndEdit commits a pending edit first, so the list includes the value just typed.
                _grid.Binder.EndEdit()

                RaiseEvent GetDataTable(currentDataTable, _grid.Name)
                ' The filter row cell's DataSource is the drop-down table of that column. When it
                ' is Nothing, no list is built.
                filterDataTable = _grid(_rowNumberOfFilter, e.ColIndex).DataSource
                If Not filterDataTable Is Nothing Then
                    For i = 0 To currentDataTable.Rows.Count - 1
                        round = currentDataTable.Rows(i).Item(e.ColIndex - 1).ToString
                        'Round up a numerical decimal number to the preset number of decimals		
                        Dim newDouble As Double
                        ' Double values are formatted with NumericalDecimalRoundOff before
                        ' duplicates are removed, so values that differ only beyond the shown
                        ' decimals share one entry. For example, with "0.00" both 1.234 and 1.2341
                        ' become "1.23". Parsing uses the current culture.
                        If currentDataTable.Columns(e.ColIndex - 1).DataType Is Type.GetType(SYSTEM_TYPE_DOUBLE) Then
                            If Double.TryParse(round, NumberStyles.Float, NumberFormatInfo.CurrentInfo, newDouble) Then
                                round = newDouble.ToString(_numericalDecimalRoundOff)
                            End If
                        End If
                        'Update the filterbar with each values present in the data table		
                        'The hashtable allows the display of only one of each value into the filter bar.		
                        If round.Trim <> "" Then
                            'Skip the value if the hashtable contains it already		
                            If Not uniqueDataforFilterBox.Contains(round) Then
                                ' Blank texts and repeats are skipped, so each distinct text
                                ' appears once.
                                uniqueDataforFilterBox.Add(round, 0)
                            Else
                                Continue For
                            End If
                            ' Allow data overwrite		
                            If iNextFilterListRow + 1 <= filterDataTable.Rows.Count Then
                                ' Row 0 of the drop-down table is never written. Existing rows
                                ' from 1 on are overwritten in order, and once they run out new
                                ' rows are appended.
                                filterDataTable.Rows(iNextFilterListRow).Item(0) = round
                            Else
                                newRow = filterDataTable.NewRow
                                newRow.Item(0) = round
                                filterDataTable.Rows.Add(newRow)
                            End If
                            iNextFilterListRow = iNextFilterListRow + 1
                        End If
                    Next
                    ' Rows left over from an earlier, longer list are removed.
                    While filterDataTable.Rows.Count > iNextFilterListRow
                        filterDataTable.Rows.RemoveAt(filterDataTable.Rows.Count - 1)
                    End While
                End If
            End If
            _grid.Refresh()
        End Sub


        ''' <summary>		
        ''' Sort the grid when we click on a cell in the header row	
        ''' </summary>		
        '''<remarks></remarks>		
        Private Sub ColumnSortHandler(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
            Dim theDataBinder As GridModelDataBinder
            Dim columnIndex As Integer
            Dim mappingName As String
            Dim sortDir As ListSortDirection
            Dim DirSort As String = ""
            'if header row count is 2 then we do not sort on the first row			
            If _grid.Model.Rows.HeaderCount = 2 And e.RowIndex = 0 Then
                e.Cancel = True
            End If
            'keeps a record of the column number of the clicked column			
            If Not _sortedColumns.Contains(e.ColIndex) AndAlso e.RowIndex <= 1 AndAlso e.ColIndex > 3 Then
                ' _sortedColumns records columns above 3 clicked in rows 0 or 1, kept in ascending
                ' order. CheckAllowedPaste uses it to refuse multi-cell pastes over them. This
                ' class never removes entries from it.
                _sortedColumns.Add(e.ColIndex)
                _sortedColumns.Sort()
            End If
            If Not _grid Is Nothing Then
                'Check if we clicked on the column header			
                If (_grid.Model.Rows.HeaderCount = 2 AndAlso e.RowIndex = 1 AndAlso e.ColIndex > 0) Or (_grid.Model.Rows.HeaderCount = 1 AndAlso e.RowIndex = 0 AndAlso e.ColIndex > 0) Then
                    ' The clickable header row is row 1 with two header rows and row 0 with one.
                    ' Column 0 is the row header and never sorts.
                    theDataBinder = _grid.Binder
                    columnIndex = theDataBinder.ColIndexToField(e.ColIndex)
                    If columnIndex >= 0 Then
                        mappingName = theDataBinder.InternalColumns(columnIndex).MappingName
                        ' The data view of the grid's source gets the combined sort string. The
                        ' most recently clicked column is the primary key, as set out in
                        ' CreateColumnSortingString.
                        Dim theBindingContext As New BindingContext
                        'Sort in Binding view			
                        Dim theDataView As DataView = CType(theBindingContext(_grid.DataSource, _grid.DataMember), CurrencyManager).List
                        'change the sorting order of the current column.			
                        UpdateSortingOrder(mappingName, DirSort)
                        'sort the grid.			
                        theDataView.Sort = CreateColumnSortingString()
                        ' UpdateSortingOrder returned " ASC" or " DESC" through DirSort, and that
                        ' decides the sign shown on the clicked column.
                        If DirSort = SORT_ASC Then
                            sortDir = ListSortDirection.Ascending
                        Else
                            sortDir = ListSortDirection.Descending
                        End If
                        ' Only the clicked column is kept in the tag hashtable, so
                        ' SetSortingTagsOfColumnsFormHashtable later restores a sign on that
                        ' column alone.
                        UpdateTagSortingHashtable(e.ColIndex, False, sortDir)
                        'Resets the sorting tag of all the columns			
                        For iColumnNumber As Integer = 1 To _grid.Model.ColCount
                            ' The sort signs live in the tags of row 1 whatever HeaderCount is.
                            ' ClearSortingColumns uses the same row.
                            _grid.Model(1, iColumnNumber).Tag = SortOrder.None
                        Next
                        'The sorting sign is attached to the clicked column			
                        _grid.Model(1, e.ColIndex).Tag = sortDir
                        e.Cancel = True
                        'We must reset the current cell to the first row after the filter row			
                        _grid.CurrentCell.MoveTo(_rowNumberOfFilter + 1, e.ColIndex)
                    End If
                End If
            End If

        End Sub

        ''' <summary>		
        ''' Gets the sorting direction of a given item	
        ''' </summary>		
        ''' <param name="column"></param>		
        ''' <returns>string</returns>		
        ''' <remarks></remarks>		
        Private Function GetSortingDirection(ByVal column As String) As String
            ' Returns the text from the last space to the end, space included. For example, "My
            ' Col DESC" gives " DESC", which matches SORT_DESC. A string without a space would
            ' give start index -1 and throw; the entries built in this class always contain one.
            Dim lastCharDirectionPosition As Integer
            Dim iDirPosition As Integer
            Dim i As Integer
            For i = 1 To column.Length
                iDirPosition = InStr(i, column, " ")
                If iDirPosition <> 0 Then
                    lastCharDirectionPosition = iDirPosition
                    i = iDirPosition
                End If
            Next
            Return column.Substring((lastCharDirectionPosition - 1), column.Length - lastCharDirectionPosition + 1)
        End Function

        ''' <summary>		
        ''' Create the sort key text.	
        ''' </summary>
        Private Function CreateColumnSortingString() As String
            ' Entries are prepended, so the list comes out reversed: "B DESC", "A DESC" yields "A
            ' DESC, B DESC". At least one entry is required, because the last step cuts the
            ' trailing ", ". ColumnSortHandler always has one after UpdateSortingOrder.
            Dim sortingString As String = ""
            Dim i As Integer
            For i = 0 To _sortingColumns.Count - 1
                sortingString = _sortingColumns(i) & ", " & sortingString
            Next
            sortingString = sortingString.Substring(0, sortingString.Length - 2)
            Return sortingString
        End Function

        ''' <summary>		
        ''' Apply the Header cell type to the first row, so it	
        ''' imitates a header row	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub SetViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
            ' Row 0 is drawn with the Header cell type, so it looks like a header row even when it
            ' is not one.
            If e.RowIndex = 0 Then
                e.Style.CellType = "Header"
            End If
        End Sub

        ''' <summary>		
        ''' Disable the cells below the filter row 	
        ''' </summary>		
        Private Sub SetDBGridDisabled(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
            'If only a partial set of columns have to be disabled.		
            If _columnsToNotDisable Is Nothing Then
                ' Keys of columnsToNotDisable are grid column indexes. Rows at or above the filter
                ' row are never disabled here.
                If e.RowIndex > _rowNumberOfFilter Then
                    e.Style.Enabled = False
                End If
            ElseIf e.RowIndex > _rowNumberOfFilter And Not _columnsToNotDisable.Contains(e.ColIndex) Then
                e.Style.Enabled = False
            End If
        End Sub

        ''' <summary>	
        ''' Validate that the character entered can not be other than a number.	
        ''' </summary>		
        ''' <remarks>		
        ''' This test is needed to prevent the user from entering letters in		
        ''' a number field.		
        ''' </remarks>		
        Private Sub ValidateString(ByVal sender As Object, ByVal e As GridCurrentCellValidateStringEventArgs)
            Dim columnIndex As Integer
            Dim theDataTable As DataTable = Nothing
            'columnNumber - 1 because column index starts at 0 and grid colIndex starts at 1		
            columnIndex = _grid.CurrentCell.ColIndex - 1
            RaiseEvent GetDataTable(theDataTable, _grid.Name)
            ' The filter row is left out, so filter values in Double columns are not checked. The
            ' GetDataTable handler must supply the bound table here.
            If theDataTable.Columns(columnIndex).DataType.FullName = SYSTEM_TYPE_DOUBLE And Not _grid.CurrentCell.RowIndex = _rowNumberOfFilter Then
                If StringContainsInValidNumericalCharacter(e.Text) Then
                    e.Cancel = True
                End If
            End If
            'as soon as the text of column 3 is deleted we cancel the event.		
            If _grid.CurrentCell.ColIndex = 3 And e.Text = "" Then
                e.Cancel = True
            End If
        End Sub

        ''' <summary>		
        ''' checks if a string represents a numerical value in scientific notation or not.		
        ''' returns true if the String contains invalid character.		
        ''' </summary>		
        ''' <param name="theString"></param>		
        ''' <returns></returns>		
        ''' <remarks></remarks>		
        Private Function StringContainsInValidNumericalCharacter(ByVal theString As String) As Boolean
            ' Allowed characters are digits, ',', '.', '-', 'E' and 'e'. The first character may
            ' not be E, a separator or '-'. At most one E, one '-' and one separator may occur,
            ' with ',' and '.' counted together. For example, "1.5E-3" passes, while "1,5.0", "-2"
            ' and "1E5E" fail. An empty string passes.
            Dim TheCharacter As String
            Dim IsFirstE As Boolean = False
            Dim IsFirstDash As Boolean = False
            Dim IsFirstDot As Boolean = False
            For CharPos As Integer = 0 To theString.Length - 1
                TheCharacter = theString.Substring(CharPos, 1)
                'The first character must not be an E, a separator or a dash.		
                If CharPos = 0 And (TheCharacter = "E" Or TheCharacter = "e" Or TheCharacter = "," Or TheCharacter = "-" Or TheCharacter = ".") Then
                    Return True
                    'Check if the given character is a invalid string character, return true		
                ElseIf (TheCharacter <> "0" And _
                       TheCharacter <> "1" And _
                       TheCharacter <> "2" And _
                       TheCharacter <> "3" And _
                       TheCharacter <> "4" And _
                       TheCharacter <> "5" And _
                       TheCharacter <> "6" And _
                       TheCharacter <> "7" And _
                       TheCharacter <> "8" And _
                       TheCharacter <> "9" And _
                       TheCharacter <> ",") And _
                       TheCharacter <> "." And _
                       TheCharacter <> "-" And _
                       TheCharacter <> "E" And _
                       TheCharacter <> "e" Then
                    Return True
                    'if there is twice the character e in the string, return true.		
                ElseIf IsFirstE And (TheCharacter = "E" Or TheCharacter = "e") Then
                    Return True
                ElseIf TheCharacter = "E" Or TheCharacter = "e" Then
                    IsFirstE = True
                End If

                If IsFirstDash And TheCharacter = "-" Then
                    Return True
                ElseIf TheCharacter = "-" Then
                    IsFirstDash = True
                End If
                If IsFirstDot And (TheCharacter = "," Or TheCharacter = ".") Then
                    Return True
                ElseIf TheCharacter = "," Or TheCharacter = "." Then
                    IsFirstDot = True
                End If

            Next
            Return False
        End Function

        ''' <summary>		
        ''' Validate the text that is pasted in the current cell.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub ValidatePaste(ByVal sender As Object, ByVal e As GridPasteCellTextEventArgs)
            'This if avoids copy paste beyond the model column count		
            If e.RowIndex > _grid.Model.RowCount Then
                e.Cancel = True
            End If
            If e.ColIndex > _grid.Model.ColCount Then
                e.Cancel = True
                Exit Sub
            End If
            ' avoid the write permission if the cell is read only		
            If Not _grid(e.RowIndex, e.ColIndex).Enabled Then
                e.Abort = True
                Exit Sub
            End If
            'Test if the pasted data is of the same type of the column given cell index		
            If _theDataTable Is Nothing Then
                RaiseEvent GetDataTable(_theDataTable, _grid.Name)
            End If
            ' The table is cached in _theDataTable after the first lookup. IsNumeric follows the
            ' current culture, so the decimal separator it accepts depends on it.
            If _theDataTable.Columns(e.ColIndex - 1).DataType Is Type.GetType(SYSTEM_TYPE_DOUBLE) Then
                If Not IsNumeric(e.Text) Then
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>		
        ''' This procedure fills the selected cells with the copied text of a single cell	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub FillDown(ByVal sender As Object, ByVal e As GridCutPasteEventArgs)
            ' Only clipboard text holding exactly one cell is handled here. Anything larger is
            ' left to the grid's own paste.
            If _grid.Selections.Count > 0 Then
                Dim iObj As DataObject = CType(Clipboard.GetDataObject(), DataObject)
                If iObj.GetDataPresent(DataFormats.Text) Then
                    Dim _oldText As String = CStr(iObj.GetData(DataFormats.Text))
                    Dim arrText As String() = _oldText.Split(vbLf)
                    Dim i As Integer = arrText.GetLength(0)
                    ' A trailing line feed gives an empty last item, which is not counted as a
                    ' row. For example, "12.5\r\n" splits into "12.5\r" and "", which is one row
                    ' and one column; Trim below removes the "\r".
                    If i > 0 And arrText(i - 1).Length = 0 Then
                        i -= 1
                    End If
                    Dim j As Integer = 0
                    If i > 0 Then
                        j = arrText(0).Split(vbTab).GetLength(0)
                    End If
                    'The user may select multiple cells, the only criteria is that a single cell is copied			
                    If i = 1 And j = 1 Then
                        If Not e.RangeList Is Nothing Then
                            'Paste selected cells		
                            _grid.BeginUpdate()
                            Dim dataTable As DataTable = Nothing
                            RaiseEvent GetDataTable(dataTable, _grid.Name)

                            Dim cellSelectionRange As GridRangeInfo
                            ' Writes the text into every cell of every selected range. The first
                            ' non-numeric text for a Double column, or the first disabled cell,
                            ' ends the whole fill, and cells written before it keep the new text.
                            For Each cellSelectionRange In _grid.Selections
                                For RowCounter As Integer = cellSelectionRange.Top To cellSelectionRange.Bottom
                                    For ColCounter As Integer = cellSelectionRange.Left To cellSelectionRange.Right
                                        'This statement ensures that numerical values are restricted to numerical fields of the grid on paste operations.		
                                        If Not InputIsNumerical(_oldText) And dataTable.Columns(ColCounter - 1).DataType Is GetType(Double) Then
                                            'We must stop the paste if the column require numerical entry and the pasted text have some inValidCharacters		
                                            GoTo PasteFinished
                                        End If
                                        'This statement ensures data entry is disabled for read only columns		
                                        If Not _grid(RowCounter, ColCounter).Enabled Then
                                            GoTo PasteFinished
                                        End If
                                        _grid(RowCounter, ColCounter).Text = _oldText.Trim
                                    Next
                                Next
                            Next
PasteFinished:
                            _grid.EndUpdate()
                            _grid.Refresh()
                            ' With Handled and Result set, the grid does not run its own paste
                            ' after this fill.
                            e.Handled = True
                            e.Result = True
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>		
        ''' Checks if the string to be pasted contains an numerical valur or not.	
        ''' </summary>		
        ''' <param name="inPutString"></param>		
        ''' <returns></returns>		
        ''' <remarks></remarks>		
        Private Function InputIsNumerical(ByVal inPutString As String) As Boolean
            Dim isNumericalInput As Boolean = True
            Try
                ' CDbl follows the current culture. Empty or non-numeric text throws and gives
                ' False.
                Dim i = CDbl(inPutString)
            Catch ex As Exception
                isNumericalInput = False
            End Try
            Return isNumericalInput
        End Function

        'ON DELETION		
        Private Sub InterruptDeletingCurrentCell(ByVal sender As Object, ByVal e As CancelEventArgs)
            'the cells of column 3 are not to be deleted			
            If _grid.CurrentCell.ColIndex = 3 Then
                ' This matches ValidateString and the clearing check, so column 3 cannot lose its
                ' value through the delete key.
                e.Cancel = True
            End If
        End Sub

        ''' <summary>		
        ''' Disallow the clearing of cells in a certain column or the header of the grid.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub InterruptClearingSelectedCells(ByVal sender As Object, ByVal e As GridClearingCellsEventArgs)
            Dim currentSelection As GridRangeInfoList = GridRangeInfoList.Empty
            ' Column 3 can never be cleared. A selection starting at or above the filter row is
            ' refused as well, so header and filter cells keep their contents.
            If _grid.CurrentCell.ColIndex = 3 Then
                e.Handled = True
                Exit Sub
            End If
            _grid.Selections.GetSelectedRanges(currentSelection, True)
            'If the selected range starts at or above the filter row cancel			
            'the delete event call			
            If Not currentSelection.ActiveRange.Top > _rowNumberOfFilter Then
                e.Handled = True
            End If
        End Sub

        ''' <summary>	
        ''' Cancel the selection of the first header on mouse down	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub CancelFirstHeaderSelection(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.CancelMouseEventArgs)
            Dim rowIndexUp, rowIndexDown, colIndexUp, colIndexDown, selectedRow As Integer
            ' The second point, 2 pixels to the right, lands in another column only at a column's
            ' right edge. Such clicks are not cancelled, so the column can still be resized.
            _grid.PointToRowCol(New Point(e.MouseEventArgs.X, e.MouseEventArgs.Y), rowIndexUp, colIndexUp)
            _grid.PointToRowCol(New Point(e.MouseEventArgs.X + 2, e.MouseEventArgs.Y), rowIndexDown, colIndexDown)
            ' The target row values: 2 with no header rows, 2 + HeaderCount when the filter row is
            ' 0 and headers exist, and otherwise the row just below the filter row.
            If _rowNumberOfFilter = 0 And _grid.Model.Rows.HeaderCount = 0 Then
                selectedRow = 2
            ElseIf _rowNumberOfFilter = 0 And _grid.Model.Rows.HeaderCount <> 0 Then
                selectedRow = 2 + _grid.Model.Rows.HeaderCount
            Else
                selectedRow = _rowNumberOfFilter + 1
            End If
            ' This runs on every mouse down the handler receives, not only on header clicks.
            _grid.CurrentCell.MoveTo(selectedRow, colIndexUp)

            If rowIndexUp = 0 And colIndexUp = colIndexDown Then
                e.Cancel = True
            End If
        End Sub

        Private Sub ValidateKey(ByVal sender As Object, ByVal e As KeyEventArgs)
            ' The table is fetched on every key press and stored in _theDataTable, which
            ' ValidatePaste also reads.
            RaiseEvent GetDataTable(_theDataTable, _grid.Name)
            Dim currentSelection As GridRangeInfoList = GridRangeInfoList.Empty
            _grid.Selections.GetSelectedRanges(currentSelection, True)
            'If the condition is true cancel the paste action by setting e.Handled to true.		
            If e.Control And e.KeyCode = Keys.V And (_grid.CurrentCell.ColIndex = 3 Or currentSelection.ActiveRange.Top <= _rowNumberOfFilter) Then
                ' Ctrl+V is refused in column 3 and when the selection starts at or above the
                ' filter row, in line with the Paste menu item and the clearing check.
                e.Handled = True
            ElseIf e.Control And (e.KeyCode = Keys.C Or e.KeyCode = Keys.X) Then
                'Save the Type of the column that is being cut or copied to prevent a non double value to be pasted in a double column		
                _dataTypeOfLastCopiedCells = _theDataTable.Columns(_grid.CurrentCell.ColIndex - 1).DataType.ToString()

            ElseIf e.Control And e.KeyCode = Keys.V AndAlso (_theDataTable.Columns(_grid.CurrentCell.ColIndex - 1).DataType Is Type.GetType(SYSTEM_TYPE_DOUBLE) And _dataTypeOfLastCopiedCells = Type.GetType(SYSTEM_TYPE_STRING).ToString) Then
                ' The type recorded on the last Ctrl+C, Ctrl+X or menu copy is compared as text.
                ' Only a String source pasted into a Double column is blocked here.
                e.Handled = True
            End If
        End Sub

        ''' <summary>		
        ''' Handles the cut item of the contextMenu	
        ''' </summary>		
        ''' <param name="sender"></param>		
        ''' <param name="e"></param>		
        ''' <remarks></remarks>		
        Private Sub CutMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The source column type is recorded only when AddCopyPasteMenu added a Paste item.
            If _contextMenuContainsPaste Then
                Dim theDataTable As DataTable = Nothing
                RaiseEvent GetDataTable(theDataTable, _grid.Name)
                _dataTypeOfLastCopiedCells = theDataTable.Columns(_grid.CurrentCell.ColIndex - 1).DataType.ToString()
            End If
            ' cut the current item selected in the grid		
            _grid.Model.CutPaste.Cut()
        End Sub

        Private Sub Grid_ClipboardCopy(ByVal sender As Object, ByVal e As GridCutPasteEventArgs)
            ' Ctrl+C goes through the same copy as the menu item, so keyboard and menu produce the
            ' same text.
            CopyMenuItem_Click(sender, e)
            ' The ClipboardCopy event is handled here, so the standard processing does not take place.				
            e.Handled = True
        End Sub

        ''' <summary>		
        ''' Handles the copy item of the contextMenu	
        ''' </summary>		
        ''' <param name="sender"></param>		
        ''' <param name="e"></param>		
        ''' <remarks></remarks>		
        Private Sub CopyMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim currentDataTable As DataTable = Nothing
            If _contextMenuContainsPaste Then
                'Memorize current data type			
                RaiseEvent GetDataTable(currentDataTable, _grid.Name)
                _dataTypeOfLastCopiedCells = currentDataTable.Columns(_grid.CurrentCell.ColIndex - 1).DataType.ToString()
            End If
            ClipboardCopy(False)
        End Sub

        Private Sub ClipboardCopy(ByVal fulltable As Boolean)
            'Copy either the selection or the whole table.			
            Dim rangeInfoToBeCopied As GridRangeInfo
            Dim firstCellInRow As Boolean
            Dim sb As New System.Text.StringBuilder
            If Not fulltable Then
                ' Get the current slection range.				
                rangeInfoToBeCopied = _grid.Selections.Ranges.ActiveRange
                If rangeInfoToBeCopied.IsEmpty Then rangeInfoToBeCopied = _grid.CurrentCell.RangeInfo
                ' ExpandRange turns a whole-row or whole-column selection into a cell range
                ' limited to the model's rows and columns.
                rangeInfoToBeCopied = rangeInfoToBeCopied.ExpandRange _
                    (0, 0, _grid.Model.RowCount, _grid.Model.ColCount)
            Else
                ' Define a cell range of the complete table.				
                rangeInfoToBeCopied = New GridRangeInfo()
                ' The full table starts at row 0 and column 0, so header rows and the row header
                ' column are copied too.
                rangeInfoToBeCopied = CreateCellRange _
                    (0, 0, _grid.Model.RowCount, _grid.Model.ColCount)
            End If

            If Not rangeInfoToBeCopied.IsEmpty Then
                'Get and set back the cursor of the form.				
                Dim theParentForm As Form = _grid.FindForm
                Dim theCursor As Cursor = Nothing
                If Not theParentForm Is Nothing Then
                    theCursor = theParentForm.Cursor
                    theParentForm.Cursor = Cursors.WaitCursor
                End If

                Try
                    Dim rowIndex As Integer
                    For rowIndex = rangeInfoToBeCopied.Top To rangeInfoToBeCopied.Bottom
                        Dim columnIndex As Integer
                        ' Hidden rows and columns are left out. Cells are separated by tabs and
                        ' every visible row ends with a new line. FormattedText copies the
                        ' displayed text, such as a format set with SetColumnNumericalFormat, not
                        ' the raw value.
                        If Not _grid.Model.Rows.Hidden(rowIndex) Then
                            firstCellInRow = True
                            For columnIndex = rangeInfoToBeCopied.Left To rangeInfoToBeCopied.Right
                                If Not _grid.Model.Cols.Hidden(columnIndex) Then
                                    ' Add a tab delimiter to the current text.								
                                    If Not firstCellInRow Then
                                        sb.Append(ControlChars.Tab)
                                    Else
                                        firstCellInRow = False
                                    End If
                                    ' Add the content of the cell.								
                                    sb.Append(_grid(rowIndex, columnIndex).FormattedText)
                                End If
                            Next
                            ' Add a new line separator.							
                            sb.Append(Environment.NewLine)
                        End If
                    Next
                    ' Write the data into the clipboard.					
                    Clipboard.SetDataObject(sb.ToString())
                Finally
                    ' The Finally block puts the form's cursor back even when reading a cell or
                    ' writing the clipboard throws.
                    If Not theCursor Is Nothing Then
                        theParentForm.Cursor = theCursor
                    End If
                End Try
            End If
        End Sub

        ''' <summary>	
        ''' Clear all the selection in the grid.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub DeleteMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim currentSelection As GridRangeInfoList = GridRangeInfoList.Empty
            ' deletes the current range.			
            _grid.Selections.GetSelectedRanges(currentSelection, True)
            ' ClearCells raises ClearingCells, where InterruptClearingSelectedCells can refuse the
            ' delete once EventCancelClear has been called.
            _grid.Model.ClearCells(currentSelection, True)
        End Sub


        ''' <summary>	
        ''' Copies the whole table	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub CopyTableMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            ClipboardCopy(True)
        End Sub

        ''' <summary>		
        ''' Refresh the grid.	
        ''' </summary>		
        Private Sub Refresh(ByVal sender As Object, ByVal e As ControlEventArgs)
            _grid.Refresh()
        End Sub

        ''' <summary>		
        ''' Stores the filter bar selections when the list changes.		
        ''' </summary>		
        ''' <param name="sender"></param>		
        ''' <param name="e"></param>		
        ''' <remarks></remarks>		
        Private Sub FilterBarListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            'Nothing is done while the filter bar is updated by code			
            If Not _filterIsUpdating Then
                ' Merge rule: if nothing is saved or the current filter is empty, the saved string
                ' becomes the current filter, so an empty current filter clears it. If both are
                ' non-empty and different, the saved conditions on the columns of the current one
                ' are dropped and the current one is appended with " and ". For example,
                ' saved "A" and current "B" give "A and B". SetFilteringSelection then reapplies
                ' the merged string.
                If _selectedFilterString Is Nothing Then
                    _selectedFilterString = _theFilterBar.RowFilter
                Else
                    If _selectedFilterString.Trim = "" Or _theFilterBar.RowFilter.Trim = "" Then
                        _selectedFilterString = _theFilterBar.RowFilter
                    ElseIf _theFilterBar.RowFilter.Trim <> "" And _theFilterBar.RowFilter <> _selectedFilterString Then
                        For Each nameValue As KeyValuePair(Of String, String) In GridFilterParser.ParseRowFilter(_theFilterBar.RowFilter)
                            RemoveTagFromFilterString(_selectedFilterString, nameValue.Key)
                        Next
                        If _selectedFilterString.Trim = "" Then
                            _selectedFilterString = _theFilterBar.RowFilter
                        Else
                            _selectedFilterString = _selectedFilterString & " and " & _theFilterBar.RowFilter
                        End If
                    End If
                End If
                SetFilteringSelection(False)
            End If
        End Sub

        ''' <summary>	
        ''' Shows the tool tip of the column the mouse is moved over 	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub ShowToolTip(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim iRowIndex As Integer
            Dim iColumnIndex As Integer
            Dim cToolTipMesageText As String = ""
            Dim tagString As String = ""
            If _grid.PointToRowCol(New Point(e.X, e.Y), iRowIndex, iColumnIndex) Then
                ' Work is done only when the hovered cell changes, so moving inside one cell does
                ' not raise GetToolTipText again.
                If iColumnIndex <> _hooverColumn Or iRowIndex <> _hooverRow Then
                    _hooverColumn = iColumnIndex
                    _hooverRow = iRowIndex
                    If Not _toolTip Is Nothing AndAlso _toolTip.Active Then
                        ' Tags come from the hashtable in cell (0,0), keyed by each column's
                        ' mapping name.
                        tagString = GetCellTagOutOfHashtable(_hooverColumn, 0, 0)
                        If Not tagString Is Nothing Then
                            Dim defaultCellText As String = ""
                            If Not tagString.Trim = "" Then
                                RaiseEvent GetToolTipText(cToolTipMesageText, _hooverColumn, tagString)
                                'we must set the tooltip to not active state and to active state to show the new text		
                                _toolTip.Active = False
                                If _toolTip.GetToolTip(_grid) <> cToolTipMesageText Then _toolTip.SetToolTip(_grid, cToolTipMesageText)
                                _toolTip.Active = True
                            Else
                                _toolTip.Active = False
                                If Not String.IsNullOrEmpty(_toolTip.GetToolTip(_grid)) Then
                                    _toolTip.SetToolTip(_grid, defaultCellText)
                                End If
                                _toolTip.Active = True
                            End If
                        Else
                            'Remove the tooltip when the column has no tag.	
                            _toolTip.Active = False
                            If Not String.IsNullOrEmpty(_toolTip.GetToolTip(_grid)) Then
                                _toolTip.SetToolTip(_grid, "")
                            End If
                            _toolTip.Active = True
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>		
        ''' Toggles the sorting direction of a given column and moves it to the end of the sorting list.		
        ''' </summary>		
        ''' <remarks>We look if this list containes a given column header name.</remarks>		
        Private Sub UpdateSortingOrder(ByVal newSortingColumn As String, ByRef sortDir As String)
            'This sub routine adds the newSortingColumn at the end of the sortingColumn ArrayList and sets the sortDir string		
            'variables to the correct value.		
            Dim newSortingArray As New ArrayList
            ' Example: with the list "A ASC", "B DESC", clicking A gives "B DESC", "A DESC" and
            ' sortDir " DESC". Clicking C instead gives "A ASC", "B DESC", "C ASC". Entries equal
            ' to "Cycle ASC" are dropped on every call.
            Dim i As Integer
            Dim bAlreadyContainsInArray As Boolean = False
            Dim previousSortOrderEntry As String = ""
            'first we read the whole array list and create the new arraylist with the new sort order in it.		
            For i = 0 To _sortingColumns.Count - 1
                If newSortingColumn & SORT_DESC <> CStr(_sortingColumns(i)) And _
                   newSortingColumn & SORT_ASC <> CStr(_sortingColumns(i)) Then
                    If CStr(_sortingColumns(i)) <> "Cycle ASC" Then
                        newSortingArray.Add(_sortingColumns(i))
                    End If
                Else
                    previousSortOrderEntry = _sortingColumns(i)
                    bAlreadyContainsInArray = True
                End If
            Next
            If bAlreadyContainsInArray Then
                'toggle between asc and desc		
                If GetSortingDirection(previousSortOrderEntry) = SORT_DESC Then
                    ' Only a previous " DESC" turns into ascending, and anything else turns into
                    ' descending. A column's first click is therefore ascending, and later clicks
                    ' alternate.
                    newSortingArray.Add(newSortingColumn & SORT_ASC)
                    sortDir = SORT_ASC
                Else
                    newSortingArray.Add(newSortingColumn & SORT_DESC)
                    sortDir = SORT_DESC
                End If
            Else ' if not in array then we make it asc.		
                newSortingArray.Add(newSortingColumn & SORT_ASC)
                sortDir = SORT_ASC
            End If
            'second we set the whole array list with the correct order.		
            _sortingColumns = newSortingArray
        End Sub
        ''' <summary>	
        ''' Event that processes a click on the headers and adjusts the column width according	
        ''' to the cell width of this column.	
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub ResizeColumnWidthEventHandler(ByVal sender As Object, ByVal e As GridCellClickEventArgs)
            Dim customRange As New GridRangeInfo
            customRange = New GridRangeInfo
            customRange = GridRangeInfo.Col(e.ColIndex)
            ' Only clicks above the filter row resize the column to its contents, and the click is
            ' then cancelled.
            If e.RowIndex < _rowNumberOfFilter Then
                _grid.Model.ColWidths.ResizeToFit(customRange, CType(12, GridResizeToFitOptions))
                e.Cancel = True
            End If
        End Sub

        ''' <summary>		
        ''' Resize colmns to fit its content depending on the defined heading options.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Public Sub ResizeColumnsToFitContents(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer, ByVal includeHeaders As Boolean, ByVal includeCoveredCells As Boolean)
            If includeHeaders And includeCoveredCells Then
                _grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), CType(5, GridResizeToFitOptions))
            ElseIf includeHeaders Then
                _grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), CType(4, GridResizeToFitOptions))
            ElseIf includeCoveredCells Then
                _grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), CType(1, GridResizeToFitOptions))
            Else
                _grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right))
            End If
        End Sub

        ''' <summary>		
        ''' Must prevent the end-user of pasting into a sorted column, because this causes an error in the assignement of the coressponding hash table for each column.		
        ''' </summary>		
        ''' <remarks></remarks>		
        Private Sub CheckAllowedPaste(ByVal sender As Object, ByVal e As GridCutPasteEventArgs)
            ' Only multi-cell clipboard text is checked, and only once a column has been sorted by
            ' header click. Single cells go through FillDown.
            If _sortedColumns.Count > 0 Then
                Dim iObj As DataObject = CType(Clipboard.GetDataObject(), DataObject)
                If iObj.GetDataPresent(DataFormats.Text) Then
                    Dim _oldText As String = CStr(iObj.GetData(DataFormats.Text))
                    Dim arrText As String() = _oldText.Split(vbLf)
                    Dim numberOfRows As Integer = arrText.GetLength(0)
                    If numberOfRows > 0 And arrText(numberOfRows - 1).Length = 0 Then
                        numberOfRows -= 1
                    End If
                    Dim numberOfColumns As Integer = 0
                    If numberOfRows > 0 Then
                        numberOfColumns = arrText(0).Split(vbTab).GetLength(0)
                    End If
                    If numberOfColumns > 1 Or numberOfRows > 1 Then
                        ' The current column is read from the model passed as sender, so this
                        ' handler needs a GridDataBoundGridModel sender.
                        Dim currCol As Integer = (CType(sender, GridDataBoundGridModel).CurrentCellInfo.ColIndex)
                        If _sortedColumns.Contains(currCol) Then
                            RaiseEvent FailedPasteSortedColumn("Multiple cells cannot be pasted into columns that are used for sorting the keyword table.")
                            e.Handled = True
                            e.Result = False
                        Else
                            Dim currentSortedColumn As Integer = 0
                            For currentSortedColumn = 0 To _sortedColumns.Count - 1
                                ' A paste starting left of a sorted column is refused when its
                                ' width reaches past that column. For example, with sorted column
                                ' 5 and three columns pasted at column 4: 4 < 5 and 4 + 3 = 7 > 5,
                                ' so it is refused. A paste starting right of every sorted column
                                ' passes.
                                If (currCol < CInt(_sortedColumns.Item(currentSortedColumn)) And currCol + numberOfColumns > CInt(_sortedColumns.Item(currentSortedColumn))) Then
                                    RaiseEvent FailedPasteSortedColumn("Multiple cells cannot be pasted into columns that are used for sorting the keyword table.")
                                    e.Handled = True
                                    e.Result = False
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub EventFilterBarSelectionChanged(ByVal sender As Object, ByVal e As GridFilterBarTextChangedEventArgs)
            RaiseEvent FilterTextUpdated(sender, e)
        End Sub

        ''' <summary>		
        ''' The grid will be drawn into a separate metafile, created from the grid size.	
        ''' </summary>		
        ''' <param name="range">The range of cell to create the metafile</param>		
        ''' <param name="imgSize"></param>		
        ''' <returns>A metafile containing the range of cells on the current grid</returns>		
        ''' <remarks></remarks>		
        Public Function CreateMetafile(ByVal range As GridRangeInfo, ByVal imgSize As Size) As System.Drawing.Imaging.Metafile
            ' xorg and yorg are the pixel offsets of the range's first column and row from the
            ' grid's origin. For example, columns 0 to 2 at 40, 100 and 100 px with range.Left 3
            ' give xorg 240.
            Dim xorg As Integer = _grid.Model.ColWidths.GetTotal(0, range.Left - 1)
            Dim yorg As Integer = _grid.Model.RowHeights.GetTotal(0, range.Top - 1)
            Dim tableHeight As Integer = 0
            Dim tableWidth As Integer = 0
            Dim correctedXOrg As Integer = 0
            Dim correctedYOrgHeaders As Integer
            ' When exporting with the headers it's done according to the "range.left" and "range.top"	
            ' depending on each metafile, but since the headers are affected by each column and row it	
            ' causes problems in the rest of the metafiles. When calculating the destination rectangle of each	
            ' metafile we need to subtract those modifications to the headers.	
            If range.Top > 0 Then
                ' When the range starts at row 0, the header rows are already inside it. Only a
                ' range further down gets their height added to the drawn height.
                correctedYOrgHeaders = _grid.Model.RowHeights.GetTotal(0, _grid.Model.Rows.HeaderCount - 1)
            Else
                correctedYOrgHeaders = 0
            End If

            ' The row header column's width is added only when it is visible and the range starts
            ' right of it. A range starting at 0 already measures it.
            If _grid.Model.Cols.Hidden(0) = False And range.Left > 0 Then
                correctedXOrg = _grid.Model.ColWidths.GetTotal(0, 0)
            Else
                correctedXOrg = 0
            End If
            ' The total width of the table is needed when we paint the grid so that the grid is not clipped					
            tableWidth = _grid.Model.ColWidths.GetTotal(range.Left, range.Right) + correctedXOrg

            ' The total height of the table is needed when we paint the grid so that the grid is not clipped					
            tableHeight = _grid.Model.RowHeights.GetTotal(range.Top, range.Bottom) + correctedYOrgHeaders
            Dim graph As Graphics = _grid.CreateGraphics()
            ' The screen device context only serves as the reference device for the new metafile
            ' and is released at once. All drawing goes through Graphics.FromImage below.
            Dim hdc As IntPtr = graph.GetHdc()
            ' The frame is imgSize, the full page size passed by CreateMetafiles, not the table
            ' size. Every page of one export therefore has the same frame, even the last, partly
            ' filled ones.
            Dim output As New Imaging.Metafile(hdc, New Rectangle(0, 0, imgSize.Width, imgSize.Height), Imaging.MetafileFrameUnit.Pixel)
            graph.ReleaseHdc(hdc)
            graph.Dispose()
            ' The order matters here. GridBounds, TopRowIndex and LeftColIndex are set to the
            ' range before DrawGrid, and ResetGridBounds has to follow the drawing before the
            ' method returns.
            Dim sourceRect As New Rectangle(0, 0, tableWidth, tableHeight)
            ' Set the grid bounds to the requested Range. This modifies the location of the grid and the topRowIndex and leftColindex, therefore we need to reset our grid when we are done			
            _grid.GridBounds = New Rectangle(xorg, yorg, tableWidth, tableHeight)
            _grid.TopRowIndex = range.Top
            _grid.LeftColIndex = range.Left
            graph = Graphics.FromImage(output)
            ' Pixel units match the Pixel frame unit of the metafile, so sourceRect maps one to
            ' one onto the frame.
            graph.PageUnit = GraphicsUnit.Pixel
            _grid.DrawGrid(graph, sourceRect, False)
            graph.Dispose()
            _grid.ResetGridBounds()
            Return output
        End Function

        ''' <summary>	
        ''' Calculates the proper number of metafiles that should be generated and call the create metafiles	
        ''' The size of the metafile is calculated according to object width and height.	
        ''' </summary>		
        ''' <param name="objectWidth">The width of the metafile</param>		
        ''' <param name="objectHeight">The height of the metafile</param>		
        ''' <returns>Arraylist containing the metafile for the table and its headers</returns>		
        ''' <remarks></remarks>		
        Public Function CreateMetafiles(ByVal objectWidth As Integer, ByVal objectHeight As Integer) As ArrayList
            Dim posY As Integer = 0
            Dim posX As Integer = 0
            Dim metafiles As New ArrayList
            ' objectWidth and objectHeight are in hundredths of a centimetre. For example,
            ' objectWidth 1700 is 17 cm; at 96 dpi that gives Floor(96 / 2.54 * 17) = Floor(642.5)
            ' = 642 pixels. The page size in pixels depends on the screen DPI of the grid, so the
            ' same call can produce different page splits on different displays.
            Dim graph As Graphics = _grid.CreateGraphics()
            ' Graphic created to retrieve the DPI info needed to calculate the pixels		
            Dim metafileWidthPx As Integer = CInt(Math.Floor(graph.DpiX / 2.54 * (objectWidth / 100)))
            ' The objectWidth is given with no decimal										
            ' so we must divide the value by 100 to get the float value						
            ' The value is then divided by the cm in an inch and then multiplied by DPI							
            Dim metafileHeightPx As Integer = CInt(Math.Floor(graph.DpiY / 2.54 * (objectHeight / 100)))
            ' The vertical DPI is need to create the metafile with the right size					
            ' in pixels								

            ' Depending on how many columns and rows we have we need to call the create metafiles function several times					
            While posY <= GetNoOfRowsOfGrid() AndAlso posX <= GetNoOfColcOfGrid()
                ' Each fit returns a range that ends at max(start, 1) or later. The next posX or
                ' posY is therefore always larger than the last one, and the loop ends. posX is
                ' reset to 0 before the While check, so only posY passing the last row ends the
                ' loop.
                Dim metafileXRange As GridRangeInfo = FitColumnsToPage(posX, metafileWidthPx)
                Dim metafileYRange As GridRangeInfo = FitRowsToPage(posY, metafileHeightPx)
                ' A page covers the columns from the column fit and the rows from the row fit.
                ' Every page in one band of rows gets the same rows, and every page in one band of
                ' columns gets the same columns.
                Dim metafileRange As GridRangeInfo = GridRangeInfo.Cells(posY, posX, metafileYRange.Bottom, metafileXRange.Right)
                ' Will return a complete range. It will include all the columns and rows that will still fit into our metafile					
                Dim fitMetafile As Imaging.Metafile = CreateMetafile(metafileRange, New Size(metafileWidthPx, metafileHeightPx))
                ' Create the metafile							
                metafiles.Add(fitMetafile)
                ' The next page starts after the last column that fitted. posX is 0 only on the
                ' first page of each band of rows, so only that page has the row header column
                ' inside its range.
                posX = metafileXRange.Right + 1
                ' The position is updated to start from the next position					
                If posX > GetNoOfColcOfGrid() Then
                    posX = 0
                    ' After the last column, the next band starts below the last row that fitted,
                    ' again from column 0.
                    posY = metafileYRange.Bottom + 1
                End If
            End While
            graph.Dispose()
            Return metafiles
        End Function

        ''' <summary>		
        ''' Calculates the range of columns to go in each metafile										
        ''' </summary>		
        ''' <param name="startOnColumn">Where to start from</param>		
        ''' <param name="maxWidth">The width of a metafile</param>		
        ''' <returns>Returns a range of columns to fit in the page</returns>		
        ''' <remarks></remarks>		
        Public Function FitColumnsToPage(ByVal startOnColumn As Integer, ByVal maxWidth As Integer) As GridRangeInfo
            Dim totalWidth As Integer
            Dim newTotal As Integer
            Dim stopAtColumn As Integer
            Dim newStartOnColumn As Integer = 1
            ' Column 0 is the row header column. A page starting at 0 measures it as part of the
            ' range. A later page adds its width separately, matching the correctedXOrg that
            ' CreateMetafile adds to the drawn width for ranges that start right of it.
            If startOnColumn = 0 Then
                totalWidth = 0
            Else
                totalWidth = _grid.Model.ColWidths.GetTotal(0, 0)
            End If

            If startOnColumn > newStartOnColumn Then
                newStartOnColumn = startOnColumn
            End If
            ' If the first column alone is wider than maxWidth, the range still holds that column,
            ' so a page is never empty. For example, with column 0 at 40 px, the other columns at
            ' 100 px and maxWidth 642, a fit from 0 gives GetTotal(0,6) = 640, which fits, and
            ' GetTotal(0,7) = 740, which does not, so columns 0-6. The next fit from 7 gives 40 +
            ' 6 * 100 = 640, so columns 7-12.
            stopAtColumn = newStartOnColumn
            'default to 1			
            For i As Integer = newStartOnColumn To _grid.Model.ColCount
                ' col count must start on column 1		
                newTotal = _grid.Model.ColWidths.GetTotal(startOnColumn, i) + totalWidth
                ' A total equal to maxWidth already counts as not fitting.
                If newTotal >= maxWidth Then Exit For
                stopAtColumn = i
                'Will find the rightmost column that still fits into the metafile		
            Next
            Return GridRangeInfo.Cols(startOnColumn, stopAtColumn)
        End Function

        ''' <summary>		
        ''' Calculates the range of rows to go in each metafile like the FitColumnsToPage() 							
        ''' </summary>		
        ''' <param name="startOnRow">Where to start from</param>		
        ''' <param name="maxHeight">Max Height of the metafile</param>		
        ''' <returns>Range of rows to fit in the page</returns>		
        ''' <remarks></remarks>		
        Public Function FitRowsToPage(ByVal startOnRow As Integer, ByVal maxHeight As Integer) As GridRangeInfo
            Dim newTotal As Integer
            ' The header rows' height is added on every page starting below row 0, matching the
            ' header band that CreateMetafile adds (correctedYOrgHeaders) when a range starts below row 0.
            Dim headerHeight As Integer = _grid.Model.RowHeights.GetTotal(0, _grid.Model.Rows.HeaderCount - 1)
            If startOnRow = 0 Then headerHeight = 0
            Dim stopAtRow As Integer
            Dim newStartOnRow As Integer = 1
            If startOnRow > newStartOnRow Then
                newStartOnRow = startOnRow
            End If
            stopAtRow = newStartOnRow
            ' The same rule as FitColumnsToPage applies: at least row max(startOnRow, 1) is
            ' returned, even when that row alone is taller than maxHeight, and a total equal to
            ' maxHeight does not fit.
            For i As Integer = newStartOnRow To _grid.Model.RowCount
                ' Rows counter starts at 1		
                newTotal = _grid.Model.RowHeights.GetTotal(startOnRow, i) + headerHeight
                If newTotal >= maxHeight Then Exit For
                stopAtRow = i
            Next
            Return GridRangeInfo.Rows(startOnRow, stopAtRow)
        End Function

        Private Sub ResizingColumnsEventHandler(ByVal sender As Object, ByVal e As GridResizingColumnsEventArgs)
            If _columnsResizePreventZeroSizeColumns Then
                If e.Width = 0 Then
                    ' A column dragged to width 0 keeps 5 pixels while
                    ' ColumnsResizePreventZeroSizeColumns is set.
                    e.Width = 5
                End If
            End If
        End Sub
#End Region

    End Class
End Namespace
