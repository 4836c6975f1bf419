' A user control that lists assay steps in a one-column grid and shows entry panels for the
' variables of whichever step is selected. Initialize records the purpose (development or run
' setup), fills the step grid and moves to its first row. Activating a row loads that step's cycle
' data adapter into _dataAdapter and _selectedBlock; the mode, drawing and grid-setup code all
' read these fields afterwards. In development, three radio buttons choose how variables are
' entered: at run time, fixed in the method, or mixed. Switching mode rewrites the field
' definitions and clears every entered value before the matching panels are shown. In run setup
' the mode choice is hidden, and a step is listed only when it has user-defined fields.
Option Strict On

Imports System.Collections
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Drawing

Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement

Public Class MethodVariablesView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set while InitializeTableModeOptions checks a radio button from code, so that
    ''' _modeOptions_CheckedChanged ignores the change instead of redefining the table and clearing
    ''' its values.
    ''' </summary>
    Private _modeUpdatingInProgress As Boolean
    ''' <summary>
    ''' Cycle data adapter of the step last activated in the step grid. It is replaced on each
    ''' activation of a connected step and is read by every mode and define-table method.
    ''' </summary>
    Private _dataAdapter As CycleDataTableAdapter
    ''' <summary>
    ''' Step last activated in the grid, or Nothing before the first activation. The cell-drawing
    ''' handler compares its BlockId with the hidden column 0 to decide which row gets a border.
    ''' </summary>
    Private _selectedBlock As Solrato.MethodRun.Model.BlockAdapter
    ''' <summary>
    ''' Maps a grid column number, written as a string, to a field id, for StoreCurrentCellValue.
    ''' </summary>
    Private _columnFieldMapping As KeyValueList
    ''' <summary>
    ''' Grid row that holds data row 0. StoreCurrentCellValue subtracts it from a grid row index to
    ''' get the adapter's row index.
    ''' </summary>
    Private _firstVariableDataRow As Integer
    Private WithEvents _blocksGridWrapper As GridWrapper
    Private _hideGrouping As Boolean
    Private _currentViewPurpose As EnterVariablesViewPurpose


#Region " GridWrapper Styles "
    Private Const STANDARD_STYLE As String = "Standard"
    Private Const STATIC_STYLE As String = "CommandLabel"
    Private Const VARIABLE_CHECKBOX_STYLE As String = "VariableCheckBox"
    Private Const DISABLED_VARIABLE_CHECKBOX_STYLE As String = "DisabledVariableCheckBox"
    Private Const VARIABLE_TEXTBOX_STYLE As String = "VariableTextBox"
#End Region

#Region " Message Manager constants "

    ''' <summary>
    ''' Key of the message section; the constants below are keys looked up inside it to fetch
    ''' display text.
    ''' </summary>
    Private Const _MESSAGE_SECTION As String = "enterVariablesViewMessages"

    Private Const _BLOCK_NOT_CONNECTED_MESSAGE As String = "blockNotConnectedToACycle"
    Private Const _NOT_ALLOWED_TO_REMOVE_ALL_ROWS_MESSAGE As String = "notAllowedToRemoveAllRows"
    Private Const _ENTERED_VALUE_INCORRECT_MESSAGE As String = "enteredValueIncorrects"
    Private Const _ASSAY_STEP_REQUIRES_DATA_MESSAGE As String = "assayStepRequiresData"
    Private Const _ASSAY_STEPS_REQUIRES_NO_DATA_MESSAGE As String = "assayStepsRequiresNoData"
    Private Const _NO_ASSAY_STEPS_DEFINED_MESSAGE As String = "noAssayStepsDefined"


#End Region


#Region " ENUMS "

    Private Enum VariableEntryStyle
        ValuesVaryByCycle
        ValuesConstantInBlock
    End Enum

    ''' <summary>
    ''' Strings used as the checked and unchecked values of the checkbox cell styles, and as the
    ''' default value of the editable checkbox style.
    ''' </summary>
    Private Const _TRUE As String = "True"
    Private Const _FALSE As String = "False"

#End Region

#Region " STRUCT "

    Private Structure Cell
        Dim row As Integer
        Dim col As Integer
    End Structure

#End Region


#Region " Public Properties "

    ''' <summary>
    ''' The purpose chosen in Initialize. InitializeBlocksGrid and the activation handler branch on
    ''' it, so setting it later changes only how rows that are activated afterwards are handled.
    ''' </summary>
    Public Property CurrentGUIPurpose() As EnterVariablesViewPurpose
        Get
            Return _currentViewPurpose
        End Get
        Set(ByVal Value As EnterVariablesViewPurpose)
            _currentViewPurpose = Value
        End Set
    End Property

#End Region

