' Shows the variable fields of a cycle data adapter in an editable grid. Column headers span
' several levels and are built from the adapter's field tree, and each grid row holds one data
' row. In development mode a second, read-only grid shows the user-defined columns. Initialize
' picks the view purpose and wires the grid; InitializeVariablesGrid then clears it, renders the
' headers, records the column-to-field maps and fills in the values. Cell edits are converted by
' field type and written straight into the adapter, a trailing row marked with an asterisk grows
' the table, and deactivating the grid removes blank rows and rebuilds everything from the
' adapter.
Imports System.ComponentModel
Imports System.Text
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement
Imports Syncfusion.Windows.Forms.Grid

''' <summary>
''' Grid row r maps to adapter row r minus _firstVariableDataRow, and grid column c maps to a field
''' id through the column maps. Both mappings are rebuilt together whenever the headers are rendered
''' again.
''' </summary>
Public Class VariableTable
	''' <summary>
	''' Set when the grid starts a clipboard paste and cleared on the next current-cell activation;
	''' while it is set, SaveCellText marks empty saves on the add row as handled.
	''' </summary>
	Private _pasteInProcess As Boolean
	''' <summary>
	''' Chooses between a multi-row table with a growing add row and a single row of constants;
	''' InitializeVariablesGrid sets it.
	''' </summary>
	Private _variableTypes As VariableEntryStyle
	''' <summary>
	''' Holds the values; the grid only mirrors it, and every accepted edit, insertion or removal
	''' goes to the adapter first.
	''' </summary>
	Private _dataAdapter As CycleDataTableAdapter
	''' <summary>
	''' Field tree from the adapter, ordered by _treeOrder; its depth sets the number of header
	''' levels.
	''' </summary>
	Private _tree As BTree
	''' <summary>
	''' Order passed to GetFieldsAsTree; it is Nothing after Initialize until ColumnOrder is set.
	''' </summary>
	Private _treeOrder As CycleDataTableAdapter.FieldDataOrder
	Private _currentTreeDepth As Integer
	''' <summary>
	''' Maps for the variables grid: field id to column number, and column number as a string to
	''' field id.
	''' </summary>
	Private _fieldColumnMapping, _columnFieldMapping As KeyValueList
	''' <summary>
	''' The same pair of maps for the user-view grid, kept apart so that rebuilding one grid leaves
	''' the other grid's lookups intact.
	''' </summary>
	Private _fieldColumnMappingUserView, _columnFieldMappingUserView As KeyValueList
	''' <summary>
	''' Grid index of the first data row, equal to the tree depth for a non-empty tree. Example:
	''' depth 3 gives 3, so grid row 5 holds adapter row 2.
	''' </summary>
	Private _firstVariableDataRow As Integer
	''' <summary>
	''' Created by Initialize; the data-layout and resize methods all look this wrapper up to act on
	''' the variables grid.
	''' </summary>
	Private WithEvents _variablesGridWrapper As GridWrapper
	''' <summary>
	''' Created only for the Development purpose; RunSetup never sets it.
	''' </summary>
	Private WithEvents _userViewGridWrapper As GridWrapper
	''' <summary>
	''' When true, header row 1 of the variables grid is hidden after the headers are rendered.
	''' </summary>
	Private _hideGrouping As Boolean

	Private _currentViewPurpose As EnterVariablesViewPurpose
	''' <summary>
	''' Decides which fields get columns and which add-row, removal and paste rules apply; changing
	''' it does not rebuild the grid.
	''' </summary>
	Public Property CurrentGUIPurpose() As EnterVariablesViewPurpose
		Get
			Return _currentViewPurpose
		End Get
		Set(ByVal value As EnterVariablesViewPurpose)
			_currentViewPurpose = value
		End Set
	End Property

	''' <summary>
	''' Initialize resets this to Nothing, so set it after Initialize and before
	''' InitializeVariablesGrid for it to shape the header tree.
	''' </summary>
	Public Property ColumnOrder() As CycleDataTableAdapter.FieldDataOrder
		Get
			Return _treeOrder
		End Get
		Set(ByVal value As CycleDataTableAdapter.FieldDataOrder)
			_treeOrder = value
		End Set
	End Property

	''' <summary>
	''' Must run before InitializeVariablesGrid because it creates the grid wrappers the later steps
	''' use. A purpose other than Development and RunSetup creates no wrapper.
	''' </summary>
	Public Sub Initialize(ByVal viewPurpose As EnterVariablesViewPurpose, ByVal hideGrouping As Boolean)
		_currentViewPurpose = viewPurpose
		_treeOrder = Nothing
		_hideGrouping = hideGrouping
		Select Case viewPurpose
			Case EnterVariablesViewPurpose.Development
				InitializeDevelopmentView()
			Case EnterVariablesViewPurpose.RunSetup
				InitializeRunSetupView()
		End Select
	End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

   Private _isDisposed As Boolean = False

