' Shows a read-only grid listing each cycle instance from the method run engine, one row per
' instance. Construction registers an image cell type, builds a wrapper, styles the grid and then
' fills it, in that order. Row 0 holds header text as ordinary cells, and data columns beyond the
' first two are created on demand as instance keys appear. After filling, callers can resize the
' control to fit the grid with FitControlSize, or reach the grid through GetGridControl.
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model

Public Class CycleRunListView
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Column 0 shows the 1-based cycle number and column 1 the block name; data columns start at
  ''' index 2.
  ''' </summary>
  Private Const _COL_CYCLE_NUMBER As Integer = 0
  Private Const _COL_BLOCK_NAME As Integer = 1
  Private Const _COL_BLOCK_TYPE As Integer = 2
  Private Const _COL_CYCLE_TYPE As Integer = 3
  Private _gridwrapper As GridWrapper

#Region "  Constructor "

  Public Sub New()

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Must follow InitializeComponent, because Initialize uses the grid control that the designer
    ' code creates.
    Initialize()

  End Sub

#End Region '  Constructor 

#Region "  Initialize "

  Private Sub Initialize()
    Me._runListGridControl.CellModels.Add("ImageCell", New ImageCellModel(Me._runListGridControl.Model))
    ' The wrapper is created before PrepareGridAppearance because that method configures the grid
    ' through it.
    Me._gridwrapper = New GridWrapper(Me._runListGridControl)
    Me.PrepareGridAppearance(Me._runListGridControl)
    Me.PopulateCycleData()
  End Sub

  Private Sub PrepareGridAppearance(ByVal grid As Syncfusion.Windows.Forms.Grid.GridControl)
    Dim gray As New GridBorder(GridBorderStyle.Solid)
    With Me._gridwrapper
      .RemoveYellowishColorToneInHeaders()
      .DisableDragNDrop()
      .ColumnsResizePreventZeroSizeColumns = True
      .RemoveYellowishColorToneInHeaders()

    End With

    grid.RefreshCurrentCellBehavior = GridRefreshCurrentCellBehavior.ResetCurrentCell
    grid.WantTabKey = False
    grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GrayWhenLostFocus
    grid.ResizeColsBehavior = GridResizeCellsBehavior.None
    grid.ResizeRowsBehavior = GridResizeCellsBehavior.None

    With grid
      .BaseStylesMap("Standard").StyleInfo.CellType = "Static"
      ' With no header rows or columns, row 0 and column 0 are ordinary cells, so
      ' PopulateCycleData writes the header captions into row 0 itself.
      .Rows.HeaderCount = 0
      .Cols.HeaderCount = 0
      .ColCount = 0
      .RowCount = 0
      .AllowSelection = GridSelectionFlags.None
      .Model.Properties.BackgroundColor = Color.White
      .CurrentCell.MoveTo(1, 1)

      Dim defaultStyle As GridStyleInfo = grid.BaseStylesMap("Standard").StyleInfo
      defaultStyle.TextColor = Color.Black
      defaultStyle.ReadOnly = True
      defaultStyle.Enabled = False
      Dim defaultHeaderStyle As GridStyleInfo = grid.BaseStylesMap("Column Header").StyleInfo
      defaultHeaderStyle.TextColor = Color.Black
      defaultHeaderStyle.TextAlign = GridTextAlign.Center
      defaultHeaderStyle.BackColor = Color.White
      defaultHeaderStyle.ReadOnly = True
      defaultHeaderStyle.Enabled = False
      defaultHeaderStyle.Borders.All = gray

      Dim defaultRowHeaderStyle As GridStyleInfo = grid.BaseStylesMap("Row Header").StyleInfo
      defaultRowHeaderStyle.TextColor = Color.Black
      defaultRowHeaderStyle.TextAlign = GridTextAlign.Center
      defaultRowHeaderStyle.BackColor = Color.White
      defaultRowHeaderStyle.ReadOnly = True
      defaultRowHeaderStyle.Enabled = False
      defaultRowHeaderStyle.Borders.All = gray

      Dim headerStyle As GridStyleInfo = grid.BaseStylesMap("Header").StyleInfo
      headerStyle.WrapText = False
      headerStyle.BackColor = Color.White
      headerStyle.ReadOnly = True
      headerStyle.Enabled = False
      headerStyle.Borders.All = gray

      Dim borders As GridBordersInfo = grid.BaseStylesMap("Standard").StyleInfo.Borders
      borders.Right = gray
      borders.Bottom = gray
      borders.Top = gray
      borders.Left = gray
    End With
  End Sub

#End Region '  Initialize 