#Region " Public Methods "


    ''' <summary>
    ''' Initializes the view for the purpose it will be used; development or run setup.
    ''' </summary>
    ''' <param name="viewPurpose">The purpose.</param>
    ''' <param name="hideGrouping">True to hide the grouping options in this view, false if not.</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub Initialize(ByVal viewPurpose As EnterVariablesViewPurpose, ByVal hideGrouping As Boolean)

        ' The order matters: the purpose-specific setup builds the wrapper, attaches handlers and
        ' fills the step grid before the variable table is initialized and the first row is
        ' selected. Handlers are attached with AddHandler, so each call attaches another set of
        ' them.
        Me.Cursor = Cursors.WaitCursor

        'set the component private variables.
        _currentViewPurpose = viewPurpose
        _hideGrouping = hideGrouping


        'view purpose specific initialization
        Select Case viewPurpose
            Case EnterVariablesViewPurpose.Development
                InitializeDevelopmentView()

            Case EnterVariablesViewPurpose.RunSetup
                InitializeRunSetupView()

        End Select

        'Initialize the variable table view
        _methodVariableTable.Initialize(viewPurpose, _hideGrouping)

        'select top block from the list.
        SelectFirstBlock()

        ' Run setup callers can pass true here so that the alphabetical-sort option cannot appear
        ' at all. Setting Checked to False raises CheckedChanged only if the box was checked, and
        ' that handler then restores the grouped column order.
        If _hideGrouping Then
            'If user is not allowed to change the grouping settings in the variable grid don't show him the 
            'checkbox
            _sortAlphabeticallyCheckBox.Checked = False
            _sortAlphabeticallyCheckBox.Enabled = False
            _sortAlphabeticallyCheckBox.Visible = False
        Else
            _sortAlphabeticallyCheckBox.Checked = False
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Sets a focus on last selected cell of grid.
    ''' </summary>
    Public Sub SetFocusInGrid()
        ' Focus moves to the grid and then back to the child control that was active. If no child
        ' was active, the grid keeps focus.
        Dim currentControl As Control = Me.ActiveControl
        _blocksGridControl.Focus()
        If Not currentControl Is Nothing Then
            currentControl.Focus()
        End If
    End Sub

#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region


#Region " Variables for dynamically added controls "

    ''' <summary>
    ''' Sets up development mode. Unlike run setup, it also wires the three mode radio buttons to
    ''' one shared handler and turns off automatic grid resizing when header text changes.
    ''' </summary>
    Private Sub InitializeDevelopmentView()
        _selectUserDefVarLabel.Enabled = True
        _selectUserDefVarLabel.Visible = True

        _blocksGridWrapper = New GridWrapper(_blocksGridControl)
        _blocksGridWrapper.SetResizeOptionNone(True, False) ' do not resize grid when header text changes (only when user resizes columns)
        _blocksGridWrapper.RemoveYellowishColorToneInHeaders()
        AddHandler _blocksGridControl.PrepareViewStyleInfo, AddressOf _blocksGridControl_PrepareViewStyleInfo
        AddHandler _blocksGridControl.CurrentCellActivated, AddressOf _blocksGridControl_CurrentCellActivated
        AddHandler _runModeOption.CheckedChanged, AddressOf _modeOptions_CheckedChanged
        AddHandler _methodModeOption.CheckedChanged, AddressOf _modeOptions_CheckedChanged
        AddHandler _mixedModeOption.CheckedChanged, AddressOf _modeOptions_CheckedChanged


        MemberVariableInitalization()
        InitializeBlocksGrid()
    End Sub

    ''' <summary>
    ''' Sets up run setup mode. No handlers are attached to the mode radio buttons, so the mode
    ''' choice has no effect in this view.
    ''' </summary>
    Private Sub InitializeRunSetupView()
        'run setup specific initialization
        _selectUserDefVarLabel.Enabled = False
        _selectUserDefVarLabel.Visible = False

        _blocksGridWrapper = New GridWrapper(_blocksGridControl)
        _blocksGridWrapper.RemoveYellowishColorToneInHeaders()
        AddHandler _blocksGridControl.PrepareViewStyleInfo, AddressOf _blocksGridControl_PrepareViewStyleInfo
        AddHandler _blocksGridControl.CurrentCellActivated, AddressOf _blocksGridControl_CurrentCellActivated

        MemberVariableInitalization()
        InitializeBlocksGrid()

    End Sub

