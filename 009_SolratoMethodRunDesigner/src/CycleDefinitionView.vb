' Manages the cycles of the current method. A one-column grid lists each cycle's name as cell text
' and its id in the cell Tag. The current grid cell drives everything: CurrentCellActivated reads
' its Tag, fetches a CycleAdapter from MethodManager into _selectedCycle, and RefreshLayout then
' updates the buttons, the comment box and the tabbed child views. New, copy and delete go through
' MethodManager, rebuild the whole grid and move the current cell to the affected row. Renaming
' edits the cell in place: Rename opens an editor, and CurrentCellEditingComplete validates the
' text before storing it on the adapter.
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.MethodRun.Model
Imports Solrato.Framework
Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Util


''' <summary>
''' Hosts the cycle grid and the tab pages. The child views are created in code, not by the
''' designer, so Initialize has to run after InitializeComponent.
''' </summary>
Public Class CycleDefinitionView
    Inherits System.Windows.Forms.UserControl

#Region "Private members"
    '------------------------------------------------------------------------
    '  PRIVATE MEMBERS
    '------------------------------------------------------------------------


    Private _uiUpdateInProgress As Boolean

    ''' <summary>
    ''' These child views are docked into the tab pages. _reportPointsView stays Nothing when the
    ''' report point model is NoReportPoints, so every use of it is guarded by that same check.
    ''' </summary>
    Private _commandsView As CommandsInCycleDef
    Private _variablesView As VariablesInCycleDef
    Private _reportPointsView As ReportPointsInCycleDef

    ''' <summary>
    ''' Declared WithEvents so CycleChanged and CommandInCycleChanged are handled for whichever
    ''' adapter is assigned. Reassigning the field moves those handlers to the new adapter. Nothing
    ''' means no cycle is selected.
    ''' </summary>
    Private WithEvents _selectedCycle As CycleAdapter
    ''' <summary>
    ''' Set by Rename and cleared when the grid's edit control loses focus. While it is set,
    ''' CycleChanged does not rebuild the grid, so the grid is not cleared and refilled under the
    ''' open editor. The separate _uiUpdateInProgress flag is held only while Rename opens the
    ''' editor.
    ''' </summary>
    Private _renaming As Boolean
    ''' <summary>
    ''' The grid has exactly one data column. The loops that fill or search cells run columns 1
    ''' through this value, and AutoSizeGrid divides the grid width by it.
    ''' </summary>
    Private Const MAXCOLUMNS_IN_AVAILIABLECYCLEGRID As Integer = 1

#Region "Message strings"
    'The single resource string that is used to localize a dialog message 
    Private Const _CYCLE_DEFINITION_VIEW As String = "cycleDefinitionViewMessages"

    'The given keys to be used when requesting localized dialog messages from server 
    Private Const _INSERT_FAILED As String = "insertionFailed"
    ''' <summary>
    ''' Keys under _CYCLE_DEFINITION_VIEW for the validation messages shown by
    ''' CurrentCellEditingComplete. Each of those failures also reopens the editor through Rename.
    ''' </summary>
    Private Const _ILLEGAL_CHARACTERS_MESSAGE As String = "illegalCharacters"
    Private Const _CYCLE_NAME_EMPTY_MESSAGE As String = "cycleNameEmpty"
    Private Const _CYCLE_NAME_TOO_LONG_MESSAGE As String = "cycleNameTooLong"
    Private Const _CYCLE_NAME_ALREADY_EXIST_MESSAGE As String = "cycleNameAlreadyExists"
#End Region
#End Region

    '----------------------------------------------------------------------------------
    '  PRIVATE METHODS
    '----------------------------------------------------------------------------------

#Region "Construction and Initialization"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, because it places child views into the designer-created
        ' tab pages and configures the designer-created grid.
        Initialize()

    End Sub

    'Initializes the control's internal state.
    Private Sub Initialize()

        ' Created first because PrepareCyclesInMethodGrid calls into _wrapper for header tone and
        ' resize options.
        _wrapper = New GridWrapper(_cyclesInMethodGrid)

        _commandsView = New CommandsInCycleDef

        With _commandsView
            .Parent = Me._commandsTab
            .Left = 0
            .Top = 0
            ' The explicit size is superseded by Dock Fill below, which makes the view follow the
            ' size of its tab page.
            .Width = Me.Width
            .Height = Me._commandsTab.Height
            .Enabled = True
            .Visible = True
            .Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
            .Dock = DockStyle.Fill
            .Show()
        End With

        'Make the variables wizard
        _variablesView = New VariablesInCycleDef
        ' The variables view is built, and later initialized with each selected cycle, even though
        ' its tab page is removed just below. That is why ShowCycleInformation can call it without
        ' a guard.
        With _variablesView
            .Left = 0
            .Parent = Me._variablesTab
            .Top = 0
            .Width = Me.Width
            .Height = Me._commandsTab.Height
            .Enabled = True
            .Visible = True
            .Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
            .Dock = DockStyle.Fill
            .Show()
        End With

        'R1 not allow variables
        Me._cycleTab.TabPages.Remove(_variablesTab)

        'Make the Report Point Wizard
        If MethodManager.Instance.GetReportPointModel = Model.ReportPointModel.NoReportPoints Then
            ' Without report points the tab page is removed and _reportPointsView is never
            ' created, so later code repeats the report point model check before touching it.
            Me._cycleTab.TabPages.Remove(Me._reportPointsTab)
        Else
            _reportPointsView = New ReportPointsInCycleDef
            With _reportPointsView
                .Parent = Me._reportPointsTab
                .Left = 0
                .Top = 0
                .Width = Me.Width
                .Height = Me._commandsTab.Height
                .Enabled = True
                .Visible = True
                .Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
                .Dock = DockStyle.Fill
                .Show()
            End With
        End If

        ' Starts with nothing shown: the tabs are hidden and the cycle-specific controls are
        ' disabled until RefreshLayout sees a selected cycle.
        _cycleTab.Visible = False
        _DeleteCycleButton.Enabled = False
        _renameButton.Enabled = False
        _CopyCycleButton.Enabled = False
        _commentTextBox.Enabled = False

        'populate the Cycles in Method grid
        PrepareCyclesInMethodGrid()
        PopulateCyclesInMethodGrid()


        'Set default selected cycle.
        Dim list As KeyValueList
        ' Takes the first cycle from FetchAllCycles, then searches the freshly filled grid for the
        ' cell whose Tag equals that cycle's id.
        list = MethodManager.Instance.FetchAllCycles()
        If Not list Is Nothing Then
            If list.Count > 0 Then
                _selectedCycle = MethodManager.Instance.FetchCycleAdapter(CStr(list.Item(0).Key))

                Dim i, j As Integer
                For i = 1 To _cyclesInMethodGrid.RowCount
                    For j = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                        ' Tag holds the cycle id written by PopulateCyclesInMethodGrid.
                        ' String.Compare returning 0 means an exact, case-sensitive match.
                        If String.Compare(CStr(_cyclesInMethodGrid(i, j).Tag), _selectedCycle.CycleId) = 0 Then
                            _cyclesInMethodGrid.Focus()
                            _cyclesInMethodGrid.CurrentCell.MoveTo(i, j)
                            _cyclesInMethodGrid.ScrollCellInView(i, j)
                            ' _selectedCycle was assigned directly above, so the child views are
                            ' loaded here without waiting for a grid activation event.
                            ShowCycleInformation()
                            _cycleTab.SelectedIndex = 0

                            Exit Sub
                        End If
                    Next
                Next
            End If
        Else
            ' When FetchAllCycles returns Nothing, the current cell is only placed at row 1,
            ' column 0, which is the hidden column.
            _cyclesInMethodGrid.CurrentCell.MoveTo(1, 0)
            _cyclesInMethodGrid.ScrollCellInView(1, 0)
        End If

    End Sub

#End Region


#Region "Availiable Cycle Grid"

    ''' <summary>
    ''' Performs basic preparation of the grid.
    ''' </summary>
    Private Sub PrepareCyclesInMethodGrid()

        With _cyclesInMethodGrid

            ' Layout is suspended while all style settings are applied and resumed at the end.
            .SuspendLayout()

            Dim bIncludeCounters As Boolean
            ' bIncludeCounters is never assigned, so it is passed as False.
            .ClearCells(.GridCellsRange, bIncludeCounters)

            .WantTabKey = False

            ' Column 0 is hidden and headers are off, so visible content starts at row 1, column
            ' 1. That is why the loops in this class start at 1.
            .Cols.Hidden(0) = True
            .Rows.HeaderCount = 0
            .Cols.HeaderCount = 0

            .Properties.RowHeaders = False
            .Properties.ColHeaders = False

            .DefaultRowHeight = 30


            ' One data column and no rows yet. PopulateCyclesInMethodGrid sets the row count from
            ' the cycle list.
            .ColCount = MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
            .RowCount = 0
            .BaseStylesMap("Standard").StyleInfo.TextColor = System.Drawing.Color.Black

            Dim border1 As GridBorder = New GridBorder(GridBorderStyle.Solid)

            With .BaseStylesMap("Standard").StyleInfo
                .Borders.Right = border1
                .Borders.Bottom = border1
                .Borders.Top = border1
                .Borders.Left = border1
                ' Cells are not read-only at style level. Editing is held back by the Static cell
                ' type set per column below, and Rename switches it on for one cell.
                .ReadOnly = False
            End With


            ' 'formatting column header.
            With .BaseStylesMap("Column Header").StyleInfo
                .TextColor = System.Drawing.Color.Black
                .TextAlign = GridTextAlign.Left
                .ReadOnly = True
            End With


            'setting the read only properties on Rowheader.
            .BaseStylesMap("Header").StyleInfo.WrapText = False
            .BaseStylesMap("Header").StyleInfo.ReadOnly = True

            Dim index As Integer
            For index = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                ' Static cells show text without an editor. Rename changes the current cell to
                ' OriginalTextBox, and CurrentCellEditingComplete sets it back to Static.
                .ColStyles(index).CellType = GridCellTypeName.Static
            Next

            'Makes the unavailable cells look like part of the table.
            .Model.Properties.BackgroundColor = System.Drawing.Color.White

            ' And Not clears only the OleDropTarget flag and leaves the other controller options
            ' as they were.
            .ControllerOptions = .ControllerOptions And Not GridControllerOptions.OleDropTarget

            'Resize columns and rows to fit
            AutoSizeGrid()

            Dim border2 As GridBorder = New GridBorder(GridBorderStyle.Solid)

            With .BaseStylesMap("Standard").StyleInfo.Borders
                .Right = border2
                .Bottom = border2
                .Top = border2
                .Left = border2
            End With

            .ExcelLikeSelectionFrame = False
            ' With the Excel-like frame off, the current cell border turns gray when the grid
            ' loses focus. The selected cycle's highlight itself comes from PrepareViewStyleInfo.
            .ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GrayWhenLostFocus

            .ControllerOptions = .ControllerOptions And Not GridControllerOptions.OleDropTarget

            _wrapper.RemoveYellowishColorToneInHeaders()
            _wrapper.SetResizeOptionNone(True, False)

            .ResumeLayout()

        End With

    End Sub

    ''' <summary>
    ''' Fits columns and rows to their content without shrinking them, then forces each column to at
    ''' least the grid width divided by the column count.
    ''' </summary>
    Private Sub AutoSizeGrid()

        ' Resize to fit column width 
        _cyclesInMethodGrid.ColWidths.ResizeToFit(GridRangeInfo.Cells(1, 1, _cyclesInMethodGrid.RowCount, _cyclesInMethodGrid.ColCount), _
            GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.ResizeCoveredCells)

        ' Resize to fit row height
        _cyclesInMethodGrid.RowHeights.ResizeToFit(GridRangeInfo.Cells(1, 1, _cyclesInMethodGrid.RowCount, _cyclesInMethodGrid.ColCount), _
            GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.ResizeCoveredCells)

        ' With one column, minWidth is the whole control width: a grid 240 pixels wide gives 240 /
        ' 1 = 240, so the single column spans the grid. CInt rounds the Double quotient to an
        ' integer.
        Dim minWidth As Integer = CInt(_cyclesInMethodGrid.Width / MAXCOLUMNS_IN_AVAILIABLECYCLEGRID)

        ' Min col resize
        _cyclesInMethodGrid.MinResizeColSize = minWidth

        ' Check the bounds
        Dim i As Integer
        For i = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
            ' Only widens. A column already wider than minWidth keeps its fitted width.
            If _cyclesInMethodGrid.ColWidths.GetSize(i) < minWidth Then
                _cyclesInMethodGrid.ColWidths.SetSize(i, minWidth)
            End If
        Next

    End Sub

    ''' <summary>
    ''' populates the Availiable Cycle grid with elements in existing Method
    ''' </summary>
    Private Sub PopulateCyclesInMethodGrid()

        ' BeginUpdate and EndUpdate bracket the rebuild so the grid repaints once, and an explicit
        ' Refresh follows.
        _cyclesInMethodGrid.BeginUpdate()

        Dim bIncludeCounters As Boolean
        _cyclesInMethodGrid.ClearCells(_cyclesInMethodGrid.GridCellsRange, bIncludeCounters)

        Dim commandList As Solrato.MethodRun.Util.KeyValueList
        commandList = Model.MethodManager.Instance.FetchAllCycles()

        ' The grid is refilled from FetchAllCycles on every call, and RowCount is reset to the
        ' list's count. The list's Key is the cycle id and its Value the display name.
        _cyclesInMethodGrid.RowCount = commandList.Count

        Dim i, j As Integer

        Dim y As Integer = 1
        Dim x As Integer = 0

        Dim rowIndex As Integer

        ' Runs from row 0 through RowCount inclusive, so the hidden header row is enabled as well.
        For rowIndex = 0 To _cyclesInMethodGrid.RowCount
            For i = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                _cyclesInMethodGrid(rowIndex, i).Enabled = True
            Next
        Next

        ' x and y track the target cell. The first item raises x from 0 to 1 and stays in row 1;
        ' each later item finds x = 1 and moves down one row. With three cycles they land in
        ' (1,1), (2,1) and (3,1), one per row, in list order.
        For j = 0 To commandList.Count - 1
            If x = 1 Then
                y = y + 1
                x = 1
                If y > _cyclesInMethodGrid.RowCount Then
                    _cyclesInMethodGrid.RowCount = y
                End If
            Else
                x = x + 1
            End If

            ' The name is shown as text and the id kept in Tag. Every lookup by id in this class
            ' searches the Tags.
            _cyclesInMethodGrid(y, x).Text = CStr(commandList.Item(j).Value)
            _cyclesInMethodGrid(y, x).Tag = CStr(commandList.Item(j).Key)
        Next

        Dim k As Integer

        ' Disables cells in columns after the last filled column x. With at least one cycle, x is
        ' 1, so the loop runs from 2 to 1 and does nothing. With no cycles, RowCount is 0 and no
        ' row is visited.
        For i = 1 To _cyclesInMethodGrid.RowCount
            For k = x + 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                _cyclesInMethodGrid(i, k).Enabled = False
            Next
        Next

        AutoSizeGrid()

        _cyclesInMethodGrid.EndUpdate()
        _cyclesInMethodGrid.Refresh()

    End Sub

    '------------------------------------------------
    Private Sub SetSelectedCycle()

        ' Takes the id from the current cell, not from an argument, so callers must move the
        ' current cell first, as DeleteCycle does before calling this.
        Dim cId As String = GetActiveCycleId()
        _selectedCycle = Model.MethodManager.Instance.FetchCycleAdapter(cId)

    End Sub

    '------------------------------------------------
    Private Function GetActiveCycleId() As String

        Dim cell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = _cyclesInMethodGrid.CurrentCell

        Return CType(_cyclesInMethodGrid(cell.RowIndex, cell.ColIndex).Tag, String)

    End Function
    '------------------------------------------------
    Private Sub ShowCycleInformation()
        ' With no cycle the tab control is hidden and the child views are left as they were.
        If _selectedCycle Is Nothing Then
            _cycleTab.Visible = False
            Exit Sub
        End If

        ' Passes True here, while tab switches and the adapter change events pass False.
        _commandsView.PopulateView(_selectedCycle, True)
        ' Same report point guard as in Initialize, because _reportPointsView exists only when
        ' report points are enabled.
        If Not Model.MethodManager.Instance.GetReportPointModel = Model.ReportPointModel.NoReportPoints Then _reportPointsView.Initialize(_selectedCycle)
        _variablesView.Initialize(_selectedCycle)

        _cycleTab.Visible = True
    End Sub

    Private Sub CreateNewCycle()

        ' InsertCycle returns the new id, or Nothing when insertion fails. On failure a localized
        ' message is shown and nothing else changes.
        Dim cId As String = MethodManager.Instance.InsertCycle()
        If cId Is Nothing Then ' insert failed
            MessageManager.Instance.ShowDialog(ParentForm, _CYCLE_DEFINITION_VIEW, _INSERT_FAILED)
            Exit Sub
        End If
        ' A new cycle is named after its own id and shows in the grid under that name. The
        ' new-cycle button then opens the rename editor on it straight away.
        MethodManager.Instance.FetchCycleAdapter(cId).Name = cId
        PopulateCyclesInMethodGrid()

        Dim i, j As Integer
        For i = 1 To _cyclesInMethodGrid.RowCount
            For j = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                If String.Compare(CStr(_cyclesInMethodGrid(i, j).Tag), cId) = 0 Then
                    _cyclesInMethodGrid.Focus()
                    ' The new row is found by Tag after the rebuild and made current with
                    ' SendMouseEvent. The Rename call that follows in the click handler edits
                    ' whichever cell is current, so this move has to land on the new cycle first.
                    _cyclesInMethodGrid.CurrentCell.MoveTo(i, j, GridSetCurrentCellOptions.SendMouseEvent)
                    _cyclesInMethodGrid.ScrollCellInView(i, j)
                    ActiveControl.Focus()
                    Exit Sub
                End If
            Next
        Next

    End Sub

    Private Sub CopyCycle(ByVal cycleId As String)

        ' CopyCycle in the model returns the id of the copy. The grid is rebuilt and the current
        ' cell moved to the row whose Tag matches that id.
        Dim newCycleId As String = Model.MethodManager.Instance.CopyCycle(cycleId)

        PopulateCyclesInMethodGrid()

        'Navigate to the new Cycle in the grid
        Dim i, j As Integer
        For i = 1 To _cyclesInMethodGrid.RowCount
            For j = 1 To MAXCOLUMNS_IN_AVAILIABLECYCLEGRID
                If String.Compare(CStr(_cyclesInMethodGrid(i, j).Tag), newCycleId) = 0 Then
                    _cyclesInMethodGrid.Focus()
                    ' Unlike CreateNewCycle, this moves without SendMouseEvent and does not start
                    ' a rename.
                    _cyclesInMethodGrid.CurrentCell.MoveTo(i, j)
                    _cyclesInMethodGrid.ScrollCellInView(i, j)

                    Exit Sub
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Deletes the cycle which is used in the All cycles panel
    ''' </summary>

    Private Sub DeleteCycle(ByVal cycleId As String)

        ' Row and column are captured before the rebuild so the selection can move to a
        ' neighbouring row afterwards.
        Dim row As Integer = _cyclesInMethodGrid.CurrentCell.RowIndex
        Dim col As Integer = _cyclesInMethodGrid.CurrentCell.ColIndex

        If _selectedCycle Is Nothing Then Exit Sub

        ' When RemoveCycle returns False, neither the grid nor the selection changes.
        If Model.MethodManager.Instance.RemoveCycle(cycleId) Then
            ' The previously active control is remembered and refocused at the end, because the
            ' grid takes focus during the rebuild.
            Dim c As System.Windows.Forms.Control = Me.ActiveControl

            _cyclesInMethodGrid.Focus()

            _cyclesInMethodGrid.SuspendLayout()
            PopulateCyclesInMethodGrid()

            ' The selection moves up one row, clamped at row 1. Deleting the cycle in row 3
            ' selects row 2. Deleting row 1 selects the new row 1, which is the former row 2.
            row = row - 1
            If row = 0 Then
                row = 1
            End If
            _cyclesInMethodGrid.ResumeLayout()

            ' With no cycles left, the selection is cleared and RefreshLayout disables the buttons
            ' and hides the tabs. Otherwise the current cell moves and SetSelectedCycle reads the
            ' id from the new row.
            If Model.MethodManager.Instance.FetchAllCycles().Count < 1 Then
                _selectedCycle = Nothing
                RefreshLayout()
            Else

                _cyclesInMethodGrid.CurrentCell.MoveTo(row, col, GridSetCurrentCellOptions.SendMouseEvent)
                SetSelectedCycle()
                RefreshLayout()
                _cyclesInMethodGrid.Refresh()
            End If

            c.Focus()

        End If

    End Sub