#Region "Initialization"

	''' <summary>
	''' Wires both grids: the editable variables grid and the user-view grid that RefreshUserView
	''' fills. InitializeVariablesGrid removes the four handlers added here before it attaches its
	''' full set.
	''' </summary>
	Private Sub InitializeDevelopmentView()
		_variablesGridWrapper = New GridWrapper(_variablesGridControl)
		_userViewGridWrapper = New GridWrapper(_userViewGridControl)

		_variablesGridWrapper.RemoveYellowishColorToneInHeaders()
		_userViewGridWrapper.RemoveYellowishColorToneInHeaders()
		_variablesGridWrapper.SetBackgroundColor(Color.White)
		_userViewGridWrapper.SetBackgroundColor(Color.White)

		AddHandler _variablesGridControl.LostFocus, AddressOf Me._variablesGridControl_LostFocus
		AddHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
		AddHandler _variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
		AddHandler _variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
		' Turns on fill-down for cut and paste, auto-size on double-click and a guard against
		' zero-width columns; the RunSetup view sets the same options.
		_variablesGridWrapper.CutPasteEnableFillDown = True
		_variablesGridWrapper.ColumnsResizeEnableAutoResizeOnDoubleClick = True
		_variablesGridWrapper.ColumnsResizePreventZeroSizeColumns = True
		_variablesGridWrapper.ForceTextOnlyPasteWhenCopyingMultipleCells()
		MemberVariableInitalization()
		' Base styles go on each grid here so that cell typing can later refer to NUMERIC_STYLE
		' and the checkbox strings.
		InitializeGridBaseStyles(_variablesGridWrapper)
		InitializeGridBaseStyles(_userViewGridWrapper)
	End Sub

	''' <summary>
	''' Same wiring as the development view, but for the variables grid only;
	''' UpdateVariablesGridControl calls RefreshUserView only for Development, where the user-view
	''' wrapper exists.
	''' </summary>
	Private Sub InitializeRunSetupView()
		_variablesGridWrapper = New GridWrapper(_variablesGridControl)
		_variablesGridWrapper.RemoveYellowishColorToneInHeaders()

		AddHandler _variablesGridControl.LostFocus, AddressOf Me._variablesGridControl_LostFocus
		AddHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
		AddHandler _variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
		AddHandler _variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
		_variablesGridWrapper.CutPasteEnableFillDown = True
		_variablesGridWrapper.ColumnsResizeEnableAutoResizeOnDoubleClick = True
		_variablesGridWrapper.ColumnsResizePreventZeroSizeColumns = True
		_variablesGridWrapper.ForceTextOnlyPasteWhenCopyingMultipleCells()
		MemberVariableInitalization()
		InitializeGridBaseStyles(_variablesGridWrapper)
	End Sub
	''' <summary>
	''' Initializes the variables grid view.
	''' </summary>
	''' <param name="userLayoutGrid"></param>
	''' <param name="dataAdapter">The data adapter.</param>
	''' <param name="variableTypes"></param>
	Friend Sub InitializeVariablesGrid( _
		 ByVal userLayoutGrid As Boolean, _
		 ByVal dataAdapter As CycleDataTableAdapter, _
			ByVal variableTypes As VariableEntryStyle)

		' The adapter and entry style are stored first because header rendering, cell typing and
		' every edit handler read these fields rather than the parameters.
		_variableTypes = variableTypes
     _dataAdapter = dataAdapter
		' Builds the id-to-FieldData table that VerifyAndConvertValue looks up; a Nothing adapter
		' keeps the previous table.
		InitializeFieldDataCache(dataAdapter)

		Dim grid As GridControl
		If userLayoutGrid Then
			grid = _userViewGridControl
		Else
       grid = _variablesGridControl
		End If

     ' All handlers are detached here and the Vary or Constant path attaches them again, so each
     ' stays subscribed once however often the grid is rebuilt; removing a handler that is not
     ' attached does nothing.
     RemoveHandler _variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
     RemoveHandler _variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
     RemoveHandler _variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
     RemoveHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
     RemoveHandler _variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
     RemoveHandler _variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
     RemoveHandler _variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
     RemoveHandler _variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
     RemoveHandler _variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

     ' RunSetup always uses the multi-row layout, whatever the entry style; only Development
     ' honours ValuesConstantInBlock.
     If _currentViewPurpose = EnterVariablesViewPurpose.RunSetup Then
       InitializeVariablesGridVary(grid, dataAdapter)
     Else
       Select Case (_currentViewPurpose)
         Case EnterVariablesViewPurpose.Development
           Select Case _variableTypes
             Case VariableEntryStyle.ValuesVaryByCycle
               InitializeVariablesGridVary(grid, dataAdapter)
             Case VariableEntryStyle.ValuesConstantInBlock
               InitializeVariablesGridConstant(grid, dataAdapter)
           End Select
         Case Else
           ' Reached for any purpose other than Development or RunSetup; the handlers have already
           ' been detached at this point.
           Throw New DesignerException("Unhandled variable view purpose encountered during variables grid initialization!")
       End Select
     End If

	End Sub
	''' <summary>
	''' Initializes the variable grid with constants, one row only!
	''' </summary>
	''' <param name="grid"></param>
	''' <param name="dataAdapter">The data table builder.</param>
	''' <remarks>Used for cycle sequence and intended to be used with a GridControl.Model which contains
	''' one row. Data adapter should hold only one row.</remarks>
	Private Sub InitializeVariablesGridConstant(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)

		' Resolving the wrapper for the given grid also rejects any grid other than the two this
		' control owns.
		Dim gridWrapper As GridWrapper
		If grid Is _userViewGridControl Then
			gridWrapper = _userViewGridWrapper
		ElseIf grid Is _variablesGridControl Then
			gridWrapper = _variablesGridWrapper
		Else
       Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
		End If

     ' Handlers always go on the variables grid, even when the user-view grid is being built.
     AddHandler _variablesGridControl.LostFocus, AddressOf Me._variablesGridControl_LostFocus
     AddHandler _variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
     AddHandler _variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
     AddHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
     AddHandler _variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
     AddHandler _variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
     AddHandler _variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
     AddHandler _variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
     AddHandler _variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

		' Updates are suspended while the headers, cell types and the single data row are laid
		' out, so the grid repaints once at EndUpdate.
		grid.BeginUpdate()
		InitializeVariablesGridShared(_currentViewPurpose, grid, dataAdapter)
		PopulateVariableDataGridWithConstants(grid, dataAdapter)
		' Only the constant layout calls this; the multi-row layout keeps column 0, where the
		' add-row marker is written.
		gridWrapper.HideDefaultHeaderColumn(True)
		' Auto-sizing runs after the values are in, so widths and heights fit the data as well as
		' the headers.
		gridWrapper.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
		gridWrapper.ResizeRowsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
		grid.EndUpdate()
		grid.Refresh()
	End Sub
	''' <summary>
	''' Initializes the variables grid with dynamic fields. A set of fields whose values vary from 
	''' cycle to cycle.
	''' </summary>
	''' <param name="dataAdapter">The data table builder.</param>
	''' <remarks></remarks>
	Private Sub InitializeVariablesGridVary(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)

		' Same steps as the constant layout, except that every value row is filled in and an add
		' row follows the data.
		Dim gridWrapper As GridWrapper
		If grid Is _userViewGridControl Then
			gridWrapper = _userViewGridWrapper
		ElseIf grid Is _variablesGridControl Then
			gridWrapper = _variablesGridWrapper
		Else
       Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
		End If

     AddHandler _variablesGridControl.LostFocus, AddressOf Me._variablesGridControl_LostFocus
     AddHandler _variablesGridControl.ResizingColumns, AddressOf _variablesGridControl_ResizingColumns
     AddHandler _variablesGridControl.CurrentCellKeyPress, AddressOf _variablesGridControl_CurrentCellKeyPress
     AddHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete
     AddHandler _variablesGridControl.CurrentCellChanged, AddressOf _variablesGridControl_CurrentCellChanged
     AddHandler _variablesGridControl.SaveCellFormattedText, AddressOf _variablesGridControl_SaveCellFormattedText
     AddHandler _variablesGridControl.SaveCellText, AddressOf _variablesGridControl_SaveCellText
     AddHandler _variablesGridControl.PrepareViewStyleInfo, AddressOf _variablesGridControl_PrepareViewStyleInfo
     AddHandler _variablesGridControl.CurrentCellAcceptedChanges, AddressOf _variablesGridControl_CurrentCellAcceptedChanges

		grid.BeginUpdate()
		InitializeVariablesGridShared(_currentViewPurpose, grid, dataAdapter)
		' PopulateVariableDataGrid grows RowCount to fit the longest value list, so resizing must
		' come after it.
		PopulateVariableDataGrid(grid, dataAdapter)
		gridWrapper.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
		gridWrapper.ResizeRowsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
		grid.EndUpdate()
		grid.Refresh()
	End Sub

	''' <summary>
	''' Resets the grid to empty and lays out the headers, the column maps, the first data row and
	''' the per-column cell types. The tree and cell types are read from _dataAdapter rather than
	''' the parameter, so _dataAdapter must already be set.
	''' </summary>
	Private Sub InitializeVariablesGridShared(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)
		Dim gridWrapper As GridWrapper
		If grid Is _userViewGridControl Then
			gridWrapper = _userViewGridWrapper
		ElseIf grid Is _variablesGridControl Then
			gridWrapper = _variablesGridWrapper
		Else
       Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
		End If

		' The tree depth becomes the number of header levels; RenderHeaders and the column-resize
		' handler also read _currentTreeDepth.
		_tree = _dataAdapter.GetFieldsAsTree(_treeOrder)
		_currentTreeDepth = _tree.Depth

		' Only the maps of the grid being built are replaced.
		If Not grid Is _userViewGridControl Then
			_fieldColumnMapping = New KeyValueList
			_columnFieldMapping = New KeyValueList
		Else
			_fieldColumnMappingUserView = New KeyValueList
			_columnFieldMappingUserView = New KeyValueList
		End If

		gridWrapper.SetResizeOptionNone(True, False)
		' Counts and header counts go to zero so that no rows or columns from an earlier field set
		' remain before the headers are rendered again.
		grid.ColCount = 0
		grid.RowCount = 0
		grid.Cols.HeaderCount = 0
		grid.Rows.HeaderCount = 0
		grid.Cols.Hidden(0) = False
		grid.WantTabKey = False

		' This method renders the standard grid headers for the first (zero) table to _tableGridControl
		RenderHeaders(currentViewPurpose, _tree, grid, dataAdapter)
		' Hides header row 1 on the variables grid, whichever grid is being built.
		If _hideGrouping Then _variablesGridWrapper.HiddenRow(1, True)

		gridWrapper.AllowResizeColumnsInsideGrid()

		' add one row for the variable data grid
		grid.RowCount += 1
		_firstVariableDataRow = grid.RowCount

		gridWrapper.FreezeHeaderRows()
		' Enter moves to the next cell to the right rather than down.
		gridWrapper.SetEnterKeyBehaviour(GridDirectionType.Right)
		' hides the special caret brush - normal brush is still visible.
		grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.Solid
		gridWrapper.RemoveYellowishColorToneInHeaders()

		gridWrapper.SetWrapRow()
		grid.ResizeRowsBehavior = GridResizeCellsBehavior.None
		grid.CurrentCell.MoveTo(3, 1)
		gridWrapper.UsedMouseButtonsForCellSelection = MouseButtons.Left
		' Cell types need the column maps that RenderHeaders has just filled.
		InitializeVariableDataGridCellTypes(grid, _dataAdapter)
	End Sub

	''' <summary>
	''' Gives each mapped column an editor that matches its field's value type: an exclusive combo
	''' box, a checkbox, right-aligned numeric text, or plain text.
	''' </summary>
	Private Sub InitializeVariableDataGridCellTypes(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)

		Dim gridWrapper As GridWrapper
		If grid Is _userViewGridControl Then
			gridWrapper = _userViewGridWrapper
		ElseIf grid Is _variablesGridControl Then
			gridWrapper = _variablesGridWrapper
		Else
       'grid is neither view nor table grid -> throw new exception
       Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
		End If


		Dim fields As KeyValueList = dataAdapter.CreateFields()

		Dim de, de2 As DictionaryEntry
		Dim field As FieldData
		Dim columnNumber As Integer
		Dim obj As Object
		For Each de In fields
			If TypeOf de.Value Is FieldData Then
				field = CType(de.Value, FieldData)
				If grid Is _userViewGridControl Then
					obj = _fieldColumnMappingUserView.ItemValue(field.Id)
				Else
					obj = _fieldColumnMapping.ItemValue(field.Id)
				End If
				' CInt of Nothing yields 0, so the Nothing check below is what tells an unmapped
				' field apart from column 0.
				columnNumber = CInt(obj)

				If Not obj Is Nothing And columnNumber > -1 Then
					If TypeOf field.Value Is StaticSetValue Then
						gridWrapper.SetColumnCellType(columnNumber, GridCellType.ComboBoxCell)
						' An exclusive drop-down accepts only entries from its choice list, which
						' the loop below fills with the keys of AvailableValues.
						grid.ColStyles(columnNumber).DropDownStyle = GridDropDownStyle.Exclusive
             Dim collection As New System.Collections.Specialized.StringCollection
             grid.ColStyles(columnNumber).ChoiceList = collection
						grid.ColStyles(columnNumber).ChoiceList.Clear()

						For Each de2 In CType(field.Value, StaticSetValue).AvailableValues
							grid.ColStyles(columnNumber).ChoiceList.Add(CStr(de2.Key))
						Next
					ElseIf TypeOf field.Value Is BooleanValue Then
						gridWrapper.SetColumnCellType(columnNumber, GridCellType.CheckBoxCell)
						' Checkbox cells store the True and False constant strings, the same
						' strings VerifyAndConvertValue turns into Boolean.
						gridWrapper.SetCheckBoxOptions(_TRUE, _FALSE, "", False)
					ElseIf TypeOf field.Value Is IntegerRangeValue Or TypeOf field.Value Is FloatRangeValue Then
						' Range fields use the numeric base style, which right-aligns the text but
						' keeps a text-box editor.
						grid.ColStyles(columnNumber).BaseStyle = Me.NUMERIC_STYLE
					Else
						gridWrapper.SetColumnCellType(columnNumber, GridCellType.TextBoxCell)
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Writes every field's value list into its column, starting at _firstVariableDataRow, and
	''' grows RowCount to fit the longest list. Example: with first data row 3 and a field with 4
	''' values, RowCount becomes 7 and rows 3 to 6 are filled, so row 7 takes the add-row marker.
	''' </summary>
	Private Sub PopulateVariableDataGrid(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)

		Dim fields As KeyValueList = dataAdapter.CreateFields()
		Dim de As DictionaryEntry
		Dim field As FieldData
		Dim columnNumber As Integer
		Dim data As ArrayList
		Dim neededRowCount As Integer

		For Each de In fields
			If TypeOf de.Value Is FieldData Then
				field = CType(de.Value, FieldData)
				data = dataAdapter.GetVariableValues(field.id)
				neededRowCount = _firstVariableDataRow + data.Count
				If grid.RowCount < neededRowCount Then grid.RowCount = neededRowCount

				' Always uses the variables-grid map, so this fills columns only as laid out on
				' _variablesGridControl.
				Dim obj As Object = _fieldColumnMapping.ItemValue(field.id)
				columnNumber = CInt(obj)
				If Not obj Is Nothing And columnNumber > -1 Then
					Dim currentRow As Integer
					For currentRow = 0 To data.Count - 1
						grid.Model(_firstVariableDataRow + currentRow, columnNumber).Text = CStr(data(currentRow))
					Next
				End If
			End If
		Next

		' append an extra add-row 
		_variablesGridControl(grid.RowCount, 0).Text = Me._ADD_ROW_TEXT
	End Sub

	''' <summary>
	''' Writes only the first value of each field into the single data row; a field with no values
	''' leaves its cell untouched.
	''' </summary>
	Private Sub PopulateVariableDataGridWithConstants(ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter)

		Dim fields As KeyValueList = dataAdapter.CreateFields()
		Dim de As DictionaryEntry
		Dim field As FieldData
		Dim columnNumber As Integer
		Dim data As ArrayList

		For Each de In fields
			If TypeOf de.Value Is FieldData Then
				field = CType(de.Value, FieldData)
				data = dataAdapter.GetVariableValues(field.id)

				Dim obj As Object
				If grid Is _userViewGridControl Then
					obj = _fieldColumnMappingUserView.ItemValue(field.Id)
				Else
					obj = _fieldColumnMapping.ItemValue(field.id)
				End If
				columnNumber = CInt(obj)
				If Not obj Is Nothing And columnNumber > -1 Then
					If data.Count >= 1 Then
             ' A failed cell write is shown to the user, and the loop goes on with the next field.
             Try
               grid.Model(_firstVariableDataRow, columnNumber).Text = CStr(data(0))
             Catch ex As Exception
               ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
             End Try
           End If
         End If

			End If
		Next

	End Sub

   ''' <summary>
   ''' Sizes the header area from the tree depth and renders the tree from its root, returning the
   ''' last column number used. An empty tree leaves an empty grid and returns 0.
   ''' </summary>
   Private Function RenderHeaders(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter) As Integer

     If tree.Depth = 0 Then
       grid.RowCount = 0
       grid.ColCount = 0
       Return 0
     Else
       ' InitializeVariablesGridShared has just reset HeaderCount to 0, so for any non-empty tree
       ' this sets depth minus one header rows.
       If grid.Rows.HeaderCount < _currentTreeDepth Then
         grid.Rows.HeaderCount = _currentTreeDepth - 1
         grid.RowCount = _currentTreeDepth - 1 ' =rowCount - 1 required because last row for variable data is added later
       End If
       Return RenderHeaders(currentViewPurpose, tree, tree.RootNode, grid, dataAdapter, 0)
     End If

   End Function

	''' <summary>
	''' Walks the tree depth-first. Children come first, so a group node knows how many columns its
	''' subtree produced before it draws its spanning header; the next sibling then continues from
	''' the last column used. colCount is the last column used before this node.
	''' </summary>
	Private Function RenderHeaders(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal node As IBTreeNode, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter, ByVal colCount As Integer) As Integer
		Dim gridWrapper As GridWrapper
		Dim assayStepName As String = Nothing

		If grid Is _userViewGridControl Then
			gridWrapper = _userViewGridWrapper
		ElseIf grid Is _variablesGridControl Then
			gridWrapper = _variablesGridWrapper
		Else
       Throw New DesignerException("EnterVariablesView: Unknown grid passed as argument: " & grid.Name)
		End If

		Dim newColumNumber As Integer = colCount
		Dim currentNodeLevel As Integer = tree.NodeDepth(node)

		If Not node.Child Is Nothing Then newColumNumber = RenderHeaders(currentViewPurpose, tree, node.Child, grid, dataAdapter, newColumNumber)

		If TypeOf node.Value Is FieldData Then
			newColumNumber = RenderHeaderFieldCell(currentViewPurpose, tree, node, grid, dataAdapter, newColumNumber)
		End If

		' Render assay step headers
		If Not (TypeOf node.value Is FieldData) And colCount < newColumNumber Then
			' Level-1 nodes get the command's name identifier appended to their value; if the
			' lookup fails, the name stays Nothing and only the value and a space are shown.
			If currentNodeLevel = 1 Then
				Try
					assayStepName = MethodManager.Instance.FetchCycleAdapter(dataAdapter.CycleId).GetCommand(node.Key).NameIdentifier.ToString()
				Catch ex As Exception
					' ignore exception and just use the assay step related number.
				End Try
         gridWrapper.SetCoveredCell(currentNodeLevel - 1, colCount + 1, currentNodeLevel - 1, newColumNumber, CStr(node.Value) & " " & assayStepName)
       Else
         gridWrapper.SetCoveredCell(currentNodeLevel - 1, colCount + 1, currentNodeLevel - 1, newColumNumber, CStr(node.Value))
			End If
		End If

		' Siblings continue numbering after the last column of this subtree.
		If Not node.NextSibling Is Nothing Then newColumNumber = RenderHeaders(currentViewPurpose, tree, node.NextSibling, grid, dataAdapter, newColumNumber)
		Return newColumNumber
	End Function

	''' <summary>
	''' Adds a column only for a variable field that belongs to the current purpose: Development
	''' shows fields that are not user-defined, RunSetup shows user-defined ones. Any other node
	''' returns colCount unchanged and adds no column.
	''' </summary>
	Private Function RenderHeaderFieldCell(ByVal currentViewPurpose As EnterVariablesViewPurpose, ByVal tree As BTree, ByVal node As IBTreeNode, ByVal grid As GridControl, ByVal dataAdapter As CycleDataTableAdapter, ByVal colCount As Integer) As Integer
		Dim newColumNumber As Integer = colCount
		If CType(node.Value, FieldData).IsVariable Then
			' And binds more tightly than Or, so this reads as (Development and not user-defined)
			' or (RunSetup and user-defined).
			If currentViewPurpose = EnterVariablesViewPurpose.Development And _
				Not dataAdapter.IsUserDefined(CType(node.Value, FieldData).Id) Or _
				currentViewPurpose = EnterVariablesViewPurpose.RunSetup And dataAdapter.IsUserDefined(CType(node.value, FieldData).Id) Then

				Dim currentNodeLevel As Integer = tree.NodeDepth(node)
				' add column
				newColumNumber = colCount + 1
				grid.ColCount += 1

				Dim concentrationUnit As String
				' Concentration and molecule-weight fields get the method's unit setting appended
				' in parentheses to their header text.
				If CType(node.value, FieldData).DynamicDataDescriptor.TypeOfData = DynamicDataType.Concentration OrElse CType(node.value, FieldData).DynamicDataDescriptor.TypeOfData = DynamicDataType.GenericConcentration Then
					concentrationUnit = " (" & MethodManager.Instance.MethodSettingConcentrationUnitValue & ")"
				ElseIf CType(node.value, FieldData).DynamicDataDescriptor.TypeOfData = DynamicDataType.MoleculeWeight Then
					concentrationUnit = " (" & MethodManager.Instance.MethodSettingMoleculeWeightUnitValue & ")"
				Else
					concentrationUnit = ""
				End If
				' The header text goes on the row of the field's own tree level, so fields at
				' different depths land on different header rows.
				grid.Item(currentNodeLevel - 1, newColumNumber).Text = CType(node.value, FieldData).UiText & concentrationUnit
				' The maps must be filled here, since cell typing, population and every edit
				' handler find fields only through them.
				StoreColumnFieldMapping(newColumNumber, node.Key, grid)
			Else
				newColumNumber = colCount
			End If
		End If
		Return newColumNumber
	End Function

	''' <summary>
	''' Keys the column-to-field map by the column number as a string, because every lookup passes
	''' the column's ToString.
	''' </summary>
	Private Sub StoreColumnFieldMapping(ByVal column As Integer, ByVal fieldId As String, ByVal grid As GridControl)
		If Not grid Is _userViewGridControl Then
			_fieldColumnMapping.Add(fieldId, column)
			_columnFieldMapping.Add(column.ToString(), fieldId)
		Else
			_fieldColumnMappingUserView.Add(fieldId, column)
			_columnFieldMappingUserView.Add(column.ToString(), fieldId)
		End If
	End Sub

	''' <summary>
	''' Rebuilds the user-view grid's headers and maps under the RunSetup rule, so it shows the
	''' user-defined columns, then makes it read-only again. It lays out the headers and an empty
	''' data row but fills in no values.
	''' </summary>
	Private Sub RefreshUserView()
		_userViewGridControl.BeginUpdate()
		' ReadOnly is lifted while the layout is rebuilt and restored afterwards.
		_userViewGridControl.ReadOnly = False
		InitializeVariablesGridShared(EnterVariablesViewPurpose.RunSetup, _userViewGridControl, _dataAdapter)
		_userViewGridWrapper.ResizeColumnsToFitContents(0, 0, _userViewGridControl.RowCount, _userViewGridControl.ColCount, True, True)
		_userViewGridWrapper.ResizeRowsToFitContents(0, 0, _userViewGridControl.RowCount, _userViewGridControl.ColCount, True, True)
		_userViewGridControl.ReadOnly = True
		_userViewGridControl.EndUpdate()
	End Sub

	''' <summary>
	''' Registers the named base styles both grids use: the standard and numeric text styles, the
	''' column-header settings, and the static, checkbox and highlighted text-box styles. It is
	''' Shared because it works only through the wrapper passed in.
	''' </summary>
	Private Shared Sub InitializeGridBaseStyles(ByVal gridWrapperItem As GridWrapper)
		gridWrapperItem.SetCheckBoxOptions(_TRUE, _FALSE, "", False)
		gridWrapperItem.SetBaseStyleTextColor(STANDARD_STYLE, Color.Black)
		gridWrapperItem.SetBaseStyleBackColor(STANDARD_STYLE, Color.White)
		gridWrapperItem.SetBaseStyleAutosize(STANDARD_STYLE, True)
		gridWrapperItem.SetBaseStyleWrapText(STANDARD_STYLE, True)
		gridWrapperItem.SetBaseStyleEnabled(STANDARD_STYLE, True)
		gridWrapperItem.SetBaseStyleCellBorders(STANDARD_STYLE, GridBorderStyle.Solid)
		gridWrapperItem.SetBaseStyleCellType(STANDARD_STYLE, GridCellType.TextBoxCell)

		gridWrapperItem.SetBaseStyleTextColor(NUMERIC_STYLE, Color.Black)
		gridWrapperItem.SetBaseStyleBackColor(NUMERIC_STYLE, Color.White)
		gridWrapperItem.SetBaseStyleAutosize(NUMERIC_STYLE, True)
		gridWrapperItem.SetBaseStyleWrapText(NUMERIC_STYLE, True)
		gridWrapperItem.SetBaseStyleEnabled(NUMERIC_STYLE, True)
		gridWrapperItem.SetBaseStyleCellBorders(NUMERIC_STYLE, GridBorderStyle.Solid)
		gridWrapperItem.SetBaseStyleCellType(NUMERIC_STYLE, GridCellType.TextBoxCell)
		gridWrapperItem.SetBaseStyleHorizontalAlignment(NUMERIC_STYLE, GridHorizontalAlignment.Right)

		' Stlye for grades - controls column header settings
		gridWrapperItem.SetBaseStyleTextColor("Column Header", Color.Black)
		gridWrapperItem.SetBaseStyleTextAlignment("Column Header", GridTextAlign.MiddleLeft)
		gridWrapperItem.SetBaseStyleReadOnly("Column Header", True)

		' Header cells do not wrap, unlike data cells.
		gridWrapperItem.SetBaseStyleWrapText("Header", False)

		With gridWrapperItem
			' These four styles are created before they are configured; Standard, Numeric, Column
			' Header and Header are configured here without a CreateBaseStyle call.
			.CreateBaseStyle(STATIC_STYLE)
			.SetBaseStyleBackColor(STATIC_STYLE, Color.White)
			.SetBaseStyleTextColor(STATIC_STYLE, Color.Black)
			.SetBaseStyleAutosize(STATIC_STYLE, True)
			.SetBaseStyleWrapText(STATIC_STYLE, True)
			.SetBaseStyleReadOnly(STATIC_STYLE, True)
			.SetBaseStyleEnabled(STATIC_STYLE, False)
			.SetBaseStyleCellBorders(STATIC_STYLE, GridBorderStyle.SolidLightBorder)
			.SetBaseStyleCellType(STATIC_STYLE, GridCellType.StaticCell)

			.CreateBaseStyle(VARIABLE_CHECKBOX_STYLE)
			.SetBaseStyleCellType(VARIABLE_CHECKBOX_STYLE, GridCellType.CheckBoxCell)
			.SetBaseStyleEnabled(VARIABLE_CHECKBOX_STYLE, True)
			.SetBaseStyleReadOnly(VARIABLE_CHECKBOX_STYLE, False)
			.SetBaseStyleCheckBoxTristate(VARIABLE_CHECKBOX_STYLE, False)
			.SetBaseStyleVerticalAlignment(VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)
			' An unchecked box defaults to the False string.
			.SetBaseStyleCheckBoxDefaultValue(VARIABLE_CHECKBOX_STYLE, _FALSE)
			.SetBaseStyleHorizontalAlignment(VARIABLE_CHECKBOX_STYLE, GridHorizontalAlignment.Center)

			.CreateBaseStyle(DISABLED_VARIABLE_CHECKBOX_STYLE)
			.SetBaseStyleCellType(DISABLED_VARIABLE_CHECKBOX_STYLE, GridCellType.CheckBoxCell)
			.SetBaseStyleEnabled(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
			.SetBaseStyleReadOnly(DISABLED_VARIABLE_CHECKBOX_STYLE, True)
			.SetBaseStyleCheckBoxTristate(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
			.SetBaseStyleVerticalAlignment(DISABLED_VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)

			.CreateBaseStyle(VARIABLE_TEXTBOX_STYLE)
			.SetBaseStyleCellType(VARIABLE_TEXTBOX_STYLE, GridCellType.TextBoxCell)
			.SetBaseStyleEnabled(VARIABLE_TEXTBOX_STYLE, True)
			.SetBaseStyleBackColor(VARIABLE_TEXTBOX_STYLE, Color.LightYellow)
			.SetBaseStyleCellBorders(VARIABLE_TEXTBOX_STYLE, GridBorderStyle.SolidDarkBorder)
			.DisableDragNDrop()
		End With
	End Sub

	Private Shared Sub MemberVariableInitalization()
   End Sub

#End Region

#Region "Field Data Handling"

	''' <summary>
	''' Turns grid coordinates into an adapter row and field id and writes the value there; a
	''' failure is shown in a dialog. Example: with first data row 3, cell (5, 2) updates adapter
	''' row 2 of the field mapped to column 2.
	''' </summary>
	Private Sub StoreCurrentCellValue(ByVal value As Object, ByVal row As Integer, ByVal col As Integer)
		Dim variableRow As Integer = row - _firstVariableDataRow
		Dim variableId As String = CStr(_columnFieldMapping.ItemValue(col.ToString))
		Try
			_dataAdapter.UpdateVariableValue(variableRow, variableId, value)
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
	End Sub

   ''' <summary>
   ''' Field id to FieldData, built from the adapter; VerifyAndConvertValue expects every mapped
   ''' field id to be in it.
   ''' </summary>
   Private _fieldDataCache As System.Collections.Hashtable
   Private Sub InitializeFieldDataCache(ByVal dataAdapter As CycleDataTableAdapter)
     If Not dataAdapter Is Nothing Then
       _fieldDataCache = dataAdapter.CreateFieldsTable()
     End If
   End Sub