#End Region


    ''' <summary>
    ''' Run-time entry: the middle panel fills the control and holds the run-mode grid. The assay,
    ''' mixed and method-variable panels are hidden.
    ''' </summary>
    Private Sub ViewRunModeControls()
        _middlePanel.Dock = DockStyle.Fill

        'Setup run mode variable assignments
        _runModeVariablesGrid.InitializeRunModeVariablesGrid(_dataAdapter, _hideGrouping)

        _assaySampleSetupPanel.Enabled = False
        _assaySampleSetupPanel.Visible = False
        _runVariablesPanel.Visible = True
        _runVariablesPanel.Enabled = True
        _middlePanel.Visible = True
        _middlePanel.Enabled = True

        _mixedPanel.Visible = False
        _mixedPanel.Enabled = False

        _methodVariablesPanel.Enabled = False
        _methodVariablesPanel.Visible = False

    End Sub

    ''' <summary>
    ''' Method entry: values are typed directly into the variable table, one value per cycle. The
    ''' table is anchored on all sides so that it grows with the panel, while the middle panel is
    ''' hidden.
    ''' </summary>
    Private Sub ViewMethodModeControls()
        _middlePanel.Dock = DockStyle.Top

        'Setup the Variable table entry controls
        _methodVariableTable.InitializeVariablesGrid(False, _dataAdapter, VariableTable.VariableEntryStyle.ValuesVaryByCycle)
        AnchorAllForVariableTable()

        _assaySampleSetupPanel.Enabled = True
        _assaySampleSetupPanel.Visible = True
        _runVariablesPanel.Visible = True
        _runVariablesPanel.Enabled = True
        _middlePanel.Visible = False
        _middlePanel.Enabled = False

        _methodVariablesPanel.Visible = True
        _methodVariablesPanel.Enabled = True

        _allCyleValuesLabel.Text = "Enter values for the variables in this assay step."

    End Sub

    ''' <summary>
    ''' Mixed entry: the variable table holds one value per variable for the whole step, and the
    ''' mixed grids decide which variables are left for run time. Their change event refreshes the
    ''' table.
    ''' </summary>
    Private Sub ViewMixedModeControls()
        _middlePanel.Dock = DockStyle.Top

        'Setup the Variable table entry controls
        _methodVariableTable.InitializeVariablesGrid(False, _dataAdapter, VariableTable.VariableEntryStyle.ValuesConstantInBlock)
        _mixedVariableGrids.Initialize(_dataAdapter, _hideGrouping)
        AnchorTopLeftRightForVariableTable()

        _assaySampleSetupPanel.Enabled = True
        _assaySampleSetupPanel.Visible = True
        _allCyleValuesLabel.Text = "Enter values for variables defined in the method. These values will be used for all cycles in the assay step."

        _runVariablesPanel.Visible = False
        _runVariablesPanel.Enabled = False
        _middlePanel.Visible = True
        _middlePanel.Enabled = True

        _mixedPanel.Visible = True
        _mixedPanel.Enabled = True

        _methodVariablesPanel.Enabled = True
        _methodVariablesPanel.Visible = True

        ' This assignment comes after AnchorTopLeftRightForVariableTable, so the table ends up 100
        ' high rather than 60.
        _methodVariableTable.Height = 100

    End Sub

    Public Shared Sub ErrorHandler(ByVal message As String, ByVal e As System.Exception)
    End Sub