#End Region

    '--------------------------------------------------------------------
    'validate the textbox entry.
    '--------------------------------------------------------------------

    Private Function CommonKeyCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        'For all double clicks only allow alphanumeric, backspace and arrow keys.

        If e.KeyChar = Chr(3) Or e.KeyChar = Chr(22) _
         Or e.KeyChar = Chr(24) Or e.KeyChar = Chr(8) Or e.KeyChar = vbTab Or e.KeyChar = vbCr Then Return False
        ' Returns False for backspace, tab, carriage return and three other control characters,
        ' which tells the key-press handler to let them through without name checks. True means
        ' the key has to be validated.
        Return True
    End Function

#Region "Button and combo handlers"

    ''' <summary>
    ''' Inserts and selects the cycle, then opens the in-place editor on its cell so the user can
    ''' replace the default name taken from the id.
    ''' </summary>
    Private Sub _newCycleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _newCycleButton.Click

        Try
            CreateNewCycle()

            Rename()

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try

    End Sub


    Private Sub _CopyCycleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _CopyCycleButton.Click

        Try
            ' _selectedCycle is not checked here. RefreshLayout enables the copy and delete
            ' buttons only while a cycle is selected.
            CopyCycle(_selectedCycle.CycleId)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try

    End Sub

    Private Sub _DeleteCycleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _DeleteCycleButton.Click

        Try
            DeleteCycle(_selectedCycle.CycleId)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Hides every child view, then reloads and shows only the one on the newly selected tab.
    ''' </summary>
    Private Sub _cycleTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cycleTab.SelectedIndexChanged

        Try

            ' Does nothing while no cycle is selected.
            If _selectedCycle Is Nothing Then Exit Sub

            _variablesView.Hide()
            ' Same report point guard as elsewhere, because _reportPointsView may not exist.
            If Not Model.MethodManager.Instance.GetReportPointModel = Model.ReportPointModel.NoReportPoints Then _reportPointsView.Hide()
            _commandsView.Hide()

            If _cycleTab.SelectedTab Is _variablesTab Then
                _variablesView.Initialize(_selectedCycle)
                _variablesView.Show()
            End If

            If _cycleTab.SelectedTab Is _reportPointsTab Then
                _reportPointsView.PopulateReportPointWithData()
                _reportPointsView.Show()
            End If

            If _cycleTab.SelectedTab Is _commandsTab Then
                _commandsView.PopulateView(_selectedCycle, False)
                _commandsView.Show()
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

#End Region
    
#Region "Availiable Cycle Grid Events"


    ''' <summary>
    ''' Runs for each cell the grid draws. It gives data cells 2-pixel text margins and highlights
    ''' the cell whose Tag equals the selected cycle's id.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs) _
        Handles _cyclesInMethodGrid.PrepareViewStyleInfo

        Try
            If e.RowIndex > 0 And e.ColIndex > 0 Then
                e.Style.TextMargins.Left = 2
                e.Style.TextMargins.Right = 2
                e.Style.TextMargins.Top = 2
                e.Style.TextMargins.Bottom = 2
            End If

            If e.RowIndex > 0 And e.ColIndex > 0 Then
                ' The highlight is a thick embossed border in the same colour as the highlight
                ' background. The top, bottom and left margins drop to 0, while the right margin
                ' stays at 2.
                Dim border1 As GridBorder = New GridBorder(GridBorderStyle.Embossed, System.Drawing.Color.FromArgb(194, 200, 218), GridBorderWeight.Thick)

                If Not _selectedCycle Is Nothing Then
                    If String.Compare(CStr(_cyclesInMethodGrid(e.RowIndex, e.ColIndex).Tag), _selectedCycle.CycleId) = 0 Then
                        e.Style.Borders.Bottom = border1
                        e.Style.Borders.Top = border1
                        e.Style.Borders.Left = border1
                        e.Style.Borders.Right = border1
                        e.Style.TextMargins.Top = 0
                        e.Style.TextMargins.Bottom = 0
                        e.Style.TextMargins.Left = 0

                        ' The highlight background is skipped while the current cell is in edit
                        ' mode.
                        If Not _cyclesInMethodGrid.CurrentCell.IsEditing Then
                            e.Style.BackColor = System.Drawing.Color.FromArgb(194, 200, 218)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Main selection path. It reads the id from the new current cell, updates the buttons, comment
    ''' and child views through RefreshLayout, and repaints so PrepareViewStyleInfo moves the
    ''' highlight.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_CurrentCellActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cyclesInMethodGrid.CurrentCellActivated

        Try
            SetSelectedCycle()
            RefreshLayout()
            _cyclesInMethodGrid.Refresh()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles selection change in the grid.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_SelectionChanging(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridSelectionChangingEventArgs) Handles _cyclesInMethodGrid.SelectionChanging
        Try
            ' Cancels any selection taller or wider than one cell, so the selection stays the
            ' single current cell that defines the selected cycle.
            If e.Range.Height > 1 Or e.Range.Width > 1 Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

    '--------------------------------------------------------------------
    ' EVENT HANDLERS: CYCLIES
    '--------------------------------------------------------------------

