' Defines the designer's exception types, a wrapper around a Syncfusion GridControl, and a static
' cell model and renderer that draw a Bitmap held in a cell style's Tag. The wrapper keeps one
' grid and passes style, sizing, hiding and selection calls straight to it. Its constructor
' subscribes to the grid's paste and column-resize events, and three Boolean properties decide
' when each event fires whether those handlers act. The base-style setters look styles up by name
' in BaseStylesMap, so the style must be added first, for example by CreateBaseStyle.
' ImageCellModel creates an ImageCellRenderer for drawing and enlarges its preferred size to fit
' the bitmap.
Imports System.Drawing
Imports System.Windows.Forms

#Region "Imports"
Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.GridStyleInfoStore

#End Region 'Imports

#Region "Exceptions"
''' <summary>
''' Base exception for the designer; every constructor only forwards its arguments to
''' SolratoException.
''' </summary>
<Serializable()> _
Public Class DesignerException
    Inherits Solrato.ExceptionManagement.SolratoException

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal ParamArray arguments() As String)
        MyBase.New(message, arguments)
    End Sub

#End Region 'Constructor

End Class

''' <summary>
''' Exception that also records a BlockViewExceptionType, so callers can branch on the kind of
''' failure without parsing the message.
''' </summary>
Public Class BlockViewException
    Inherits DesignerException

    ''' <summary>
    ''' No MyBase call is written here, so the base class's parameterless constructor runs
    ''' implicitly and the message is the base default.
    ''' </summary>
    Public Sub New(ByVal ExceptionType As BlockViewExceptionType)
        _ExceptionType = ExceptionType
    End Sub

    Public Sub New(ByVal ExceptionType As BlockViewExceptionType, ByVal message As String)
        MyBase.New(message)
        _ExceptionType = ExceptionType
    End Sub

    Public Sub New(ByVal ExceptionType As BlockViewExceptionType, ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
        _ExceptionType = ExceptionType
    End Sub

    Public Sub New(ByVal ExceptionType As BlockViewExceptionType, ByVal message As String, ByVal ParamArray arguments() As String)
        MyBase.New(message, arguments)
        _ExceptionType = ExceptionType
    End Sub

    Private _ExceptionType As BlockViewExceptionType
    Public ReadOnly Property BlockViewExceptionType() As BlockViewExceptionType
        Get
            Return _ExceptionType
        End Get
    End Property
End Class

''' <summary>
''' Exception for wrapper failures; it has the same four forwarding constructors as
''' DesignerException but derives straight from SolratoException.
''' </summary>
<Serializable()> _
Public Class GridWrapperException
    Inherits Solrato.ExceptionManagement.SolratoException

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal ParamArray arguments() As String)
        MyBase.New(message, arguments)
    End Sub

#End Region 'Constructor
End Class

