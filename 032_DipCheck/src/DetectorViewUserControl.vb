' Displays a two-dimensional array of integer intensities, rows by pixels, as a grid of gray
' rectangles, with a bar on the right for picking a row and a bar below for picking a pixel
' column. Callers size the grid with NumberOfRows and NumberOfPixels, then feed one delimited row
' at a time through SetRowData. SetRowData parses the row into _Data, redraws only that row into
' the cached _gridBitmap and re-raises the selection events so listeners can refresh. Painting
' copies the cached bitmap onto gridPanel and overlays triangle marks for the selected row and
' pixel, plus an optional marker for the last row read. Mouse handlers turn coordinates into
' indices by dividing by the spot size, so they depend on UpdateSpotSize having run.
Imports Solrato.ExceptionManagement
Imports System.Drawing.Drawing2D

Public Class DetectorViewUserControl
    Inherits System.Windows.Forms.UserControl

#Region "  External Interface  "

#Region "  Properties  "

    ''' <summary>
    ''' Setting the row count reallocates _Data without Preserve, so every stored value resets to 0
    ''' and the whole grid repaints black until rows are set again; the control is then resized to
    ''' fit the new count.
    ''' </summary>
    Public Property NumberOfRows() As Short
        Get
            Return _noRows
        End Get
        Set(ByVal value As Short)
            _noRows = value
            ' VB upper bounds are inclusive, so the array holds one spare row and column. The
            ' tooltip handler clamps an index to _noRows or _noPixels, and that index stays inside
            ' the array.
            ReDim _Data(_noRows, _noPixels)
            ResizeToGetSameSpotSizes(Me.Width, Me.Height)
            UpdateGridBitmap()
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Same steps as NumberOfRows, so setting either count clears the stored data.
    ''' </summary>
    Public Property NumberOfPixels() As Short
        Get
            Return _noPixels
        End Get
        Set(ByVal value As Short)
            _noPixels = value
            ReDim _Data(_noRows, _noPixels)
            ResizeToGetSameSpotSizes(Me.Width, Me.Height)
            UpdateGridBitmap()
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' A non-negative value moves the right-bar mark and raises RightBarClick with pixel -1, as if
    ''' the bar had been clicked; a negative value only hides the mark.
    ''' </summary>
    Public Property SelectedRow() As Short
        Get
            Return _currentRow
        End Get
        Set(ByVal value As Short)
            _currentRow = value
            If _currentRow >= 0 Then
                RaiseEvent RightBarClick(Me, New BarClickEventArgs(_currentRow, -1))
            End If
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' A non-negative value moves the bottom-bar mark and raises BottomBarClick with row -1; a
    ''' negative value only hides the mark.
    ''' </summary>
    Public Property SelectedPixel() As Short
        Get
            Return _currentPixel
        End Get
        Set(ByVal value As Short)
            _currentPixel = value
            If _currentPixel >= 0 Then
                RaiseEvent BottomBarClick(Me, New BarClickEventArgs(-1, _currentPixel))
            End If
            Me.Refresh()
        End Set
    End Property

    Public Property UseGridLines() As Boolean
        Get
            Return _gridLines
        End Get
        Set(ByVal value As Boolean)
            _gridLines = value
            UpdateGridBitmap()
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Neither this setter nor ShowToolTip refreshes the control; the change appears at the next
    ''' paint or mouse move.
    ''' </summary>
    Public Property ShowProgressMark() As Boolean
        Get
            Return _showProgressMark
        End Get
        Set(ByVal value As Boolean)
            _showProgressMark = value
        End Set
    End Property

    Public Property ShowToolTip() As Boolean
        Get
            Return _showToolTip
        End Get
        Set(ByVal show As Boolean)
            _showToolTip = show
        End Set
    End Property

    ''' <summary>
    ''' Returns the field itself. A full rebuild in UpdateGridBitmap allocates a new bitmap, so an
    ''' image obtained earlier stops receiving later row updates.
    ''' </summary>
    Public ReadOnly Property Bitmap() As System.Drawing.Image
        Get
            Return _gridBitmap
        End Get
    End Property

    ''' <summary>
    ''' SetRowData splits on only the first character of this string, while GetRowData and
    ''' GetPixelData join with the whole string, so the two directions agree only for a
    ''' one-character separator.
    ''' </summary>
    Public Property Separator() As String
        Get
            Return _separator
        End Get
        Set(ByVal newString As String)
            _separator = newString
        End Set
    End Property

#End Region

#Region "  Public methods  "

    ''' <summary>
    ''' Joins columns 0 to _noPixels - 1 of one row, so the spare column is never included. With
    ''' three pixels holding 5, 0 and -1 and the separator ";", the result is "5;0;-1".
    ''' </summary>
    Public Function GetRowData(ByVal rowNumber As Short) As String
        Dim str As New System.Text.StringBuilder

        Dim Column As Integer
        For Column = 0 To _noPixels - 1
            str.Append(_Data(rowNumber, Column))
            If Column < (_noPixels - 1) Then
                str.Append(_separator)
            End If
        Next
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Needs at least _noPixels fields in rowData; extra fields are ignored, and each field must
    ''' convert to Integer. A field of -1 marks a spot with no value, which is drawn as the lightest
    ''' gray and shown without a value in the tooltip.
    ''' </summary>
    Public Sub SetRowData(ByVal rowNumber As Short, ByVal rowData As String)
        ' Tooltips stay off until some row has been set.
        _dataIsRead = True

        ' Split delimitered string into array
        Dim stringArray As String()
        stringArray = rowData.Split(CType(_separator, Char))

        Dim Column As Integer
        For Column = 0 To (_noPixels - 1)
            _Data(rowNumber, Column) = CType(stringArray(Column), Integer)
        Next

        _lastReadRow = rowNumber

        ' Only this row is redrawn into the cached bitmap, rather than the whole grid.
        UpdateGridBitmap(rowNumber)

        ' Re-raising the click events for the current selection lets listeners reread the pixel
        ' column or row now that it holds new data.
        If (_currentPixel >= 0) Then
            RaiseEvent BottomBarClick(Me, New BarClickEventArgs(-1, _currentPixel))
        End If
        If (_currentRow >= 0) Then
            RaiseEvent RightBarClick(Me, New BarClickEventArgs(_currentRow, -1))
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Column counterpart of GetRowData: one value per row for a single pixel, in row order.
    ''' </summary>
    Public Function GetPixelData(ByVal pixelNumber As Short) As String
        Dim str As New System.Text.StringBuilder

        Dim RowNumber As Integer
        For RowNumber = 0 To _noRows - 1
            str.Append(_Data(RowNumber, pixelNumber))
            If RowNumber < (_noRows - 1) Then
                str.Append(_separator)
            End If
        Next
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Only resets the indices; no event is raised, and the marks vanish at the next repaint.
    ''' </summary>
    Public Sub RemoveGraphMarks()
        _currentPixel = -1
        _currentRow = -1
    End Sub

    ''' <summary>
    ''' Fits whole spots into the given bounds, then shrinks the control to exactly that many spots
    ''' plus the bars. With maxWidth 540, a 20-wide right bar and 51 pixels, the spot width is
    ''' floor(520 / 51) = 10 and the control becomes 10 * 51 + 20 = 530 wide.
    ''' </summary>
    Public Sub ResizeToGetSameSpotSizes(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        UpdateSpotSize(maxWidth, maxHeight)
        Me.Width = _spotWidth * _noPixels + rightBar.Width
        Me.Height = _spotHeight * _noRows + bottomBar.Height
    End Sub

    ''' <summary>
    ''' When either count is zero or less, the previous spot size is kept. A result below 1 is raised to 1,
    ''' so the mouse handlers never divide by zero.
    ''' </summary>
    Private Sub UpdateSpotSize(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
        If _noPixels <= 0 Or _noRows <= 0 Then
            Return
        End If

        ' Calculate spot width; reserve right bar width
        _spotWidth = CType(Math.Floor((maxWidth - rightBar.Width) / _noPixels), Short)
        If _spotWidth <= 0 Then
            _spotWidth = 1
        End If

        ' Calculate spot height; reserve bottom bar height
        _spotHeight = CType(Math.Floor((maxHeight - bottomBar.Height) / _noRows), Short)
        If _spotHeight <= 0 Then
            _spotHeight = 1
        End If
    End Sub

    Private Function CreateProgressMark(ByVal offset As Integer) As Rectangle
        Dim progressMark As Rectangle
        ' Centers the square on the row; the 4 subtracted is half of PROGRESS_MARK_SIZE. For
        ' offset 30 and spot height 10, the square spans y 31 to 39 and is centered at 35.
        progressMark = New Rectangle(2, offset + CType(_spotHeight / 2, Integer) - 4, PROGRESS_MARK_SIZE, PROGRESS_MARK_SIZE)
        Return progressMark
    End Function

    ''' <summary>
    ''' A triangle in the bottom bar pointing up at the middle of the pixel column starting at x.
    ''' </summary>
    Private Function CreateBottomBarGraphMarkPolygon(ByVal x As Short) As Point()
        ' With x 20 and spot width 10 the middle is 25, giving the points (25,0), (20,10) and
        ' (30,10).
        Dim middle As Integer = x + CType(_spotWidth / 2, Integer)
        Return New Point() {New Point(middle, 0), New Point(middle - GRAPH_MARK_SIZE \ 2, GRAPH_MARK_SIZE), New Point(middle + GRAPH_MARK_SIZE \ 2, GRAPH_MARK_SIZE)}
    End Function

    ''' <summary>
    ''' A triangle in the right bar pointing left at the middle of the row starting at y.
    ''' </summary>
    Private Function CreateRightBarGraphMarkPolygon(ByVal y As Short) As Point()
        Dim middle As Integer = y + CType(_spotHeight / 2, Integer)
        Return New Point() {New Point(0, middle), New Point(GRAPH_MARK_SIZE, middle - GRAPH_MARK_SIZE \ 2), New Point(GRAPH_MARK_SIZE, middle + GRAPH_MARK_SIZE \ 2)}
    End Function

    Private Sub UpdateGridBitmap()
        Dim RowNumber As Integer
        Try
            If gridPanel.Width > 0 AndAlso gridPanel.Height > 0 Then
                ' A new bitmap sized to gridPanel is allocated on each full rebuild; when the
                ' panel has no area, the previous bitmap is kept.
                _gridBitmap = New System.Drawing.Bitmap(gridPanel.Width, gridPanel.Height)
                For RowNumber = 0 To _noRows - 1
                    UpdateGridBitmap(RowNumber)
                Next
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub UpdateGridBitmap(ByVal rowNumber As Integer)
        ' Draws into the shared _gridBitmap, so a full rebuild must have allocated it first.
        Dim G As Graphics = Graphics.FromImage(_gridBitmap)

        Dim MaxGridBrushNumber As Integer = _gridBrushes.GetLength(0) - 1

        If (_noPixels > 0 And _noRows > 0 And _spotWidth > 0 And _spotHeight > 0) Then

            ' Fill rectangles with gray brush relative to measured intensity
            Dim ColorValue As Integer
            Dim Column As Integer

            For Column = 0 To _noPixels - 1
                If (_Data(rowNumber, Column) = -1) Then
                    ' A missing value gets the lightest brush, the same as a saturated spot.
                    ColorValue = MaxGridBrushNumber
                Else
                    ' Scales the value onto the 256 brushes. 32768 gives 0.50001 * 256, which
                    ' rounds to 128; 65535 gives 256, which the check below lowers to 255. Only
                    ' the upper end is clamped, so the lower end relies on values being -1 or
                    ' non-negative.
                    ColorValue = CType((_Data(rowNumber, Column) / MAX_SPOT_VALUE) * (MaxGridBrushNumber + 1), Integer)
                End If

                If (ColorValue > MaxGridBrushNumber) Then
                    ColorValue = MaxGridBrushNumber
                End If

                G.FillRectangle(_gridBrushes(ColorValue), Column * _spotWidth, rowNumber * _spotHeight, _spotWidth, _spotHeight)
            Next Column

            ' Draw gridlines
            If _gridLines Then
                ' Runs to _noPixels inclusive, so the right edge of the last column is drawn too.
                ' Each row draws only its own top edge, which lets a single row be redrawn without
                ' touching its neighbours.
                For Column = 0 To _noPixels
                    G.DrawLine(Pens.Black, Column * _spotWidth, rowNumber * _spotHeight, Column * _spotWidth, rowNumber * _spotHeight + _spotHeight)
                Next Column

                G.DrawLine(Pens.Black, 0, rowNumber * _spotHeight, gridPanel.Width, rowNumber * _spotHeight)
            End If

        End If
        G.Dispose()
    End Sub

#End Region

#End Region

#Region "  Events  "

    ''' <summary>
    ''' All three events carry BarClickEventArgs, and the axis not chosen holds -1.
    ''' </summary>
    Public Delegate Sub BottomBarClickEventHandler(ByVal sender As Object, ByVal e As BarClickEventArgs)
    Public Event BottomBarClick As BottomBarClickEventHandler

    Public Delegate Sub CellClickEventHandler(ByVal sender As Object, ByVal e As BarClickEventArgs)
    Public Event CellClick As CellClickEventHandler

    Public Delegate Sub RightBarClickEventHandler(ByVal sender As Object, ByVal e As BarClickEventArgs)
    Public Event RightBarClick As RightBarClickEventHandler

    Private Sub rightBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rightBar.MouseUp

        Try
            ' The index is the truncated quotient: with spot height 10, y 57 gives row 5. Clicks
            ' below the last row are clamped to it.
            _currentRow = CType(Math.Truncate(e.Y / _spotHeight), Short)
            If (_currentRow >= _noRows) Then
                _currentRow = CType(_noRows - 1, Short)
            End If
            RaiseEvent RightBarClick(Me, New BarClickEventArgs(_currentRow, -1))
            Me.Refresh()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same mapping as the right bar, applied to x and the spot width.
    ''' </summary>
    Private Sub bottomBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles bottomBar.MouseUp
        Try
            _currentPixel = CType(Math.Truncate(e.X / _spotWidth), Short)
            If (_currentPixel >= _noPixels) Then
                _currentPixel = CType(_noPixels - 1, Short)
            End If
            RaiseEvent BottomBarClick(Me, New BarClickEventArgs(-1, _currentPixel))
            Me.Refresh()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub gridPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPanel.MouseUp
        Try
            ' Sets both indices, so a cell click moves both bar marks but raises only CellClick.
            _currentRow = CType(Math.Truncate(e.Y / _spotHeight), Short)
            If (_currentRow >= _noRows) Then
                _currentRow = CType(_noRows - 1, Short)
            End If

            _currentPixel = CType(Math.Truncate(e.X / _spotWidth), Short)
            If (_currentPixel >= _noPixels) Then
                _currentPixel = CType(_noPixels - 1, Short)
            End If
            RaiseEvent CellClick(Me, New BarClickEventArgs(_currentRow, _currentPixel))
            Me.Refresh()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub gridPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPanel.MouseMove
        ' Row and pixel numbers in the tooltip are shown 1-based.
        If _dataIsRead AndAlso _showToolTip Then
            Dim RowNumber As Integer = CType(Math.Truncate(e.Y / _spotHeight), Integer)
            If (RowNumber > _noRows) Then
                RowNumber = _noRows
            End If
            Dim PixelNumber As Integer = CType(Math.Truncate(e.X / _spotWidth), Integer)
            If (PixelNumber > _noPixels) Then
                PixelNumber = _noPixels
            End If

            If _Data(RowNumber, PixelNumber) = -1 Then
                gridToolTip.SetToolTip(gridPanel, "Row: " + (RowNumber + 1).ToString() + " Pixel: " + (PixelNumber + 1).ToString())
            Else
                gridToolTip.SetToolTip(gridPanel, "Row: " + (RowNumber + 1).ToString() + " Pixel: " + (PixelNumber + 1).ToString() + " Value: " + _Data(RowNumber, PixelNumber).ToString())
            End If
        End If
    End Sub

    Private Sub gridPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles gridPanel.Paint

        Try
            Dim G As Graphics = e.Graphics
            G = gridPanel.CreateGraphics()
            ' The cached bitmap is copied unscaled, so the grid is redrawn without recomputing any
            ' spot colors.
            G.DrawImageUnscaled(_gridBitmap, 0, 0)
            G.Dispose()

            ' Bar marks are drawn onto the bar controls during the grid panel's paint, so they
            ' follow each Refresh of the control.
            If (_currentPixel >= 0) Then
                G = bottomBar.CreateGraphics()
                Dim BarCoordinate As Short = _currentPixel * _spotWidth
                G.FillPolygon(Brushes.Black, CreateBottomBarGraphMarkPolygon(BarCoordinate))
                G.Dispose()
            End If

            If (_currentRow >= 0) Then
                G = rightBar.CreateGraphics()
                Dim BarCoordinate As Short = _currentRow * _spotHeight
                G.FillPolygon(Brushes.Black, CreateRightBarGraphMarkPolygon(BarCoordinate))
                G.Dispose()
            End If

            If (_showProgressMark) Then
                G = rightBar.CreateGraphics()
                ' _lastReadRow is the row most recently passed to SetRowData.
                Dim LastRead As Integer = _lastReadRow * _spotHeight
                G.FillRectangle(Brushes.Blue, CreateProgressMark(LastRead))
                G.Dispose()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    Private Sub gridPanel_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridPanel.SizeChanged
        Try
            ' The bitmap must match the panel's new size, so it is rebuilt from _Data.
            UpdateGridBitmap()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#Region "  Overridden, Constant, Field, ... area  "

    ''' <summary>
    ''' Left empty so the background is never erased; together with the styles set in New, all
    ''' visible pixels come from the cached bitmap and the child controls.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub

    Private Const GRAPH_MARK_SIZE As Integer = 10

    Private Const PROGRESS_MARK_SIZE As Integer = 8

    ''' <summary>
    ''' -1 means the count has not been set, and UpdateSpotSize leaves the spot size alone while
    ''' either count is not positive.
    ''' </summary>
    Private _noRows As Short = -1
    Private _noPixels As Short = -1
    ''' <summary>
    ''' A selection index of 0 or more shows a mark. These start at 0, so the first row and pixel
    ''' are marked until RemoveGraphMarks or a negative setter value clears them.
    ''' </summary>
    Private _currentRow As Short
    Private _currentPixel As Short
    Private _gridLines As Boolean
    Private _showProgressMark As Boolean
    Private _showToolTip As Boolean
    Private _lastReadRow As Integer = -1
    Private _separator As String
    ''' <summary>
    ''' Size in pixels of one grid spot, kept at 1 or more once both counts are positive.
    ''' </summary>
    Private _spotWidth, _spotHeight As Short
    Private _Data(,) As Integer
    ''' <summary>
    ''' 256 gray brushes indexed by gray level, from 0 black to 255 white.
    ''' </summary>
    Private _gridBrushes(255) As Brush
    Private _gridBitmap As Drawing.Bitmap
    Private _dataIsRead As Boolean = False

    ' For 16 bit CCD noMaxData = 65535
    ' (We don't return negative number from DS)
    Private Const MAX_SPOT_VALUE As Integer = 65535

