' A dialog where the user sets how many cycles each assay step (block) of the current method
' should run, and sees the cycle run list that the MethodManager simulates from those counts. On
' load it takes a snapshot of the blocks, styles both grids, fills the block grid with a default
' count of 1 per block, and simulates once. After that, each edit to the counter column triggers a
' new simulation. The _populating flag marks programmatic grid fills so that those cell writes do
' not re-enter Simulate. Simulate runs its checks first and fills the run list grid only if every
' check passes.
Option Explicit On 

Public Class SimulatedCycleRunList

#Region "Member Constants"
    ''' <summary>
    ''' Column indices for the run list grid. PopulateCycleData sets ColCount to 3 and also writes
    ''' to index 0, so these four indices cover every displayed column.
    ''' </summary>
    Private Const _COL_CYCLE_NUMBER As Integer = 0
    Private Const _COL_BLOCK_NAME As Integer = 1
    Private Const _COL_BLOCK_TYPE As Integer = 2
    Private Const _COL_CYCLE_TYPE As Integer = 3

    ''' <summary>
    ''' Section and key used to look up the help topic name in configuration when the help button is
    ''' clicked.
    ''' </summary>
    Private Const _HELP_TOPIC_SECTION As String = "helpTopics"
    Private Const _PREVIEW_CYCLE_RUN_LIST As String = "previewCycleRunList"

    ''' <summary>
    ''' Section and key handed to MessageManager when the help topic cannot be shown.
    ''' </summary>
    Private Const _ERROR_MESSAGES_SECTION As String = "previewCycleRunListMessages"
    Private Const _HELP_TOPIC_NOT_FOUND_ERROR_MESSAGE As String = "helpTopicNotFound"

#End Region

#Region "Member Data"
    Private _gridwrapperRunList As GridWrapper
    Private _gridwrapperBlocks As GridWrapper
    ''' <summary>
    ''' Snapshot of the method's blocks. Its enumeration order sets the block grid row order, and
    ''' therefore the order of the counters sent to the simulation.
    ''' </summary>
    Private _blockList As Util.KeyValueList
    ''' <summary>
    ''' True while code is filling the block grid, so the CellsChanged handler skips simulation for
    ''' those writes.
    ''' </summary>
    Private _populating As Boolean

#End Region

#Region "Member Functions"
    ''' <summary>
    ''' Simulates the Method based on the Counter of instances of block
    ''' </summary>
    Public Sub Simulate()
        Dim simulatedCycleRunList As Model.CycleRunList
        Dim countersList As New ArrayList()

        ' Staleness is judged by the block count alone. When the count differs, the list and grid
        ' are reloaded, every counter goes back to 1, and no simulation runs until the user edits
        ' a counter again.
        If _blockList.Count <> Model.MethodManager.Instance.FetchAllBlocks().Count Then
            MessageManagement.MessageManager.Instance.ShowDialog(Me, "List of assay steps was not up to date. List will be reloaded.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
            RefreshBlockList()
            PopulateBlockGrid()
            Exit Sub
        End If

        ' Every block must be linked to a cycle type; the first unlinked block aborts the
        ' simulation with a message.
        For Each entry As DictionaryEntry In Model.MethodManager.Instance.FetchAllBlocks()
            If Not Model.MethodManager.Instance.FetchBlockAdapter(CStr(entry.Key)).IsBlockConnectedToCycle() Then
                MessageManagement.MessageManager.Instance.ShowDialog(Me, "All assay steps are not connected to a cycle type.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                Exit Sub
            End If
        Next

        ' RowCount equals the number of blocks loaded by PopulateBlockGrid. Row 0 is the header,
        ' so counters sit in rows 1 to RowCount of column 2.
        If _blocksGridControl.RowCount >= 1 Then

            ' Integer.Parse throws on text such as "abc" or an empty cell, which is reported as
            ' non-numeric. Values such as "0" or "-3" parse, but the check below rejects them.
            Try
                For m As Integer = 1 To _blocksGridControl.RowCount
                    If Integer.Parse(_blocksGridControl(m, 2).Text) <= 0 Then
                        MessageManagement.MessageManager.Instance.ShowDialog(Me, "All cycle counters have to be greater than zero.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                        Exit Sub
                    End If
                Next
            Catch ex As Exception
                MessageManagement.MessageManager.Instance.ShowDialog(Me, "All cycle counters are not numeric.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                Exit Sub
            End Try

            ' Counters are collected in grid row order, which follows _blockList. For example,
            ' three rows holding 2, 1 and 4 produce the list [2, 1, 4].
            For m As Integer = 1 To _blocksGridControl.RowCount
                countersList.Add(Integer.Parse(_blocksGridControl(m, 2).Text))
            Next

            Try
                simulatedCycleRunList = Model.MethodManager.Instance.SimulateMethodGeneration(countersList)

            Catch ex As Model.MethodGenerationException
                ' Only the too-long case passes the exception's own text to the user; every other
                ' generation failure gets a generic message.
                If ex.MethodGeneratedExceptionType = Model.MethodGenerationExceptionType.CycleRunListIsTooLong Then
                    MessageManagement.MessageManager.Instance.ShowDialog(Me, ex.Message, "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                Else
                    MessageManagement.MessageManager.Instance.ShowDialog(Me, "Unexpected failure in run list generation.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                End If

                Exit Sub
            Catch ex As Exception
                MessageManagement.MessageManager.Instance.ShowDialog(Me, "All cycle counters are not numeric.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
                Exit Sub
            End Try

            ' Reached only when every block is linked and every counter is a positive integer.
            PopulateCycleData(simulatedCycleRunList)
        Else
            MessageManagement.MessageManager.Instance.ShowDialog(Me, "No assay steps in method.", "Simulated Cycle Run List", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "")
        End If

    End Sub

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

        ' Must run after InitializeComponent, because the wrappers are built around grid controls
        ' that the designer code creates.
        Initialize()
        _populating = False
    End Sub
#End Region

#Region "Member Functions"
    Private Sub Initialize()
        _gridwrapperRunList = New GridWrapper(_runListGridControl)
        _gridwrapperBlocks = New GridWrapper(_blocksGridControl)
    End Sub

    ''' <summary>
    ''' The wrapper calls in this method always act on the run list wrapper, whatever grid is passed
    ''' in; the Load handler calls it with the run list grid.
    ''' </summary>
    Private Sub PrepareGridAppearance(ByVal grid As Syncfusion.Windows.Forms.Grid.GridControl)
        Dim Border As New Syncfusion.Windows.Forms.Grid.GridBorder(CType(1, Syncfusion.Windows.Forms.Grid.GridBorderStyle))

        'Remove the yellow tones in the grid
        'These are the same settings as in the designer
        _gridwrapperRunList.RemoveYellowishColorToneInHeaders()

        _gridwrapperRunList.DisableDragNDrop()
        _gridwrapperRunList.ColumnsResizePreventZeroSizeColumns = True

        _gridwrapperRunList.RemoveYellowishColorToneInHeaders()

        grid.RefreshCurrentCellBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridRefreshCurrentCellBehavior)
        grid.ShowCurrentCellBorderBehavior = CType(1, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        grid.ResizeColsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        grid.ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None

        'Reset gridControl  Standard style
        grid.BaseStylesMap("Standard").StyleInfo.CellType = "Static"
        ' Clears all rows and columns, so the grid stays empty until PopulateCycleData sets new
        ' counts.
        grid.Rows.HeaderCount = 0
        grid.Cols.HeaderCount = 0
        grid.ColCount = 0
        grid.RowCount = 0
        grid.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.None

        ' Standard cells are read-only and disabled, so the run list grid is display-only;
        ' PopulateCycleData briefly lifts ReadOnly to write into it.
        grid.BaseStylesMap("Standard").StyleInfo.TextColor = System.Drawing.Color.Black
        grid.BaseStylesMap("Standard").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Standard").StyleInfo.Enabled = False

        grid.BaseStylesMap("Column Header").StyleInfo.TextColor = System.Drawing.Color.Black
        grid.BaseStylesMap("Column Header").StyleInfo.TextAlign = CType(1, Syncfusion.Windows.Forms.Grid.GridTextAlign)
        grid.BaseStylesMap("Column Header").StyleInfo.BackColor = System.Drawing.Color.White
        grid.BaseStylesMap("Column Header").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Column Header").StyleInfo.Enabled = False
        grid.BaseStylesMap("Column Header").StyleInfo.Borders.All = Border

        grid.BaseStylesMap("Row Header").StyleInfo.TextColor = System.Drawing.Color.Black
        grid.BaseStylesMap("Row Header").StyleInfo.TextAlign = CType(1, Syncfusion.Windows.Forms.Grid.GridTextAlign)
        grid.BaseStylesMap("Row Header").StyleInfo.BackColor = System.Drawing.Color.White
        grid.BaseStylesMap("Row Header").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Row Header").StyleInfo.Enabled = False
        grid.BaseStylesMap("Row Header").StyleInfo.Borders.All = Border

        grid.BaseStylesMap("Header").StyleInfo.WrapText = False
        grid.BaseStylesMap("Header").StyleInfo.BackColor = System.Drawing.Color.White
        grid.BaseStylesMap("Header").StyleInfo.ReadOnly = True
        grid.BaseStylesMap("Header").StyleInfo.Enabled = False
        grid.BaseStylesMap("Header").StyleInfo.Borders.All = Border

        grid.WantTabKey = False

        grid.Model.Properties.BackgroundColor = System.Drawing.Color.White

        ' Borders on all four sides of each data cell give a full grid line pattern.
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Right = Border
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Bottom = Border
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Top = Border
        grid.BaseStylesMap("Standard").StyleInfo.Borders.Left = Border

        _gridwrapperRunList.SetBackgroundColor(System.Drawing.Color.White)
    End Sub

    Private Sub PopulateCycleData(ByVal cycleList As Model.CycleRunList)
        Dim cycleListAdapter As Model.CycleRunListAdapter

        _runListGridControl.ReadOnly = False
        cycleListAdapter = New Model.CycleRunListAdapter(cycleList)

        ' One row per cycle instance, plus header row 0. For example, 5 instances give RowCount 5,
        ' with instances 0 to 4 in rows 1 to 5 numbered "1" to "5".
        _runListGridControl.RowCount = cycleListAdapter.GetNrOfCycleInstances
        _runListGridControl.ColCount = 3
        ' BeginUpdate holds off repainting during the cell writes; EndUpdate and Refresh redraw
        ' once at the end.
        _runListGridControl.BeginUpdate()

        _runListGridControl(0, _COL_CYCLE_NUMBER).Text = "Cycle"
        _runListGridControl(0, _COL_BLOCK_NAME).Text = "Assay step name"
        _runListGridControl(0, _COL_BLOCK_TYPE).Text = "Assay step purpose"
        _runListGridControl(0, _COL_CYCLE_TYPE).Text = "Cycle type"

        ' The adapter is indexed from 0, while grid rows start at 1 below the header, hence the i
        ' + 1 offsets.
        For i As Integer = 0 To cycleListAdapter.GetNrOfCycleInstances - 1
            _runListGridControl(i + 1, _COL_CYCLE_NUMBER).Text = CStr(i + 1)
            _runListGridControl(i + 1, _COL_BLOCK_NAME).Text = cycleListAdapter.GetBlockNameForInstance(i)
            _runListGridControl(i + 1, _COL_BLOCK_TYPE).Text = cycleListAdapter.GetBlockTypeForInstance(i)
            _runListGridControl(i + 1, _COL_CYCLE_TYPE).Text = cycleListAdapter.GetCycleNameForInstance(i)
        Next

        ' The fit range starts at 0,0, so the header texts are measured together with the data.
        _runListGridControl.ColWidths.ResizeToFit(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Cells(0, 0, _runListGridControl.RowCount, _runListGridControl.ColCount), CType(5, Syncfusion.Windows.Forms.Grid.GridResizeToFitOptions))
        _runListGridControl.RowHeights.ResizeToFit(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Cells(0, 0, _runListGridControl.RowCount, _runListGridControl.ColCount), CType(5, Syncfusion.Windows.Forms.Grid.GridResizeToFitOptions))

        _runListGridControl.ReadOnly = True
        _runListGridControl.EndUpdate()
        _runListGridControl.Refresh()
    End Sub

    Private Sub PrepareBlockGridAppearance()
        Dim blockGrid As Syncfusion.Windows.Forms.Grid.GridControl
        blockGrid = _blocksGridControl

        _gridwrapperBlocks.SetBackgroundColor(System.Drawing.Color.White)
        ' Column 1 (block names) is static text, which leaves column 2 (the counters) as the only
        ' editable column.
        _gridwrapperBlocks.SetColumnCellType(1, GridCellType.staticCell)
        ' Sets the direction the current cell moves when Enter is pressed, so the user can step
        ' through the counters.
        _gridwrapperBlocks.SetEnterKeyBehaviour(CType(3, Syncfusion.Windows.Forms.Grid.GridDirectionType))
        _gridwrapperBlocks.RemoveYellowishColorToneInHeaders()
        _gridwrapperBlocks.ColumnsResizePreventZeroSizeColumns = True

        _gridwrapperBlocks.DisableDragNDrop()
        blockGrid.WantTabKey = False
        blockGrid.ExcelLikeCurrentCell = True
    End Sub

    Private Sub PopulateBlockGrid()
        ' Set before any cell write so that CellsChanged does not run Simulate for each
        ' programmatic change. The Finally block clears it even if filling fails.
        _populating = True
        Try
            Dim blockAdapter As Model.BlockAdapter
            Dim gridControl As Syncfusion.Windows.Forms.Grid.GridControl
            gridControl = _blocksGridControl

            ' Row i holds the i-th block of _blockList; row 0 carries the column titles.
            gridControl.RowCount = _blockList.Count
            gridControl.ColCount = 2

            Dim current_row As Integer = 1
            Dim entry As DictionaryEntry

            gridControl.Item(0, 1).Text = "Assay Step Name"
            gridControl.Item(0, 2).Text = "# Cycles/Assay Step"

            For Each entry In _blockList
                blockAdapter = Model.MethodManager.Instance.FetchBlockAdapter(CStr(entry.Key))
                gridControl.Item(current_row, 1).Text = blockAdapter.BlockName

                ' Each repopulation resets every counter to 1, so counters the user entered
                ' earlier are discarded.
                gridControl.Item(current_row, 2).Text = "1" ' default value

                ' The block id is kept in the counter cell's Tag, next to the count it belongs to.
                gridControl.Item(current_row, 2).Tag = blockAdapter.BlockId


                current_row += 1
            Next

            ' Places the cursor on the first counter cell, ready for editing.
            CType(gridControl, Syncfusion.Windows.Forms.Grid.GridControlBase).CurrentCell.MoveTo(1, 2)

            _gridwrapperBlocks.ResizeColumnsToFitContents(0, 0, gridControl.RowCount, gridControl.ColCount, True, True)

        Finally
            _populating = False
        End Try
    End Sub

    Private Sub RefreshBlockList()
        _blockList = Model.MethodManager.Instance.FetchAllBlocks()
    End Sub

#End Region

#Region "UI Event Handlers"
    Private Sub SimulatedCycleRunList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Set for the whole load sequence. PopulateBlockGrid clears it in its own Finally
            ' block, and the Finally here clears it again.
            _populating = True

            Me.Text = "Cycle Run List Simulation Tool"

            ' The snapshot must exist before PopulateBlockGrid and Simulate read it.
            RefreshBlockList()

            ' Styling runs before any filling, because PrepareGridAppearance zeroes the row and
            ' column counts.
            PrepareGridAppearance(_runListGridControl)
            PrepareBlockGridAppearance()

            PopulateBlockGrid()

            ' Shows an initial run list based on the default count of 1 per block.
            Simulate()

      Catch ex As Exception
         ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
      Finally
         _populating = False
      End Try
   End Sub

    Private Sub _blocksGridControl_CellsChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellsChangedEventArgs) Handles _blocksGridControl.CellsChanged
        ' Re-simulates only when the changed range touches the counter column and the change did
        ' not come from code.
        If e.Range.IntersectsWith(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Col(2)) And Not _populating Then
            Simulate()
        End If
   End Sub

    Private Sub _blocksGridControl_ClipboardCanPaste(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _blocksGridControl.ClipboardCanPaste
        Try
            e.ClipboardFlags = e.ClipboardFlags Or &H400 Or &H200            ' Allow paste in any cell without exceptions (as default requires paste range must be smaller that copy range).
            ' After widening the paste flags, any paste whose current cell is outside the counter
            ' column is cancelled, which keeps the block names from being overwritten.
            If _blocksGridControl.CurrentCell.ColIndex <> 2 Then
                e.Handled = True    'Cancel all but column 2
                e.Result = False
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Dim helpTopicName As String
        Dim parsedSections As Hashtable

        Try
            ' The topic name comes from configuration. A missing section, a failed cast or a
            ' failure inside ShowHelp all lead to the configured not-found message below.
            parsedSections = CType(ConfigurationManagement.ConfigurationManager.Instance.GetSection(_HELP_TOPIC_SECTION), XmlManagement.XmlHashTable)
            helpTopicName = CType(parsedSections.Item(_PREVIEW_CYCLE_RUN_LIST), String)

            Help.HelpManager.Instance.ShowHelp(Me, System.Windows.Forms.HelpNavigator.Topic, helpTopicName)

        Catch ex As Exception
            MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _ERROR_MESSAGES_SECTION, _HELP_TOPIC_NOT_FOUND_ERROR_MESSAGE)
        End Try
    End Sub

#End Region


End Class