''' <summary>
''' Exception for cut and paste failures; its constructors only forward to SolratoException.
''' </summary>
<Serializable()> _
Public Class GridWrapperCutPasteException
    Inherits Solrato.ExceptionManagement.SolratoException

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal ParamArray arguments() As String)
        MyBase.New(message, arguments)
    End Sub

#End Region 'Constructor
End Class

#End Region 'Exceptions

' ************************************************************************************************
'
'	GridWrapper.vb is wrapper for GridControl in SyncFusion
' ************************************************************************************************
#Region "Namespace, class specifications, imports"
#If False Then ' GridWrapper is built once, in 026 (Solrato.S200.SharedModules.Grid)
Public Class GridWrapper

#Region "Declarations"
    ''' <summary>
    ''' Delegate signature taking a message and the exception that caused it.
    ''' </summary>
    Public Delegate Sub ErrorHandlerDelegate(ByVal message As String, ByVal e As Exception)

    ''' <summary>
    ''' Raised once per cell that FillDown writes, with the grid, the row and column indexes and the
    ''' pasted text.
    ''' </summary>
    Public Event GridCellTextChanged(ByVal sender As Object, ByVal row As Integer, ByVal col As Integer, ByVal text As String)

    ''' <summary>
    ''' The wrapped grid, fixed by the constructor; every member reads and writes it directly.
    ''' </summary>
    Private _grid As GridControl

    ''' <summary>
    ''' Read by ResizingColumnsEventHandler on each resize; while True, a double-click on a column
    ''' border fits the column to its contents instead of the grid's own double-click action.
    ''' </summary>
    Private _columnsResizeEnableAutoResizeOnDoubleClick As Boolean
    ''' <summary>
    ''' Read by ResizingColumnsEventHandler; while True, a width of 0 asked for by a resize is
    ''' changed to 1.
    ''' </summary>
    Private _columnsResizePreventZeroSizeColumns As Boolean
    ''' <summary>
    ''' Read by ClipboardPasteEventHandler; while True, a single clipboard value is copied into
    ''' every selected cell.
    ''' </summary>
    Private _cutPasteEnableFillDown As Boolean

    ''' <summary>
    ''' The two header gradients use the same pair of colours and differ only in direction;
    ''' RemoveYellowishColorToneInHeaders applies them.
    ''' </summary>
    Private _cellHeaderInteriorHorizontalGradient As New BrushInfo(Syncfusion.Drawing.GradientStyle.Horizontal, Color.FromArgb(203, 199, 184), Color.FromArgb(236, 234, 230))
    Private _cellHeaderInteriorVerticalGradient As New BrushInfo(Syncfusion.Drawing.GradientStyle.Vertical, Color.FromArgb(203, 199, 184), Color.FromArgb(236, 234, 230))

#End Region 'Declarations

#Region "Properties"

    Public Property ColumnsResizeEnableAutoResizeOnDoubleClick() As Boolean
        Get
            Return _columnsResizeEnableAutoResizeOnDoubleClick
        End Get
        Set(ByVal value As Boolean)
            _columnsResizeEnableAutoResizeOnDoubleClick = value

        End Set
    End Property

    Public Property ColumnsResizePreventZeroSizeColumns() As Boolean
        Get
            Return _columnsResizePreventZeroSizeColumns
        End Get
        Set(ByVal value As Boolean)
            _columnsResizePreventZeroSizeColumns = value
        End Set
    End Property


    Public Property CutPasteEnableFillDown() As Boolean
        Get
            Return _cutPasteEnableFillDown
        End Get
        Set(ByVal value As Boolean)
            _cutPasteEnableFillDown = value
        End Set
    End Property


#End Region 'Properties

    Public Property AllowedCellSelection() As GridSelectionFlags
        Get
            Return _grid.Model.Options.AllowSelection
        End Get
        Set(ByVal Value As GridSelectionFlags)
            _grid.Model.Options.AllowSelection = Value
        End Set
    End Property

    Public Property UsedMouseButtonsForCellSelection() As MouseButtons
        Get
            Return _grid.Model.Options.SelectCellsMouseButtonsMask
        End Get
        Set(ByVal Value As MouseButtons)
            _grid.Model.Options.SelectCellsMouseButtonsMask = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared property that writes a static setting on GridStyleInfoStore.TagProperty, so it
    ''' affects style Tag handling beyond this wrapper's grid, such as the Bitmaps ImageCellModel
    ''' reads from Tag.
    ''' </summary>
    Public Shared Property TagPropertyIsClonable() As Boolean
        Get
            Return GridStyleInfoStore.TagProperty.IsCloneable()
        End Get
        Set(ByVal Value As Boolean)
            GridStyleInfoStore.TagProperty.IsCloneable = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared in the same way as TagPropertyIsClonable; it sets a static on
    ''' GridStyleInfoStore.TagProperty rather than a setting of this grid.
    ''' </summary>
    Public Shared Property TagPropertyIsDisposable() As Boolean
        Get
            Return GridStyleInfoStore.TagProperty.IsDisposable()
        End Get
        Set(ByVal Value As Boolean)
            GridStyleInfoStore.TagProperty.IsDisposable = Value
        End Set
    End Property

