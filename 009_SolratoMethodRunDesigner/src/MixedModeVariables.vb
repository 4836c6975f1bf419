' Shows the cycle's variable fields in two read-only, three-column grids. The method-mode grid
' lists variables that the adapter does not report as user-defined, and the run-mode grid lists
' those it does. Initialize must run first: it stores the adapter and the grouping flag, creates
' one GridWrapper per grid, lays out both grids and fills them. The two move buttons read field
' ids from the selected rows, switch each field's user-defined flag on the adapter, rebuild both
' grids from the adapter, reselect the moved rows and raise UserDefinedVariablesChanged. Handlers
' shared by both grids keep the current cell in column 0 and tint it with the selection color.
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Public Class MixedModeVariables
    Inherits System.Windows.Forms.UserControl

#Region "Private data members"
    'Class fields
    Private _dataAdapter As CycleDataTableAdapter
    ''' <summary>
    ''' When True, PrepareVariableGrid hides the Group column of both grids.
    ''' </summary>
    Private _hideGrouping As Boolean

    ''' <summary>
    ''' Both wrappers stay Nothing until Initialize creates them, so the prepare and populate
    ''' methods cannot run before Initialize.
    ''' </summary>
    Private _methodModeGridWrapper As GridWrapper
    Private _runModeGridWrapper As GridWrapper

    'Constants for col indexes
    Private Const _GRID_COMMAND_COL As Integer = 1
    ''' <summary>
    ''' Column 0 is the default header column and holds only a blank. Columns 1 to 3 hold the data,
    ''' and the Tag of the command column carries the field id.
    ''' </summary>
    Private Const _GRID_GROUP_COL As Integer = 2
    Private Const _GRID_VARIABLE_COL As Integer = 3
#End Region

#Region "Component Designer code"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Initializers "


    ''' <summary>
    ''' Picks the wrapper by comparing references. Any grid that is not the method-mode grid is
    ''' handled with the run-mode wrapper.
    ''' </summary>
    Private Sub PrepareVariableGrid(ByVal grid As GridControl)
        grid.SuspendLayout()

        Dim gridWrapper As GridWrapper
        If grid Is _methodModeVariablesGrid Then
            gridWrapper = _methodModeGridWrapper
        Else
            gridWrapper = _runModeGridWrapper
        End If

        gridWrapper.SetResizeOptionNone(True, False)

        ' Wipes earlier content and headers so the same routine can lay out either grid from a
        ' blank state.
        grid.ClearCells(grid.GridCellsRange, False)
        grid.Rows.HeaderCount = 0
        grid.Cols.HeaderCount = 0
        grid.Model.Rows.FrozenCount = 0 'Freeze count should reset to 0.

        'Set base styles' defaults
        grid.ColCount = 3 'There are 3 columns.
        ' With no data rows, row 0 still takes the column captions set below. Data rows are
        ' appended from index 1.
        grid.RowCount = 0
        grid.BaseStylesMap("Standard").StyleInfo.TextColor = Color.Black
        grid.BaseStylesMap("Column Header").StyleInfo.TextColor = Color.Black
        grid.BaseStylesMap("Column Header").StyleInfo.TextAlign = GridTextAlign.Left
        grid.BaseStylesMap("Column Header").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Header").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Header").StyleInfo.WrapText = False

        grid(0, _GRID_COMMAND_COL).Text = "Command"
        grid(0, _GRID_GROUP_COL).Text = "Group"
        grid(0, _GRID_VARIABLE_COL).Text = "Variable"

        gridWrapper.RemoveYellowishColorToneInHeaders()

        gridWrapper.SetBackgroundColor(Color.White)
        gridWrapper.DisableDragNDrop()

        'Support mouse selection 
        grid.ListBoxSelectionMode = SelectionMode.One

        gridWrapper.RemoveYellowishColorToneInHeaders()

        gridWrapper.HideDefaultHeaderColumn(True)

        gridWrapper.SetColumnReadOnly(_GRID_COMMAND_COL, True)
        gridWrapper.SetColumnReadOnly(_GRID_GROUP_COL, True)
        gridWrapper.SetColumnReadOnly(_GRID_VARIABLE_COL, True)

        gridWrapper.SetBaseStyleCellType("Standard", GridCellType.staticCell)

        gridWrapper.AllowResizeColumnsInsideGrid()

        ' Together with the static cell type and the read-only columns, this keeps the grid for
        ' selection only, with no cell editing.
        grid.ActivateCurrentCellBehavior = GridCellActivateAction.None

        grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
        grid.WantTabKey = False

        If _hideGrouping Then
            ' Column 2 is the Group column.
            gridWrapper.HiddenColumn(2, True)
        End If

        ' Starts with row 1 selected across columns 0 to 3, a whole row.
        grid.Selections.Add(GridWrapper.CreateCellRange(1, 0, 1, 3))


        grid.VScrollBehavior = GridScrollbarMode.Automatic
        grid.HScrollBehavior = GridScrollbarMode.Automatic


        ' Sizing uses the method-mode grid's row and column counts for whichever grid is being
        ' prepared.
        gridWrapper.ResizeColumnsToFitContents(0, 0, _methodModeVariablesGrid.RowCount, _methodModeVariablesGrid.ColCount, True, True)
        gridWrapper.ResizeRowsToFitContents(0, 0, _methodModeVariablesGrid.RowCount, _methodModeVariablesGrid.ColCount, True, True)

        grid.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch from CreateFields. Only FieldData entries whose IsVariable is
    ''' set and that the adapter does not report as user-defined are listed, and other entry types
    ''' are skipped.
    ''' </summary>
    Private Sub PopulateMethodModeVariablesGrid()
        _methodModeVariablesGrid.BeginUpdate()
        _methodModeVariablesGrid.ClearCells(_methodModeVariablesGrid.GridCellsRange, False)

        ' Removes rows 1 through RowCount, so the grid has no data rows before appending starts.
        If _methodModeVariablesGrid.RowCount > 0 Then
            'Remove all rows from datasource.
            _methodModeGridWrapper.RemoveRows(1, _methodModeVariablesGrid.RowCount)
        End If

        Dim fields As KeyValueList = _dataAdapter.CreateFields()
        For Each deEntry As DictionaryEntry In fields
            If (TypeOf deEntry.Value Is FieldData) Then

                Dim value As FieldData = DirectCast(deEntry.Value, FieldData)
                If (value.IsVariable AndAlso Not _dataAdapter.IsUserDefined(value.Id)) Then
                    _methodModeGridWrapper.AddRowToGridModel()
                    ' After each append the new row is the last one, so the third appended row
                    ' lands at index 3.
                    Dim row As Integer = _methodModeVariablesGrid.RowCount
                    _methodModeVariablesGrid(row, 0).Text = " "
                    ' Looks up the cycle adapter for this cycle, then the command that owns the
                    ' field's descriptor, and takes that command's name identifier.
                    Dim commandName As String = MethodManager.Instance.FetchCycleAdapter(_dataAdapter.CycleId).GetCommand(value.DynamicDataDescriptor.OwnerId).NameIdentifier.ToString()

                    ' The command cell shows the owner's UI text, a space, then the command name.
                    _methodModeVariablesGrid(row, _GRID_COMMAND_COL).Text = value.OwnerUiText + " " + commandName
                    ' The move methods read this id back to tell the adapter which fields changed
                    ' and to reselect rows after a rebuild.
                    _methodModeVariablesGrid(row, _GRID_COMMAND_COL).Tag = value.Id
                    _methodModeVariablesGrid(row, _GRID_GROUP_COL).Text = value.DynamicDataDescriptor.GroupName
                    _methodModeVariablesGrid(row, _GRID_VARIABLE_COL).Text = value.UiText

                End If
            End If
        Next

        _methodModeGridWrapper.ResizeColumnsToFitContents(0, 0, _methodModeVariablesGrid.RowCount, _methodModeVariablesGrid.ColCount, True, True)
        _methodModeGridWrapper.ResizeRowsToFitContents(0, 0, _methodModeVariablesGrid.RowCount, _methodModeVariablesGrid.ColCount, True, True)
        ' Ends the batch update begun at the top. The layout is redrawn once, after all rows are
        ' written.
        _methodModeVariablesGrid.EndUpdate()
        _methodModeVariablesGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Shared by both grids: whatever cell the user activates, the current cell is moved to column
    ''' 0.
    ''' </summary>
    Private Sub OnGridCurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles _methodModeVariablesGrid.CurrentCellActivating, _runModeVariablesGrid.CurrentCellActivating
        Try
            e.ColIndex = 0
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moving the current cell, by mouse or keyboard, also lands it in column 0.
    ''' </summary>
    Private Sub OnGridCurrentCellMoving(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) Handles _methodModeVariablesGrid.CurrentCellMoving, _runModeVariablesGrid.CurrentCellMoving
        Try
            e.ColIndex = 0

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the method-mode fill but keeps only variables the adapter reports as user-defined. A
    ''' variable that satisfies the filters therefore appears in exactly one of the two grids.
    ''' </summary>
    Private Sub PopulateRunModeVariablesGrid()
        _runModeVariablesGrid.BeginUpdate()
        _runModeVariablesGrid.ClearCells(_runModeVariablesGrid.GridCellsRange, False)

        If _runModeVariablesGrid.RowCount > 0 Then
            'Remove all rows from datasource.
            _runModeGridWrapper.RemoveRows(1, _runModeVariablesGrid.RowCount)
        End If

        Dim fields As KeyValueList = _dataAdapter.CreateFields()
        For Each deEntry As DictionaryEntry In fields
            If (TypeOf deEntry.Value Is FieldData) Then

                Dim value As FieldData = DirectCast(deEntry.Value, FieldData)
                If (value.IsVariable AndAlso _dataAdapter.IsUserDefined(value.Id)) Then
                    _runModeGridWrapper.AddRowToGridModel()
                    Dim row As Integer = _runModeVariablesGrid.RowCount
                    _runModeVariablesGrid(row, 0).Text = " "
                    Dim commandName As String = MethodManager.Instance.FetchCycleAdapter(_dataAdapter.CycleId).GetCommand(value.DynamicDataDescriptor.OwnerId).NameIdentifier.ToString()

                    _runModeVariablesGrid(row, _GRID_COMMAND_COL).Text = value.OwnerUiText + " " + commandName
                    _runModeVariablesGrid(row, _GRID_COMMAND_COL).Tag = value.Id
                    _runModeVariablesGrid(row, _GRID_GROUP_COL).Text = value.DynamicDataDescriptor.GroupName
                    _runModeVariablesGrid(row, _GRID_VARIABLE_COL).Text = value.UiText


                End If
            End If
        Next

        _runModeGridWrapper.ResizeColumnsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)
        _runModeGridWrapper.ResizeRowsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)
        _runModeVariablesGrid.EndUpdate()
        _runModeVariablesGrid.Refresh()
    End Sub


    ''' <summary>
    ''' Ids are gathered before anything is rebuilt, because repopulating clears the cells and their
    ''' Tags.
    ''' </summary>
    Private Sub MoveToMethodMode()
        'Gather the selected variable Ids in run mode grid.
        Dim selectedVariablesIds As New ArrayList
        Dim start As Integer
        Dim ranges As GridRangeInfoList = _runModeVariablesGrid.Selections.Ranges

        For j As Integer = 0 To ranges.Count - 1
            start = ranges(j).Top
            ' Top and Bottom are inclusive, so a range covering rows 2 to 4 adds three ids.
            For r As Integer = start To ranges(j).Bottom
                selectedVariablesIds.Add(_runModeVariablesGrid(r, _GRID_COMMAND_COL).Tag)
            Next
        Next

        For i As Integer = 0 To selectedVariablesIds.Count - 1
            ' The Tag holds the id string written by the populate methods.
            _dataAdapter.SetFieldAsDeveloperDefined(CStr(selectedVariablesIds(i)))
        Next

        ' Both grids are rebuilt from the adapter, so the moved fields leave the run-mode grid and
        ' show up in the method-mode grid.
        PopulateRunModeVariablesGrid()
        _runModeVariablesGrid.Selections.Clear()

        PopulateMethodModeVariablesGrid()
        _methodModeVariablesGrid.Selections.Clear()


        'Re-select all the moved rows.
        For j As Integer = 0 To _methodModeVariablesGrid.RowCount
            ' Rows are matched by id, not by position, because a rebuilt grid follows the
            ' adapter's field order and the moved rows may land anywhere.
            If selectedVariablesIds.Contains(_methodModeVariablesGrid(j, _GRID_COMMAND_COL).Tag) Then
                _methodModeVariablesGrid.Selections.Add(GridWrapper.CreateCellRange(j, 0, j, 3))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Inverse of MoveToMethodMode: the selected method-mode variables are marked user-defined and
    ''' move to the run-mode grid.
    ''' </summary>
    Private Sub MoveToRunMode()
        'Gather the selected variable Ids in method mode grid.
        Dim selectedVariablesIds As New ArrayList
        Dim start As Integer
        Dim ranges As GridRangeInfoList = _methodModeVariablesGrid.Selections.Ranges

        For j As Integer = 0 To ranges.Count - 1
            start = ranges(j).Top
            For r As Integer = start To ranges(j).Bottom
                selectedVariablesIds.Add(_methodModeVariablesGrid(r, _GRID_COMMAND_COL).Tag)
            Next
        Next

        For i As Integer = 0 To selectedVariablesIds.Count - 1
            ' After this call IsUserDefined holds for the field, so the run-mode populate picks it
            ' up.
            _dataAdapter.SetFieldAsUserDefined(CStr(selectedVariablesIds(i)))
        Next

        PopulateMethodModeVariablesGrid()
        _methodModeVariablesGrid.Selections.Clear()

        PopulateRunModeVariablesGrid()
        _runModeVariablesGrid.Selections.Clear()

        'Re-select all the moved rows.
        For j As Integer = 0 To _runModeVariablesGrid.RowCount
            If selectedVariablesIds.Contains(_runModeVariablesGrid(j, _GRID_COMMAND_COL).Tag) Then
                _runModeVariablesGrid.Selections.Add(GridWrapper.CreateCellRange(j, 0, j, 3))
            End If
        Next

    End Sub

    'This event is raised to inform the container if  user defined fields are changed.
    Friend Event UserDefinedVariablesChanged()
    ''' <summary>
    ''' The order matters. The wrappers must exist before PrepareVariableGrid uses them, and both
    ''' grids must be laid out before the populate methods write into columns 1 to 3.
    ''' </summary>
    Friend Sub Initialize(ByVal dataAdapter As CycleDataTableAdapter, ByVal hideGrouping As Boolean)
        _dataAdapter = dataAdapter
        _hideGrouping = hideGrouping

        _methodModeGridWrapper = New GridWrapper(_methodModeVariablesGrid)
        _runModeGridWrapper = New GridWrapper(_runModeVariablesGrid)

        PrepareVariableGrid(_methodModeVariablesGrid)
        PrepareVariableGrid(_runModeVariablesGrid)

        PopulateMethodModeVariablesGrid()
        PopulateRunModeVariablesGrid()
    End Sub
#End Region


#Region "Handlers"

    ''' <summary>
    ''' The change event fires only if the move finishes without an exception. Any failure is shown
    ''' in a dialog owned by the parent form.
    ''' </summary>
    Private Sub _moveToMethodMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moveToMethodMode.Click
        Try
            MoveToMethodMode()
            RaiseEvent UserDefinedVariablesChanged()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the other button, moving rows the other way.
    ''' </summary>
    Private Sub _moveToRunMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moveToRunMode.Click
        Try
            MoveToRunMode()
            RaiseEvent UserDefinedVariablesChanged()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after each cell of either grid is drawn. Only the current cell gets the extra fill.
    ''' </summary>
    Private Sub _grid_CellDrawn(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridDrawCellEventArgs) Handles _methodModeVariablesGrid.CellDrawn, _runModeVariablesGrid.CellDrawn
        Try
            Dim g As GridControl = DirectCast(sender, GridControl)

            ' Current Cell position
            Dim cc As GridCurrentCell = g.CurrentCell

            ' Draws the current cell if it is in the row and column of the DrawCell event
            If e.ColIndex = cc.ColIndex AndAlso e.RowIndex = cc.RowIndex Then
                ' Fills over the cell with the grid's alpha-blended selection color. The Finally
                ' block disposes the brush even if the fill throws.
                Dim b As New SolidBrush(g.AlphaBlendSelectionColor)
                Try
                    e.Graphics.FillRectangle(b, e.Bounds)
                Finally
                    b.Dispose()
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

  
End Class
