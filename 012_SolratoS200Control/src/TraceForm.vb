' Shows a live trace of a running method in a small semi-transparent window docked at the main
' form's lower left corner. The constructor subscribes the form to the InstrumentManager's trace,
' run-start and run-ready events. Plain trace strings go into the top grid, _mainMethodGrid. List
' events add, recolour or clear rows in the filling grid, _aprogGrid. A run start clears both
' grids and, only when DisplayTraceDuringRun is set, shows the form at low opacity. A run-ready
' event hides it, and closing the form only hides it and clears that flag.
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.Control.InstrumentManagement
Imports System.ComponentModel
Imports System.Globalization
Imports Solrato.Math.ExpressionEvaluator
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid

Public Class TraceForm

#Region " Constants "

    ''' <summary>
    ''' The style constants are the keys of grid base styles, and each value equals a mark type's
    ''' ToString(), so mark type 0 selects gray, 1 light green, 2 red and 3 white.
    ''' </summary>
    Private Const _STYLE_BORDER As String = "Border"
    Private Const _STYLE_IDLE As String = "3"
    Private Const _STYLE_START As String = "2"
    Private Const _STYLE_READY As String = "0"
    Private Const _STYLE_GO As String = "1"

    ''' <summary>
    ''' Column 1 is the grid's only data column because InitGrid sets ColCount to 1.
    ''' </summary>
    Private Const _TRACE_COLUMN As Integer = 1

#End Region 'Constants

#Region " Member Variables "
    ''' <summary>
    ''' This is the 1-based index of the next _aprogGrid row to fill; Add2TraceList advances it and
    ''' ClearTraceList resets it to 1.
    ''' </summary>
    Private _lastRow As Integer = 1
    ' displays the trace or not
    Private _displayTraceDuringRun As Boolean

#End Region 'Member Variables

#Region " Properties "

    ''' <summary>
    ''' When this is true, OnRunStart shows the form; TraceForm_Closing sets it back to false.
    ''' </summary>
    Public Property DisplayTraceDuringRun() As Boolean
        Get
            Return _displayTraceDuringRun
        End Get
        Set(ByVal Value As Boolean)
            _displayTraceDuringRun = Value
        End Set
    End Property

#End Region 'Properties