#Region "Constructor"

    ''' <summary>
    ''' The handlers are attached once, whatever the flags hold now, so the three option properties
    ''' can be changed at any time after construction and take effect at the next paste or resize.
    ''' </summary>
    Public Sub New(ByVal grid As GridControl)
        _grid = grid

        AddHandler _grid.ClipboardPaste, New GridCutPasteEventHandler(AddressOf Me.ClipboardPasteEventHandler)
        AddHandler _grid.ResizingColumns, New GridResizingColumnsEventHandler(AddressOf Me.ResizingColumnsEventHandler)
    End Sub

#End Region 'Constructor

#Region "Activation"

#Region "Static methods"
    ''' <summary>
    ''' Builds a cell range from inclusive corner indexes; for example, (1, 1, 3, 2) covers rows 1
    ''' to 3 of columns 1 and 2.
    ''' </summary>
    Public Shared Function CreateCellRange(ByVal top As Integer, ByVal left As Integer, _
     ByVal bottom As Integer, ByVal right As Integer) As GridRangeInfo
        Return GridRangeInfo.Cells(top, left, bottom, right)
    End Function

#End Region 'Static methods

    Public Sub SetBackgroundColor(ByVal col As Color)
        _grid.Model.Properties.BackgroundColor = col
    End Sub

    ''' <summary>
    ''' RemoveRange takes an inclusive start and end, so passing the same index twice removes
    ''' exactly one row.
    ''' </summary>
    Public Sub RemoveRow(ByVal row As Integer)
        _grid.Model.Rows.RemoveRange(row, row)
    End Sub

    Public Sub RemoveRows(ByVal startRow As Integer, ByVal endRow As Integer)
        _grid.Model.Rows.RemoveRange(startRow, endRow)
    End Sub

    ''' <summary>
    ''' Same inclusive-range call as RemoveRow, applied to a single column.
    ''' </summary>
    Public Sub RemoveColumn(ByVal col As Integer)
        _grid.Model.Cols.RemoveRange(col, col)
    End Sub

    Public Sub RemoveColumns(ByVal startCol As Integer, ByVal endCol As Integer)
        _grid.Model.Cols.RemoveRange(startCol, endCol)
    End Sub

    Public Sub SetCheckBoxOptions(ByVal valueWhenChecked As String, ByVal valueWhenUnchecked As String, ByVal valueWhenUnderemined As String, ByVal flatlook As Boolean)
        _grid.TableStyle.CheckBoxOptions = New GridCheckBoxCellInfo(valueWhenChecked, valueWhenUnchecked, valueWhenUnderemined, flatlook)
    End Sub

    ''' <summary>
    ''' The covered range merges the block into one cell displayed from its top-left corner, so the
    ''' text is written to (top, left).
    ''' </summary>
    Public Sub SetCoveredCell(ByVal top As Integer, ByVal left As Integer, _
    ByVal bottom As Integer, ByVal right As Integer, ByVal text As String)
        _grid.Model.CoveredRanges.Add(GridRangeInfo.Cells(top, left, bottom, right))
        _grid(top, left).Text = text
    End Sub

    ''' <summary>
    ''' Passing Not onlyText as the second argument makes onlyText True clear only the values and
    ''' onlyText False clear the styles as well; the result is whatever ClearCells returns.
    ''' </summary>
    Public Function ClearCellsInGrid(ByVal onlyText As Boolean) As Boolean
        Return _grid.ClearCells(_grid.GridCellsRange, Not onlyText)
    End Function

    ''' <summary>
    ''' Clears only the OleDataSource flag with And Not and keeps every other controller option.
    ''' </summary>
    Public Sub DisableDragNDrop()
        _grid.ControllerOptions = _grid.ControllerOptions And (Not GridControllerOptions.OleDataSource)
    End Sub

    Public Sub HideCurrentCellSelectionBorder()
        _grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.HideAlways
    End Sub

    ''' <summary>
    ''' Maps the two Booleans onto GridResizeToFitOptions flags: both True combines the flags with
    ''' Or, one True uses that flag alone, and neither calls ResizeToFit with no options.
    ''' </summary>
    Public Sub ResizeColumnsToFitContents(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer, ByVal includeHeaders As Boolean, ByVal includeCoveredCells As Boolean)
        If includeHeaders And includeCoveredCells Then
            _grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
        ElseIf includeHeaders Then
            _grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeHeaders)
        ElseIf includeCoveredCells Then
            _grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeCoveredCells)
        Else
            _grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right))
        End If
    End Sub

    ''' <summary>
    ''' Same four-way choice of options as ResizeColumnsToFitContents, applied to row heights.
    ''' </summary>
    Public Sub ResizeRowsToFitContents(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer, ByVal includeHeaders As Boolean, ByVal includeCoveredCells As Boolean)
        If includeHeaders And includeCoveredCells Then
            _grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
        ElseIf includeHeaders Then
            _grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeHeaders)
        ElseIf includeCoveredCells Then
            _grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right), _
             GridResizeToFitOptions.IncludeCoveredCells)
        Else
            _grid.RowHeights.ResizeToFit(GridRangeInfo.Cells(top, left, bottom, right))
        End If
    End Sub

    ''' <summary>
    ''' Adds a base style with the given name; the SetBaseStyle methods that follow need that name
    ''' to be present in BaseStylesMap.
    ''' </summary>
    Public Sub CreateBaseStyle(ByVal baseStyleName As String)
        _grid.BaseStylesMap.Add(New GridBaseStyle(baseStyleName, False))
    End Sub

    Public Sub SetBaseStyleCheckBoxDefaultValue(ByVal baseStyleName As String, ByVal defaultValue As String)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.CellValue = defaultValue
    End Sub

    Public Sub SetBaseStyleCheckBoxTristate(ByVal baseStyleName As String, ByVal useTristate As Boolean)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.TriState = useTristate
    End Sub

    Public Sub SetBaseStyleWrapText(ByVal baseStyleName As String, ByVal enabled As Boolean)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.WrapText = enabled
    End Sub

    Public Sub SetBaseStyleTextColor(ByVal baseStyleName As String, ByVal col As Color)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.TextColor = col
    End Sub

    Public Sub SetBaseStyleAutosize(ByVal baseStyleName As String, ByVal autoSize As Boolean)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.AutoSize = autoSize
    End Sub

    Public Sub SetBaseStyleEnabled(ByVal baseStyleName As String, ByVal enabled As Boolean)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.Enabled = enabled
    End Sub

    Public Sub SetBaseStyleReadOnly(ByVal baseStyleName As String, ByVal onlyread As Boolean)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.ReadOnly = onlyRead
    End Sub

    Public Sub SetBaseStyleBackColor(ByVal baseStyleName As String, ByVal col As Color)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.BackColor = col
    End Sub

    Public Sub SetBaseStyleTextAlignment(ByVal baseStyleName As String, ByVal textAlignment As GridTextAlign)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.TextAlign = textAlignment
    End Sub

    Public Sub SetBaseStyleHorizontalAlignment(ByVal baseStyleName As String, ByVal alignment As GridHorizontalAlignment)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.HorizontalAlignment = alignment
    End Sub

    Public Sub SetBaseStyleVerticalAlignment(ByVal baseStyleName As String, ByVal alignment As GridVerticalAlignment)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.VerticalAlignment = alignment
    End Sub

    Public Sub SetBaseStyleCellBorders(ByVal baseStyleName As String, ByVal border As GridBorderStyle)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.Borders.All = New GridBorder(border)
    End Sub

    ''' <summary>
    ''' CellTypeAsString turns the enum into the grid's cell-type name, for example checkBoxCell
    ''' becomes "CheckBox".
    ''' </summary>
    Public Sub SetBaseStyleCellType(ByVal baseStyleName As String, ByVal celltype As GridCellType)
        _grid.BaseStylesMap(baseStyleName).StyleInfo.CellType = CellTypeAsString(celltype)
    End Sub

    Public Sub SetCellType(ByVal row As Integer, ByVal col As Integer, ByVal celltype As GridCellType)
        _grid(row, col).CellType = CellTypeAsString(celltype)
    End Sub

    Public Sub SetColumnCellType(ByVal col As Integer, ByVal cellType As GridCellType)
        _grid.ColStyles(col).CellType = CellTypeAsString(cellType)
    End Sub

    Public Sub SetRowCellType(ByVal row As Integer, ByVal cellType As GridCellType)
        _grid.RowStyles(row).CellType = CellTypeAsString(cellType)
    End Sub

    ''' <summary>
    ''' Index 0 is the grid's default header row; HideDefaultHeaderColumn does the same for column
    ''' 0.
    ''' </summary>
    Public Sub HideDefaultHeaderRow(ByVal hide As Boolean)
        _grid.Rows.Hidden(0) = hide
    End Sub

    Public Sub HideDefaultHeaderColumn(ByVal hide As Boolean)
        _grid.Cols.Hidden(0) = hide
    End Sub

    Public Sub SetRowEnabled(ByVal row As Integer, ByVal enabled As Boolean)
        _grid.RowStyles(row).Enabled = enabled
    End Sub

    Public Sub SetRowReadOnly(ByVal row As Integer, ByVal onlyRead As Boolean)
        _grid.RowStyles(row).ReadOnly = onlyRead
    End Sub

    Public Sub SetColumnEnabled(ByVal col As Integer, ByVal enabled As Boolean)
        _grid.ColStyles(col).Enabled = enabled
    End Sub

    Public Sub SetColumnReadOnly(ByVal col As Integer, ByVal onlyRead As Boolean)
        _grid.ColStyles(col).ReadOnly = onlyRead
    End Sub

    Public Sub HiddenColumn(ByVal col As Integer, ByVal hide As Boolean)
        _grid.Cols.Hidden(col) = hide
    End Sub

    Public Sub HiddenRow(ByVal row As Integer, ByVal hide As Boolean)
        _grid.Rows.Hidden(row) = hide
    End Sub

    ''' <summary>
    ''' Pair with EndUpdate so that a batch of changes is repainted once rather than after each
    ''' change.
    ''' </summary>
    Public Sub BeginUpdate()
        _grid.BeginUpdate()
    End Sub 'BeginUpdate


#Region "EndUpdate"

    '------------
    ' EndUpdate
    '
    ' refresh grid
    ' only use after BeginUpdate
    '------------
    Public Sub EndUpdate(ByVal doRefresh As Boolean)
        ' EndUpdate ends the batch; Refresh runs only when asked, to force a repaint of the
        ' changes made while updating was suspended.
        _grid.EndUpdate()
        If doRefresh Then
            _grid.Refresh()
        End If

    End Sub

#End Region 'EndUpdate

#End Region

    ''' <summary>
    ''' Adds one row at the end of the data and then calls ResetVolatileData, which drops the grid's
    ''' cached cell data so the new row count is used when the grid next draws.
    ''' </summary>
    Public Sub AddRowToGridModel()
        _grid.Model.Data.RowCount += 1
        _grid.ResetVolatileData()
    End Sub

    Public Sub SetWrapRow()
        _grid.Model.Options.WrapCellBehavior = Syncfusion.Windows.Forms.Grid.GridWrapCellBehavior.WrapRow
    End Sub


    Public Sub SetEnterKeyBehaviour(ByVal direction As Syncfusion.Windows.Forms.Grid.GridDirectionType)
        _grid.EnterKeyBehavior = direction
    End Sub


#Region "Cell resizing"

    ''' <summary>
    ''' Sets or clears flags without touching others: reset False ORs resizeOption in, and reset
    ''' True removes it with And Not. For example, calling it with InsideGrid, False, True, False
    ''' adds InsideGrid to the column behaviour and leaves the row behaviour unchanged.
    ''' </summary>
    Public Sub SetResizeOption(ByVal resizeOption As Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior, ByVal applyOnRow As Boolean, ByVal applyOnCol As Boolean, ByVal reset As Boolean)
        If applyOnRow Then
            If Not reset Then
                _grid.ResizeRowsBehavior = _grid.ResizeRowsBehavior Or resizeOption
            Else
                _grid.ResizeRowsBehavior = _grid.ResizeRowsBehavior And Not resizeOption
            End If
        End If

        If applyOnCol Then
            If Not reset Then
                _grid.ResizeColsBehavior = _grid.ResizeColsBehavior Or resizeOption
            Else
                _grid.ResizeColsBehavior = _grid.ResizeColsBehavior And Not resizeOption
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike SetResizeOption, this replaces the whole behaviour value with None for the chosen
    ''' axis and so drops every flag set before.
    ''' </summary>
    Public Sub SetResizeOptionNone(ByVal applyOnRow As Boolean, ByVal applyOnCol As Boolean)
        If applyOnRow Then
            _grid.ResizeRowsBehavior = GridResizeCellsBehavior.None
        End If

        If applyOnCol Then
            _grid.ResizeColsBehavior = GridResizeCellsBehavior.None
        End If
    End Sub

    Public Sub AllowResizeColumnsInsideGrid()
        SetResizeOption(GridResizeCellsBehavior.InsideGrid, False, True, False)
    End Sub