#Region "CycleAdapter events"
    ''' <summary>
    ''' While a rename is open, the grid is not rebuilt. Otherwise the grid is refilled so changed
    ''' names show, and the view on the visible tab is reloaded.
    ''' </summary>
    Private Sub _selectedCycle_CycleChanged() Handles _selectedCycle.CycleChanged
        If Not _renaming Then
            Try
                PopulateCyclesInMethodGrid()

                If _cycleTab.SelectedTab Is _variablesTab Then
                    _variablesView.Initialize(_selectedCycle)
                End If
                If _cycleTab.SelectedTab Is _reportPointsTab Then
                    _reportPointsView.PopulateReportPointWithData()
                End If
                If _cycleTab.SelectedTab Is _commandsTab Then
                    _commandsView.PopulateView(_selectedCycle, False)
                End If
            Catch ex As Exception
                ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Unlike CycleChanged, this ignores _renaming and always rebuilds the grid.
    ''' </summary>
    Private Sub _selectedCycle_CommandInCycleChanged(ByVal commandId As String) Handles _selectedCycle.CommandInCycleChanged
        Try
            PopulateCyclesInMethodGrid()

            If _cycleTab.SelectedTab Is _variablesTab Then
                _variablesView.Initialize(_selectedCycle)
            End If
            If _cycleTab.SelectedTab Is _reportPointsTab Then
                _reportPointsView.PopulateReportPointWithData()
            End If
            If _cycleTab.SelectedTab Is _commandsTab Then
                'there is a bug when command buttons are grayed out
                'handles setting the commandView with the right update status in progress
                _commandsView.uiUpdateInProgress = True
                _commandsView.PopulateView(_selectedCycle, False)
                _commandsView.uiUpdateInProgress = False
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#Region "Availiable Cycle Grid Events"

    ''' <summary>
    ''' Marks Ctrl+Z as handled. Every other key passes through unchanged.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _cyclesInMethodGrid.CurrentCellKeyDown
        Try
            'digit is not allowed alone (i.e Control+Z e.t.c)
            If e.Control = True AndAlso e.KeyCode() = Keys.Z Then e.Handled = True
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _cyclesInMethodGrid_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _cyclesInMethodGrid.CurrentCellKeyPress
        Try
            'disable some control keys.
            If Not CommonKeyCheck(sender, e) Then Exit Sub

            ' Row 0 is the hidden header row, and any key there is swallowed.
            If (_cyclesInMethodGrid.CurrentCell.RowIndex = 0) Then
                e.Handled = True
                Exit Sub
            End If

            'only alphanumeric keys and underscores are allowed.
            If Not Model.CycleAdapter.VerifyCycleName(CStr(e.KeyChar)) Then
                ' Each typed character is checked on its own with the same VerifyCycleName used
                ' for the full name on completion. A rejected key is swallowed with a beep.
                e.Handled = True
                Beep()
            ElseIf _cyclesInMethodGrid.CurrentCell.Model.GetActiveText(_cyclesInMethodGrid.CurrentCell.RowIndex, _cyclesInMethodGrid.CurrentCell.ColIndex) IsNot Nothing _
                AndAlso _cyclesInMethodGrid.CurrentCell.Model.GetActiveText(_cyclesInMethodGrid.CurrentCell.RowIndex, _cyclesInMethodGrid.CurrentCell.ColIndex).Length > 19 Then
                ' Text already 20 characters long (Length > 19) blocks another character, matching
                ' the 20-character limit checked on completion. Backspace was let through earlier
                ' by CommonKeyCheck, so the name can still be shortened.
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

#End Region

#Region "Button and combo handlers"
    Private Sub _renameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _renameButton.Click

        Try
            Rename()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub
#End Region

    Private Sub _cyclesInMethodGrid_CurrentCellEditingComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cyclesInMethodGrid.CurrentCellEditingComplete
        ' Returns early while Rename is opening the editor, so only a real end of editing runs the
        ' checks.
        If _uiUpdateInProgress Then
            Exit Sub
        End If

        ' Commits the editor, turns the cell back to Static so it is no longer editable, then
        ' reads the committed text.
        _cyclesInMethodGrid.EndEdit()

        _cyclesInMethodGrid(_cyclesInMethodGrid.CurrentCell.RowIndex, _cyclesInMethodGrid.CurrentCell.ColIndex).CellType = GridCellTypeName.Static
        Dim Cycle As String = _cyclesInMethodGrid(_cyclesInMethodGrid.CurrentCell.RowIndex, _cyclesInMethodGrid.CurrentCell.ColIndex).Text

        Try
            ' Each failed check shows a localized message and calls Rename again, reopening the
            ' editor on the same cell. The adapter's Name is set only after all checks pass.
            If String.Compare(Cycle, "") = 0 Then
                MessageManager.Instance.ShowDialog(ParentForm, _CYCLE_DEFINITION_VIEW, _CYCLE_NAME_EMPTY_MESSAGE)
                Rename()
                Exit Sub
            End If


            ' An unchanged name skips all checks and writes nothing.
            If Not (String.Compare(_selectedCycle.Name, Cycle) = 0) Then

                ' For example, a 21-character name fails here with the too-long message, while
                ' exactly 20 characters passes.
                If Cycle.Length < 1 Or Cycle.Length > 20 Then
                    MessageManager.Instance.ShowDialog(ParentForm, _CYCLE_DEFINITION_VIEW, _CYCLE_NAME_TOO_LONG_MESSAGE)
                    Rename()
                    Exit Sub
                End If

                If Not Model.CycleAdapter.VerifyCycleName(Cycle) Then
                    MessageManager.Instance.ShowDialog(ParentForm, _CYCLE_DEFINITION_VIEW, _ILLEGAL_CHARACTERS_MESSAGE)
                    Rename()
                    Exit Sub
                End If

                ' The uniqueness check runs only for a changed name, after the length and
                ' character checks.
                If Model.MethodManager.Instance.CheckCycleNameExist(Cycle) Then
                    MessageManager.Instance.ShowDialog(ParentForm, _CYCLE_DEFINITION_VIEW, _CYCLE_NAME_ALREADY_EXIST_MESSAGE)
                    Rename()
                    Exit Sub
                End If

                _selectedCycle.Name = Cycle
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Leaving the in-place editor commits any pending edit and ends the renaming state, so
    ''' CycleChanged rebuilds the grid again from then on.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_CurrentCellControlLostFocus(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles _cyclesInMethodGrid.CurrentCellControlLostFocus

        Try
            _cyclesInMethodGrid.EndEdit()
            _renaming = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    Private Sub _commentTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _commentTextBox.Leave
        Try
            If Not _selectedCycle Is Nothing Then
                ' The comment is written to the adapter only when the text box loses focus.
                _selectedCycle.comment = _commentTextBox.Text
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#Region "Layout handlers"

    ''' <summary>
    ''' Updates layout based on the current selection
    ''' </summary>
    '''   

    Private Sub RefreshLayout()

        ' The buttons and comment box follow the selection. The comment text is reloaded from the
        ' adapter, and ShowCycleInformation then shows or hides the tabs.
        If _selectedCycle Is Nothing Then

            _DeleteCycleButton.Enabled = False
            _renameButton.Enabled = False
            _CopyCycleButton.Enabled = False
            _commentTextBox.Enabled = False

        Else

            _DeleteCycleButton.Enabled = True
            _renameButton.Enabled = True
            _CopyCycleButton.Enabled = True
            _commentTextBox.Enabled = True

        End If
        If _selectedCycle Is Nothing Then
            _commentTextBox.Text = ""
        Else
            _commentTextBox.Text = _selectedCycle.comment
        End If
        ShowCycleInformation()


    End Sub

#End Region

    ''' <summary>
    ''' Sets _renaming before changing the cell type, so CycleChanged stops rebuilding the grid.
    ''' Holds _uiUpdateInProgress only while the editor opens, so CurrentCellEditingComplete ignores
    ''' that step.
    ''' </summary>
    Private Sub Rename()
        Me._renaming = True
        _uiUpdateInProgress = True
        ' The current cell becomes a text box until CurrentCellEditingComplete turns it back to
        ' Static.
        _cyclesInMethodGrid(_cyclesInMethodGrid.CurrentCell.RowIndex, _cyclesInMethodGrid.CurrentCell.ColIndex).CellType = GridCellTypeName.OriginalTextBox
        _cyclesInMethodGrid.Focus()
        ' The cast relies on the renderer control being a TextBox once the cell type is
        ' OriginalTextBox. SelectAll lets typing replace the whole old name.
        CType(_cyclesInMethodGrid.CurrentCellRenderer.Control, TextBox).SelectAll()
        _cyclesInMethodGrid.CurrentCell.BeginEdit(True)
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Double-clicking a cell starts the same in-place rename as the rename button.
    ''' </summary>
    Private Sub _cyclesInMethodGrid_CellDoubleClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles _cyclesInMethodGrid.CellDoubleClick

        Try
            Rename()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    Private Sub _cyclesInMethodGrid_ClearingCells(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridClearingCellsEventArgs) Handles _cyclesInMethodGrid.ClearingCells
        Try
            ' Every cell-clearing request raised by the grid is marked as handled.
            e.Handled = True
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _cyclesInMethodGrid_ClipboardCanPaste(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCutPasteEventArgs) Handles _cyclesInMethodGrid.ClipboardCanPaste
        Try
            ' Reports that nothing can be pasted into the grid, whatever the clipboard holds.
            e.Handled = True
            e.Result = False
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Wraps _cyclesInMethodGrid. It is created at the start of Initialize and used only while the
    ''' grid is being prepared.
    ''' </summary>
    Private _wrapper As GridWrapper
    
End Class