#End Region

#Region "Grid control event handlers"

   ''' <summary>
   ''' Leaving the grid drops the spreadsheet-style frame and commits the pending edit; a failed
   ''' commit is reported as an incorrect entered value.
   ''' </summary>
   Private Sub _variablesGridControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
     Try
       _variablesGridControl.ExcelLikeCurrentCell = False
       _variablesGridControl.ExcelLikeSelectionFrame = False
       _variablesGridControl.EndEdit()
     Catch ex As Exception
       MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _ENTERED_VALUE_INCORRECT_MESSAGE)
     End Try
   End Sub
   ''' <summary>
   ''' Restores the spreadsheet-style frame removed on LostFocus and makes a click on the text start
   ''' editing.
   ''' </summary>
   Private Sub _variablesGridControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _variablesGridControl.GotFocus
     Try
       _variablesGridControl.ActivateCurrentCellBehavior = GridCellActivateAction.ClickOnTextEdit
       _variablesGridControl.ExcelLikeCurrentCell = True
       _variablesGridControl.ExcelLikeSelectionFrame = True
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' A double-click auto-size goes ahead only when the pointer is on a cell whose row is no lower
   ''' than _currentTreeDepth. With depth 3, a double-click on row 4 or outside any cell is
   ''' cancelled.
   ''' </summary>
   Private Sub _variablesGridControl_ResizingColumns(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridResizingColumnsEventArgs)
     Try
       If e.Reason = GridResizeCellsReason.MouseDoubleClick Then
         Dim pt As Point = Control.MousePosition
         Dim p As Point = _variablesGridControl.PointToClient(pt)
         Dim r As GridRangeInfo = _variablesGridControl.PointToRangeInfo(p)
         If r.IsEmpty OrElse r.Top > _currentTreeDepth Then
           e.Cancel = True
         End If
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   Private Sub _variablesGridControl_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
     Try
       Dim retVal As Boolean = e.KeyChar = ChrW(8) Or e.KeyChar = vbTab Or e.KeyChar = vbCr
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' The control starts with only the variables grid shown; the user-view grid and its panel stay
   ''' hidden and disabled.
   ''' </summary>
   Private Sub VariableTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
     Try
       _variablesGridControl.Enabled = True
       _variablesGridControl.Visible = True

       _userViewGridControl.Enabled = False
       _userViewGridControl.Visible = False
       _userViewPanel.Enabled = False
       _userViewPanel.Visible = False

       Me._variablesGridControl.SelectCellsMouseButtonsMask = MouseButtons.Left
       Dim toolTipString As String = "Use right mouse button for more editing options."
       ' The tooltip is set only when it differs, so repeated loads leave it as it is.
       If Not (_toolTip.GetToolTip(_variablesGridControl) = toolTipString) Then
         _toolTip.SetToolTip(_variablesGridControl, toolTipString)
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

#Region " grid row removal and insertion "


   ''' <summary>
   ''' Throws away the grid content and rebuilds it from the adapter with the stored entry style,
   ''' then refreshes the user view in Development. Does nothing until InitializeVariablesGrid has
   ''' supplied an adapter.
   ''' </summary>
   Friend Sub UpdateVariablesGridControl()
     Dim grid As GridControl = _variablesGridControl
     If Not _dataAdapter Is Nothing Then
       grid.BeginUpdate()

       If _variableTypes = VariableEntryStyle.ValuesVaryByCycle Then
         InitializeVariablesGrid(False, _dataAdapter, VariableEntryStyle.ValuesVaryByCycle)
         PopulateVariableDataGrid(grid, _dataAdapter)
       Else
         InitializeVariablesGrid(False, _dataAdapter, VariableEntryStyle.ValuesConstantInBlock)
         PopulateVariableDataGridWithConstants(grid, _dataAdapter)
       End If
       ' Keeps the user-view grid's columns in step with the variables grid after every rebuild.
       If _currentViewPurpose = EnterVariablesViewPurpose.Development Then RefreshUserView()

       _variablesGridWrapper.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
       _variablesGridWrapper.ResizeRowsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)
       grid.EndUpdate()
       grid.Refresh()
     End If
   End Sub

   ''' <summary>
   ''' Removes from the adapter each data row whose grid cells are all blank, walking grid rows from
   ''' the first data row up to but not including the add row. rowsDeleted shifts later indexes:
   ''' after one removal, grid row i maps to adapter row i minus the first data row minus 1.
   ''' </summary>
   Private Sub RemoveEmptyRows()
     Dim sb As StringBuilder
     Dim rowsDeleted As Integer = 0

     Dim fieldId As String

     Dim sb2 As StringBuilder
     Dim nextNonEmptyRow As Integer = -1
     Dim oldRowNumber As Integer

     For i As Integer = _firstVariableDataRow To _variablesGridControl.RowCount - 1
       'if empty rows are deleted from within the table then the values stored behind the deleted
       'row need to be diverted to the previous position in the data table
       If i = nextNonEmptyRow Then
         For j As Integer = 1 To _dataAdapter.ColumnCount
           fieldId = CType(_columnFieldMapping.ItemValue(j.ToString), String)

           If _dataAdapter.IsUserDefined(fieldId) Then
             _dataAdapter.UpdateVariableValue(oldRowNumber, fieldId, _dataAdapter.GetVariableValue(fieldId, i - _firstVariableDataRow - rowsDeleted))
           End If
         Next
         _dataAdapter.RemoveRow(i - _firstVariableDataRow - rowsDeleted)
         rowsDeleted += 1

         nextNonEmptyRow = -1
       End If
       sb = New StringBuilder

       ' A row counts as blank when the joined text of columns 1 to ColCount trims to nothing.
       For j As Integer = 1 To _variablesGridControl.ColCount
         sb.Append(_variablesGridControl.Item(i, j).Text)
       Next

       If String.IsNullOrEmpty(sb.ToString.Trim) Then
         ' In RunSetup with both developer- and user-defined fields, the first data row is never
         ' removed; only its user-defined values are cleared or replaced.
         If _currentViewPurpose = EnterVariablesViewPurpose.RunSetup AndAlso _dataAdapter.HasDeveloperDefinedFields AndAlso _dataAdapter.HasUserDefinedFields Then
           If i = _firstVariableDataRow Then
             If _dataAdapter.RowCount = 1 Then
               For j As Integer = 1 To _dataAdapter.ColumnCount
                 fieldId = CType(_columnFieldMapping.ItemValue(j.ToString), String)
                 If _dataAdapter.IsUserDefined(fieldId) Then
                   _dataAdapter.UpdateVariableValue(i - _firstVariableDataRow, fieldId, "")
                 End If
               Next
             Else
               nextNonEmptyRow = -1
               oldRowNumber = i - _firstVariableDataRow

               ' Looks for the first non-blank row below. Example: first data row 3, rows 3 and 4
               ' blank, row 5 filled. Row 4 is removed as adapter row 1; then at row 5, adapter
               ' row 1 (5 minus 3 minus 1) gives its user values to row 0 and is removed.
               For k As Integer = _firstVariableDataRow + 1 To _variablesGridControl.RowCount - 1
                 sb2 = New StringBuilder
                 For j As Integer = 1 To _variablesGridControl.ColCount
                   sb2.Append(_variablesGridControl.Item(k, j).Text)
                 Next
                 If Not (String.IsNullOrEmpty(sb2.ToString.Trim)) Then
                   nextNonEmptyRow = k
                   Exit For
                 End If
               Next
               ' With no non-blank row below, the first row is kept and its user-defined values
               ' are emptied.
               If nextNonEmptyRow = -1 Then
                 For j As Integer = 1 To _dataAdapter.ColumnCount
                   fieldId = CType(_columnFieldMapping.ItemValue(j.ToString), String)
                   If _dataAdapter.IsUserDefined(fieldId) Then
                     _dataAdapter.UpdateVariableValue(i - _firstVariableDataRow, fieldId, "")
                   End If
                 Next
               End If
             End If
           Else
             _dataAdapter.RemoveRow(i - _firstVariableDataRow - rowsDeleted)
             rowsDeleted += 1
           End If
         Else
           ' Every other blank row is removed outright, at its index adjusted for earlier
           ' removals.
           _dataAdapter.RemoveRow(i - _firstVariableDataRow - rowsDeleted)
           rowsDeleted += 1
         End If
       End If
     Next
   End Sub

#End Region

   ''' <summary>
   ''' When an edit ends, rewrites the cell with the value the adapter now holds, so the grid shows
   ''' the stored form, such as trimmed text, rather than what was typed. The add row at RowCount is
   ''' blanked, except in a Development constant table, whose single data row sits at RowCount.
   ''' Header rows are skipped.
   ''' </summary>
   Private Sub _variablesGridControl_CurrentCellEditingComplete(ByVal sender As Object, ByVal e As System.EventArgs)
     Try
       Dim currentRowIndex As Integer = _variablesGridControl.CurrentCell.RowIndex
       Dim currentColumnIndex As Integer = _variablesGridControl.CurrentCell.ColIndex

       Dim rowNumber As Integer = currentRowIndex - _firstVariableDataRow
       Dim fieldId As String = CType(_columnFieldMapping.ItemValue(currentColumnIndex.ToString), String)

       Dim value As Object
       If rowNumber >= 0 Then
         If _variableTypes = VariableEntryStyle.ValuesConstantInBlock And _currentViewPurpose = EnterVariablesViewPurpose.Development Then
           If currentRowIndex <= _variablesGridControl.RowCount Then
             value = _dataAdapter.GetVariableValue(fieldId, rowNumber)
           Else
             value = Nothing
           End If
         Else
           If currentRowIndex < _variablesGridControl.RowCount Then
             value = _dataAdapter.GetVariableValue(fieldId, rowNumber)
           Else
             value = Nothing
           End If
         End If

         If Not value Is Nothing Then
           _variablesGridControl.Item(currentRowIndex, currentColumnIndex).Text = CStr(value)
         Else
           _variablesGridControl.Item(currentRowIndex, currentColumnIndex).Text = ""
         End If
         ' Clears the remembered error cell; -1 in both coordinates means none.
         _lastInputErrorCell.row = -1
         _lastInputErrorCell.col = -1
       End If

     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub


   ''' <summary>
   ''' Converts the accepted text by the field's type and writes it into the adapter; text that
   ''' fails conversion is stored as typed. A non-empty entry in the add row appends a grid row and
   ''' moves the asterisk marker down to it.
   ''' </summary>
   Private Sub _variablesGridControl_CurrentCellAcceptedChanges(ByVal sender As Object, ByVal e As CancelEventArgs)
     Try
       Dim currentRowIndex As Integer = _variablesGridControl.CurrentCell.RowIndex
       Dim currentColumnIndex As Integer = _variablesGridControl.CurrentCell.ColIndex

       Dim gridText As String = _variablesGridControl.Item(currentRowIndex, currentColumnIndex).Text
       ' An empty add row in a varying table holds no value, so nothing is stored and no row is
       ' added.
       If currentRowIndex = _variablesGridControl.RowCount And gridText = "" And Not (_variableTypes = VariableEntryStyle.ValuesConstantInBlock) Then
         Exit Sub
       End If

       'Retrieve the mapping between the column number and the field id
       Dim fieldId As String = CType(_columnFieldMapping.ItemValue(currentColumnIndex.ToString), String)

       'Try to convert the entered value into the matching data object.
       Dim currentValue As Object
       ' Nothing means the text failed the field check or was empty. Storing the raw text keeps it
       ' in the adapter, and PrepareViewStyleInfo paints such text red.
       currentValue = VerifyAndConvertValue(fieldId, gridText)
       If currentValue Is Nothing Then
         currentValue = gridText
       End If

       'Try to store the new value in the dataadapter
       StoreCurrentCellValue(currentValue, currentRowIndex, currentColumnIndex)

       If Not gridText = "" Then
         Select Case _currentViewPurpose
           Case EnterVariablesViewPurpose.Development
             'Add a new invisible row to the grid model if
             'there is no such row yet and the table is a
             'varying table. The check if the row is the last
             'grid row is done to guarantee that the arriving
             'cell is always the same when clicking the first
             'addRow cell (when a new row is added).
             If _variableTypes = VariableEntryStyle.ValuesVaryByCycle AndAlso currentRowIndex = _variablesGridControl.RowCount Then
               ' The new model row becomes the add row; the marker moves to it and is cleared from
               ' the row just filled.
               _variablesGridWrapper.AddRowToGridModel()
               _variablesGridControl.Item(_variablesGridControl.RowCount, 0).Text = _ADD_ROW_TEXT
               'remove empty row symbol
               _variablesGridControl.Item(_variablesGridControl.RowCount - 1, 0).Text = ""
               _variablesGridControl.Refresh()
             End If
           ' RunSetup grows the table for either entry style.
           Case EnterVariablesViewPurpose.RunSetup
             If currentRowIndex = _variablesGridControl.RowCount Then
               _variablesGridWrapper.AddRowToGridModel()
               _variablesGridControl.Item(_variablesGridControl.RowCount, 0).Text = _ADD_ROW_TEXT
               'remove empty row symbol
               _variablesGridControl.Item(_variablesGridControl.RowCount - 1, 0).Text = ""
               _variablesGridControl.Refresh()
             End If
           Case Else
             ' Thrown inside the Try, so this handler's own Catch shows it in the exception
             ' dialog.
             Throw New DesignerException("Unknown EnterVariablesViewPurpose encountered during CurrentCellAcceptedChanges!")
         End Select

       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub


   ''' <summary>
   ''' Paints a data cell's text red when it is non-empty and VerifyAndConvertValue rejects it; this
   ''' runs whenever a cell is drawn, so the colour follows the current text.
   ''' </summary>
   Private Sub _variablesGridControl_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
     Try
       If e.ColIndex > 0 And e.RowIndex >= _firstVariableDataRow Then
         Dim fieldId As String = CType(_columnFieldMapping.ItemValue(e.ColIndex.ToString), String)
         Dim y As Integer = e.RowIndex
         Dim x As Integer = e.ColIndex
         Dim currentValue As String = _variablesGridControl(y, x).Text
         ' In Visual Basic an empty string compares equal to Nothing, so both tests here let
         ' through only non-empty text.
         If VerifyAndConvertValue(fieldId, currentValue) Is Nothing And Not (currentValue = Nothing OrElse currentValue.Equals("")) Then
           e.Style.TextColor = Color.Red
         End If
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' Runs when the grid saves a cell's text. Non-empty text, and any text on rows above the add
   ''' row, is stored in the adapter and written into the cell. Empty text on the add row is
   ''' ignored: marked handled during a paste, otherwise cleared.
   ''' </summary>
   Private Sub _variablesGridControl_SaveCellText(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellTextEventArgs)
     Try
       ' Acts only on cells from row 3 and column 1 onward that lie inside the grid bounds; other
       ' cells are left alone.
       If e.Style.CellIdentity.CellPos.RowNumber >= 3 And _
         e.Style.CellIdentity.CellPos.ColumnNumber >= 1 And _
         e.Style.CellIdentity.CellPos.RowNumber <= _variablesGridControl.RowCount And _
         e.Style.CellIdentity.CellPos.ColumnNumber <= _variablesGridControl.ColCount Then

         Dim rowIndex As Integer = e.Style.CellIdentity.CellPos.RowNumber
         Dim colIndex As Integer = e.Style.CellIdentity.CellPos.ColumnNumber

         Dim currentCellText As String = e.Text
         Dim currentValue As Object
         Dim fieldId As String = CType(_columnFieldMapping.ItemValue(colIndex.ToString), String)

         currentValue = VerifyAndConvertValue(fieldId, currentCellText)

         ' The Is Nothing test guards the Equals call. The outer Or lets blanks through on any row
         ' except the add row, so clearing a data cell stores an empty value.
         If (currentCellText Is Nothing OrElse Not currentCellText.Equals("")) Or Not rowIndex = _variablesGridControl.RowCount Then
           If currentValue Is Nothing Then
             currentValue = currentCellText
           End If
           StoreCurrentCellValue(currentValue, rowIndex, colIndex)
           ' Writing into the add row turns it into a data row and appends a new add row, the same
           ' step as in CurrentCellAcceptedChanges.
           If (_variableTypes = VariableEntryStyle.ValuesVaryByCycle Or _currentViewPurpose = EnterVariablesViewPurpose.RunSetup) AndAlso rowIndex = _variablesGridControl.RowCount Then
             _variablesGridWrapper.AddRowToGridModel()
             _variablesGridControl.Item(_variablesGridControl.RowCount, 0).Text = _ADD_ROW_TEXT
             'remove empty row symbol
             _variablesGridControl.Item(_variablesGridControl.RowCount - 1, 0).Text = ""
             _variablesGridControl.Refresh()
           End If
           ' Setting CellValue to the typed text keeps what the user entered visible, even when
           ' the adapter holds a converted value.
           e.Style.CellValue = e.Text
         ElseIf _pasteInProcess Then
           e.Handled = True
         Else
           If rowIndex = _variablesGridControl.RowCount Then
             e.Style.CellValue = ""
           End If
         End If
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' Formatted-text saves go through the same path as plain text saves.
   ''' </summary>
   Private Sub _variablesGridControl_SaveCellFormattedText(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellTextEventArgs)
     Try
       _variablesGridControl_SaveCellText(sender, e)
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub
#End Region


   ''' <summary>
   ''' Returns the typed value for a field, or Nothing when there is no field id, BasicValueCheck
   ''' rejects the text, or a numeric field's text is empty. Strings are trimmed, True and False
   ''' become Boolean, ranges are parsed to Integer or Double, and set and position values pass
   ''' through; any other value type raises ModelException. Example: an integer field with text 12
   ''' returns 12.
   ''' </summary>
   Private Function VerifyAndConvertValue(ByVal fieldId As String, ByVal value As String) As Object
     If fieldId Is Nothing Then Return Nothing
     Dim field As FieldData = CType(_fieldDataCache(fieldId), FieldData)
     Dim buffer As New StringBuilder

     If Not field.Value.BasicValueCheck(value, buffer) Then
       Return Nothing
     End If

     If TypeOf field.value Is StringValue Then
       Return If(value Is Nothing, value, value.Trim())
     ElseIf TypeOf field.value Is BooleanValue Then
       ' Matches only the exact strings that checkbox cells write; any other text yields Nothing.
       If value = _TRUE Then
         Return True
       ElseIf value = _FALSE Then
         Return False
       Else
         Return Nothing
       End If
     ElseIf TypeOf field.value Is IntegerRangeValue Then
       If Not value Is Nothing AndAlso Not value.Equals("") Then
         Return Integer.Parse(value)
       Else
         Return Nothing
       End If

     ElseIf TypeOf field.value Is FloatRangeValue Then
       If Not String.IsNullOrEmpty(value) Then
         ' Double.Parse uses the current culture, so the decimal separator follows the user's
         ' regional settings.
         Return Double.Parse(value)
       Else
         Return Nothing
       End If
     ElseIf TypeOf field.value Is StaticSetValue Then
       Return value
     ElseIf TypeOf field.value Is PositionValue Then
       Return value
     Else
       '' if the field base value type has not been matched from above by now
       '' something went wrong!
       Throw New ModelException("Unhandled value object type: " & field.value.GetType().ToString())
     End If
   End Function


   ''' <summary>
   ''' Moving to another cell clears the remembered error cell.
   ''' </summary>
   Private Sub _variablesGridControl_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
     Try
       _lastInputErrorCell.row = -1
       _lastInputErrorCell.col = -1
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' RemoveEmptyRows reads the grid text, so it must run before the rebuild replaces that text
   ''' with rows freshly loaded from the adapter.
   ''' </summary>
   Private Sub _variablesGridControl_Deactivated(ByVal sender As Object, ByVal e As EventArgs) Handles _variablesGridControl.Deactivated
     Try
       RemoveEmptyRows()
       UpdateVariablesGridControl()
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' A right-click opens the context menu after setting which items are enabled; a left-click does
   ''' nothing here.
   ''' </summary>
   Private Sub _variablesGridControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _variablesGridControl.MouseDown
     Dim colIndex, rowIndex, minRowIndex, maxRowIndex As Integer

     Dim rangeList As New GridRangeInfoList
     Dim currentSelectionRange As GridRangeInfo
     Try
       If e.Button = MouseButtons.Left Then
         Exit Sub
       ElseIf e.Button = MouseButtons.Right Then
         ' If the current cell refuses to deactivate, items 0 and 1 are disabled and no menu is
         ' shown.
         If Not _variablesGridControl.CurrentCell.Deactivate(False) Then
           _variableGridContextMenu.MenuItems(0).Enabled = False
           _variableGridContextMenu.MenuItems(1).Enabled = False
           Exit Sub
         End If
         _variablesGridControl.PointToRowCol(New Point(e.X, e.Y), rowIndex, colIndex)
         _variablesGridControl.Selections.GetSelectedRanges(rangeList, True)
         ' A right-click outside the current selection selects the clicked cell instead, so the
         ' menu acts on what was clicked.
         If Not rangeList.AnyRangeIntersects(GridWrapper.CreateCellRange(rowIndex, colIndex, rowIndex, colIndex)) Then
           _variablesGridControl.Selections.Clear()
           _variablesGridControl.CurrentCell.MoveTo(rowIndex, colIndex)
         End If

         ' The first selected range gives the row span; with no range, both ends are 0, which the
         ' test below treats as no data rows selected.
         If _variablesGridControl.Selections.Ranges.Count > 0 Then
           currentSelectionRange = _variablesGridControl.Selections.Ranges(0)
           minRowIndex = currentSelectionRange.Top
           maxRowIndex = currentSelectionRange.Bottom
         Else
           minRowIndex = 0
           maxRowIndex = 0
         End If

         ' Clipboard operations include text and styles in addition to the flags already set.
         _variablesGridControl.Model.CutPaste.ClipboardFlags = _variablesGridControl.Model.CutPaste.ClipboardFlags Or GridDragDropFlags.Text Or GridDragDropFlags.Styles

         ' Item 2 is enabled only when the clipboard holds text.
         If CStr(Clipboard.GetDataObject.GetData(DataFormats.Text)) Is Nothing Then
           _variableGridContextMenu.MenuItems(2).Enabled = False
         Else
           _variableGridContextMenu.MenuItems(2).Enabled = True
         End If

         ' Items 4 and 5 need a selection that lies entirely within data rows.
         If minRowIndex = 0 Or maxRowIndex = 0 Or minRowIndex < _firstVariableDataRow Or maxRowIndex < _firstVariableDataRow Then
           _variableGridContextMenu.MenuItems(4).Enabled = False
           _variableGridContextMenu.MenuItems(5).Enabled = False
           _variableGridContextMenu.MenuItems(0).Enabled = True
           _variableGridContextMenu.MenuItems(1).Enabled = True
         Else
           _variableGridContextMenu.MenuItems(0).Enabled = True
           _variableGridContextMenu.MenuItems(1).Enabled = True

           ' Development constant tables, and RunSetup tables that do not vary by cycle, keep
           ' items 4 and 5 off.
           If _currentViewPurpose = EnterVariablesViewPurpose.Development And _variableTypes = VariableEntryStyle.ValuesConstantInBlock Then
             _variableGridContextMenu.MenuItems(4).Enabled = False
             _variableGridContextMenu.MenuItems(5).Enabled = False
           ElseIf _currentViewPurpose = EnterVariablesViewPurpose.RunSetup And _variableTypes <> VariableEntryStyle.ValuesVaryByCycle Then
             _variableGridContextMenu.MenuItems(4).Enabled = False
             _variableGridContextMenu.MenuItems(5).Enabled = False
           Else
             _variableGridContextMenu.MenuItems(4).Enabled = True
             ' Item 5 is also off when the selection touches the add row at RowCount.
             If minRowIndex = _variablesGridControl.RowCount Or maxRowIndex = _variablesGridControl.RowCount Then
               _variableGridContextMenu.MenuItems(5).Enabled = False
             Else
               _variableGridContextMenu.MenuItems(5).Enabled = True
             End If
           End If
         End If
         _variableGridContextMenu.Show(_variablesGridControl, New Point(e.X, e.Y))
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' Inserts an adapter row before the top selected row, or appends one when the selection starts
   ''' on the add row, then rebuilds the grid. Example: with first data row 3, a selection top of 4
   ''' inserts at adapter index 1.
   ''' </summary>
   Private Sub _InsertRowMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _insertRowMenuItem.Click
     Dim index As Integer
     Try
       ' Without a selection there is no insertion point.
       If _variablesGridControl.Selections.Ranges.Count = 0 Then Exit Sub
       index = _variablesGridControl.Selections.Ranges(0).Top
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
     Try
       If index < _variablesGridControl.RowCount Then
         _dataAdapter.InsertRow(index - _firstVariableDataRow)
         UpdateVariablesGridControl()
       ElseIf index = _variablesGridControl.RowCount Then
         _dataAdapter.AddRow()
         UpdateVariablesGridControl()
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' Removes the adapter rows under the first selected range and rebuilds the grid; a selection
   ''' that starts on the add row removes nothing.
   ''' </summary>
   Private Sub _removeRowMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _removeRowMenuItem.Click
     Dim mMinRowIndex, maxRowIndex As Integer
     Try
       If _variablesGridControl.Selections.Ranges.Count = 0 Then Exit Sub
       Dim currentSelectionRange As GridRangeInfo = _variablesGridControl.Selections.Ranges(0)
       mMinRowIndex = currentSelectionRange.Top
       maxRowIndex = currentSelectionRange.Bottom
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
     Try
       If mMinRowIndex < _variablesGridControl.RowCount Then
         If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
           _dataAdapter.RemoveRowRange(mMinRowIndex - _firstVariableDataRow, maxRowIndex - _firstVariableDataRow)
           UpdateVariablesGridControl()
         Else       ' runsetup view
           ' RunSetup must keep at least one data row. Example: first data row 3 and RowCount 6
           ' give 3 data rows; selecting rows 3 to 5 removes 3, which is not below 3, so the
           ' message is shown instead.
           If maxRowIndex - mMinRowIndex + 1 < _variablesGridControl.RowCount - _firstVariableDataRow Then
             _dataAdapter.RemoveRowRange(mMinRowIndex - _firstVariableDataRow, maxRowIndex - _firstVariableDataRow)
             UpdateVariablesGridControl()
           Else
             MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _NOT_ALLOWED_TO_REMOVE_ALL_ROWS_MESSAGE)
           End If
         End If
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

#Region "Context menu event handlers"
   ''' <summary>
   ''' Cut goes through the grid's own clipboard support, so fill-down and paste rules set on the
   ''' wrapper still apply.
   ''' </summary>
   Private Sub _cutMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _cutMenuItem.Click
     Try
       _variablesGridControl.CutPaste.Cut()
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   Private Sub _copyMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _copyMenuItem.Click
     Try
       _variablesGridControl.CutPaste.Copy()
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   Private Sub _pasteMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _pasteMenuItem.Click
     Try
       _variablesGridControl.CutPaste.Paste()
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub
#End Region

#Region " Paste/Cut "


   ''' <summary>
   ''' Decides whether clipboard text may be pasted and forces values to be pasted. It refuses, with
   ''' a beep, pastes into header rows, mismatched whole-row pastes and multi-row pastes into a
   ''' Development constant table; non-text data is refused silently.
   ''' </summary>
   Private Sub _variablesGridControl_ClipboardCanPaste(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _variablesGridControl.ClipboardCanPaste
     Dim copyString As String()
     Dim dataobject As DataObject
     Dim copyString2 As String() = Nothing
     Try
       'always paste the values of cells
       e.ClipboardFlags = e.ClipboardFlags Or GridCutPasteFlags.Value Or GridCutPasteFlags.ConditionalFormatting
       dataobject = CType(Clipboard.GetDataObject(), DataObject)
       'data format validation
       If dataobject.GetDataPresent(DataFormats.Text) Then
         'Obtain the string that copied to the Clipboard
         copyString = CStr(dataobject.GetData(DataFormats.Text)).Split(vbLf)
         Dim rowSize As Integer = copyString.GetLength(0)
         If rowSize > 0 And copyString(rowSize - 1).Length = 0 Then
           rowSize -= 1
         End If
         Dim colSize As Integer = 0
         If rowSize > 0 Then
           copyString2 = copyString(0).Split(vbTab)
           colSize = copyString2.GetLength(0)
         End If
         If Not e.RangeList Is Nothing Then
           Dim top As Integer = DirectCast(e.RangeList.Item(0), GridRangeInfo).Top
           Dim left As Integer = DirectCast(e.RangeList.Item(0), GridRangeInfo).Left
           ' A paste whose top-left target lies in the header rows is refused.
           If top < _firstVariableDataRow Then
             e.Handled = True
             e.Result = False
             Beep()
             Exit Sub
           End If
           ' A paste starting at column 0 must carry the row-header column too, so it needs
           ' ColCount plus 1 columns, and it may not start with the add-row marker.
           If left = 0 Then
             If colSize <> _variablesGridControl.ColCount + 1 OrElse copyString2(0).Equals("*") Then
               e.Handled = True
               e.Result = False
               Beep()
               Exit Sub
             End If
           End If
         End If
         'test if pasting a block into a constant table with multiple cell lines
         If _currentViewPurpose = EnterVariablesViewPurpose.Development And _variableTypes = VariableEntryStyle.ValuesConstantInBlock And rowSize > 1 Then
           e.Handled = True
           e.Result = False
           Beep()
         End If
       Else
         ' Non-text clipboard data is never pasted.
         e.Handled = True
         e.Result = False
       End If
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try

   End Sub

   ''' <summary>
   ''' Flags the paste so that SaveCellText handles empty add-row saves and the next cell activation
   ''' resizes rows.
   ''' </summary>
   Private Sub _variablesGridControl_ClipboardPaste(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _variablesGridControl.ClipboardPaste
     Try
       _pasteInProcess = True
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

   ''' <summary>
   ''' The first activation after a paste refits row heights to the pasted text; every activation
   ''' clears the flag.
   ''' </summary>
   Private Sub _variablesGridControl_CurrentCellActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _variablesGridControl.CurrentCellActivated
     Try
       If _pasteInProcess Then
         _variablesGridWrapper.ResizeRowsToFitContents(0, 0, _variablesGridControl.RowCount, _variablesGridControl.ColCount, True, True)
       End If
       _pasteInProcess = False
     Catch ex As Exception
       ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
     End Try
   End Sub

#End Region

#Region "Constants"

   ''' <summary>
   ''' Base style names registered in InitializeGridBaseStyles and applied to column cell types.
   ''' </summary>
   Private Const STANDARD_STYLE As String = "Standard"
   Private Const NUMERIC_STYLE As String = "Numeric"
   Private Const STATIC_STYLE As String = "CommandLabel"
   Private Const VARIABLE_CHECKBOX_STYLE As String = "VariableCheckBox"
   Private Const DISABLED_VARIABLE_CHECKBOX_STYLE As String = "DisabledVariableCheckBox"
   Private Const VARIABLE_TEXTBOX_STYLE As String = "VariableTextBox"

   ''' <summary>
   ''' Section and key names passed to MessageManager to look up user messages.
   ''' </summary>
   Private Const _MESSAGE_SECTION As String = "enterVariablesViewMessages"
   Private Const _BLOCK_NOT_CONNECTED_MESSAGE As String = "blockNotConnectedToACycle"
   Private Const _NOT_ALLOWED_TO_REMOVE_ALL_ROWS_MESSAGE As String = "notAllowedToRemoveAllRows"
   Private Const _ENTERED_VALUE_INCORRECT_MESSAGE As String = "enteredValueIncorrects"
   Private Const _ASSAY_STEP_REQUIRES_DATA_MESSAGE As String = "assayStepRequiresData"

   ''' <summary>
   ''' The strings a checkbox cell stores for checked and unchecked, and the only texts
   ''' VerifyAndConvertValue turns into Boolean.
   ''' </summary>
   Private Const _TRUE As String = "True"
   Private Const _FALSE As String = "False"

   Private Const _GRID_ROW_NUMBER_COLUMN As Integer = 0
   ''' <summary>
   ''' Marks the add row in column 0; it is also the first-cell text that ClipboardCanPaste refuses
   ''' for a whole-row paste.
   ''' </summary>
   Private Const _ADD_ROW_TEXT As String = "*"

#End Region

   ''' <summary>
   ''' ValuesVaryByCycle keeps many rows plus an add row; ValuesConstantInBlock shows one row of
   ''' constants in Development.
   ''' </summary>
   Friend Enum VariableEntryStyle
     ValuesVaryByCycle
     ValuesConstantInBlock
   End Enum

   Private Structure Cell
     Dim row As Integer
     Dim col As Integer
   End Structure
   ''' <summary>
   ''' Last cell with an input error; the handlers here only reset it to -1, -1, meaning none.
   ''' </summary>
   Private _lastInputErrorCell As Cell

 End Class