#Region " Private Methodes "

    ''' <summary>
    ''' initialize controls
    ''' Cannot be done in the designer
    ''' </summary>
    Private Sub InitControls()
        Try

            Text = "Method Trace"
            ' mainForm_gb must already exist, because the icon, DockAtLowerLeftCorner and the
            ' position are all taken from it.
            Icon = mainForm_gb.Icon

            ' enable trace
            InstrumentManager.Instance.Trace = True
            ' The handlers stay attached for the form's lifetime, which is why TraceForm_Closing
            ' hides the form instead of letting it close.
            AddHandler InstrumentManager.Instance.TraceData, _
                AddressOf OnTrace
            AddHandler InstrumentManager.Instance.RunReady, _
                AddressOf OnRunReady
            AddHandler InstrumentManager.Instance.RunStart, _
                AddressOf OnRunStart

            ' this will prevent the form from showing up in the taskbar
            Me.ShowInTaskbar = False

            Me.Opacity = 1
            ' A trackbar value of 10 matches Opacity 1, since _opacityTrackbar_Scroll sets Opacity
            ' to Value / 10.
            _opacityTrackbar.Value = 10
            _opacityTrackbar.SendToBack()

            'Don't change the order - or the first in the list will not be the current one!
            _gridSplitter.SendToBack()
            InitGrid(_aprogGrid)
            _aprogGrid.Dock = DockStyle.Fill
            _aprogGrid.BringToFront()
            ' WinForms docks the control at the back of the z-order first, so _mainMethodGrid
            ' takes the top strip and _aprogGrid fills whatever space is left.
            InitGrid(_mainMethodGrid)
            _mainMethodGrid.Dock = DockStyle.Top
            _mainMethodGrid.SendToBack()

            Width = 300

            DockAtLowerLeftCorner()

        Catch ex As System.Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The point is in main form client coordinates; for example, client height 800, form height
    ''' 300 and status bar height 22 give y = 478, which is then converted to screen coordinates.
    ''' </summary>
    Public Sub DockAtLowerLeftCorner()
        ' dock to mainform lower left corner
        Dim osf As New Point(0, mainForm_gb.ClientSize.Height - Height - mainForm_gb.StatusBar.Height)
        Location = mainForm_gb.PointToScreen(osf)
    End Sub

    ' Initialize grid properties
    Private Sub InitGrid(ByRef gridControl As GridControl)
        Try
            With gridControl
                .BackColor = Color.White
                ' The single trace column is stretched to the grid's client width;
                ' TraceForm_Resize repeats this step whenever the form size changes.
                .ColWidths(_TRACE_COLUMN) = .ClientSize.Width
                .BackColor = SystemColors.HighlightText
                .HScroll = True
                .VScroll = True
                .ColCount = 1
                .RowCount = 0


                ' cell styles
                Dim gst As New GridBaseStyle("0", False)
                ' Each base style gets solid borders, static unwrapped cells and a background
                ' colour, so that a row's colour is chosen just by setting its BaseStyle name.
                .BaseStylesMap(_STYLE_READY).StyleInfo.Borders.Left = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_READY).StyleInfo.Borders.Right = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_READY).StyleInfo.Borders.Top = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_READY).StyleInfo.Borders.Bottom = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_READY).StyleInfo.CellType = "Static"
                .BaseStylesMap(_STYLE_READY).StyleInfo.Enabled = True
                .BaseStylesMap(_STYLE_READY).StyleInfo.WrapText = False
                .BaseStylesMap(_STYLE_READY).StyleInfo.BackColor = Color.Gray

                gst = New GridBaseStyle("1", False)
                .BaseStylesMap(_STYLE_GO).StyleInfo.Borders.Left = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_GO).StyleInfo.Borders.Right = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_GO).StyleInfo.Borders.Top = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_GO).StyleInfo.Borders.Bottom = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_GO).StyleInfo.CellType = "Static"
                .BaseStylesMap(_STYLE_GO).StyleInfo.Enabled = True
                .BaseStylesMap(_STYLE_GO).StyleInfo.WrapText = False
                .BaseStylesMap(_STYLE_GO).StyleInfo.BackColor = Color.LightGreen

                gst = New GridBaseStyle("2", False)
                .BaseStylesMap(_STYLE_START).StyleInfo.Borders.Left = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_START).StyleInfo.Borders.Right = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_START).StyleInfo.Borders.Top = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_START).StyleInfo.Borders.Bottom = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_START).StyleInfo.CellType = "Static"
                .BaseStylesMap(_STYLE_START).StyleInfo.Enabled = True
                .BaseStylesMap(_STYLE_START).StyleInfo.WrapText = False
                .BaseStylesMap(_STYLE_START).StyleInfo.BackColor = Color.Red

                gst = New GridBaseStyle("3", False)
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.Borders.Left = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.Borders.Right = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.Borders.Top = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.Borders.Bottom = New GridBorder(GridBorderStyle.Solid)
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.CellType = "Static"
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.Enabled = True
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.WrapText = False
                .BaseStylesMap(_STYLE_IDLE).StyleInfo.BackColor = Color.White

                ' ColHeaders
                .Properties.ColHeaders = False
                ' RowHeaders
                .Properties.RowHeaders = False

                ' Because the grid is read-only, every method that writes to it turns ReadOnly off
                ' first and back on afterwards.
                .ReadOnly = True
            End With
        Catch ex As System.Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ' temporary test
    Private Sub Add2TraceList(ByVal line As String, ByVal markType As Integer)

        Try
            _aprogGrid.BeginUpdate()
            _aprogGrid.ReadOnly = False

            ' Setting RowCount to _lastRow grows the grid by exactly one row, so the text can be
            ' written into the new last row.
            _aprogGrid.RowCount = _lastRow
            _aprogGrid.Item(_lastRow, _TRACE_COLUMN).Text = line

            _aprogGrid.RowStyles(_lastRow).BaseStyle = markType.ToString()

            _lastRow += 1

            _aprogGrid.ReadOnly = True
            _aprogGrid.EndUpdate()
            _aprogGrid.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The line argument is a grid row index as given by the event, and only that row's style
    ''' changes; its text stays the same.
    ''' </summary>
    Private Sub MarkTraceList(ByVal line As Integer, ByVal markType As Integer)

        Try
            _aprogGrid.BeginUpdate()
            _aprogGrid.ReadOnly = False

            _aprogGrid.RowStyles(line).BaseStyle = markType.ToString()

            _aprogGrid.ReadOnly = True
            _aprogGrid.EndUpdate()
            _aprogGrid.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Empties _aprogGrid and restarts row numbering at 1, so the next Add2TraceList call writes
    ''' row 1 again.
    ''' </summary>
    Private Sub ClearTraceList()
        Try
            _lastRow = 1

            ' Reset the RowCount, ColCount
            With _aprogGrid
                .SuspendChangeEvents()
                .BeginUpdate()
                .RowCount = 0
                .EndUpdate()
                .Refresh()
            End With
        Catch ex As System.Exception
        Finally
            ' Change events are resumed in Finally so they come back even when clearing throws.
            _aprogGrid.ResumeChangeEvents()
        End Try
    End Sub

    Private Sub ClearMainMethodList()
        Try
            ' Reset the RowCount, ColCount
            With _mainMethodGrid
                .SuspendChangeEvents()
                .BeginUpdate()
                .RowCount = 0
                .EndUpdate()
                .Refresh()
            End With
        Catch ex As System.Exception
        Finally
            _mainMethodGrid.ResumeChangeEvents()
        End Try
    End Sub


    ' temporary test
    Private Sub AddTraceLine(ByVal line As String)
        Try
            _mainMethodGrid.BeginUpdate()
            _mainMethodGrid.ReadOnly = False

            ' check if line starts with time (my check is a little dirty - only if number plus ':'
            Dim sp As New StringParser(line, NumberFormatInfo.InvariantInfo)
            Dim time As Double = 0
            If sp.TryGetDouble(time) AndAlso sp.CurrentChar = ":"c Then
                _mainMethodGrid.RowCount = _mainMethodGrid.RowCount + 1
            Else
                ' The number is read from the row being overwritten so that its time prefix
                ' carries over to the new text.
                sp = New StringParser(_mainMethodGrid.Item(_mainMethodGrid.RowCount, 1).Text, NumberFormatInfo.InvariantInfo)
                If sp.TryGetDouble(time) Then
                    ' The time is rounded to a whole number by "{0:0}"; for example, a last row
                    ' "12.6:  Step A" followed by "Step B" becomes "13:  Step B".
                    line = String.Format("{0:0}:  {1}", time, line)
                End If
            End If
            _mainMethodGrid.Item(_mainMethodGrid.RowCount, 1).Text = line

            _mainMethodGrid.ReadOnly = True
            _mainMethodGrid.EndUpdate()
            _mainMethodGrid.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the runtime type of the event args, and any other type is ignored; change
    ''' events on both grids stay suspended during the update and are resumed in Finally.
    ''' </summary>
    Private Sub OnTrace(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _mainMethodGrid.SuspendChangeEvents()
            _aprogGrid.SuspendChangeEvents()

            ' check type of trace
            If TypeOf e Is TraceEventArgs Then
                AddTraceLine(CType(e, TraceEventArgs).TraceString)
                ' After writing, the view scrolls to the newest row so the latest trace stays
                ' visible.
                _mainMethodGrid.ScrollCellInView(_mainMethodGrid.RowCount, _TRACE_COLUMN)
            ElseIf TypeOf e Is TraceListAddEventArgs Then
                ' add new line to _aProgGrid
                Dim args As TraceListAddEventArgs = CType(e, TraceListAddEventArgs)
                Add2TraceList(args.Line, args.MarkType)
                _aprogGrid.ScrollCellInView(_aprogGrid.RowCount, _TRACE_COLUMN)
            ElseIf TypeOf e Is TraceListMarkEventArgs Then
                ' mark line in _aProgGrid
                Dim args As TraceListMarkEventArgs = CType(e, TraceListMarkEventArgs)
                MarkTraceList(args.MarkLine, args.MarkType)
                ' The view scrolls to the marked row, which can lie anywhere in the list and not
                ' only at the end.
                _aprogGrid.ScrollCellInView(args.MarkLine, _TRACE_COLUMN)
            ElseIf TypeOf e Is TraceListClearEventArgs Then
                ' clear _aProgGrid
                ClearTraceList()
            End If
        Catch
        Finally
            _mainMethodGrid.ResumeChangeEvents()
            _aprogGrid.ResumeChangeEvents()
        End Try
    End Sub

    Private Sub OnRunReady(ByVal sender As Object, ByVal e As RunReadyEventArgs)
        Try
            Me.Hide()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Both grids are cleared on every run start, even when the form stays hidden, so a later
    ''' display never shows a previous run's trace.
    ''' </summary>
    Private Sub OnRunStart(ByVal sender As Object, ByVal e As RunEventArgs)
        Try
            ClearMainMethodList()
            ClearTraceList()
            If _displayTraceDuringRun Then
                Me.Visible = True
                DockAtLowerLeftCorner()
                ' The handler is called directly because setting Value in code does not raise
                ' Scroll; it applies Opacity = Minimum / 10 unless Minimum is 0.
                _opacityTrackbar.Value = _opacityTrackbar.Minimum
                _opacityTrackbar_Scroll(Me, New EventArgs)
            End If
        Catch
        End Try
    End Sub

    Private Sub _opacityTrackbar_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles _opacityTrackbar.Scroll
        Try
            ' A value of 0 is skipped so the form never becomes fully invisible; for example,
            ' value 3 gives Opacity 0.3.
            If _opacityTrackbar.Value <> 0 Then
                Opacity = _opacityTrackbar.Value / 10
            End If
        Catch
        End Try
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
        ' InitControls runs after InitializeComponent because it uses the controls the designer
        ' creates.
        InitControls()
    End Sub

#Region "Grid EventHandlers"

    Private Sub GridCurrentCellActivatingHandler(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles _mainMethodGrid.CurrentCellActivating, _aprogGrid.CurrentCellActivating
        Try
            ' Don't change cell (column header) if clicked
            e.ColIndex = 0
        Catch
        End Try
    End Sub

    Private Sub GridCurrentCellMovingHandler(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovingEventArgs) Handles _mainMethodGrid.CurrentCellMoving, _aprogGrid.CurrentCellMoving
        Try
            ' Don't change cell (column header) if clicked
            e.ColIndex = 0
        Catch
        End Try
    End Sub

    Private Sub TraceForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' Cancelling the close keeps the form and its InstrumentManager handlers alive;
            ' clearing _displayTraceDuringRun stops the next run start from showing the form
            ' again.
            e.Cancel = True
            Me.Hide()
            _displayTraceDuringRun = False
            ' The state manager is asked to update the user interface after the flag changes.
            StateManager.Instance.UpdateUserInterface()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Refits the single trace column of both grids to their new client widths, so no horizontal
    ''' gap or overflow appears.
    ''' </summary>
    Private Sub TraceForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            _aprogGrid.ColWidths(_TRACE_COLUMN) = _aprogGrid.ClientSize.Width
            _mainMethodGrid.ColWidths(_TRACE_COLUMN) = _mainMethodGrid.ClientSize.Width
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Any click on the grids or the splitter restores full opacity; the trackbar is set to its
    ''' Maximum and Opacity is set to 1 directly, because setting Value in code does not raise
    ''' Scroll.
    ''' </summary>
    Private Sub Generic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _mainMethodGrid.Click, _aprogGrid.Click, _gridSplitter.Click
        Try
            If _opacityTrackbar.Value <> _opacityTrackbar.Maximum Then
                _opacityTrackbar.Value = _opacityTrackbar.Maximum
                Opacity = 1
            End If
        Catch ex As System.Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

End Class
