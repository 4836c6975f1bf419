' Lets the user pick a block from a list and then view and edit that block's cycle variable values
' in a spreadsheet-like grid. In development it also shows a checklist for marking each variable
' as developer-defined or user-defined, plus a read-only preview of the columns a run-setup user
' will fill in. Initialize must be called once after construction: it wires the grid handlers and
' styles, fills the block list and selects the first block. Activating a block stores its
' CycleDataTableAdapter in _dataAdapter, which every later handler reads. Header rendering fills
' two KeyValueLists that map each field id to a grid column and back, and the edit handlers use
' them to route checked cell text into the adapter. A grid row is turned into an adapter row index
' by subtracting _firstVariableDataRow.
Imports System.ComponentModel
Imports Solrato.ExceptionManagement
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports System.Text
Imports Syncfusion.ComponentModel
Imports Syncfusion.Windows.Forms.Grid


''' <summary>
''' The constructor only builds the designer controls. No grid is usable until Initialize has run,
''' because the wrappers, styles and event handlers are all created there.
''' </summary>
Public Class EnterVariablesView

    ''' <summary>
    ''' Set to True by the ClipboardPaste handler and back to False whenever a variables-grid cell
    ''' is activated. While it is True, SaveCellText marks invalid pasted text as handled, so that
    ''' text is not kept in the cell.
    ''' </summary>
    Private _pasteInProcess As Boolean
    ''' <summary>
    ''' Adapter of the block that was last activated successfully. It is replaced only when the
    ''' activated block is connected to a cycle. Every read, write, insert and remove of variable
    ''' values goes through it.
    ''' </summary>
    Private _dataAdapter As CycleDataTableAdapter
    ''' <summary>
    ''' Set on every block activation. The blocks grid style handler compares its BlockId with each
    ''' row's hidden key to decide which row gets the highlight border.
    ''' </summary>
    Private _selectedBlock As BlockAdapter
    ''' <summary>
    ''' Fields of the current adapter, grouped into a tree. It is rebuilt by
    ''' InitializeVariablesGridShared each time a grid is laid out.
    ''' </summary>
    Private _tree As BTree
    ''' <summary>
    ''' Depth of _tree. RenderHeaders uses it to size the header rows, and the column-resize handler
    ''' uses it to decide which rows allow double-click autosizing.
    ''' </summary>
    Private _currentTreeDepth As Integer
    ''' <summary>
    ''' Field id to column number for the editable variables grid. A field that has no column, such
    ''' as a non-variable field or one hidden for the current purpose, has no entry.
    ''' </summary>
    Private _fieldColumnMapping As KeyValueList
    ''' <summary>
    ''' Column number, stored as a string key, to field id. Every edit handler uses it to find the
    ''' field behind the current cell.
    ''' </summary>
    Private _columnFieldMapping As KeyValueList
    ''' <summary>
    ''' Separate pair of mappings for the user-view grid. Rebuilding that grid therefore never
    ''' overwrites the column numbers that the editable grid's handlers rely on.
    ''' </summary>
    Private _fieldColumnMappingUserView As KeyValueList
    Private _columnFieldMappingUserView As KeyValueList
    ''' <summary>
    ''' Grid row holding the first adapter row, which is one below the header rows. For a tree of
    ''' depth 3, RenderHeaders leaves 2 header rows (RowCount 2), and the added row makes this 3.
    ''' Grid row 5 then maps to adapter row 2.
    ''' </summary>
    Private _firstVariableDataRow As Integer
    ''' <summary>
    ''' The wrappers are created in the Initialize helpers. The user-view wrapper is created only
    ''' for the development purpose.
    ''' </summary>
    Private WithEvents _variablesGridWrapper As GridWrapper
    Private WithEvents _blocksGridWrapper As GridWrapper
    Private WithEvents _runSetupVariablesGridWrapper As GridWrapper
    Private WithEvents _userViewGridWrapper As GridWrapper
    ''' <summary>
    ''' Decides which fields appear as columns (developer-defined ones in development, user-defined
    ''' ones in run setup), along with the row-adding and menu rules.
    ''' </summary>
    Private _currentViewPurpose As EnterVariablesViewPurpose

    ''' <summary>
    ''' Setting this after Initialize only changes the branches taken later. It does not rebuild the
    ''' grids or rewire their handlers.
    ''' </summary>
    Public Property CurrentGUIPurpose() As EnterVariablesViewPurpose
        Get
            Return _currentViewPurpose
        End Get
        Set(ByVal Value As EnterVariablesViewPurpose)
            _currentViewPurpose = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Purpose-specific setup runs first, because it creates the wrappers and fills the block list
    ''' that SelectFirstBlock needs. The run-setup grid and variables grid are then hidden until a
    ''' block connected to a cycle is activated. The user-view grid stays enabled, but its panel
    ''' stays hidden until then.
    ''' </summary>
    Public Sub Initialize(ByVal viewPurpose As EnterVariablesViewPurpose)
        Me._currentViewPurpose = viewPurpose
        Select Case viewPurpose
            Case EnterVariablesViewPurpose.Development
                InitializeDevelopmentView()
            Case EnterVariablesViewPurpose.RunSetup
                InitializeRunSetupView()
        End Select
        ' This also hides the run-setup grid that InitializeDevelopmentView has just made visible.
        ' Block activation shows it again only for a connected block in development.
        Me._runSetupVariablesGridControl.Enabled = False
        Me._runSetupVariablesGridControl.Visible = False
        Me._variablesGridControl.Enabled = False
        Me._variablesGridControl.Visible = False

        Me._userViewGridControl.Enabled = True
        Me._userViewGridControl.Visible = True
        Me._userViewPanel.Enabled = False
        Me._userViewPanel.Visible = False

        ' This must come after the CurrentCellActivated handler has been attached. Moving the
        ' current cell fires that handler, which loads the first block's data into the grids.
        SelectFirstBlock()
    End Sub

    ''' <summary>
    ''' Creates all four wrappers, including the user-view one. RefreshUserView depends on that
    ''' wrapper, and it is called only in development.
    ''' </summary>
    Private Sub InitializeDevelopmentView()
        Me._selectUserDefVarLabel.Enabled = True
        Me._selectUserDefVarLabel.Visible = True
        Me._enterVariableDataLabel.Text = "3. Enter samples and assay settings (only one row with constants will be available if samples/settings are left to be entered during run setup)."
        Me._runSetupVariablesGridControl.Enabled = True
        Me._runSetupVariablesGridControl.Visible = True
        Me._variablesGridWrapper = New GridWrapper(Me._variablesGridControl)
        Me._blocksGridWrapper = New GridWrapper(Me._blocksGridControl)
        Me._runSetupVariablesGridWrapper = New GridWrapper(Me._runSetupVariablesGridControl)
        Me._userViewGridWrapper = New GridWrapper(Me._userViewGridControl)

        Me._variablesGridWrapper.RemoveYellowishColorToneInHeaders()
        Me._blocksGridWrapper.RemoveYellowishColorToneInHeaders()
        Me._runSetupVariablesGridWrapper.RemoveYellowishColorToneInHeaders()
        Me._userViewGridWrapper.RemoveYellowishColorToneInHeaders()

        ' These handlers are attached once here. InitializeVariablesGrid removes them and adds
        ' them back each time a block is loaded, so each stays attached exactly once.
        AddHandler Me._variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        AddHandler Me._variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
        AddHandler Me._variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
        AddHandler Me._variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
        AddHandler Me._blocksGridControl.PrepareViewStyleInfo, AddressOf _blocksGridControl_PrepareViewStyleInfo
        AddHandler Me._blocksGridControl.CurrentCellActivated, AddressOf _blocksGridControl_CurrentCellActivated

        ' Fill-down on paste, double-click autosizing of columns, and a guard against zero-width
        ' columns. Double-click autosizing is narrowed further by
        ' _variablesGridControl_ResizingColumns.
        Me._variablesGridWrapper.CutPasteEnableFillDown = True
        Me._variablesGridWrapper.ColumnsResizeEnableAutoResizeOnDoubleClick = True
        Me._variablesGridWrapper.ColumnsResizePreventZeroSizeColumns = True

        Me._variablesGridWrapper.ForceTextOnlyPasteWhenCopyingMultipleCells()

        MemberVariableInitalization()
        ' Registers the named base styles (CommandLabel, VariableCheckBox and others).
        ' InitializeRunSetupVariables assigns them by name later, so they must exist before any
        ' block is activated.
        InitializeGridBaseStyles(Me._variablesGridWrapper)
        InitializeGridBaseStyles(Me._runSetupVariablesGridWrapper)
        InitializeGridBaseStyles(Me._userViewGridWrapper)
        InitializeBlocksGrid()

    End Sub

    ''' <summary>
    ''' Does the same wiring as the development setup, but without the user-view wrapper, which
    ''' stays Nothing. The label is changed and the run-setup checklist is hidden, because variables
    ''' cannot be reclassified here.
    ''' </summary>
    Private Sub InitializeRunSetupView()
        Me._selectUserDefVarLabel.Enabled = False
        Me._selectUserDefVarLabel.Visible = False
        Me._enterVariableDataLabel.Text = "2. Enter samples and assay settings."
        Me._runSetupVariablesGridControl.Enabled = False
        Me._runSetupVariablesGridControl.Visible = False
        Me._variablesGridWrapper = New GridWrapper(Me._variablesGridControl)
        Me._blocksGridWrapper = New GridWrapper(Me._blocksGridControl)
        Me._runSetupVariablesGridWrapper = New GridWrapper(Me._runSetupVariablesGridControl)

        Me._variablesGridWrapper.RemoveYellowishColorToneInHeaders()
        Me._blocksGridWrapper.RemoveYellowishColorToneInHeaders()
        Me._runSetupVariablesGridWrapper.RemoveYellowishColorToneInHeaders()

        AddHandler Me._variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        AddHandler Me._variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
        AddHandler Me._variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
        AddHandler Me._variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
        AddHandler Me._blocksGridControl.PrepareViewStyleInfo, AddressOf _blocksGridControl_PrepareViewStyleInfo
        AddHandler Me._blocksGridControl.CurrentCellActivated, AddressOf _blocksGridControl_CurrentCellActivated

        Me._variablesGridWrapper.CutPasteEnableFillDown = True
        Me._variablesGridWrapper.ColumnsResizeEnableAutoResizeOnDoubleClick = True
        Me._variablesGridWrapper.ColumnsResizePreventZeroSizeColumns = True

        Me._variablesGridWrapper.ForceTextOnlyPasteWhenCopyingMultipleCells()

        ' Initializes base styles for only the two grids that have wrappers in this purpose.
        MemberVariableInitalization()
        InitializeGridBaseStyles(Me._variablesGridWrapper)
        InitializeGridBaseStyles(Me._runSetupVariablesGridWrapper)
        InitializeBlocksGrid()
    End Sub

    ''' <summary>
    ''' Adds one row per block. Hidden column 0 holds the block key that the activation handler
    ''' reads back, and column 1 shows the display text. In run setup, blocks whose adapter has
    ''' user-defined fields get the "requires data" message appended. The grid is writable only
    ''' while it is being filled.
    ''' </summary>
    Private Sub InitializeBlocksGrid()
        Dim block As DictionaryEntry
        Dim hasUserDefinedFields As Boolean
        Me._blocksGridControl.ReadOnly = False
        PrepareBlocksGridAppearance()
        Dim blocks As KeyValueList = MethodManager.Instance.FetchAllBlocks()
        Dim messageManagerInstance As MessageManager = MessageManager.Instance
        Dim requiresDataMessage As String = messageManagerInstance.GetMessageText(_MESSAGE_SECTION, _ASSAY_STEP_REQUIRES_DATA_MESSAGE)
        For Each block In blocks
            Try
                ' If fetching the adapter or querying it raises a SolratoException, the block is
                ' still listed, just without the message.
                hasUserDefinedFields = MethodManager.Instance.FetchBlockAdapter(block.Key).GetCycleDataTableAdapter.HasUserDefinedFields()
            Catch ex As SolratoException
                hasUserDefinedFields = False
            End Try
            ' PrepareBlocksGridAppearance left RowCount at 0, so after this increment the new
            ' row's index equals RowCount. The first block lands in row 1.
            Me._blocksGridControl.RowCount += 1
            Me._blocksGridControl.Item(Me._blocksGridControl.RowCount, 0).Text = block.Key
            If hasUserDefinedFields And _currentViewPurpose = EnterVariablesViewPurpose.RunSetup Then
                Me._blocksGridControl.Item(Me._blocksGridControl.RowCount, 1).Text = block.Value & " " & requiresDataMessage
            Else
                Me._blocksGridControl.Item(Me._blocksGridControl.RowCount, 1).Text = block.Value
            End If
        Next
        ' Fits widths and heights over rows 1 to RowCount of the single visible column. With no
        ' blocks, the range starts past its end.
        Me._blocksGridControl.ColWidths.ResizeToFit(GridRangeInfo.Cells(1, 1, Me._blocksGridControl.RowCount, Me._blocksGridControl.ColCount), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.ResizeCoveredCells)
        Me._blocksGridControl.RowHeights.ResizeToFit(GridRangeInfo.Cells(1, 1, Me._blocksGridControl.RowCount, Me._blocksGridControl.ColCount), GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.ResizeCoveredCells)
        Me._blocksGridControl.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Selects row 1, column 1 only when there is at least one block. With none, the variables
    ''' grids stay hidden and _dataAdapter stays Nothing.
    ''' </summary>
    Private Sub SelectFirstBlock()
        If MethodManager.Instance.FetchAllBlocks.Count > 0 Then
            Me._blocksGridControl.Focus()
            Me._blocksGridControl.CurrentCell.MoveTo(1, 1, GridSetCurrentCellOptions.BeginEndUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Turns the blocks grid into a borderless, header-less one-column list. Row 0 and column 0 are
    ''' hidden, and column 0 is the one that stores block keys. Tab navigation is turned off, and
    ''' the OleDataSource controller flag is cleared with And Not, leaving every other option bit as
    ''' it was.
    ''' </summary>
    Private Sub PrepareBlocksGridAppearance()
        Dim border As GridBorder = New GridBorder(GridBorderStyle.None)
        Me._blocksGridControl.Cols.Hidden(0) = True
        Me._blocksGridControl.Rows.Hidden(0) = True
        Me._blocksGridControl.Rows.HeaderCount = 0
        Me._blocksGridControl.Cols.HeaderCount = 0
        Me._blocksGridControl.ColCount = 1
        Me._blocksGridControl.RowCount = 0
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.TextColor = Color.Black
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.CellType = "Static"

        Me._blocksGridControl.BaseStylesMap.Item("Column Header").StyleInfo.TextColor = Color.Black
        Me._blocksGridControl.BaseStylesMap.Item("Column Header").StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        Me._blocksGridControl.BaseStylesMap.Item("Column Header").StyleInfo.ReadOnly = True

        Me._blocksGridControl.BaseStylesMap.Item("Header").StyleInfo.WrapText = False
        Me._blocksGridControl.BaseStylesMap.Item("Header").StyleInfo.ReadOnly = True

        border = New GridBorder(GridBorderStyle.None)
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.Borders.Right = border
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.Borders.Bottom = border
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.Borders.Top = border
        Me._blocksGridControl.BaseStylesMap.Item(STANDARD_STYLE).StyleInfo.Borders.Left = border
        Me._blocksGridControl.Model.Properties.BackgroundColor = Color.White
        Me._blocksGridControl.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
        'Remove tabfunction in grid
        '----------------------------------
        Me._blocksGridControl.WantTabKey = False
        Me._blocksGridControl.ControllerOptions = Me._blocksGridControl.ControllerOptions And Not GridControllerOptions.OleDataSource
        '----------------------------------
    End Sub

    ''' <summary>
    ''' Chooses the layout from the adapter. A block with any user-defined field gets one row of
    ''' constants in development, and every other case gets one row per cycle. Handlers are detached
    ''' first so that the Vary or Constant method can attach them once again.
    ''' </summary>
    Private Sub InitializeVariablesGrid(ByVal theGrid As GridControl, ByVal theDataAdapter As CycleDataTableAdapter)
        Dim theStyle As VariableEntryStyle
        If theDataAdapter.HasUserDefinedFields Then
            theStyle = VariableEntryStyle.ValuesConstantInBlock
        Else
            theStyle = VariableEntryStyle.ValuesVaryByCycle
        End If

        RemoveHandler Me._variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        RemoveHandler Me._variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
        RemoveHandler Me._variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
        RemoveHandler Me._variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
        RemoveHandler Me._variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
        RemoveHandler Me._variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
        RemoveHandler Me._variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
        RemoveHandler Me._variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
        RemoveHandler Me._variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

        ' Run setup always uses the per-cycle layout. Development chooses by style. Any purpose
        ' other than these two raises a DesignerException.
        If _currentViewPurpose = EnterVariablesViewPurpose.RunSetup Then
            InitializeVariablesGridVary(theGrid, theDataAdapter)
        ElseIf _currentViewPurpose = EnterVariablesViewPurpose.Development AndAlso theStyle = VariableEntryStyle.ValuesVaryByCycle Then
            InitializeVariablesGridVary(theGrid, theDataAdapter)
        ElseIf _currentViewPurpose = EnterVariablesViewPurpose.Development AndAlso theStyle = VariableEntryStyle.ValuesConstantInBlock Then
            InitializeVariablesGridConstant(theGrid, theDataAdapter)
        ElseIf _currentViewPurpose <> EnterVariablesViewPurpose.Development Then
            Throw New DesignerException("Unhandled variable view purpose encountered during variables grid initialization!")
        End If

    End Sub

    ''' <summary>
    ''' Lays out a single data row, holding the first stored value of each visible field.
    ''' </summary>
    Private Sub InitializeVariablesGridConstant(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim gridWrapperItem As GridWrapper
        ' Finds the wrapper that belongs to the grid passed in. Only the user-view and variables
        ' grids are accepted, and any other grid raises a DesignerException. The same lookup is
        ' repeated in several methods below.
        If grid Is Me._userViewGridControl Then
            gridWrapperItem = Me._userViewGridWrapper
        ElseIf grid Is Me._variablesGridControl Then
            gridWrapperItem = Me._variablesGridWrapper
        Else
            Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
        End If

        ' The handlers are attached to the variables grid even when another grid is passed in.
        AddHandler Me._variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        AddHandler Me._variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
        AddHandler Me._variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
        AddHandler Me._variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
        AddHandler Me._variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
        AddHandler Me._variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
        AddHandler Me._variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
        AddHandler Me._variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
        AddHandler Me._variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

        ' BeginUpdate and EndUpdate bracket the rebuild, so the grid is repainted once, by
        ' Refresh, after all rows, columns and sizes are set.
        grid.BeginUpdate()
        InitializeVariablesGridShared(_currentViewPurpose, grid, dataAdapter)
        PopulateVariableDataGridWithConstants(grid, dataAdapter)
        ' The range starts at row 0 and column 0, so header rows and the row-header column are
        ' included in the autosizing.
        gridWrapperItem.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
        gridWrapperItem.ResizeRowsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)

        grid.EndUpdate()
        grid.Refresh()
    End Sub


    ''' <summary>
    ''' Lays out one grid row per stored cycle value, plus one trailing empty row for new input.
    ''' That last row is the one the edit handlers watch when deciding to append another.
    ''' </summary>
    Private Sub InitializeVariablesGridVary(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim gridWrapperItem As GridWrapper
        If grid Is Me._userViewGridControl Then
            gridWrapperItem = Me._userViewGridWrapper
        ElseIf grid Is Me._variablesGridControl Then
            gridWrapperItem = Me._variablesGridWrapper
        Else
            Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
        End If

        AddHandler Me._variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        AddHandler Me._variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
        AddHandler Me._variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
        AddHandler Me._variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
        AddHandler Me._variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
        AddHandler Me._variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
        AddHandler Me._variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
        AddHandler Me._variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
        AddHandler Me._variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

        grid.BeginUpdate()
        InitializeVariablesGridShared(_currentViewPurpose, grid, dataAdapter)
        ' With _firstVariableDataRow 3 and a field holding 4 values, rows 3 to 6 are filled and
        ' RowCount becomes 7, leaving row 7 empty.
        PopulateVariableDataGrid(grid, dataAdapter)
        gridWrapperItem.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
        gridWrapperItem.ResizeRowsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)

        grid.EndUpdate()
        grid.Refresh()
    End Sub


    ''' <summary>
    ''' Clears the grid to zero rows and columns, renders the header rows from the field tree, then
    ''' adds one data row and records its index. Header rows are frozen, Enter moves down, and
    ''' column cell types come last because they need the field-to-column mapping that header
    ''' rendering builds. The tree and cell types are read from _dataAdapter, and every caller in
    ''' this class passes that same adapter as the parameter.
    ''' </summary>
    Private Sub InitializeVariablesGridShared(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim gridWrapperItem As GridWrapper
        If grid Is Me._userViewGridControl Then
            gridWrapperItem = Me._userViewGridWrapper
        ElseIf grid Is Me._variablesGridControl Then
            gridWrapperItem = Me._variablesGridWrapper
        Else
            Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
        End If

        Me._tree = Me._dataAdapter.GetFieldsAsTree(CycleDataTableAdapter.FieldDataOrder.Group)
        _currentTreeDepth = Me._tree.Depth
        ' New mapping lists are created for the grid being rebuilt, so column numbers from a
        ' previous block or layout cannot remain.
        If Not grid Is Me._userViewGridControl Then
            Me._fieldColumnMapping = New KeyValueList
            Me._columnFieldMapping = New KeyValueList
        Else
            Me._fieldColumnMappingUserView = New KeyValueList
            Me._columnFieldMappingUserView = New KeyValueList
        End If
        ' HeaderCount is reset to 0 so that the check in RenderHeaders sees fewer header rows than
        ' the tree depth and sets them again.
        grid.ColCount = 0
        grid.RowCount = 0
        grid.Cols.HeaderCount = 0
        grid.Rows.HeaderCount = 0
        grid.Cols.Hidden(0) = False

        RenderHeaders(currentViewPurpose, Me._tree, grid, dataAdapter)
        gridWrapperItem.AllowResizeColumnsInsideGrid()
        ' Adds the first data row directly below the headers. Its index becomes
        ' _firstVariableDataRow, from which all row-to-adapter-index arithmetic is measured.
        grid.RowCount += 1
        Me._firstVariableDataRow = grid.RowCount
        gridWrapperItem.FreezeHeaderRows()
        gridWrapperItem.SetEnterKeyBehaviour(GridDirectionType.Down)
        grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.WhenGridActive
        'Remove tabfunction in grid
        '----------------------------------
        grid.WantTabKey = False
        '----------------------------------
        grid.CurrentCell.MoveTo(3, 1)
        gridWrapperItem.SetWrapRow()
        gridWrapperItem.EnableExcelLikeGrid()
        gridWrapperItem.UsedMouseButtonsForCellSelection = MouseButtons.Left

        ' This must follow RenderHeaders, which fills the column mapping this method reads.
        InitializeVariableDataGridCellTypes(grid, Me._dataAdapter)
    End Sub

    ''' <summary>
    ''' Sets each mapped column's cell type from the kind of value its field holds. A StaticSetValue
    ''' gets an exclusive combo box whose choices are the keys of its AvailableValues. A
    ''' BooleanValue gets a checkbox with "True" and "False" as its values. Any other value gets a
    ''' text box.
    ''' </summary>
    Private Sub InitializeVariableDataGridCellTypes(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim fields As KeyValueList = dataAdapter.CreateFields()
        Dim field As DictionaryEntry
        Dim variableFieldData As FieldData
        Dim choiceListValue As DictionaryEntry
        Dim columnIndexInGui As Integer
        Dim columnIndexInGuiTemp As Object
        Dim choiceList As System.Collections.Specialized.StringCollection
        Dim gridWrapperItem As GridWrapper
        If grid Is Me._userViewGridControl Then
            gridWrapperItem = Me._userViewGridWrapper
        ElseIf grid Is Me._variablesGridControl Then
            gridWrapperItem = Me._variablesGridWrapper
        Else
            Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
        End If

        For Each field In fields
            If TypeOf field.Value Is FieldData Then
                variableFieldData = CType(field.Value, FieldData)
                ' Get column index for field
                If grid Is Me._userViewGridControl Then
                    columnIndexInGuiTemp = _fieldColumnMappingUserView.ItemValue(variableFieldData.Id)
                Else
                    columnIndexInGuiTemp = _fieldColumnMapping.ItemValue(variableFieldData.Id)
                End If
                ' Converting Nothing to Integer gives 0. So the Is Nothing test, not the > -1
                ' test, is what skips fields that have no column.
                columnIndexInGui = CType(columnIndexInGuiTemp, Integer)
                If Not columnIndexInGuiTemp Is Nothing And columnIndexInGui > -1 Then
                    'add lookup properties for combo cell type
                    If TypeOf variableFieldData.Value Is StaticSetValue Then
                        gridWrapperItem.SetColumnCellType(columnIndexInGui, GridCellType.comboBoxCell)
                        grid.ColStyles(columnIndexInGui).DropDownStyle = GridDropDownStyle.Exclusive
                        ' A fresh StringCollection is attached to the column before filling, so
                        ' choices from a previous block never carry over.
                        choiceList = New System.Collections.Specialized.StringCollection
                        grid.ColStyles(columnIndexInGui).ChoiceList = choiceList
                        grid.ColStyles(columnIndexInGui).ChoiceList.Clear()
                        For Each choiceListValue In CType(variableFieldData.Value, StaticSetValue).AvailableValues
                            grid.ColStyles(columnIndexInGui).ChoiceList.Add(choiceListValue.Key)
                        Next
                    ElseIf TypeOf variableFieldData.Value Is BooleanValue Then
                        gridWrapperItem.SetColumnCellType(columnIndexInGui, GridCellType.checkBoxCell)
                        gridWrapperItem.SetCheckBoxOptions(_TRUE, _FALSE, "", False)
                    Else
                        gridWrapperItem.SetColumnCellType(columnIndexInGui, GridCellType.textBoxCell)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes every stored value of each mapped field down its column, starting at
    ''' _firstVariableDataRow. RowCount grows to the longest field plus one, so fields with fewer
    ''' values leave blank cells below them. It always reads the editable grid's mapping.
    ''' </summary>
    Private Sub PopulateVariableDataGrid(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim fields As KeyValueList = dataAdapter.CreateFields()
        Dim field As DictionaryEntry
        Dim variableFieldData As FieldData
        Dim variableValues As ArrayList
        Dim rowIndexInGui As Integer
        Dim columnIndexInGui As Integer
        Dim columnIndexInGuiTemp As Object

        For Each field In fields
            If TypeOf field.Value Is FieldData Then
                variableFieldData = CType(field.Value, FieldData)
                variableValues = dataAdapter.GetVariableValues(variableFieldData.Id)
                ' This is one past the last value's row. Raising RowCount to it keeps the trailing
                ' empty row: 3 + 4 values gives RowCount 7.
                rowIndexInGui = Me._firstVariableDataRow + variableValues.Count
                If grid.RowCount < rowIndexInGui Then
                    grid.RowCount = rowIndexInGui
                End If
                ' Get column index for field
                columnIndexInGuiTemp = _fieldColumnMapping.ItemValue(variableFieldData.Id)
                columnIndexInGui = CType(columnIndexInGuiTemp, Integer)
                If Not columnIndexInGuiTemp Is Nothing And columnIndexInGui > -1 Then
                    Dim it As Integer
                    For it = 0 To variableValues.Count - 1
                        ' Values are written into the grid model as strings.
                        grid.Model.Item(Me._firstVariableDataRow + it, columnIndexInGui).Text = CType(variableValues(it), String)
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes only the first stored value of each mapped field, into the single data row. A field
    ''' with no values leaves its cell empty. An error on one field is shown in a dialog and the
    ''' loop continues with the next field.
    ''' </summary>
    Private Sub PopulateVariableDataGridWithConstants(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
        Dim fields As KeyValueList = dataAdapter.CreateFields()
        Dim field As DictionaryEntry
        Dim variableFieldData As FieldData
        Dim variableValues As ArrayList
        Dim columnIndexInGui As Integer
        Dim columnIndexInGuiTemp As Object

        For Each field In fields
            If TypeOf field.Value Is FieldData Then
                variableFieldData = CType(field.Value, FieldData)
                variableValues = dataAdapter.GetVariableValues(variableFieldData.Id)
                ' Get column index for field
                If grid Is Me._userViewGridControl Then
                    columnIndexInGuiTemp = _fieldColumnMappingUserView.ItemValue(variableFieldData.Id)
                Else
                    columnIndexInGuiTemp = _fieldColumnMapping.ItemValue(variableFieldData.Id)
                End If
                columnIndexInGui = CType(columnIndexInGuiTemp, Integer)
                If Not columnIndexInGuiTemp Is Nothing And columnIndexInGui > -1 Then
                    If variableValues.Count >= 1 Then
                        Try
                            grid.Model.Item(Me._firstVariableDataRow, columnIndexInGui).Text = CType(variableValues(0), String)
                        Catch ex As Exception
                            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
                        End Try
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Entry point for header rendering. An empty tree leaves a 0 by 0 grid and returns 0.
    ''' Otherwise depth minus 1 header rows are created, and the recursive overload fills them
    ''' starting at column 0. It returns the last column number used, which equals the number of
    ''' field columns.
    ''' </summary>
    Private Function RenderHeaders(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter) As Integer
        Dim treeHeight As Integer

        If tree.Depth = 0 Then
            grid.RowCount = 0
            grid.ColCount = 0
            Return 0
        End If
        ' This runs after the grid was reset to HeaderCount 0, so for any non-empty tree the
        ' header rows are rebuilt. A tree of depth 3 gets header rows 0 to 2.
        If grid.Rows.HeaderCount < _currentTreeDepth Then
            grid.Rows.HeaderCount = _currentTreeDepth - 1
            grid.RowCount = _currentTreeDepth - 1
        End If
        treeHeight = RenderHeaders(currentViewPurpose, tree, tree.RootNode, grid, dataAdapter, 0)
        Return treeHeight
    End Function

    ''' <summary>
    ''' Walks the tree depth-first and returns the last column used so far. Children are rendered
    ''' first, so the node knows how many columns it spans. A field node then adds its own column. A
    ''' group node that gained columns gets a covered cell across them on row depth-1. Siblings
    ''' continue from the updated column. Example: a group with two shown fields, starting at column
    ''' 0, gives the fields columns 1 and 2 and the group a cell over columns 1 to 2.
    ''' </summary>
    Private Function RenderHeaders(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal node As IBTreeNode, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter, ByVal colCount As Integer) As Integer
        Dim treeHeight As Integer
        Dim depth As Integer
        Dim gridWrapperItem As GridWrapper
        If grid Is Me._userViewGridControl Then
            gridWrapperItem = Me._userViewGridWrapper
        ElseIf grid Is Me._variablesGridControl Then
            gridWrapperItem = Me._variablesGridWrapper
        Else
            Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
        End If

        treeHeight = colCount
        depth = tree.NodeDepth(node)
        If Not node.Child Is Nothing Then
            treeHeight = RenderHeaders(currentViewPurpose, tree, node.Child, grid, dataAdapter, treeHeight)
        End If
        If TypeOf node.Value Is FieldData Then
            treeHeight = RenderHeaderFieldCell(currentViewPurpose, tree, node, grid, treeHeight)
        End If
        ' When colCount equals treeHeight, no field under the group was shown, so the group gets
        ' no header cell at all.
        If Not TypeOf node.Value Is FieldData And colCount < treeHeight Then
            gridWrapperItem.SetCoveredCell(depth - 1, colCount + 1, depth - 1, treeHeight, CType(node.Value, String))
        End If
        If Not node.NextSibling Is Nothing Then
            treeHeight = RenderHeaders(currentViewPurpose, tree, node.NextSibling, grid, dataAdapter, treeHeight)
        End If
        Return treeHeight
    End Function

    ''' <summary>
    ''' Adds a header column only for variable fields that match the purpose: fields not
    ''' user-defined in development, and user-defined fields in run setup. The header text is the
    ''' field's UiText, plus the method's concentration or molecular-weight unit in brackets when
    ''' the field holds that kind of data. It returns colCount, increased by 1 when a column was
    ''' added.
    ''' </summary>
    Private Function RenderHeaderFieldCell(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal node As IBTreeNode, ByVal grid As GridControl, ByVal colCount As Integer) As Integer
        Dim depth As Integer

        If Not CType(node.Value, FieldData).IsVariable Then
            Return colCount
        End If
        If (currentViewPurpose = EnterVariablesViewPurpose.Development And Not Me._dataAdapter.IsUserDefined(CType(node.Value, FieldData).Id)) Or _
            (currentViewPurpose = EnterVariablesViewPurpose.RunSetup And Me._dataAdapter.IsUserDefined(CType(node.Value, FieldData).Id)) Then
            ' if dev view and not user defined or appwiz run and user defined
            depth = tree.NodeDepth(node)
            colCount = colCount + 1
            ' The grid started with 0 columns, and this increases in step with colCount. The
            ' grid's ColCount therefore always equals the last field column.
            grid.ColCount += 1
            Dim uiText As String
            If CType(node.Value, FieldData).DynamicDataDescriptor.TypeOfData = DynamicDataType.Concentration Then
                uiText = " (" & MethodManager.Instance.MethodSettingConcentrationUnitValue & ")"
            ElseIf CType(node.Value, FieldData).DynamicDataDescriptor.TypeOfData = DynamicDataType.MoleculeWeight Then
                uiText = " (" & MethodManager.Instance.MethodSettingMoleculeWeightUnitValue & ")"
            Else
                uiText = ""
            End If
            ' Header text goes on row depth-1, the same row convention the group covered cells
            ' use.
            grid.Item(depth - 1, colCount).Text = CType(node.Value, FieldData).UiText & uiText
            StoreColumnFieldMapping(colCount, node.Key, grid)
        Else
            colCount = colCount
        End If
        Return colCount
    End Function

    ''' <summary>
    ''' Records the column in both directions for the grid being built. The column is stored as a
    ''' string key because the edit handlers look it up with col.ToString.
    ''' </summary>
    Private Sub StoreColumnFieldMapping(ByVal column As Integer, ByVal fieldId As String, ByVal grid As GridControl)
        If Not grid Is Me._userViewGridControl Then
            Me._fieldColumnMapping.Add(fieldId, column)
            Me._columnFieldMapping.Add(column.ToString, fieldId)
        Else
            Me._fieldColumnMappingUserView.Add(fieldId, column)
            Me._columnFieldMappingUserView.Add(column.ToString, fieldId)
        End If
    End Sub

    ''' <summary>
    ''' Builds the checklist of variable fields for the current block. Column 1 is a checkbox, and
    ''' column 2 is a read-only "owner/group/variable" label whose Tag holds the field id. A checked
    ''' box ("True") means the field is developer-defined, and "False" means user-defined. The click
    ''' handler reads this encoding back.
    ''' </summary>
    Private Sub InitializeRunSetupVariables()
        Dim fields As KeyValueList = _dataAdapter.CreateFields()
        Dim field As DictionaryEntry
        Dim variableFieldData As FieldData
        Dim rowCountTemp As Integer

        Me._runSetupVariablesGridControl.BeginUpdate()
        ' The column styles refer to base styles registered in InitializeGridBaseStyles. That
        ' method must have run for this wrapper's grid first.
        Me._runSetupVariablesGridControl.ColStyles(1).BaseStyle = VARIABLE_CHECKBOX_STYLE
        Me._runSetupVariablesGridControl.ColStyles(2).BaseStyle = STATIC_STYLE
        Me._runSetupVariablesGridControl.ColCount = 2
        Me._runSetupVariablesGridControl.RowCount = 0
        Me._runSetupVariablesGridWrapper.HiddenColumn(0, True)
        Me._runSetupVariablesGridControl.Item(0, 1).Text = ""
        Me._runSetupVariablesGridControl.Item(0, 2).Text = "Command / Group / Variable"
        Me._runSetupVariablesGridControl.Item(0, 1).ReadOnly = True
        Me._runSetupVariablesGridControl.Item(0, 2).ReadOnly = True

        For Each field In fields
            If TypeOf field.Value Is FieldData Then
                variableFieldData = CType(field.Value, FieldData)
                If variableFieldData.IsVariable Then
                    ' Rows are appended in the adapter's field order. Only variable fields are
                    ' listed, matching the fields that can become grid columns.
                    Me._runSetupVariablesGridControl.RowCount += 1
                    rowCountTemp = Me._runSetupVariablesGridControl.RowCount
                    Me._runSetupVariablesGridControl.Item(rowCountTemp, 2).Text = variableFieldData.OwnerUiText & "/" & variableFieldData.DynamicDataDescriptor.GroupName & "/" & variableFieldData.UiText
                    Me._runSetupVariablesGridControl.Item(rowCountTemp, 2).Tag = variableFieldData.Id
                    'set checkbox value
                    If Not Me._dataAdapter.IsUserDefined(variableFieldData.Id) Then
                        Me._runSetupVariablesGridControl.Item(rowCountTemp, 1).CellValue = _TRUE
                    Else
                        Me._runSetupVariablesGridControl.Item(rowCountTemp, 1).CellValue = _FALSE
                    End If
                End If
            End If
        Next
        Me._runSetupVariablesGridControl.EndUpdate()
        Me._runSetupVariablesGridWrapper.ResizeColumnsToFitContents(0, 0, Me._runSetupVariablesGridControl.RowCount, Me._runSetupVariablesGridControl.ColCount, True, True)
        Me._runSetupVariablesGridWrapper.ResizeRowsToFitContents(0, 0, Me._runSetupVariablesGridControl.RowCount, Me._runSetupVariablesGridControl.ColCount, True, True)

        Me._runSetupVariablesGridControl.Refresh()
    End Sub


    ''' <summary>
    ''' Rebuilds the read-only user-view grid using the run-setup purpose. It therefore shows the
    ''' user-defined fields that the run-setup view will ask for, as headers plus one empty row,
    ''' with no values filled in. ReadOnly is lifted during the rebuild and set again afterwards.
    ''' </summary>
    Private Sub RefreshUserView()
        Me._userViewGridControl.BeginUpdate()
        Me._userViewGridControl.ReadOnly = False
        InitializeVariablesGridShared(EnterVariablesViewPurpose.RunSetup, Me._userViewGridControl, Me._dataAdapter)
        Me._userViewGridWrapper.ResizeColumnsToFitContents(0, 0, Me._userViewGridControl.RowCount, Me._userViewGridControl.ColCount, True, True)
        Me._userViewGridWrapper.ResizeRowsToFitContents(0, 0, Me._userViewGridControl.RowCount, Me._userViewGridControl.ColCount, True, True)
        Me._userViewGridControl.ReadOnly = True
        Me._userViewGridControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Configures the standard, header and column-header styles. It also registers four named base
    ''' styles: read-only disabled labels, an editable two-state checkbox defaulting to "False", a
    ''' disabled checkbox, and a light-yellow text box with solid borders.
    ''' </summary>
    Private Shared Sub InitializeGridBaseStyles(ByVal gridWrapperItem As GridWrapper)
        ' set the baseStyles for appearance and behaviour of cells in the grid.
        gridWrapperItem.SetCheckBoxOptions(_TRUE, _FALSE, "", False)
        gridWrapperItem.SetBaseStyleTextColor(STANDARD_STYLE, Color.Black)
        gridWrapperItem.SetBaseStyleBackColor(STANDARD_STYLE, Color.White)
        gridWrapperItem.SetBaseStyleAutosize(STANDARD_STYLE, True)
        gridWrapperItem.SetBaseStyleWrapText(STANDARD_STYLE, True)
        gridWrapperItem.SetBaseStyleEnabled(STANDARD_STYLE, True)
        gridWrapperItem.SetBaseStyleCellBorders(STANDARD_STYLE, GridBorderStyle.Standard)
        gridWrapperItem.SetBaseStyleCellType(STANDARD_STYLE, GridCellType.textBoxCell)
        gridWrapperItem.SetBaseStyleTextColor("Column Header", Color.Black)
        gridWrapperItem.SetBaseStyleTextAlignment("Column Header", GridTextAlign.Left)
        gridWrapperItem.SetBaseStyleReadOnly("Column Header", True)

        gridWrapperItem.SetBaseStyleWrapText("Header", False)
        gridWrapperItem.SetBaseStyleReadOnly("Header", True)

        With gridWrapperItem
            .CreateBaseStyle(STATIC_STYLE)
            .SetBaseStyleBackColor(STATIC_STYLE, Color.White)
            .SetBaseStyleTextColor(STATIC_STYLE, Color.Black)
            .SetBaseStyleAutosize(STATIC_STYLE, True)
            .SetBaseStyleWrapText(STATIC_STYLE, True)
            .SetBaseStyleReadOnly(STATIC_STYLE, True)
            .SetBaseStyleEnabled(STATIC_STYLE, False)
            .SetBaseStyleCellBorders(STATIC_STYLE, GridBorderStyle.None)
            .SetBaseStyleCellType(STATIC_STYLE, GridCellType.staticCell)

            .CreateBaseStyle(VARIABLE_CHECKBOX_STYLE)
            .SetBaseStyleCellType(VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
            .SetBaseStyleEnabled(VARIABLE_CHECKBOX_STYLE, True)
            .SetBaseStyleReadOnly(VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleCheckBoxTristate(VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleVerticalAlignment(VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)
            .SetBaseStyleCheckBoxDefaultValue(VARIABLE_CHECKBOX_STYLE, _FALSE)
            .SetBaseStyleHorizontalAlignment(VARIABLE_CHECKBOX_STYLE, GridHorizontalAlignment.Right)

            .CreateBaseStyle(DISABLED_VARIABLE_CHECKBOX_STYLE)
            .SetBaseStyleCellType(DISABLED_VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
            .SetBaseStyleEnabled(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleReadOnly(DISABLED_VARIABLE_CHECKBOX_STYLE, True)
            .SetBaseStyleCheckBoxTristate(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleVerticalAlignment(DISABLED_VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)

            .CreateBaseStyle(VARIABLE_TEXTBOX_STYLE)
            .SetBaseStyleCellType(VARIABLE_TEXTBOX_STYLE, GridCellType.textBoxCell)
            .SetBaseStyleEnabled(VARIABLE_TEXTBOX_STYLE, True)
            .SetBaseStyleBackColor(VARIABLE_TEXTBOX_STYLE, Color.LightYellow)
            .SetBaseStyleCellBorders(VARIABLE_TEXTBOX_STYLE, GridBorderStyle.Solid)
            .DisableDragNDrop()
        End With
    End Sub

    Private Shared Sub MemberVariableInitalization()
    End Sub

    ''' <summary>
    ''' Turns the grid row into an adapter row index and the column into a field id through
    ''' _columnFieldMapping, then stores the value. With _firstVariableDataRow 3, row 5 updates
    ''' adapter row 2. A failed update is shown in a dialog and not rethrown, so the caller carries
    ''' on.
    ''' </summary>
    Private Sub StoreCurrentCellValue(ByVal value As Object, ByVal row As Integer, ByVal col As Integer)
        Dim fieldId As String
        Dim it As Integer

        it = row - _firstVariableDataRow
        fieldId = CType(_columnFieldMapping.ItemValue(col.ToString), String)
        Try
            _dataAdapter.UpdateVariableValue(it, fieldId, value)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#Region "_variablesGridControl events"

    ''' <summary>
    ''' Commits any pending cell edit when the grid loses focus. Any exception from the commit is
    ''' reported as the "entered value incorrect" message.
    ''' </summary>
    Private Sub _variablesGridControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me._variablesGridControl.EndEdit()
        Catch ex As Exception
            MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _ENTERED_VALUE_INCORRECT_MESSAGE)
        End Try
    End Sub


    ''' <summary>
    ''' Removes text margins in the visible data cells. The row whose hidden key matches the
    ''' selected block's BlockId in a case-sensitive comparison gets a thick solid border on all
    ''' four sides.
    ''' </summary>
    Private Sub _blocksGridControl_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
        Try
            If e.RowIndex > 0 And e.ColIndex > 0 Then
                'set location text and value text to start in same place
                e.Style.TextMargins.Left = 0
                e.Style.TextMargins.Right = 0
                e.Style.TextMargins.Top = 0
                e.Style.TextMargins.Bottom = 0
            End If

            If e.RowIndex > 0 And e.ColIndex > 0 Then
                Dim border As GridBorder
                border = New GridBorder(GridBorderStyle.Solid, Color.FromArgb(140, 155, 190), GridBorderWeight.ExtraThick)
                If Not _selectedBlock Is Nothing AndAlso String.Compare(Me._blocksGridControl.Item(e.RowIndex, 0).Text, _selectedBlock.BlockId) = 0 Then
                    e.Style.Borders.Bottom = border
                    e.Style.Borders.Top = border
                    e.Style.Borders.Left = border
                    e.Style.Borders.Right = border
                    e.Style.TextMargins.Top = 0
                    e.Style.TextMargins.Bottom = 0
                    e.Style.TextMargins.Left = 0
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the block whose key is in hidden column 0 of the current row. For a block connected to
    ''' a cycle, _dataAdapter is replaced first because every rebuild below reads it. Then the
    ''' variables grid, the checklist and, in development, the user view are rebuilt and shown.
    ''' Otherwise a message is shown and all three areas are hidden, while _dataAdapter keeps the
    ''' previously loaded adapter.
    ''' </summary>
    Private Sub _blocksGridControl_CurrentCellActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim currentRow As Integer = Me._blocksGridControl.CurrentCell.RowIndex()
            Dim blockId As String = Me._blocksGridControl.Item(currentRow, 0).Text
            Me._selectedBlock = MethodManager.Instance.FetchBlockAdapter(blockId)
            If Me._selectedBlock.IsBlockConnectedToCycle Then
                Me._dataAdapter = Me._selectedBlock.GetCycleDataTableAdapter
                InitializeVariablesGrid(Me._variablesGridControl, Me._dataAdapter)
                InitializeRunSetupVariables()
                If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                    RefreshUserView()
                End If
                If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                    Me._runSetupVariablesGridControl.Enabled = True
                    Me._runSetupVariablesGridControl.Visible = True
                    Me._userViewPanel.Enabled = True
                    Me._userViewPanel.Visible = True
                End If
                Me._variablesGridControl.Enabled = True
                Me._variablesGridControl.Visible = True
            Else
                MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _BLOCK_NOT_CONNECTED_MESSAGE)
                Me._userViewPanel.Visible = False
                Me._userViewPanel.Enabled = False
                Me._runSetupVariablesGridControl.Visible = False
                Me._runSetupVariablesGridControl.Enabled = False
                Me._variablesGridControl.Visible = False
                Me._variablesGridControl.Enabled = False
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles only double-click resizing. It is cancelled when the mouse is over no cell, or over
    ''' a row numbered higher than the tree depth. With depth 3, a double-click on rows 0 to 3
    ''' autosizes, and one on row 4 or below does nothing.
    ''' </summary>
    Private Sub _variablesGridControl_ResizingColumns(ByVal sender As Object, ByVal e As GridResizingColumnsEventArgs)
        Try


            If e.Reason = GridResizeCellsReason.DoubleClick Then
                Dim mousePoint As Point = Control.MousePosition
                Dim clientPointLocation As Point = Me._variablesGridControl.PointToClient(mousePoint)
                Dim rangeInfo As GridRangeInfo = Me._variablesGridControl.PointToRangeInfo(clientPointLocation)
                If rangeInfo.IsEmpty OrElse rangeInfo.Top > _currentTreeDepth Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _variablesGridControl_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim currentCellEditable As Boolean
            currentCellEditable = (e.KeyChar = ControlChars.Back) Or _
                     (e.KeyChar = vbTab) Or _
                     (e.KeyChar = vbCr)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Changes a field between developer-defined and user-defined using the checklist encoding: a
    ''' cell reading "False" (user-defined) makes the field developer-defined, and any other value
    ''' makes it user-defined. The variables grid is then rebuilt. This can switch it between the
    ''' constant and per-cycle layouts, because HasUserDefinedFields may have changed. In
    ''' development the user view is rebuilt too.
    ''' </summary>
    Private Sub _runSetupVariablesGridControl_CheckBoxClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles _runSetupVariablesGridControl.CheckBoxClick
        Try
            If CType(Me._runSetupVariablesGridControl.Item(e.RowIndex, e.ColIndex).CellValue, String).Equals(_FALSE) Then
                Me._dataAdapter.SetFieldAsDeveloperDefined(CType(Me._runSetupVariablesGridControl.Item(e.RowIndex, 2).Tag, String))
            Else
                Me._dataAdapter.SetFieldAsUserDefined(CType(Me._runSetupVariablesGridControl.Item(e.RowIndex, 2).Tag, String))
            End If
            InitializeVariablesGrid(Me._variablesGridControl, Me._dataAdapter)
            If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                RefreshUserView()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' After an edit ends, the cell is overwritten with the value stored in the adapter, so text
    ''' that was rejected reverts to the last accepted value. The error highlight is also cleared.
    ''' In development with user-defined fields, the single data row is read. Otherwise only rows
    ''' above the trailing row are read, and the trailing row is blanked. Example: with rows 3 to 7,
    ''' rows 3 to 6 reload and row 7 shows "".
    ''' </summary>
    Private Sub _variablesGridControl_CurrentCellEditingComplete(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rowIndex As Integer = Me._variablesGridControl.CurrentCell.RowIndex
            Dim colIndex As Integer = Me._variablesGridControl.CurrentCell.ColIndex
            Dim cellValue As Object
            Dim iterator As Integer
            Dim fieldId As String

            iterator = rowIndex - Me._firstVariableDataRow
            fieldId = CType(Me._columnFieldMapping.ItemValue(colIndex.ToString), String)
            If (Me._dataAdapter.HasUserDefinedFields And Me._currentViewPurpose = EnterVariablesViewPurpose.Development) Then
                If rowIndex <= Me._variablesGridControl.RowCount Then
                    cellValue = Me._dataAdapter.GetVariableValue(fieldId, iterator)
                Else
                    cellValue = Nothing
                End If
            ElseIf rowIndex < Me._variablesGridControl.RowCount Then
                cellValue = Me._dataAdapter.GetVariableValue(fieldId, iterator)
            Else
                cellValue = Nothing
            End If
            If Not cellValue Is Nothing Then
                Me._variablesGridControl.Item(rowIndex, colIndex).Text = CType(cellValue, String)
            Else
                Me._variablesGridControl.Item(rowIndex, colIndex).Text = ""
            End If
            _lastInputErrorCell.row = -1
            _lastInputErrorCell.col = -1
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the accepted text against the column's field. A valid value is stored, and when it
    ''' was typed into the trailing row, a new empty row is appended. That happens in run setup
    ''' always, and in development only when the block has no user-defined fields. An invalid value
    ''' cancels the change and records the cell so PrepareViewStyleInfo paints it red.
    ''' </summary>
    Private Sub _variablesGridControl_CurrentCellAcceptedChanges(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim fieldId As String
        Dim value As Object
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim cellText As String
        Try
            rowIndex = Me._variablesGridControl.CurrentCell.RowIndex
            colIndex = Me._variablesGridControl.CurrentCell.ColIndex
            cellText = Me._variablesGridControl.Item(rowIndex, colIndex).Text
            fieldId = CType(Me._columnFieldMapping.ItemValue(colIndex.ToString), String)
            value = VerifyAndConvertValue(fieldId, cellText)
            If Not value Is Nothing Then
                StoreCurrentCellValue(value, rowIndex, colIndex)
                If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                    If (Not Me._dataAdapter.HasUserDefinedFields) AndAlso rowIndex = Me._variablesGridControl.RowCount Then
                        Me._variablesGridWrapper.AddRowToGridModel()
                        Me._variablesGridControl.Refresh()
                    End If
                ElseIf _currentViewPurpose = EnterVariablesViewPurpose.RunSetup Then
                    If rowIndex = Me._variablesGridControl.RowCount Then
                        Me._variablesGridWrapper.AddRowToGridModel()
                        Me._variablesGridControl.Refresh()
                    End If
                Else
                    Throw New DesignerException("Unknown EnterVariablesViewPurpose encountered during CurrentCellAcceptedChanges!")
                End If
            Else
                e.Cancel = True
                _lastInputErrorCell.row = rowIndex
                _lastInputErrorCell.col = colIndex
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Paints the text of the last rejected cell red. The record is cleared by CurrentCellChanged
    ''' and by EditingComplete.
    ''' </summary>
    Private Sub _variablesGridControl_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)
        Try
            If e.ColIndex = _lastInputErrorCell.col And e.RowIndex = _lastInputErrorCell.row Then
                e.Style.TextColor = Color.Red
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the grid saves text into a cell, including during paste and fill-down, so each
    ''' pasted cell is checked like a typed one. Rows from 3 and columns from 1, up to the current
    ''' counts, are processed. Valid text is stored and can append a trailing row. Invalid text is
    ''' dropped during a paste, and on the trailing row it is cleared from the display.
    ''' </summary>
    Private Sub _variablesGridControl_SaveCellText(ByVal sender As Object, ByVal e As GridCellTextEventArgs)
        Try
            If e.Style.CellIdentity.CellPos.RowNumber >= 3 And _
                e.Style.CellIdentity.CellPos.ColumnNumber >= 1 And _
                e.Style.CellIdentity.CellPos.RowNumber <= Me._variablesGridControl.RowCount And _
                e.Style.CellIdentity.CellPos.ColumnNumber <= Me._variablesGridControl.ColCount Then
                Dim rowIndex As Integer = e.Style.CellIdentity.CellPos.RowNumber
                Dim colIndex As Integer = e.Style.CellIdentity.CellPos.ColumnNumber
                Dim cellText As String = e.Text
                Dim value As Object
                Dim fieldId As String
                ' Cells that receive no text are ignored.
                If cellText Is Nothing Then
                    Exit Sub
                End If
                fieldId = CType(Me._columnFieldMapping.ItemValue(colIndex.ToString), String)
                value = VerifyAndConvertValue(fieldId, cellText)

                If Not value Is Nothing Then
                    StoreCurrentCellValue(value, rowIndex, colIndex)
                    ' This uses the same row-append rule as CurrentCellAcceptedChanges, written as
                    ' one condition: run setup always, development only without user-defined
                    ' fields, and only on the trailing row.
                    If (Not Me._dataAdapter.HasUserDefinedFields Or _
                    _currentViewPurpose = EnterVariablesViewPurpose.RunSetup) AndAlso _
                    rowIndex = Me._variablesGridControl.RowCount Then
                        Me._variablesGridWrapper.AddRowToGridModel()
                        Me._variablesGridControl.Refresh()
                    End If
                    e.Style.CellValue = e.Text
                ElseIf Me._pasteInProcess Then
                    ' do not display and data on paste
                    e.Handled = True
                Else
                    ' this is for display only of what may still be in the cell entered
                    If rowIndex = Me._variablesGridControl.RowCount Then
                        e.Style.CellValue = ""
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Formatted text goes through the same checks as plain text, so both save paths store values
    ''' the same way.
    ''' </summary>
    Private Sub _variablesGridControl_SaveCellFormattedText(ByVal sender As Object, ByVal e As GridCellTextEventArgs)
        Try
            _variablesGridControl_SaveCellText(sender, e)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the typed value for a field, or Nothing to reject the text. A column with no field,
    ''' or text failing the value's BasicValueCheck, is rejected, and the collected error messages
    ''' are not shown. Strings, static-set values and positions pass through unchanged. Booleans
    ''' accept only "True" or "False". Integers and floats are parsed, so "12" becomes 12, and a
    ''' parse failure throws to the caller's handler. An unrecognised value type raises a
    ''' ModelException.
    ''' </summary>
    Private Function VerifyAndConvertValue(ByVal fieldId As String, ByVal value As String) As Object

        Dim valueField As DataClassifierBase
        Dim convertedValue As Object
        Dim errorMessages As New StringBuilder
        Dim valueFieldValue As ValueBase


        If fieldId Is Nothing Then
            Return Nothing
        End If

        valueField = Me._dataAdapter.GetField(fieldId)

        valueFieldValue = valueField.Value

        If Not valueFieldValue.BasicValueCheck(value, errorMessages) Then
            Return Nothing
        End If

        If TypeOf valueFieldValue Is StringValue Then
            convertedValue = value
        ElseIf TypeOf valueFieldValue Is BooleanValue Then
            If value = _TRUE Then
                convertedValue = True
            ElseIf value = _FALSE Then
                convertedValue = False
            Else
                convertedValue = Nothing
            End If
        ElseIf TypeOf valueFieldValue Is IntegerRangeValue Then
            convertedValue = Int32.Parse(value)
        ElseIf TypeOf valueFieldValue Is StringValue Then
            convertedValue = value
        ElseIf TypeOf valueFieldValue Is FloatRangeValue Then
            ' Double.Parse uses the current culture's number format, so the decimal separator that
            ' is accepted follows the system settings.
            convertedValue = [Double].Parse(value)
        ElseIf TypeOf valueFieldValue Is StaticSetValue Then
            convertedValue = value
        ElseIf TypeOf valueFieldValue Is PositionValue Then
            convertedValue = value
        Else
            Throw New ModelException("Unhandled value object type: " & valueField.Value.GetType.ToString)
        End If

        Return convertedValue
    End Function

    ''' <summary>
    ''' Moving to another cell clears the error mark, so only the cell just rejected is ever shown
    ''' in red.
    ''' </summary>
    Private Sub _variablesGridControl_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        _lastInputErrorCell.row = -1
        _lastInputErrorCell.col = -1
    End Sub

#Region "right mouse button context menu"
    ''' <summary>
    ''' On a right click, the current cell is first deactivated without discarding its edit. If that
    ''' fails, both context menu items are disabled. Otherwise the first selection range decides. A
    ''' selection touching header rows, a development block with user-defined fields, or a run-setup
    ''' block without them disables both items. In any other case item 0 is enabled, and item 1 is
    ''' enabled only when the selection does not touch the trailing row.
    ''' </summary>
    Private Sub _variablesGridControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _variablesGridControl.MouseDown
        Try
            Dim colClicked As Integer
            Dim rowClicked As Integer
            Dim topRow As Integer
            Dim bottomRow As Integer
            If e.Button = MouseButtons.Right Then
                If Not Me._variablesGridControl.CurrentCell.Deactivate(False) Then
                    Me._variableGridContextMenu.MenuItems(0).Enabled = False
                    Me._variableGridContextMenu.MenuItems(1).Enabled = False
                    Return
                End If
                Me._variablesGridControl.PointToRowCol(New Point(e.X, e.Y), rowClicked, colClicked)
                If Me._variablesGridControl.Selections.Ranges.Count > 0 Then
                    Dim range As GridRangeInfo
                    range = Me._variablesGridControl.Selections.Ranges(0)
                    topRow = range.Top
                    bottomRow = range.Bottom
                Else
                    topRow = 0
                    bottomRow = 0
                End If
                If topRow = 0 Or bottomRow = 0 Or topRow < Me._firstVariableDataRow Or bottomRow < Me._firstVariableDataRow Then
                    Me._variableGridContextMenu.MenuItems(0).Enabled = False
                    Me._variableGridContextMenu.MenuItems(1).Enabled = False
                ElseIf Me._currentViewPurpose = EnterVariablesViewPurpose.Development And Me._dataAdapter.HasUserDefinedFields Then
                    Me._variableGridContextMenu.MenuItems(0).Enabled = False
                    Me._variableGridContextMenu.MenuItems(1).Enabled = False
                ElseIf Me._currentViewPurpose = EnterVariablesViewPurpose.RunSetup And Not Me._dataAdapter.HasUserDefinedFields Then
                    Me._variableGridContextMenu.MenuItems(0).Enabled = False
                    Me._variableGridContextMenu.MenuItems(1).Enabled = False
                Else
                    ' must have no users defined (ie editable data, or at end of dev file in development, Or run setup in validated block
                    Me._variableGridContextMenu.MenuItems(0).Enabled = True
                    If topRow = Me._variablesGridControl.RowCount Or bottomRow = Me._variablesGridControl.RowCount Then
                        Me._variableGridContextMenu.MenuItems(1).Enabled = False
                    Else
                        Me._variableGridContextMenu.MenuItems(1).Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a row before the top selected row, using the adapter row index, so with
    ''' _firstVariableDataRow 3, row 4 gives InsertRow(1). On the trailing row it appends instead.
    ''' In both cases the grid is then rebuilt from the adapter.
    ''' </summary>
    Private Sub _InsertRowMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _insertRowMenuItem.Click
        Dim topRow As Integer
        Try
            If Me._variablesGridControl.Selections.Ranges.Count = 0 Then
                Exit Sub
            End If
            topRow = Me._variablesGridControl.Selections.Ranges(0).Top
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
        Try
            If topRow < Me._variablesGridControl.RowCount Then
                Me._dataAdapter.InsertRow(topRow - Me._firstVariableDataRow)
                UpdateVariablesGridControl()
            ElseIf topRow = Me._variablesGridControl.RowCount Then
                ' insert at end
                Me._dataAdapter.AddRow()
                UpdateVariablesGridControl()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected rows from the adapter when the selection starts above the trailing row.
    ''' Development removes them without further checks. Run setup requires at least one filled row
    ''' to remain. With rows 3 to 6 filled (RowCount 7), selecting all four gives 4 &lt; 4, which is
    ''' false, so a message is shown instead.
    ''' </summary>
    Private Sub _removeRowMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _removeRowMenuItem.Click
        Dim topRow As Integer
        Dim bottomRow As Integer
        Try
            If Me._variablesGridControl.Selections.Ranges.Count = 0 Then
                Exit Sub
            End If
            topRow = Me._variablesGridControl.Selections.Ranges(0).Top
            bottomRow = Me._variablesGridControl.Selections.Ranges(0).Bottom
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
        Try
            If topRow < Me._variablesGridControl.RowCount Then
                If Me._currentViewPurpose = EnterVariablesViewPurpose.Development Then
                    Me._dataAdapter.RemoveRowRange(topRow - Me._firstVariableDataRow, bottomRow - Me._firstVariableDataRow)
                    UpdateVariablesGridControl()
                ElseIf bottomRow - topRow + 1 < Me._variablesGridControl.RowCount - Me._firstVariableDataRow Then
                    Me._dataAdapter.RemoveRowRange(topRow - Me._firstVariableDataRow, bottomRow - Me._firstVariableDataRow)
                    UpdateVariablesGridControl()
                Else
                    MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _NOT_ALLOWED_TO_REMOVE_ALL_ROWS_MESSAGE)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the editable grid with the per-cycle layout after an insert or remove, and in
    ''' development also the user view. The context menu allows these actions only in cases where
    ''' InitializeVariablesGrid also chooses that layout.
    ''' </summary>
    Private Sub UpdateVariablesGridControl()
        Dim variablesGridControl As GridControl
        variablesGridControl = Me._variablesGridControl
        variablesGridControl.BeginUpdate()
        InitializeVariablesGridShared(_currentViewPurpose, variablesGridControl, Me._dataAdapter)
        PopulateVariableDataGrid(variablesGridControl, Me._dataAdapter)
        If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
            RefreshUserView()
        End If

        Me._variablesGridWrapper.ResizeColumnsToFitContents(0, 0, variablesGridControl.RowCount, variablesGridControl.ColCount, True, True)
        Me._variablesGridWrapper.ResizeRowsToFitContents(0, 0, variablesGridControl.RowCount, variablesGridControl.ColCount, True, True)
        variablesGridControl.EndUpdate()
        variablesGridControl.Refresh()
    End Sub

#End Region

#Region "selection behaviour"

    ''' <summary>
    ''' Marking the clear as handled stops the Delete key from emptying cells. Values change only
    ''' through editing, pasting or the row menu items.
    ''' </summary>
    Private Sub _variablesGridControl_ClearingCells(ByVal sender As Object, ByVal e As GridClearingCellsEventArgs) Handles _variablesGridControl.ClearingCells
        'Prevent deletion of any cell in gird using the Delete key
        Try
            e.Handled = True
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#Region "Clipboard operations"

    ''' <summary>
    ''' Refuses a paste when the clipboard holds no text. Otherwise it counts lines split on line
    ''' feeds, ignoring one trailing empty line, and counts tab-separated columns on the first line.
    ''' In development with user-defined fields, only a single cell may be pasted. For example,
    ''' "a&lt;tab&gt;b" followed by a newline gives 1 row and 2 columns, so it is refused.
    ''' </summary>
    Private Sub _variablesGridControl_ClipboardCanPaste(ByVal sender As Object, ByVal e As GridCutPasteEventArgs) Handles _variablesGridControl.ClipboardCanPaste
        Try
            e.ClipboardFlags = e.ClipboardFlags Or 1024 Or 512
            Dim ido As DataObject = CType(Clipboard.GetDataObject(), DataObject)
            If Not ido.GetDataPresent(DataFormats.Text) Then
                e.Handled = True
                e.Result = False
                Exit Sub
            Else
                Dim lines As String() = CType(ido.GetData(DataFormats.Text), String).Split(ControlChars.Lf)
                Dim rowCount As Integer = lines.GetLength(0)
                If rowCount > 0 AndAlso lines(rowCount - 1).Length = 0 Then
                    rowCount -= 1
                End If
                Dim colCount As Integer = 0
                If rowCount > 0 Then
                    colCount = lines(0).Split(ControlChars.Tab).GetLength(0)
                End If
                If _currentViewPurpose = EnterVariablesViewPurpose.Development And _
                    Me._dataAdapter.HasUserDefinedFields And _
                    Not (colCount = 1 And rowCount = 1) Then
                    e.Handled = True
                    e.Result = False
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks a paste in progress, so SaveCellText drops invalid pasted cells instead of showing
    ''' them.
    ''' </summary>
    Private Sub _variablesGridControl_ClipboardPaste(ByVal sender As Object, ByVal e As GridCutPasteEventArgs) Handles _variablesGridControl.ClipboardPaste
        Try
            Me._pasteInProcess = True
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any cell activation ends the paste mode set by ClipboardPaste.
    ''' </summary>
    Private Sub _variablesGridControl_CurrentCellActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _variablesGridControl.CurrentCellActivated
        Try
            Me._pasteInProcess = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Row and column of the cell last rejected. A value of -1 in both means no cell is marked.
    ''' </summary>
    Private Structure Cell
        Dim row As Integer
        Dim col As Integer
    End Structure

    Private _lastInputErrorCell As Cell

    ''' <summary>
    ''' Derived from HasUserDefinedFields in InitializeVariablesGrid. It is used only in development
    ''' to choose between the constant and per-cycle layouts.
    ''' </summary>
    Private Enum VariableEntryStyle
        ValuesVaryByCycle
        ValuesConstantInBlock
    End Enum


#Region "Constant declaration"
    ''' <summary>
    ''' Names of grid base styles. The standard style is looked up as already present, and the other
    ''' four are created in InitializeGridBaseStyles.
    ''' </summary>
    Private Const STANDARD_STYLE As String = "Standard"
    Private Const STATIC_STYLE As String = "CommandLabel"
    Private Const VARIABLE_CHECKBOX_STYLE As String = "VariableCheckBox"
    Private Const DISABLED_VARIABLE_CHECKBOX_STYLE As String = "DisabledVariableCheckBox"
    Private Const VARIABLE_TEXTBOX_STYLE As String = "VariableTextBox"

    ''' <summary>
    ''' Section and keys passed to MessageManager to fetch or show the view's message texts.
    ''' </summary>
    Private Const _MESSAGE_SECTION As String = "enterVariablesViewMessages"
    Private Const _BLOCK_NOT_CONNECTED_MESSAGE As String = "blockNotConnectedToACycle"
    Private Const _NOT_ALLOWED_TO_REMOVE_ALL_ROWS_MESSAGE As String = "notAllowedToRemoveAllRows"
    Private Const _ENTERED_VALUE_INCORRECT_MESSAGE As String = "enteredValueIncorrects"
    Private Const _ASSAY_STEP_REQUIRES_DATA_MESSAGE As String = "assayStepRequiresData"
    ''' <summary>
    ''' String forms used as checkbox cell values and as the only text accepted for boolean fields.
    ''' They also encode the checklist state, where "True" means developer-defined.
    ''' </summary>
    Private Const _TRUE As String = "True"
    Private Const _FALSE As String = "False"
#End Region

End Class