#End Region 'Cell resizing

    ''' <summary>
    ''' Editing starts on a double-click, and the current cell and selection frame are drawn in the
    ''' Excel style.
    ''' </summary>
    Public Sub EnableExcelLikeGrid()
        _grid.ActivateCurrentCellBehavior = GridCellActivateAction.DblClickOnCell
        _grid.ExcelLikeCurrentCell = True
        _grid.ExcelLikeSelectionFrame = True
    End Sub

    ''' <summary>
    ''' Freezes exactly as many rows as there are header rows, so the headers stay in view while the
    ''' rows below scroll.
    ''' </summary>
    Public Sub FreezeHeaderRows()
        _grid.Rows.FrozenCount = _grid.Rows.HeaderCount
    End Sub

    ''' <summary>
    ''' Limits clipboard transfers to plain text, so pasting several cells carries no styles.
    ''' </summary>
    Public Sub ForceTextOnlyPasteWhenCopyingMultipleCells()

        _grid.Model.CutPaste.ClipboardFlags = GridClipboardFlags.ExportOnlyText

    End Sub

    ''' <summary>
    ''' Replaces the interior of the three built-in header base styles: Header and Column Header get
    ''' the vertical gradient and Row Header the horizontal one.
    ''' </summary>
    Public Sub RemoveYellowishColorToneInHeaders()
        _grid.BaseStylesMap("Header").StyleInfo.Interior = _cellHeaderInteriorVerticalGradient
        _grid.BaseStylesMap("Row Header").StyleInfo.Interior = _cellHeaderInteriorHorizontalGradient
        _grid.BaseStylesMap("Column Header").StyleInfo.Interior = _cellHeaderInteriorVerticalGradient
    End Sub

#Region "Private methods"

    ''' <summary>
    ''' Maps each GridCellType listed to the cell-type name the grid registers; a value not listed
    ''' leaves _celltype as Nothing, and that Nothing is what the callers assign as CellType.
    ''' </summary>
    Private Shared Function CellTypeAsString(ByVal celltype As GridCellType) As String
        Dim _celltype As String = Nothing

        Select Case celltype
            Case GridCellType.checkBoxCell
                _celltype = "CheckBox"

            Case GridCellType.comboBoxCell
                _celltype = "ComboBox"

            Case GridCellType.controlCell
                _celltype = "Control"

            Case GridCellType.formulaCell
                _celltype = "Formula"

            Case GridCellType.maskEditCell
                _celltype = "MaskEdit"

            Case GridCellType.numericUpDownCell
                _celltype = "NumericUpDown"

            Case GridCellType.progressBarCell
                _celltype = "ProgressBar"

            Case GridCellType.pushButtonCell
                _celltype = "PushButton"

            Case GridCellType.richTextCell
                _celltype = "RichText"

            Case GridCellType.sortColumnHeaderCell
                _celltype = "SortColumnHeader"

            Case GridCellType.staticCell
                _celltype = "Static"

            Case GridCellType.textBoxCell
                _celltype = "TextBox"
        End Select
        Return _celltype
    End Function

#End Region 'Private methods

#Region "Event handler"

    ''' <summary>
    ''' Handles paste operation. Copy to selected cells only if a single cell is to be copied.
    ''' </summary>
    Private Sub ClipboardPasteEventHandler(ByVal sender As Object, ByVal e As GridCutPasteEventArgs)

        ' The handler is always subscribed; this flag alone decides whether the paste is handled
        ' here or left to the grid.
        If (_cutPasteEnableFillDown) Then
            FillDown(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Fills the event's target ranges with one clipboard value. Only a single cell of text
    ''' qualifies; anything larger returns with e unchanged.
    ''' </summary>
    Private Sub FillDown(ByVal sender As Object, ByVal e As GridCutPasteEventArgs)
        Dim dob As System.Windows.Forms.DataObject = Clipboard.GetDataObject()

        If dob.GetDataPresent(DataFormats.Text) Then
            Dim contents As String = dob.GetData(DataFormats.Text)

            ' Splitting on LF alone leaves any CR at the end of each piece. Only the row and
            ' column counts use these pieces; the cell text is the clipboard string without
            ' its trailing line break.
            Dim rows() As String = contents.Split(ControlChars.Lf)
            ' Split always returns at least one piece, so rowCount starts at 1 or more; a trailing
            ' line break adds one empty piece, which is dropped next. For example, "abc" & vbCrLf
            ' splits into "abc" & vbCr and "", and rowCount becomes 1.
            Dim rowCount As Integer = rows.GetLength(0)
            If (rowCount > 0 And rows(rowCount - 1).Length = 0) Then
                rowCount -= 1
            End If

            Dim colCount As Integer = 0
            ' An empty clipboard string splits into one empty piece, so rowCount falls to 0,
            ' colCount stays 0 and nothing is pasted.
            If (rowCount > 0) Then
                Dim colValues() As String = rows(0).Split(ControlChars.Tab)
                ' Columns are counted from the first row only; "a" & vbTab & "b" gives colCount 2,
                ' which skips the fill.
                colCount = colValues.GetLength(0)
            End If

            'do not handle multiple cell contents    
            If rowCount = 1 And colCount = 1 Then
                ' Removes the trailing CR and LF so the cell receives only the value, for example
                ' "abc".
                contents = contents.TrimEnd(ControlChars.Cr, ControlChars.Lf)
                ' RangeList decides whether the paste goes ahead and also supplies the
                ' cells filled.
                If e.RangeList IsNot Nothing AndAlso e.RangeList.Count > 0 Then
                    ' BeginUpdate and EndUpdate around the loops let the whole fill repaint once
                    ' instead of after each cell.
                    _grid.BeginUpdate()

                    Dim rangeInfo As GridRangeInfo
                    For Each rangeInfo In e.RangeList
                        For y As Integer = rangeInfo.Top To rangeInfo.Bottom
                            For x As Integer = rangeInfo.Left To rangeInfo.Right
                                ' Every cell of every range in the list gets the same text, and
                                ' one GridCellTextChanged event is raised per cell, in row-major
                                ' order within each range.
                                _grid(y, x).Text = contents
                                RaiseEvent GridCellTextChanged(_grid, y, x, contents)
                            Next
                        Next
                    Next

                    _grid.EndUpdate()
                    _grid.Refresh()

                    ' Handled and Result tell the grid that this handler completed the paste.
                    e.Handled = True
                    e.Result = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Changes the resize event before the grid applies it: a width of 0 becomes 1 when that option
    ''' is on, and a double-click instead fits the columns in e.Columns, headers and covered cells
    ''' included, and then cancels the grid's own handling.
    ''' </summary>
    Private Sub ResizingColumnsEventHandler(ByVal sender As Object, ByVal e As GridResizingColumnsEventArgs)
        If _columnsResizePreventZeroSizeColumns AndAlso e.Width = 0 Then
            e.Width = 1
        End If
        If _columnsResizeEnableAutoResizeOnDoubleClick AndAlso e.Reason = GridResizeCellsReason.DoubleClick Then
            _grid.ColWidths.ResizeToFit(e.Columns, GridResizeToFitOptions.IncludeHeaders Or GridResizeToFitOptions.IncludeCoveredCells)
            e.Cancel = True
        End If
    End Sub

#End Region 'Event handler

End Class
#End If

#End Region 'Namespace, class specifications, imports

''' <summary>
''' Static cell type whose style Tag may hold a Bitmap; it adds its own renderer and sizing on top
''' of the static cell.
''' </summary>
<Serializable()> _
Public Class ImageCellModel
    Inherits GridStaticCellModel

#Region "Constructor"
    ''' <summary>
    ''' Deserialization constructor that passes the serialization data on to the static cell base.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


    Public Sub New(ByVal grid As GridModel)
        MyBase.New(grid)
    End Sub

#End Region 'Constructor

    ''' <summary>
    ''' The grid calls this to get a drawer for each control that shows cells of this model; it
    ''' pairs this model with an ImageCellRenderer.
    ''' </summary>
    Public Overrides Function CreateRenderer(ByVal control As Syncfusion.Windows.Forms.Grid.GridControlBase) As Syncfusion.Windows.Forms.Grid.GridCellRendererBase
        Return New ImageCellRenderer(control, Me)
    End Function 'CreateRenderer

    ''' <summary>
    ''' Starts from the base size for the cell's text and enlarges only the dimension asked for, to
    ''' at least the bitmap's size. For example, a base height of 17 and a bitmap 32 high give a
    ''' height of 32 when the query is for Height.
    ''' </summary>
    Protected Overrides Function OnQueryPrefferedClientSize(ByVal g As System.Drawing.Graphics, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo, ByVal queryBounds As GridQueryBounds) As System.Drawing.Size
        Dim s As Size = MyBase.OnQueryPrefferedClientSize(g, rowIndex, colIndex, style, queryBounds)

        ' A Tag that is not a Bitmap, or is empty, leaves the base size unchanged.
        If TypeOf style.Tag Is Drawing.Bitmap Then
            Dim bitmap As Drawing.Bitmap = style.Tag

            Dim sz As New Size(bitmap.Width, bitmap.Height)

            If queryBounds = GridQueryBounds.Height Then
                s.Height = Math.Max(s.Height, sz.Height)
            End If

            If queryBounds = GridQueryBounds.Width Then
                s.Width = Math.Max(s.Width, sz.Width)
            End If
        End If

        Return s
    End Function 'OnQueryPreferredClientSize

End Class 'ImageCellModel

Public Class ImageCellRenderer
    Inherits GridStaticCellRenderer

#Region "Constructor"

    Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
        MyBase.New(grid, cellModel)
    End Sub

#End Region 'Constructor

    ''' <summary>
    ''' Draws only the bitmap from the style's Tag and nothing else; an empty client rectangle, or a
    ''' Tag that is not a Bitmap, draws nothing.
    ''' </summary>
    Protected Overrides Sub OnDraw(ByVal g As System.Drawing.Graphics, ByVal clientRectangle As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)
        If clientRectangle.IsEmpty Then Return

        If TypeOf style.Tag Is Drawing.Bitmap Then
            Dim image As Drawing.Bitmap = style.Tag

            ' Draw image
            If (image.Width > clientRectangle.Width Or image.Height > clientRectangle.Height) Then
                g.DrawImage(image, clientRectangle)
            Else
                ' A smaller image keeps its size and is centred. For a 100 by 40 rectangle at (10,
                ' 20) and a 16 by 16 image, top is 20 + 24 / 2 = 32 and left is 10 + 84 / 2 = 52.
                ' The division gives a Double that CInt rounds half to even, so 32.5 becomes 32.
                Dim top As Integer = CInt(clientRectangle.Top + (clientRectangle.Height - image.Height) / 2)
                Dim left As Integer = CInt(clientRectangle.Left + (clientRectangle.Width - image.Width) / 2)

                Dim rect As New Rectangle(left, top, image.Width, image.Height)
                g.DrawImage(image, rect)
            End If
        End If
    End Sub


End Class '// class
