' A user control that lists every field of every command in one cycle in a four-column grid
' (command, "set as variable" checkbox, property, variable name) and writes checkbox and name
' edits back to the field objects. The constructor builds the styles and headers once.
' Initialize(cycle) then stores the adapter and fills the grid through PopulateGrid, which
' rebuilds a row-to-field mapping on each call. Checkbox clicks, Space presses and finished edits
' in column 4 look up their row in that mapping and set IsVariable or UiText on the matching field
' in the container. Toggling the hide-locked checkbox refills the whole grid.
Imports Solrato.MethodRun.Model
Imports Syncfusion.Windows.Forms.Grid

Public Class VariablesInCycleDef
    Inherits UserControl


#Region "Private members"
    ''' <summary>
    ''' Source of the fields and command names. PopulateGrid dereferences it, so it must be set
    ''' before any call that fills the grid.
    ''' </summary>
    Private _cycleAdapter As CycleAdapter
    ''' <summary>
    ''' Helper around the grid for styling, sizing, covered cells and hidden rows. It is created in
    ''' the private Initialize before any style is set.
    ''' </summary>
    Private _gridWrapper As GridWrapper
    'Contains the FieldDatas rendered for current cycleAdapter.
    Private _fields As FieldDataContainer
    ' Maps the GridControl rows to fieldnames 
    Private _gridToFieldMapping As ArrayList

    ''' <summary>
    ''' When True, PopulateGrid hides rows whose descriptor may not vary. Only the hide-locked
    ''' checkbox handler changes it, and that handler refills the grid right after.
    ''' </summary>
    Private _hideLockedFields As Boolean

    ''' <summary>
    ''' Base style names shared between InitializeGridBaseStyles and the per-cell assignments.
    ''' Standard is the disabled static style that column 4 falls back to when a checkbox is
    ''' cleared.
    ''' </summary>
    Private Const STANDARD_STYLE As String = "Standard"
    Private Const STATIC_STYLE As String = "CommandLabel"
    Private Const VARIABLE_CHECKBOX_STYLE As String = "VariableCheckBox"
    Private Const DISABLED_VARIABLE_CHECKBOX_STYLE As String = "DisabledVariableCheckBox"
    Private Const VARIABLE_TEXTBOX_STYLE As String = "VariableTextBox"

#End Region


    ''' <summary>
    ''' Row of the current cell, kept by CurrentCellMoved. PopulateGrid uses it to decide whether to
    ''' scroll back to the top after a rebuild.
    ''' </summary>
    Private _lastrow As Integer


#Region "Public interface"

    ''' <summary>
    ''' Setting this only stores the adapter and does not refill the grid. Initialize both stores
    ''' the adapter and fills the grid.
    ''' </summary>
    Public Property cycleAdapterItem() As CycleAdapter
        Get
            Return _cycleAdapter
        End Get
        Set(ByVal Value As CycleAdapter)
            _cycleAdapter = Value
        End Set
    End Property

    ''' <summary>
    ''' Sizing runs after PopulateGrid so columns and rows fit the new content across the full range
    ''' from 0 to RowCount/ColCount. Enter then moves down, and WrapGrid lets movement past the last
    ''' cell continue on the next row.
    ''' </summary>
    Public Sub Initialize(ByVal cycle As CycleAdapter)
        _cycleAdapter = cycle
        Me.PopulateGrid()
        _gridWrapper.ResizeColumnsToFitContents(0, 0, _variablesGridControl.RowCount, _variablesGridControl.ColCount, True, True)
        _gridWrapper.ResizeRowsToFitContents(0, 0, _variablesGridControl.RowCount, _variablesGridControl.ColCount, True, True)
        _gridWrapper.SetEnterKeyBehaviour(GridDirectionType.Down)
        _variablesGridControl.Model.Options.WrapCellBehavior = GridWrapCellBehavior.WrapGrid
    End Sub