#End Region

#Region "  Construction  "

    Public Sub New()

        ' Does not erase background before painting
        MyBase.SetStyle(Windows.Forms.ControlStyles.UserPaint Or _
            Windows.Forms.ControlStyles.AllPaintingInWmPaint Or _
            Windows.Forms.ControlStyles.ResizeRedraw Or _
            Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)

        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        ' Init gray brush array used for grid bitmap
        Dim CurrentBrushNumber As Integer
        ' Equal red, green and blue give a neutral gray for each index.
        For CurrentBrushNumber = 0 To 255
            _gridBrushes(CurrentBrushNumber) = New SolidBrush(Color.FromArgb(CurrentBrushNumber, CurrentBrushNumber, CurrentBrushNumber))
        Next CurrentBrushNumber
    End Sub

#End Region

End Class

''' <summary>
''' Carries the indices of a bar or cell click; the control passes -1 for whichever of row and pixel
''' the click did not choose.
''' </summary>
Public Class BarClickEventArgs
    Inherits EventArgs

#Region "  Construction  "

    Public Sub New(ByVal row As Integer, ByVal pixel As Integer)
        _row = row
        _pixel = pixel
    End Sub

#End Region

#Region "  External Interface  "

    Public ReadOnly Property Row() As Integer
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property Pixel() As Integer
        Get
            Return _pixel
        End Get
    End Property

#End Region

#Region "  Private fields  "

    Private _row As Integer
    Private _pixel As Integer

#End Region

End Class