#Region " Table Definition Grid "

    ''' <summary>
    ''' Fills the step grid from every block the method manager returns. The block key goes into
    ''' hidden column 0 and the display value into column 1. For example, the third step listed
    ''' lands in row 3, because RowCount is raised by one before it is written.
    ''' </summary>
    Private Sub InitializeBlocksGrid()
        ' The grid is read only; events are raised when data changes
        ' are made via code, so we set ReadOnly to false here and set
        ' it back to true when we are done with our updates
        _blocksGridControl.ReadOnly = False
        PrepareBlocksGridAppearance()

        Dim blockList As KeyValueList = MethodManager.Instance.FetchAllBlocks()
        Dim currentBlock As DictionaryEntry

        For Each currentBlock In blockList
            Dim hasUserDefinedFields As Boolean
            'Only show block(s) whose variables, if any, can be defined without running an assay step.
            Try
                ' The flag comes from the step's cycle data adapter. A thrown exception of this
                ' type is swallowed here, so a step that fails to load does not stop the listing.
                hasUserDefinedFields = MethodManager.Instance.FetchBlockAdapter(CType(currentBlock.Key, String)).GetCycleDataTableAdapter().HasUserDefinedFields
            Catch ex As SolratoException
            End Try

            ' In run setup a step is listed only when it has user-defined fields. In
            ' development every step is listed.
            If (Not hasUserDefinedFields And _currentViewPurpose = EnterVariablesViewPurpose.RunSetup) Then
            Else

                ' Both cells go into the row that was just added. The activation and drawing
                ' handlers later read column 0 of a row to find which step it stands for.
                _blocksGridControl.RowCount += 1
                _blocksGridControl(_blocksGridControl.RowCount, 0).Text = CType(currentBlock.Key, String)
                _blocksGridControl(_blocksGridControl.RowCount, 1).Text = CType(currentBlock.Value, String)

            End If

        Next

        'the label display will depend on the purpose the user is making variable setup
        If _blocksGridControl.RowCount < 1 Then
            ' An empty grid means either that the method has no steps (development) or that no
            ' step needs data at run setup. The label text reflects which case applies, and every
            ' selection and entry panel is hidden.
            Dim message As String
            If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                message = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(_MESSAGE_SECTION, _NO_ASSAY_STEPS_DEFINED_MESSAGE)
                _noAssayStepsLabel.Text = message
            Else
                message = Solrato.MessageManagement.MessageManager.Instance.GetMessageText(_MESSAGE_SECTION, _ASSAY_STEPS_REQUIRES_NO_DATA_MESSAGE)
                _noAssayStepsLabel.Text = message
            End If


            _noAssayStepsLabel.Visible = True
            _blocksGridControl.Visible = False
            _blocksGridControl.Enabled = False
            _selectBlockLabel.Visible = False

            _noVariablesLabel.Visible = False
            _selectTableDefinitionGroupBox.Enabled = False
            _selectTableDefinitionGroupBox.Visible = False
            _selectUserDefVarLabel.Visible = False
            _runVariablesPanel.Visible = False
            _runVariablesPanel.Enabled = False
            _middlePanel.Visible = False
            _middlePanel.Enabled = False
            _methodVariablesPanel.Visible = False
            _methodVariablesPanel.Enabled = False


        Else
            _noAssayStepsLabel.Visible = False
            _noVariablesLabel.Visible = False
        End If

        ' Only the range from row 1 to RowCount and column 1 to ColCount is fitted. With ColCount
        ' set to 1, that covers just the visible name column.
        _blocksGridControl.ColWidths.ResizeToFit(GridRangeInfo.Cells(1, 1, _blocksGridControl.RowCount, _blocksGridControl.ColCount), CType(5, GridResizeToFitOptions))
        _blocksGridControl.RowHeights.ResizeToFit(GridRangeInfo.Cells(1, 1, _blocksGridControl.RowCount, _blocksGridControl.ColCount), CType(5, GridResizeToFitOptions))

        _blocksGridControl.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Checks the method manager's block count, not the grid's row count. It moves the current cell
    ''' to row 1, column 1, the first listed name, which is where the activation handler picks up
    ''' the selected step.
    ''' </summary>
    Private Sub SelectFirstBlock()
        'Select the first Block in the Blocks grid if there are any
        If MethodManager.Instance.FetchAllBlocks.Count > 0 Then
            _blocksGridControl.Focus()
            _blocksGridControl.CurrentCell.MoveTo(1, 1, CType(8, GridSetCurrentCellOptions))
        Else

            ' With no steps, all mode and entry controls are hidden. Only the label set by
            ' InitializeBlocksGrid stays visible.
            _selectTableDefinitionGroupBox.Enabled = False
            _selectTableDefinitionGroupBox.Visible = False
            _selectUserDefVarLabel.Visible = False
            _runVariablesPanel.Visible = False
            _runVariablesPanel.Enabled = False
            _middlePanel.Visible = False
            _middlePanel.Enabled = False
            _methodVariablesPanel.Visible = False
            _methodVariablesPanel.Enabled = False

            _noVariablesLabel.Visible = False

        End If
    End Sub

    Private Sub PrepareBlocksGridAppearance()
        Dim solidBorder As GridBorder = New GridBorder(GridBorderStyle.None)

        'hide the header row and column and show a single data column
        _blocksGridControl.Cols.Hidden(0) = True
        _blocksGridControl.Rows.Hidden(0) = True
        _blocksGridControl.Rows.HeaderCount = 0
        _blocksGridControl.Cols.HeaderCount = 0
        _blocksGridControl.ColCount = 1
        _blocksGridControl.RowCount = 0

        'set some additional items
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.TextColor = Color.Black
        ' A static cell type keeps step names from being edited in place.
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.CellType = "Static"

        ' set the Column Header style
        _blocksGridControl.BaseStylesMap("Column Header").StyleInfo.TextColor = Color.Black
        _blocksGridControl.BaseStylesMap("Column Header").StyleInfo.TextAlign = CType(1, GridTextAlign)
        _blocksGridControl.BaseStylesMap("Column Header").StyleInfo.ReadOnly = True
        _blocksGridControl.BaseStylesMap("Header").StyleInfo.WrapText = False
        _blocksGridControl.BaseStylesMap("Header").StyleInfo.ReadOnly = True

        solidBorder = New GridBorder(GridBorderStyle.None)
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.Borders.Right = solidBorder
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.Borders.Bottom = solidBorder
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.Borders.Top = solidBorder
        _blocksGridControl.BaseStylesMap(STANDARD_STYLE).StyleInfo.Borders.Left = solidBorder

        ' Set the color of the rest of the grid to white
        _blocksGridControl.Model.Properties.BackgroundColor = Color.White

        'set how the border around the current cell is displayed.
        _blocksGridControl.ShowCurrentCellBorderBehavior = CType(1, GridShowCurrentCellBorder)

        'allow us to make our customization below
        _blocksGridControl.WantTabKey = False
        ' Places the current cell in the hidden id column before any rows exist. SelectFirstBlock
        ' later moves it to row 1, column 1.
        _blocksGridControl.CurrentCell.MoveTo(1, 0)

        'remove the gray border around the cells when a cell is currently clicked
        _blocksGridControl.ControllerOptions = _blocksGridControl.ControllerOptions And (Not CType(4, GridControllerOptions))
    End Sub

    ''' <summary>
    ''' Builds base styles on one shared wrapper: it adjusts Standard and the header styles, then
    ''' creates four named styles. These are a read-only label style, an editable and a disabled
    ''' two-state checkbox, and a light-yellow editable text box. standardStaticFieldWrapper is the
    ''' same object as gridWrapperItem, not a second wrapper.
    ''' </summary>
    Private Shared Sub InitializeGridBaseStyles(ByVal gridWrapperItem As GridWrapper)

        'Setup the default style for the checkbox and default layout settings
        gridWrapperItem.SetCheckBoxOptions(_TRUE, _FALSE, "", False)


        gridWrapperItem.SetBaseStyleTextColor(STANDARD_STYLE, Color.Black)
        gridWrapperItem.SetBaseStyleBackColor(STANDARD_STYLE, Color.White)
        gridWrapperItem.SetBaseStyleAutosize(STANDARD_STYLE, True)
        gridWrapperItem.SetBaseStyleWrapText(STANDARD_STYLE, True)
        gridWrapperItem.SetBaseStyleEnabled(STANDARD_STYLE, True) 'allow editing
        gridWrapperItem.SetBaseStyleCellBorders(STANDARD_STYLE, CType(7, GridBorderStyle))
        gridWrapperItem.SetBaseStyleCellType(STANDARD_STYLE, GridCellType.textBoxCell)

        ' executed for each column header cell:
        gridWrapperItem.SetBaseStyleTextColor("Column Header", Color.Black)
        gridWrapperItem.SetBaseStyleTextAlignment("Column Header", CType(1, GridTextAlign))
        gridWrapperItem.SetBaseStyleReadOnly("Column Header", True)

        'executed for each Header Cell
        gridWrapperItem.SetBaseStyleWrapText("Header", False)
        gridWrapperItem.SetBaseStyleReadOnly("Header", True)

        Dim standardStaticFieldWrapper As GridWrapper = gridWrapperItem

        standardStaticFieldWrapper.CreateBaseStyle(STATIC_STYLE)
        standardStaticFieldWrapper.SetBaseStyleBackColor(STATIC_STYLE, Color.White)
        standardStaticFieldWrapper.SetBaseStyleTextColor(STATIC_STYLE, Color.Black)
        standardStaticFieldWrapper.SetBaseStyleAutosize(STATIC_STYLE, True)
        standardStaticFieldWrapper.SetBaseStyleWrapText(STATIC_STYLE, True)
        standardStaticFieldWrapper.SetBaseStyleReadOnly(STATIC_STYLE, True)
        standardStaticFieldWrapper.SetBaseStyleEnabled(STATIC_STYLE, False)
        standardStaticFieldWrapper.SetBaseStyleCellBorders(STATIC_STYLE, GridBorderStyle.None)
        standardStaticFieldWrapper.SetBaseStyleCellType(STATIC_STYLE, GridCellType.staticCell)

        'Setup a base grid style for a checkbox cell that is enabled and editable
        standardStaticFieldWrapper.CreateBaseStyle(VARIABLE_CHECKBOX_STYLE)
        standardStaticFieldWrapper.SetBaseStyleCellType(VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
        standardStaticFieldWrapper.SetBaseStyleEnabled(VARIABLE_CHECKBOX_STYLE, True) 'allow editing
        standardStaticFieldWrapper.SetBaseStyleReadOnly(VARIABLE_CHECKBOX_STYLE, False)
        standardStaticFieldWrapper.SetBaseStyleCheckBoxTristate(VARIABLE_CHECKBOX_STYLE, False)
        standardStaticFieldWrapper.SetBaseStyleVerticalAlignment(VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)
        standardStaticFieldWrapper.SetBaseStyleCheckBoxDefaultValue(VARIABLE_CHECKBOX_STYLE, _FALSE)
        standardStaticFieldWrapper.SetBaseStyleHorizontalAlignment(VARIABLE_CHECKBOX_STYLE, GridHorizontalAlignment.Center)

        'Setup a base grid style for a checkbox cell that is disabled and not editable
        standardStaticFieldWrapper.CreateBaseStyle(DISABLED_VARIABLE_CHECKBOX_STYLE)
        standardStaticFieldWrapper.SetBaseStyleCellType(DISABLED_VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
        standardStaticFieldWrapper.SetBaseStyleEnabled(DISABLED_VARIABLE_CHECKBOX_STYLE, False) 'ignore editing state
        standardStaticFieldWrapper.SetBaseStyleReadOnly(DISABLED_VARIABLE_CHECKBOX_STYLE, True)
        standardStaticFieldWrapper.SetBaseStyleCheckBoxTristate(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
        standardStaticFieldWrapper.SetBaseStyleVerticalAlignment(DISABLED_VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)

        standardStaticFieldWrapper.CreateBaseStyle(VARIABLE_TEXTBOX_STYLE)
        standardStaticFieldWrapper.SetBaseStyleCellType(VARIABLE_TEXTBOX_STYLE, GridCellType.textBoxCell)
        standardStaticFieldWrapper.SetBaseStyleEnabled(VARIABLE_TEXTBOX_STYLE, True)
        standardStaticFieldWrapper.SetBaseStyleBackColor(VARIABLE_TEXTBOX_STYLE, Color.LightYellow)
        standardStaticFieldWrapper.SetBaseStyleCellBorders(VARIABLE_TEXTBOX_STYLE, CType(6, GridBorderStyle))

        'We do not want to be able to do Drag and Drop of any cell
        standardStaticFieldWrapper.DisableDragNDrop()

    End Sub

    Private Shared Sub MemberVariableInitalization()
    End Sub

    Private Sub StoreCurrentCellValue(ByVal value As Object, ByVal row As Integer, ByVal col As Integer)
        ' Converts a grid position to adapter coordinates. For example, with _firstVariableDataRow
        ' at 2, grid row 5 becomes data row 3. The column number is looked up as a string key to
        ' find the field id.
        Dim dataRow As Integer = row - _firstVariableDataRow
        Dim fieldId As String = CStr(_columnFieldMapping.ItemValue(col.ToString))
        'Store the value into the adapter.
        Try
            ' The adapter validates the value. Any exception it throws is shown to the user as a
            ' dialog, and the value is not stored.
            _dataAdapter.UpdateVariableValue(dataRow, fieldId, value)
        Catch ex As Exception
            'there is something wrong with input data;  show detailed error message.
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub InitializeTableModeOptions()
        _modeUpdatingInProgress = True
        ' Mixed mode needs at least two fields to split between developer and user. For example,
        ' one developer-defined field and no user-defined fields give 1, which disables the
        ' option.
        If (_dataAdapter.NumberOfDeveloperDefinedFields + _dataAdapter.NumberOfUserDefinedFields) < 2 Then
            _mixedModeOption.Enabled = False
        Else
            _mixedModeOption.Enabled = True
        End If

        ' The initial mode follows the current field definitions. User-defined and
        ' developer-defined fields together select mixed, user-defined fields alone select run,
        ' and no user-defined fields select method.
        If _dataAdapter.HasUserDefinedFields Then
            If _dataAdapter.HasDeveloperDefinedFields Then
                _mixedModeOption.Checked = True
            Else
                _runModeOption.Checked = True
            End If
        Else
            _methodModeOption.Checked = True
        End If

        _modeUpdatingInProgress = False
    End Sub

    ''' <summary>
    ''' Marks every variable field as user-defined, leaving non-variable fields and entries that are
    ''' not FieldData unchanged. It then wipes all values, because the values from the previous mode
    ''' no longer apply.
    ''' </summary>
    Private Sub DefineTableInRunMode()
        Dim fieldList As KeyValueList = _dataAdapter.CreateFields

        For Each kvp As DictionaryEntry In fieldList
            If TypeOf (kvp.Value) Is FieldData Then
                Dim currentField As FieldData = CType(kvp.Value, FieldData)
                If currentField.IsVariable Then
                    _dataAdapter.SetFieldAsUserDefined(currentField.Id)
                End If
            End If
        Next

        'In DeveloperDefined and mixedEntry, when going to user defined,
        'Clear all values entered in the underlying data table
        _dataAdapter.ClearAllVariableValues()
    End Sub

    ''' <summary>
    ''' Marks every variable field as developer-defined, the reverse of DefineTableInRunMode, and
    ''' then clears all values for the same reason.
    ''' </summary>
    Private Sub DefineTableInMethodMode()
        Dim fieldList As KeyValueList = _dataAdapter.CreateFields

        For Each kvp As DictionaryEntry In fieldList
            If TypeOf (kvp.Value) Is FieldData Then
                Dim currentField As FieldData = CType(kvp.Value, FieldData)
                If currentField.IsVariable Then
                    _dataAdapter.SetFieldAsDeveloperDefined(currentField.Id)
                End If
            End If
        Next

        'In Run Time Data and mixedEntry, when going to developer defined,
        'Clear all values entered in the underlying data table
        _dataAdapter.ClearAllVariableValues()
    End Sub

    ''' <summary>
    ''' Does not change field definitions, since the mixed grids assign those. It only trims the
    ''' table to one row and clears values, because in mixed mode a single value per variable serves
    ''' every cycle.
    ''' </summary>
    Private Sub DefineTableInMixMode()

        ' Remove every row except 1.
        If _dataAdapter.RowCount > 0 Then
            ' For example, with four rows the call is RemoveRowRange(1, 3), which leaves a single
            ' row. With exactly one row the call is RemoveRowRange(1, 0).
            _dataAdapter.RemoveRowRange(1, _dataAdapter.RowCount - 1)
        End If
        'Now clear rest of the values
        _dataAdapter.ClearAllVariableValues()

    End Sub

    ''' <summary>
    ''' Returns true at the first FieldData entry marked as variable. Entries of other types are
    ''' skipped, and an empty field list gives false.
    ''' </summary>
    Private Function AnyVariableFields() As Boolean
        Dim fieldList As KeyValueList = _dataAdapter.CreateFields

        For Each kvp As DictionaryEntry In fieldList
            If TypeOf (kvp.Value) Is FieldData Then
                If CType(kvp.Value, FieldData).IsVariable Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    Private Sub AnchorAllForVariableTable()

        _methodVariableTable.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or _
                                                AnchorStyles.Left Or AnchorStyles.Right
        ' Leaves an equal gap above and below the table. For example, a panel 300 high with the
        ' table at top 10 gives a height of 280.
        _methodVariableTable.Height = _assaySampleSetupPanel.Height - (_methodVariableTable.Top * 2)

    End Sub

    ''' <summary>
    ''' Without a bottom anchor the table keeps a fixed height and does not stretch when the panel
    ''' grows.
    ''' </summary>
    Private Sub AnchorTopLeftRightForVariableTable()

        _methodVariableTable.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or _
                                                AnchorStyles.Right
        _methodVariableTable.Height = 60

    End Sub
#End Region

#Region " Event handlers "
    ''' <summary>
    ''' Runs for every cell as it is drawn. Data cells lose their text margins, and the row whose
    ''' hidden id matches _selectedBlock.BlockId gets a border on all four sides so that the current
    ''' step stands out.
    ''' </summary>
    Private Sub _blocksGridControl_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            If (e.RowIndex > 0 And e.ColIndex > 0) Then
                'turn off internal text margins.
                e.Style.TextMargins.Left = 0
                e.Style.TextMargins.Right = 0
                e.Style.TextMargins.Top = 0
                e.Style.TextMargins.Bottom = 0
            End If

            If (e.RowIndex > 0 And e.ColIndex > 0) Then
                Dim topBottomBorder As New GridBorder(CType(6, GridBorderStyle), Color.FromArgb(140, 155, 190), CType(4, GridBorderWeight))
                ' AndAlso skips the comparison before any step has been activated, when
                ' _selectedBlock is Nothing. The comparison uses String.Compare, so ids that
                ' differ only in case do not match.
                If Not (_selectedBlock Is Nothing) AndAlso String.Compare(_blocksGridControl(e.RowIndex, 0).Text, _selectedBlock.BlockId) = 0 Then
                    e.Style.Borders.Bottom = topBottomBorder
                    e.Style.Borders.Top = topBottomBorder
                    e.Style.Borders.Left = topBottomBorder
                    e.Style.Borders.Right = topBottomBorder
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
    ''' Loads the step whose id sits in hidden column 0 of the current row, then picks which panels
    ''' to show. The cases are: not connected to a cycle (message shown), no variable fields (notice
    ''' shown), development (mode options shown), or run setup (variable table only).
    ''' </summary>
    Private Sub _blocksGridControl_CurrentCellActivated(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' suspend layouts on screen
            Me.SuspendLayout()
            _middlePanel.SuspendLayout()
            _methodVariablesPanel.SuspendLayout()

            Dim currentCell As GridCurrentCell = _blocksGridControl.CurrentCell
            Dim selectedBlockId As String
            selectedBlockId = _blocksGridControl(currentCell.RowIndex, 0).Text

            ' _selectedBlock is updated before the connection check, so the highlighted row
            ' follows the click even when the step is not connected to a cycle.
            _selectedBlock = MethodManager.Instance.FetchBlockAdapter(selectedBlockId)

            If _selectedBlock.IsBlockConnectedToCycle = True Then
                _dataAdapter = _selectedBlock.GetCycleDataTableAdapter
                If AnyVariableFields() Then
                    _noVariablesLabel.Visible = False
                    If _currentViewPurpose = EnterVariablesViewPurpose.Development Then
                        ' This must run before the option checks below, because it sets which
                        ' radio button is checked for this step. The guard flag stops the change
                        ' from clearing the step's values.
                        InitializeTableModeOptions()
                        If _runModeOption.Checked Then
                            ViewRunModeControls()
                        ElseIf _methodModeOption.Checked Then
                            ViewMethodModeControls()
                        ElseIf _mixedModeOption.Checked Then
                            ViewMixedModeControls()
                        End If

                        _selectTableDefinitionGroupBox.Enabled = True
                        _selectTableDefinitionGroupBox.Visible = True
                        _selectUserDefVarLabel.Visible = True
                    Else
                        _selectTableDefinitionGroupBox.Enabled = False
                        _selectTableDefinitionGroupBox.Visible = False
                        ' In run setup the mode radio buttons are hidden, and the table is always
                        ' built with values that vary by cycle.
                        _methodVariableTable.InitializeVariablesGrid(False, _dataAdapter, VariableTable.VariableEntryStyle.ValuesVaryByCycle)
                        _allCyleValuesLabel.Text = "Variable values for Assay Step " & _selectedBlock.BlockName
                        _runVariablesPanel.Visible = False
                        _runVariablesPanel.Enabled = False
                        _middlePanel.Visible = False
                        _middlePanel.Enabled = False
                        _methodVariablesPanel.Visible = True
                        _methodVariablesPanel.Enabled = True
                        _assaySampleSetupPanel.Enabled = True
                        _assaySampleSetupPanel.Visible = True
                    End If

                Else
                    _noVariablesLabel.Visible = True
                    'Set _noVariablesLabel to top-left of _selectTableDefinitionGroupBox
                    _noVariablesLabel.Top = _selectTableDefinitionGroupBox.Top + _runModeOption.Top
                    _noVariablesLabel.Left = _selectTableDefinitionGroupBox.Left + _runModeOption.Left

                    _selectTableDefinitionGroupBox.Enabled = False
                    _selectTableDefinitionGroupBox.Visible = False
                    _selectUserDefVarLabel.Visible = False
                    _runVariablesPanel.Visible = False
                    _runVariablesPanel.Enabled = False
                    _middlePanel.Visible = False
                    _middlePanel.Enabled = False
                    _methodVariablesPanel.Visible = False
                    _methodVariablesPanel.Enabled = False
                End If
            Else
                _selectTableDefinitionGroupBox.Enabled = False
                _selectTableDefinitionGroupBox.Visible = False
                _selectUserDefVarLabel.Visible = False
                _runVariablesPanel.Visible = False
                _runVariablesPanel.Enabled = False
                _middlePanel.Visible = False
                _middlePanel.Enabled = False
                _methodVariablesPanel.Visible = False
                _methodVariablesPanel.Enabled = False
                _noVariablesLabel.Visible = False

                MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _BLOCK_NOT_CONNECTED_MESSAGE)
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        Finally
            ' These calls are in Finally, so layout is resumed and the cursor is restored even
            ' when loading the step throws.
            _middlePanel.ResumeLayout()
            _methodVariablesPanel.ResumeLayout()
            ' resume layouts on screen
            Me.ResumeLayout()
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' All three radio buttons share this handler. A change raises it once for the button being
    ''' cleared and once for the one being checked. The Checked test lets only the newly checked
    ''' button act, and the guard flag skips changes made by InitializeTableModeOptions.
    ''' </summary>
    Private Sub _modeOptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' suspend layouts on screen
            Me.SuspendLayout()
            _middlePanel.SuspendLayout()
            _methodVariablesPanel.SuspendLayout()

            If CType(sender, RadioButton).Checked AndAlso Not _modeUpdatingInProgress Then
                If _runModeOption.Checked Then
                    ' The table is redefined before the panels are rebuilt, because the View
                    ' methods initialize their grids from the adapter's new field definitions.
                    DefineTableInRunMode()
                    ViewRunModeControls()
                ElseIf _methodModeOption.Checked Then
                    DefineTableInMethodMode()
                    ViewMethodModeControls()
                ElseIf _mixedModeOption.Checked Then
                    DefineTableInMixMode()
                    ViewMixedModeControls()
                End If
            End If

            _middlePanel.ResumeLayout()
            _methodVariablesPanel.ResumeLayout()
            ' resume layouts on screen
            Me.ResumeLayout()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised when the mixed grids change which variables are user-defined. The variable table is
    ''' redrawn so that it shows only the variables still entered in the method.
    ''' </summary>
    Private Sub _mixedVariableGrids_UserDefinedVariablesChanged() Handles _mixedVariableGrids.UserDefinedVariablesChanged
        Try
            'The variable grid should be updated
            _methodVariableTable.UpdateVariablesGridControl()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts with every entry panel hidden. Panels appear only once a step is activated or a mode
    ''' is chosen.
    ''' </summary>
    Private Sub MethodVariablesView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _methodVariablesPanel.Visible = False
            _methodVariablesPanel.Enabled = False
            _middlePanel.Visible = False
            _middlePanel.Enabled = False
            _runVariablesPanel.Visible = False
            _runVariablesPanel.Enabled = False
            _mixedPanel.Visible = False
            _mixedPanel.Enabled = False
            _assaySampleSetupPanel.Visible = False
            _assaySampleSetupPanel.Enabled = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _sortAlphabeticallyCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sortAlphabeticallyCheckBox.CheckedChanged
        Try
            ' Checked orders the table's columns by field name, and unchecked orders them by
            ' group. Both branches redraw the table so that the new order takes effect at once.
            If _sortAlphabeticallyCheckBox.Checked Then
                _methodVariableTable.ColumnOrder = CycleDataTableAdapter.FieldDataOrder.FieldName
                _methodVariableTable.UpdateVariablesGridControl()
            Else
                _methodVariableTable.ColumnOrder = CycleDataTableAdapter.FieldDataOrder.Group
                _methodVariableTable.UpdateVariablesGridControl()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

End Class