#End Region

    ''' <summary>
    ''' InitializeComponent must run first because the private Initialize uses the designer-created
    ''' grid.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.Initialize()
    End Sub

#Region "Internal functions"

    ''' <summary>
    ''' These three handlers are attached here, while the others use Handles clauses. The LostFocus
    ''' handler ends any open edit when the grid loses focus, so text typed into column 4 is
    ''' committed.
    ''' </summary>
    Private Sub Initialize()
        _gridWrapper = New GridWrapper(_variablesGridControl)
        AddHandler _variablesGridControl.CheckBoxClick, AddressOf _variablesGridControl_CheckBoxClick

        AddHandler _variablesGridControl.LostFocus, AddressOf _variablesGridControl_LostFocus
        AddHandler _variablesGridControl.CurrentCellEditingComplete, AddressOf _variablesGridControl_CurrentCellEditingComplete

        ' Styles must exist before PrepareGridAppearance assigns them as column base styles.
        InitializeGridBaseStyles()
        PrepareGridAppearance()
        InitializeGridHeaders()
    End Sub

    ''' <summary>
    ''' Headers go in row 0, which PrepareGridAppearance keeps visible even though both header
    ''' counts are set to zero.
    ''' </summary>
    Private Sub InitializeGridHeaders()
        With _variablesGridControl
            .Item(0, 1).Text = "Command"
            .Item(0, 2).Text = "Set as variable"
            .Item(0, 3).Text = "Property"
            .Item(0, 4).Text = "Variable name"
        End With
    End Sub

    Private Sub InitializeGridBaseStyles()
        With _gridWrapper
            ' Checked is stored as "True" and unchecked as "False". These match Boolean.ToString
            ' in PopulateGrid and the "False" comparison in the checkbox handlers.
            .SetCheckBoxOptions("True", "False", "", False)
            .SetBaseStyleTextColor(STANDARD_STYLE, Color.Black)
            .SetBaseStyleBackColor(STANDARD_STYLE, Color.White)
            .SetBaseStyleAutosize(STANDARD_STYLE, True)
            .SetBaseStyleWrapText(STANDARD_STYLE, False)
            ' Standard cells are disabled static cells, so a column-4 cell reverted to this style
            ' cannot be edited.
            .SetBaseStyleEnabled(STANDARD_STYLE, False)
            .SetBaseStyleCellBorders(STANDARD_STYLE, GridBorderStyle.None)
            .SetBaseStyleCellType(STANDARD_STYLE, GridCellType.staticCell)

            .SetBaseStyleTextColor("Column Header", Color.Black)
            .SetBaseStyleTextAlignment("Column Header", GridTextAlign.Left)
            .SetBaseStyleWrapText("Header", False)

            .CreateBaseStyle(STATIC_STYLE)
            .SetBaseStyleBackColor(STATIC_STYLE, Color.White)
            .SetBaseStyleTextColor(STATIC_STYLE, Color.Black)
            .SetBaseStyleAutosize(STATIC_STYLE, True)
            .SetBaseStyleWrapText(STATIC_STYLE, False)
            .SetBaseStyleReadOnly(STATIC_STYLE, True)
            .SetBaseStyleEnabled(STATIC_STYLE, False)
            .SetBaseStyleCellBorders(STATIC_STYLE, GridBorderStyle.None)

            .CreateBaseStyle(VARIABLE_CHECKBOX_STYLE)
            .SetBaseStyleCellType(VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
            .SetBaseStyleEnabled(VARIABLE_CHECKBOX_STYLE, True)
            .SetBaseStyleReadOnly(VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleCheckBoxTristate(VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleVerticalAlignment(VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)
            .SetBaseStyleHorizontalAlignment(VARIABLE_CHECKBOX_STYLE, GridHorizontalAlignment.Center)
            .SetBaseStyleCheckBoxDefaultValue(VARIABLE_CHECKBOX_STYLE, "False")

            ' Checkbox style for fields that may not vary: disabled and read-only, so the user
            ' cannot toggle them.
            .CreateBaseStyle(DISABLED_VARIABLE_CHECKBOX_STYLE)
            .SetBaseStyleCellType(DISABLED_VARIABLE_CHECKBOX_STYLE, GridCellType.checkBoxCell)
            .SetBaseStyleEnabled(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleReadOnly(DISABLED_VARIABLE_CHECKBOX_STYLE, True)
            .SetBaseStyleCheckBoxTristate(DISABLED_VARIABLE_CHECKBOX_STYLE, False)
            .SetBaseStyleVerticalAlignment(DISABLED_VARIABLE_CHECKBOX_STYLE, GridVerticalAlignment.Middle)
            .SetBaseStyleHorizontalAlignment(DISABLED_VARIABLE_CHECKBOX_STYLE, GridHorizontalAlignment.Center)

            ' Editable text box for column 4, applied only while the row's field is a variable.
            .CreateBaseStyle(VARIABLE_TEXTBOX_STYLE)
            .SetBaseStyleCellType(VARIABLE_TEXTBOX_STYLE, GridCellType.textBoxCell)
            .SetBaseStyleEnabled(VARIABLE_TEXTBOX_STYLE, True)
            .SetBaseStyleCellBorders(VARIABLE_TEXTBOX_STYLE, GridBorderStyle.DashDotDot)
        End With
    End Sub

    ''' <summary>
    ''' Column 0 is hidden, so visible data starts at column 1 and data rows start at row 1 under
    ''' the header row 0.
    ''' </summary>
    Private Sub PrepareGridAppearance()
        ' Hide heading column
        _variablesGridControl.Cols.Hidden(0) = True
        _variablesGridControl.Rows.Hidden(0) = False
        _variablesGridControl.Rows.HeaderCount = 0
        _variablesGridControl.Cols.HeaderCount = 0

        ' make sure we have a grid with sufficient dimensions to avoid crash when scrollbars are set
        _variablesGridControl.ColCount = 4
        ' Zero rows leaves only the header row 0 until PopulateGrid adds rows.
        _variablesGridControl.RowCount = 0

        With _gridWrapper
            .RemoveYellowishColorToneInHeaders()
            .DisableDragNDrop()
            .SetBackgroundColor(Color.White)
        End With

        ' Set columns base style
        _variablesGridControl.ColStyles(1).BaseStyle = STATIC_STYLE
        ' Column 2 is the only checkbox column by default. Columns 1, 3 and 4 are read-only static
        ' text unless a cell overrides its style.
        _variablesGridControl.ColStyles(2).BaseStyle = VARIABLE_CHECKBOX_STYLE
        _variablesGridControl.ColStyles(3).BaseStyle = STATIC_STYLE
        _variablesGridControl.ColStyles(4).BaseStyle = STATIC_STYLE
        ' With WantTabKey False, the grid does not take the Tab key for moving between cells.
        _variablesGridControl.WantTabKey = False
        'Set cell borders
        _variablesGridControl.ColStyles(4).Borders.Right = New GridBorder(GridBorderStyle.DashDotDot)
        _variablesGridControl.AllowSelection = GridSelectionFlags.Cell
    End Sub

    ' Adds rows to the grid
    '
    Public Sub PopulateGrid()
        ' The update batch is closed by EndUpdate at the end, so the rebuild is not repainted row
        ' by row.
        _gridWrapper.BeginUpdate()

        _gridToFieldMapping = New ArrayList

        ' Index 0 holds a placeholder string so a mapping index equals a grid row number. For
        ' example, the first field goes to grid row 1 and to mapping(1). Row 0 cannot be cast to
        ' DictionaryEntry by the lookup functions.
        _gridToFieldMapping.Add("Dummy post to compensate that rows starts at index 0 and Arraylist at index 1")

        ' The field container is fetched again on every populate, and the lookup functions write
        ' into this instance.
        _fields = _cycleAdapter.GetFields()

        ' Resetting to zero rows makes a repopulate rebuild the grid rather than append to it.
        _variablesGridControl.RowCount = 0

        Dim field As FieldData
        Dim rowCount As Integer = 0

        Dim firstRow, lastRow As Integer
        Dim dynDatas As ArrayList
        Dim orderedCommandList As ArrayList = _fields.OrderedCommandIdList
        ' OrderedFieldList(j) is read by the same index as OrderedCommandIdList(j), so both lists
        ' are expected to be parallel. Commands with no fields add no rows.
        For j As Integer = 0 To orderedCommandList.Count - 1
            dynDatas = CType(_fields.OrderedFieldList(j), ArrayList)
            If dynDatas.Count > 0 Then
                _variablesGridControl.RowCount += dynDatas.Count
                ' Example: the grid already has 3 rows and a command has 2 fields. RowCount
                ' becomes 5, so firstRow is 4 and lastRow is 5.
                firstRow = _variablesGridControl.RowCount - dynDatas.Count + 1 ' <-- Count headerrow
                lastRow = _variablesGridControl.RowCount ' <-- Ibid

                ' Column 1 is covered across the command's rows so the command name spans its
                ' group. The placeholder text is overwritten inside the loop.
                _gridWrapper.SetCoveredCell(firstRow, 1, lastRow, 1, "Value will be set in the loop...")
                ' Put bottom border on the last row for the current command.
                _variablesGridControl.RowStyles(lastRow).Borders.Bottom = New GridBorder(GridBorderStyle.DashDotDot)
                ' A dashed bottom border on the command cell and on the group's last row draws a
                ' separator between command groups.
                _variablesGridControl.Item(firstRow, 1).Borders.Bottom = New GridBorder(GridBorderStyle.DashDotDot)
                _variablesGridControl.Item(lastRow, 4).Borders.Right = New GridBorder(GridBorderStyle.DashDotDot)

                ' rowCount starts at 0 and grows by one per field, just as RowCount grows per
                ' group, so it always points at the row being filled.
                For Each field In dynDatas
                    ' Set the data
                    rowCount += 1

                    ' Fill the tuples to be able to update the FieldData object when cells change
                    _gridToFieldMapping.Add(New DictionaryEntry(orderedCommandList(j), field.DynamicDataDescriptor.Name))

                    ' Set cell contents
                    _variablesGridControl.Item(rowCount, 1).Text = field.OwnerUiText
                    ' This second assignment replaces OwnerUiText, so the cell shows the GuiName
                    ' of the command found by the descriptor's owner id.
                    _variablesGridControl.Item(rowCount, 1).Text = _cycleAdapter.GetCommand(field.DynamicDataDescriptor.OwnerId).GuiName

                    ' Stored as the text "True" or "False" to match the checkbox options set in
                    ' InitializeGridBaseStyles.
                    _variablesGridControl.Item(rowCount, 2).CellValue = field.IsVariable.ToString
                    _variablesGridControl.Item(rowCount, 3).Text = field.UiPurposeText

                    ' A variable field gets an editable, bordered column-4 cell showing its
                    ' current UiText. Any other field keeps a read-only, empty name cell.
                    If field.IsVariable Then
                        _variablesGridControl.Item(rowCount, 4).BaseStyle = VARIABLE_TEXTBOX_STYLE
                        _variablesGridControl.Item(rowCount, 4).Borders.All = New GridBorder(GridBorderStyle.DashDotDot)
                        _variablesGridControl.Item(rowCount, 4).Text = field.UiText
                    Else
                        _variablesGridControl.Item(rowCount, 4).BaseStyle = STATIC_STYLE
                    End If

                    ' Set the basestyle so we always can have the the unselected overriden value available.
                    If field.DynamicDataDescriptor.Varies = DynamicDataVaries.MayNotVary Then
                        ' A locked field's checkbox is disabled. HiddenRow receives the flag in
                        ' both cases, so the row is hidden or shown to match the hide-locked
                        ' checkbox.
                        _variablesGridControl.Item(rowCount, 2).BaseStyle = DISABLED_VARIABLE_CHECKBOX_STYLE
                        _gridWrapper.HiddenRow(rowCount, _hideLockedFields)
                    End If


                Next
            End If
        Next

        ' Setting topindex to the last row only works before the grid control is rendered
        ' otherwise the topindex could be atainted with new rows and no existing topindex row
        ' will be InvalidArgumentException
        If Not _variablesGridControl.IsVisibleCell(_lastrow, 1) Then

            ' Scrolls back to the top when the remembered row is not visible, for example after a
            ' rebuild with fewer rows.
            _variablesGridControl.SetTopRow(0)

        End If

        ' Closes the update batch opened at the start of PopulateGrid.
        _gridWrapper.EndUpdate(True)
    End Sub

    ' Updates the field object based on the gridrow.
    ' Returns only false if mapping does not exist in the mapping between harward coded enum and uie.
    ' Should not occure at all and should result in an exception to inform about bug.
    '
    Private Function SetVariable(ByVal gridRow As Integer, ByVal variable As Boolean) As Boolean
        ' The entry's Key is the command id and its Value is the descriptor name. Both together
        ' identify the field in the container. The return value is False when no field matches,
        ' and the callers here do not check it.
        Dim dictionaryEntry As DictionaryEntry = CType(_gridToFieldMapping.Item(gridRow), DictionaryEntry)

        Dim dynamicDataId As String = CStr(dictionaryEntry.Key)
        Dim propertyId As String = CStr(dictionaryEntry.Value)

        Dim fieldData As FieldData = _fields.Item(dynamicDataId, propertyId)
        If Not fieldData Is Nothing Then
            fieldData.IsVariable = variable
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads the committed value straight from the grid model cell and stores it as the field's
    ''' UiText. It returns False if the mapped field is not found.
    ''' </summary>
    Private Function SetVariableUIText(ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim dictionaryEntry As DictionaryEntry = CType(_gridToFieldMapping.Item(row), DictionaryEntry)

        Dim dynamicDataId As String = CStr(dictionaryEntry.Key)
        Dim propertyId As String = CStr(dictionaryEntry.Value)

        Dim fieldData As FieldData = _fields.Item(dynamicDataId, propertyId)
        If Not fieldData Is Nothing Then
            fieldData.UiText = CStr(_variablesGridControl.Model(row, col).CellValue)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the name stored on the field, so checking a box again restores the name typed
    ''' earlier. It returns an empty string when the mapped field is not found.
    ''' </summary>
    Private Function GetVariableUIText(ByVal row As Integer, ByVal col As Integer) As String
        Dim dictionaryEntry As DictionaryEntry = CType(_gridToFieldMapping.Item(row), DictionaryEntry)

        Dim dynamicDataId As String = CStr(dictionaryEntry.Key)
        Dim propertyId As String = CStr(dictionaryEntry.Value)

        Dim fieldData As FieldData = _fields.Item(dynamicDataId, propertyId)
        If Not fieldData Is Nothing Then
            Return fieldData.UiText
        Else
            Return ""
        End If

    End Function

#End Region


#Region "Eventhandlers"

    ''' <summary>
    ''' The branch treats "False" as a box being checked, so the cell is read as still holding its
    ''' value from before the click.
    ''' </summary>
    Private Sub _variablesGridControl_CheckBoxClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            ' Sets the rightmost cell to an editable textbox depending on whether the checkbox on the 
            ' left. Also updates the outlying field collection accordingly.
            If CStr(_variablesGridControl.Item(e.RowIndex, e.ColIndex).CellValue).Equals("False") Then
                ' ColIndex + 2 moves from the checkbox column 2 to the variable-name column 4.
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).BaseStyle = VARIABLE_TEXTBOX_STYLE
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Borders.All = New GridBorder(GridBorderStyle.DashDotDot)
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Text = GetVariableUIText(e.RowIndex, e.ColIndex)
                SetVariable(e.RowIndex, True)
            Else
                ' Clearing only blanks the cell and resets its style. The field's UiText is not
                ' changed here, so GetVariableUIText can restore the name if the box is checked
                ' again. The right border is not reset, so it keeps the column's dashed edge.
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).BaseStyle = STANDARD_STYLE
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Borders.Top = New GridBorder(GridBorderStyle.None)
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Borders.Bottom = New GridBorder(GridBorderStyle.None)
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Borders.Left = New GridBorder(GridBorderStyle.None)
                _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Text = ""
                SetVariable(e.RowIndex, False)
                ' If this row is the last of its command group, the group's dashed bottom
                ' separator is drawn again after being cleared above.
                If _variablesGridControl.RowStyles(e.RowIndex).Borders.Bottom.Style = GridBorderStyle.DashDotDot Then
                    _variablesGridControl.Item(e.RowIndex, e.ColIndex + 2).Borders.Bottom = New GridBorder(GridBorderStyle.DashDotDot)
                End If

            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard counterpart of the checkbox click: Space on column 2 applies the same branch, using
    ''' the current cell instead of the event's indices.
    ''' </summary>
    Private Sub _variablesGridControl_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _variablesGridControl.CurrentCellKeyDown
        ' The current cell is read before the Try block, so a failure here is not passed to the
        ' exception dialog.
        Dim row As Integer = _variablesGridControl.CurrentCell.RowIndex
        Dim col As Integer = _variablesGridControl.CurrentCell.ColIndex
        Try
            ' Sets the rightmost cell to an editable textbox depending on whether the checkbox on the 
            ' leftmost is empty or not using KeyDown event when space key is pressed
            If e.KeyCode = Keys.Space And col = 2 Then
                If CStr(_variablesGridControl.Item(row, col).CellValue).Equals("False") Then
                    _variablesGridControl.Item(row, col + 2).BaseStyle = VARIABLE_TEXTBOX_STYLE
                    _variablesGridControl.Item(row, col + 2).Borders.All = New GridBorder(GridBorderStyle.DashDotDot)
                    _variablesGridControl.Item(row, col + 2).Text = GetVariableUIText(row, col)
                    SetVariable(row, True)
                Else
                    _variablesGridControl.Item(row, col + 2).BaseStyle = STANDARD_STYLE
                    _variablesGridControl.Item(row, col + 2).Borders.Top = New GridBorder(GridBorderStyle.None)
                    _variablesGridControl.Item(row, col + 2).Borders.Bottom = New GridBorder(GridBorderStyle.None)
                    _variablesGridControl.Item(row, col + 2).Borders.Left = New GridBorder(GridBorderStyle.None)
                    _variablesGridControl.Item(row, col + 2).Text = ""
                    SetVariable(row, False)
                    If _variablesGridControl.RowStyles(row).Borders.Bottom.Style = GridBorderStyle.DashDotDot Then
                        _variablesGridControl.Item(row, col + 2).Borders.Bottom = New GridBorder(GridBorderStyle.DashDotDot)
                    End If
                End If

            End If

        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _hideLockedFieldsCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _hideLockedFieldsCheckBox.CheckedChanged
        Try
            ' Stores the flag before refilling so PopulateGrid hides or shows locked rows to
            ' match. Any failure, including one from a refill with no adapter set, goes to the
            ' exception dialog.
            _hideLockedFields = _hideLockedFieldsCheckBox.Checked
            Me.PopulateGrid()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _variablesGridControl_CurrentCellEditingComplete(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Only edits in the variable-name column are written back to a field.
            If _variablesGridControl.CurrentCell.ColIndex = 4 Then
                SetVariableUIText(_variablesGridControl.CurrentCell.RowIndex, _variablesGridControl.CurrentCell.ColIndex)
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _variablesGridControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Ends the open edit so a name typed in column 4 is committed before focus leaves the
            ' grid.
            _variablesGridControl.EndEdit()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _variablesGridControl_CurrentCellMoved(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovedEventArgs) Handles _variablesGridControl.CurrentCellMoved
        Try
            ' Remembered for the visibility check at the end of PopulateGrid.
            _lastrow = _variablesGridControl.CurrentCell.RowIndex
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

End Class
