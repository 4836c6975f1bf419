Imports Solrato.MethodRun.Model


''' <summary>
'''Displays a summary of the variables defined in the RunMode.
''' </summary>    
Public Class StaticRunModeVariables

    ''' <summary>
    ''' All three fields are set by InitializeRunModeVariablesGrid; until that runs they are
    ''' Nothing and the grid has no content.
    ''' </summary>
    Private _runModeGridWrapper As GridWrapper
    Private _dataAdapter As CycleDataTableAdapter
    Private _hideGrouping As Boolean
    ''' <summary>
    ''' Column 0 is hidden in PrepareRunModeVariablesGrid, so the data columns start at 1.
    ''' ColCount of 3 must stay in step with these indices.
    ''' </summary>
    Private Const _GRID_COMMAND_COL As Integer = 1
    Private Const _GRID_GROUP_COL As Integer = 2
    Private Const _GRID_VARIABLE_COL As Integer = 3

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Initialize and populate the run mode variables grid.
    ''' </summary>
    ''' <remarks>Assumes the grid object has already been created and refers to the run mode variables grid.</remarks>
    Private Sub PrepareRunModeVariablesGrid()

        ' don't update as we are accessing the data model directly
        _runModeVariablesGrid.SuspendLayout()

        Dim clearStyle As Boolean
        _runModeVariablesGrid.ClearCells(_runModeVariablesGrid.GridCellsRange, clearStyle)

        ' hide the default column and row header so that we can set it to our own later if we want to.
        _runModeVariablesGrid.Rows.HeaderCount = 0
        _runModeVariablesGrid.Cols.HeaderCount = 0
        _runModeVariablesGrid.HideCols(0) = True

        'set frozen count so that there is no frozen rows
        _runModeVariablesGrid.Model.Rows.FrozenCount = 0

        'Change colors so that they are easier to read and black must be used in defined user conditions
        _runModeVariablesGrid.ColCount = 3
        ' Row 0 still holds the header texts written below. Starting with no data rows makes
        ' each added row's index equal to the new RowCount.
        _runModeVariablesGrid.RowCount = 0
        _runModeVariablesGrid.BaseStylesMap("Standard").StyleInfo.TextColor = Color.Black
        _runModeVariablesGrid.BaseStylesMap("Column Header").StyleInfo.TextColor = Color.Black
        _runModeVariablesGrid.BaseStylesMap("Column Header").StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
        _runModeVariablesGrid.BaseStylesMap("Column Header").StyleInfo.ReadOnly = True
        _runModeVariablesGrid.BaseStylesMap("Header").StyleInfo.ReadOnly = True
        _runModeVariablesGrid.BaseStylesMap("Header").StyleInfo.WrapText = False

        _runModeVariablesGrid(0, _GRID_COMMAND_COL).Text = "Command"
        _runModeVariablesGrid(0, _GRID_GROUP_COL).Text = "Group"
        _runModeVariablesGrid(0, _GRID_VARIABLE_COL).Text = "Variable"

        ' Only the display is hidden; PopulateRunModeVariablesGrid still writes the group name
        ' into this column.
        If _hideGrouping Then
            _runModeGridWrapper.HiddenColumn(_GRID_GROUP_COL, True)
        End If

        _runModeVariablesGrid.ListBoxSelectionMode = SelectionMode.MultiExtended

        'make all cells except headers can't be selected

        _runModeGridWrapper.SetBaseStyleCellType("Standard", GridCellType.staticCell)

        'configure general grid behavior
        _runModeGridWrapper.SetBackgroundColor(Color.White)
        _runModeGridWrapper.RemoveYellowishColorToneInHeaders()
        _runModeGridWrapper.DisableDragNDrop()

        _runModeVariablesGrid.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        _runModeVariablesGrid.ShowCurrentCellBorderBehavior = CType(1, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)

        _runModeGridWrapper.AllowResizeColumnsInsideGrid()

        ' remove the TAB key from the WantInputKeys list.  This will prevent 
        ' a TAB character from being entered while in the cell.
        _runModeVariablesGrid.WantTabKey = False

        ' select a default cell.  Note that this position is based on the current model.
        _runModeVariablesGrid.CurrentCell.MoveTo(1, 1)

        _runModeVariablesGrid.VScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Automatic
        _runModeVariablesGrid.HScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Automatic

        'adjust new width of cols for contents and header
        _runModeGridWrapper.ResizeColumnsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)
        _runModeGridWrapper.ResizeRowsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)

        'populate with content
        PopulateRunModeVariablesGrid()

        _runModeVariablesGrid.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Populates the run mode variables grid.
    ''' </summary>
    Private Sub PopulateRunModeVariablesGrid()

        Dim fields As Util.KeyValueList = _dataAdapter.CreateFields()

        For Each obj As DictionaryEntry In fields

            ' Entries whose value is not a FieldData are skipped without a row.
            If TypeOf obj.Value Is FieldData Then

                Dim field As FieldData = CType(obj.Value, Solrato.MethodRun.Model.FieldData)

                'determine if this is a static value
                If (CType(field, DataClassifierBase).IsVariable AndAlso _dataAdapter.IsUserDefined(CType(field, Model.DataClassifierBase).Id)) Then
                    _runModeGridWrapper.AddRowToGridModel()

                    'update the row number after adding entry as table has now changed.
                    Dim recentlyAddedRow As Integer = _runModeVariablesGrid.RowCount

                    _runModeVariablesGrid(recentlyAddedRow, _GRID_COMMAND_COL).Text = field.OwnerUiText
                    _runModeVariablesGrid(recentlyAddedRow, _GRID_GROUP_COL).Text = CType(field, DataClassifierBase).DynamicDataDescriptor.GroupName
                    _runModeVariablesGrid(recentlyAddedRow, _GRID_VARIABLE_COL).Text = field.UiText

                End If
            End If
        Next

        _runModeGridWrapper.ResizeColumnsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)
        _runModeGridWrapper.ResizeRowsToFitContents(0, 0, _runModeVariablesGrid.RowCount, _runModeVariablesGrid.ColCount, True, True)
    End Sub

    ''' <summary>
    ''' Prepares the run mode variables grid for use.
    ''' </summary>
    ''' <param name="dataAdapter">Reference to the CycleDataTableAdapater from the ChartOutputControl.</param>
    Friend Sub InitializeRunModeVariablesGrid(ByVal dataAdapter As CycleDataTableAdapter, ByVal hideGrouping As Boolean)

        ' The adapter, the flag and the wrapper must all be set before
        ' PrepareRunModeVariablesGrid, which reads all three.
        _dataAdapter = dataAdapter
        _hideGrouping = hideGrouping
        _runModeGridWrapper = New GridWrapper(_runModeVariablesGrid)
        ' Cells are written only while ReadOnly is False. The grid is locked again once it is
        ' populated, so the listing cannot be edited.
        _runModeVariablesGrid.ReadOnly = False
        _runModeGridWrapper.SetResizeOptionNone(True, False)

        'build grid
        PrepareRunModeVariablesGrid()

        _runModeVariablesGrid.ReadOnly = True

    End Sub

    Private Sub _grid_CellDrawn(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridDrawCellEventArgs) Handles _runModeVariablesGrid.CellDrawn

        ' Errors are shown in a dialog rather than escaping the paint handler.
        Try

            Dim grid As Syncfusion.Windows.Forms.Grid.GridControl = CType(sender, Syncfusion.Windows.Forms.Grid.GridControl)

            Dim currentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = grid.CurrentCell

            ' Only the current cell gets this extra fill, painted over the drawn cell in the
            ' grid's alpha-blend selection colour.
            If e.ColIndex = currentCell.ColIndex AndAlso e.RowIndex = currentCell.RowIndex Then

                Dim br As New SolidBrush(grid.AlphaBlendSelectionColor)
                Try
                    e.Graphics.FillRectangle(br, e.Bounds)
                Finally
                    br.Dispose()
                End Try
            End If

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

End Class