#Region " PopulateCycleData "

  ''' <summary>
  ''' Row i+1 holds instance i, so instance 0 appears in row 1 with cycle number "1".
  ''' </summary>
  Private Sub PopulateCycleData()
    Dim model As CycleRunListAdapter = MethodRunEngine.Instance.GetCycleRunListAdapter
    With Me._runListGridControl
      .RowCount = model.GetNrOfCycleInstances
      .ColCount = 2
      ' ColCount 1 leaves columns 0 and 1; GetColumn appends any further columns as keys are
      ' found.
      .ColCount = 1

      .BeginUpdate()
      Me._runListGridControl.Item(0, _COL_CYCLE_NUMBER).Text = "Cycle"

      Me._runListGridControl.Item(0, _COL_BLOCK_NAME).Text = "Assay step name"
      Dim lineInstanceData As KeyValueList
      Dim indexInteger As Integer
      For i As Integer = 0 To model.GetNrOfCycleInstances - 1
        'add row number
        lineInstanceData = model.GetCycleInstanceData(i)
        Me._runListGridControl.Item(i + 1, _COL_CYCLE_NUMBER).Text = CType(i + 1, String)
        Me._runListGridControl.Item(i + 1, _COL_BLOCK_NAME).Text = model.GetBlockNameForInstance(i)
        ' Instances with no key/value data show only their number and block name.
        If Not lineInstanceData Is Nothing Then
          For j As Integer = 0 To lineInstanceData.Count - 1
            indexInteger = Me.GetColumn(i + 1, CStr(lineInstanceData(j).Key))
            Me._runListGridControl.Item(i + 1, indexInteger).Text = CType(lineInstanceData(j).Value, String)
          Next
        End If

      Next

      ' Column widths and row heights are fitted to content, headers included, and NoShrinkSize
      ' keeps them from becoming narrower than they already are.
      .ColWidths.ResizeToFit(GridRangeInfo.Cells(0, 0, .RowCount, .ColCount), GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.IncludeHeaders)
      .RowHeights.ResizeToFit(GridRangeInfo.Cells(0, 0, .RowCount, .ColCount), GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.IncludeHeaders)

      .ReadOnly = True
      .EndUpdate()
      .Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Returns the first column whose row 0 caption equals the key exactly (case-sensitive) and whose
  ''' cell in this row is still empty. Otherwise it appends a column captioned with the key. For
  ''' example, if one row has the key "Temp" twice, the first value goes into a new column 2. For
  ''' the second value, column 2's cell is already filled, so a column 3 also captioned "Temp" is
  ''' added.
  ''' </summary>
  Private Function GetColumn(ByVal currentRow As Integer, ByVal columnHeader As String) As Integer
    ' The loop runs to ColCount inclusive because, with no header columns, ColCount is the last
    ' column index.
    For i As Integer = 0 To Me._runListGridControl.ColCount
      If columnHeader.Equals(Me._runListGridControl.Item(0, i).Text) AndAlso _
         String.IsNullOrEmpty(Me._runListGridControl.Item(currentRow, i).Text) Then
        Return i
      End If
    Next
    Me._runListGridControl.ColCount = Me._runListGridControl.ColCount + 1
    Me._runListGridControl.Item(0, Me._runListGridControl.ColCount).Text = columnHeader
    Return Me._runListGridControl.ColCount
  End Function
#End Region '  PopulateCycleData 

#Region " FitControlSize "

  Public Sub FitControlSize()
    ' Both sums start at 5 pixels of margin beyond the grid's own column widths and row heights.
    Dim ctrlWidth As Integer = 5
    Dim ctrlHeight As Integer = 5
    ' Border sizes are the outer size minus the client size, so the grid content fits inside the
    ' client area.
    Dim borderWidth As Integer = Me.Width - Me.ClientSize.Width
    Dim borderHeight As Integer = Me.Height - Me.ClientSize.Height

    With Me._runListGridControl
      For i As Integer = 0 To .ColWidthEntries.Count - 1
        ctrlWidth += .ColWidthEntries(i).Width
      Next
      ' Width is capped at 1024: for example, column widths of 40, 120 and 60 give 225, and the
      ' control width becomes 225 plus the border width.
      If ctrlWidth > 1024 Then ctrlWidth = 1024
      Me.Width = ctrlWidth + borderWidth
    End With

    With Me._runListGridControl
      For i As Integer = 0 To .RowHeightEntries.Count - 1
        ctrlHeight += .RowHeightEntries(i).Height
      Next
      ' Height is capped at 800 pixels in the same way before the border height is added.
      If ctrlHeight > 800 Then
        ctrlHeight = 800
      End If

      Me.Height = ctrlHeight + borderHeight
    End With
  End Sub

#End Region '  FitControlSize 

#Region "  GetGridControl "

  Public Function GetGridControl() As GridControl
    Return Me._runListGridControl
  End Function

#End Region '  GetGridControl 

End Class
