' Draws a read-only flow diagram of an injection sequence in a grid: one bordered text box per
' inject, placed in the columns of the flow cells it targets, with an arrow image on the row
' between consecutive injects. Callers record each step's inject positions through the
' Set...Injects methods, which only store an array and a last index, and then call
' UpdateInjectionGraphics, which rebuilds every row from that state in a fixed step order.
' GetInjectColumn turns a combined position into the cells to fill and spans adjacent flow-cell
' columns, and DrawTextBox and DrawArrow write into those cells. GetInjectPosition maps a
' flow-cell selection string to a position, and column widths follow the control's width on every
' resize.
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.S200.SharedModules.Grid

Public Class InjectionSequenceGraphics

#Region "Enum"
    ''' <summary>
    ''' Flag values are single bits so flow cells can be combined; First to Fourth are drawn in grid
    ''' columns 2 to 5, and None (0) means no particular flow cell.
    ''' </summary>
    <Flags()> _
    Public Enum InjectPosition
        None = 0
        First = 1
        Second = 2
        Third = 4
        Fourth = 8
    End Enum
    ''' <summary>
    ''' Each member's value, starting at 0, is used as an index into _imageList.Images.
    ''' </summary>
    Private Enum BitMapIndexes
        nextArrow
        nextArrowFullLength
        lineStart
        lineFullLenght
    End Enum

#End Region

#Region "Fields"
    ''' <summary>
    ''' Must exist before PrepareDialogSequenceGrid runs, as that method and GetInjectColumn both
    ''' call it.
    ''' </summary>
    Private _gridWrapper As GridWrapper
    ''' <summary>
    ''' Each _last...InjectIndex field holds the index of the step's last inject, the number of
    ''' injects minus one. -1 means the step is absent, so its For loop in UpdateInjectionGraphics
    ''' runs zero times.
    ''' </summary>
    Private _lastGSTInjectIndex As Integer = -1
    ''' <summary>
    ''' Each positions array holds one InjectPosition per inject of its step; CheckArrayLength keeps
    ''' its length equal to the matching last index plus one.
    ''' </summary>
    Private _gstInjectsPositions() As InjectPosition
    Private _lastOligoInjectIndex As Integer = -1
    Private _oligoInjectsPositions() As InjectPosition
    Private _lastNickelInjectIndex As Integer = -1
    Private _nickelInjectsPositions() As InjectPosition
    Private _lastCaptureInjectIndex As Integer = -1
    Private _captureInjectsPositions() As InjectPosition
    Private _lastSampleInjectIndex As Integer = -1
    Private _sampleInjectsPositions() As InjectPosition
    Private _lastEnhancementInjectIndex As Integer = -1
    Private _enhancementInjectsPositions() As InjectPosition
    Private _lastRegenerationInjectIndex As Integer = -1
    Private _regenerationInjectsPositions() As InjectPosition

    ''' <summary>
    ''' Column layout: column 0 is hidden, columns 1 and 6 are narrow side columns, and columns 2 to
    ''' 5 hold flow cells 1 to 4.
    ''' </summary>
    Private Const SIDE_COLUMN_WIDTH As Integer = 5
    Private Const NUMBER_OF_COLUMNS As Integer = 6
    Private Const FC1_COLUMN As Integer = 2
    Private Const FC2_COLUMN As Integer = 3
    Private Const FC3_COLUMN As Integer = 4
    Private Const FC4_COLUMN As Integer = 5
    ''' <summary>
    ''' Smallest width the Resize handler allows; at that width each flow-cell column is CInt((340 -
    ''' 10) * 0.25) = CInt(82.5), which rounds to even, 82 pixels.
    ''' </summary>
    Private Const CONTROL_MIN_WIDTH As Integer = 340


#End Region

#Region "InjectionSequenceGraphics"
    ''' <summary>
    ''' Order matters: the ImageCell model is registered before DrawArrow can set that cell type,
    ''' the wrapper exists before PrepareDialogSequenceGrid uses it, and the grid gets its six
    ''' columns before UpdateInjectionGraphics writes into them. With no step set yet every last
    ''' index is -1, so the first drawing has no inject rows.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.TabStop = False
        _dialogSequenceGrid.CellModels.Add("ImageCell", New Solrato.MethodRun.Designer.ImageCellModel(_dialogSequenceGrid.Model))

        If _gridWrapper Is Nothing Then
            _gridWrapper = New GridWrapper(Me._dialogSequenceGrid, Nothing)
        End If

        PrepareDialogSequenceGrid()
        Me._dialogSequenceGrid.Width = Me.Width
        Me._dialogSequenceGrid.Height = Me.Height

        Me.UpdateInjectionGraphics()
        SetColumnWidth()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole diagram from the stored state; Set...Injects calls change nothing on
    ''' screen until this runs. Injects are drawn in the fixed order GST, Nickel, Oligo, Ligand
    ''' capture, Sample, Enhancement, Regeneration, each two rows below the one before: text boxes
    ''' on even rows from 2, arrows on the odd row between. Example: 2 GST and 1 Sample inject give
    ''' text rows 2, 4 and 6 and arrows on rows 3 and 5.
    ''' </summary>
    Public Sub UpdateInjectionGraphics()
        ' Starts at row 2, leaving row 0 for the flow-cell header and row 1 empty.
        Dim currentRowIndex As Integer = 2
        Dim injectColumn As List(Of InjectPosition)
        Dim injectName As String
        ' Carried across all step loops, so an arrow is also drawn between the last inject of one
        ' step and the first of the next.
        Dim previousPosition As InjectPosition = InjectPosition.None
        ' The grid is opened for edits here and set back to read-only at the end of the With
        ' block.
        Me._dialogSequenceGrid.ReadOnly = False
        With Me._dialogSequenceGrid
            .BeginUpdate()
            ' Dropping to a single row first discards the previous drawing's rows before the new
            ' count is set; with n injects, 2n + 1 rows leaves room up to the last text row 2n.
            .RowCount = 1
            .RowCount = (TotalNumberOfInjects() * 2) + 1
            ' The header texts are written again after the reset; Flow Cell 1 goes into column 1,
            ' which the header row covers together with column 2.
            .Item(0, 1).Text = "Flow Cell 1"
            .Item(0, FC2_COLUMN).Text = "Flow Cell 2"
            .Item(0, FC3_COLUMN).Text = "Flow Cell 3"
            .Item(0, FC4_COLUMN).Text = "Flow Cell 4"
            'GST
            For i As Integer = 0 To Me._lastGSTInjectIndex
                ' No arrow above the very first inject on row 2; every later inject gets one on
                ' the row just above it, whichever step it belongs to.
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._gstInjectsPositions(i))
                End If
                ' Must run before DrawTextBox, as it also spans the cells the box will fill.
                injectColumn = GetInjectColumn(Me._gstInjectsPositions(i), currentRowIndex)
                injectName = "GST"
                ' The number suffix is added only when the step has more than one inject (last
                ' index > 0).
                If Me._lastGSTInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._gstInjectsPositions(i)
            Next
            'Nickel
            For i As Integer = 0 To Me._lastNickelInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._nickelInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._nickelInjectsPositions(i), currentRowIndex)
                injectName = "Nickel"
                If Me._lastNickelInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._nickelInjectsPositions(i)
            Next
            'Oligo
            For i As Integer = 0 To Me._lastOligoInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._oligoInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._oligoInjectsPositions(i), currentRowIndex)
                injectName = "Capture reagent"
                If Me._lastOligoInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._oligoInjectsPositions(i)
            Next
            'Ligand capture
            For i As Integer = 0 To Me._lastCaptureInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._captureInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._captureInjectsPositions(i), currentRowIndex)
                injectName = "Ligand capture"
                If Me._lastCaptureInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._captureInjectsPositions(i)
            Next
            'Sample
            For i As Integer = 0 To Me._lastSampleInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._sampleInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._sampleInjectsPositions(i), currentRowIndex)
                injectName = "Sample"
                If Me._lastSampleInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._sampleInjectsPositions(i)
            Next
            'Enhancement
            For i As Integer = 0 To Me._lastEnhancementInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._enhancementInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._enhancementInjectsPositions(i), currentRowIndex)
                injectName = "Enhance."
                ' Only a None position gets the full word; a flow-cell position keeps the
                ' abbreviation.
                Select Case Me._enhancementInjectsPositions(i)
                    Case InjectPosition.None
                        injectName = "Enhancement"
                End Select

                If Me._lastEnhancementInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._enhancementInjectsPositions(i)
            Next
            'Regeneration
            For i As Integer = 0 To Me._lastRegenerationInjectIndex
                If currentRowIndex > 2 Then
                    DrawArrow(currentRowIndex, previousPosition, Me._regenerationInjectsPositions(i))
                End If
                injectColumn = GetInjectColumn(Me._regenerationInjectsPositions(i), currentRowIndex)
                injectName = "Regen."
                Select Case Me._regenerationInjectsPositions(i)
                    Case InjectPosition.None
                        injectName = "Regeneration"
                End Select
                If Me._lastRegenerationInjectIndex > 0 Then
                    injectName = injectName & " " & (i + 1)
                End If
                DrawTextBox(injectName, currentRowIndex, injectColumn)
                currentRowIndex = currentRowIndex + 2
                previousPosition = Me._regenerationInjectsPositions(i)
            Next

            ' Every row from 1 to RowCount gets a height of 24; row 0 keeps its own height.
            For i As Integer = 1 To Me._dialogSequenceGrid.RowCount
                Me._dialogSequenceGrid.RowHeights.SetSize(i, 24)
            Next


            ' EndUpdate closes the batch opened by BeginUpdate, and Refresh repaints the result.
            .EndUpdate()
            .Refresh()
            Me._dialogSequenceGrid.ReadOnly = True
        End With
    End Sub

    ''' <summary>
    ''' An empty selection gives None, "1" gives First and "2" gives Second. Any other string gives
    ''' Second when onlySecondFlowCellInDualMode is set and None otherwise; Third, Fourth and
    ''' combined values are never returned.
    ''' </summary>
    Public Shared Function GetInjectPosition(ByVal selectedFlowCell As String, Optional ByVal onlySecondFlowCellInDualMode As Boolean = False) As InjectPosition

        Select Case selectedFlowCell
            Case ""
                Return InjectPosition.None
            Case "1"
                Return InjectPosition.First
            Case "2"
                Return InjectPosition.Second
            Case Else
                If onlySecondFlowCellInDualMode Then
                    Return InjectPosition.Second
                Else
                    Return InjectPosition.None
                End If
        End Select
    End Function

    ''' <summary>
    ''' Fills the one position into every inject of the step, then passes the array to the overload
    ''' below. numberOfInjects 0 creates an empty array (upper bound -1), which clears the step.
    ''' </summary>
    Public Sub SetGSTInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetGSTInjects(numberOfInjects, positions)
    End Sub
    ''' <summary>
    ''' Stores the caller's array itself, not a copy, so later changes to it appear in the next
    ''' UpdateInjectionGraphics; nothing is redrawn here. The other step setters below follow the
    ''' same pattern.
    ''' </summary>
    Public Sub SetGSTInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastGSTInjectIndex = numberOfInjects - 1
            Me._gstInjectsPositions = positions
        End If
    End Sub

    Public Sub SetNickelInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetNickelInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetNickelInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastNickelInjectIndex = numberOfInjects - 1
            Me._nickelInjectsPositions = positions
        End If
    End Sub

    Public Sub SetOligoInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetOligoInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetOligoInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastOligoInjectIndex = numberOfInjects - 1
            Me._oligoInjectsPositions = positions
        End If
    End Sub

    Public Sub SetCaptureInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetCaptureInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetCaptureInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastCaptureInjectIndex = numberOfInjects - 1
            Me._captureInjectsPositions = positions
        End If
    End Sub

    Public Sub SetSampleInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetSampleInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetSampleInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastSampleInjectIndex = numberOfInjects - 1
            Me._sampleInjectsPositions = positions
        End If
    End Sub

    Public Sub SetEnhancementInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetEnhancementInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetEnhancementInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastEnhancementInjectIndex = numberOfInjects - 1
            Me._enhancementInjectsPositions = positions
        End If
    End Sub

    Public Sub SetRegenerationInjects(ByVal numberOfInjects As Integer, ByVal position As InjectPosition)
        Dim positions(numberOfInjects - 1) As InjectPosition

        For i As Integer = 0 To positions.Length - 1
            positions(i) = position
        Next
        SetRegenerationInjects(numberOfInjects, positions)
    End Sub
    Public Sub SetRegenerationInjects(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition)
        If CheckArrayLength(numberOfInjects, positions) Then
            Me._lastRegenerationInjectIndex = numberOfInjects - 1
            Me._regenerationInjectsPositions = positions
        End If
    End Sub

    ''' <summary>
    ''' Decides which flow-cell columns a position's text box fills, and spans adjacent pairs in the
    ''' row, by searching the enum's ToString text (such as "First, Second") for each member name,
    ''' so renaming members changes the matching. Pairs are checked from the right: Third and Fourth
    ''' span columns 4-5 and return Third, Second and Third span 3-4, First and Second span 2-3.
    ''' Example: First Or Third spans nothing and returns Third then First, two separate boxes; None
    ''' returns an empty list, so no box is drawn.
    ''' </summary>
    Private Function GetInjectColumn(ByVal position As InjectPosition, ByVal rowIndex As Integer) As List(Of InjectPosition)
        Dim result As New List(Of InjectPosition)
        Dim enumPositionString As String = position.ToString

        Dim containsFirstInject As Boolean = enumPositionString.Contains(InjectPosition.First.ToString)
        Dim containsSecondInject As Boolean = enumPositionString.Contains(InjectPosition.Second.ToString)
        Dim containsThirdInject As Boolean = enumPositionString.Contains(InjectPosition.Third.ToString)
        Dim containsFourthInject As Boolean = enumPositionString.Contains(InjectPosition.Fourth.ToString)

        If containsThirdInject AndAlso containsFourthInject Then
            _gridWrapper.SetCoveredCell(rowIndex, 4, rowIndex, 5, "")
            result.Add(InjectPosition.Third)
        ElseIf containsFourthInject Then
            result.Add(InjectPosition.Fourth)
        End If

        If containsSecondInject AndAlso containsThirdInject Then
            _gridWrapper.SetCoveredCell(rowIndex, 3, rowIndex, 4, "")
            ' A pair further left takes over: the Third entry added for a Third-Fourth span is
            ' replaced by Second when Second is also set.
            If result.Contains(InjectPosition.Third) Then
                result.Remove(InjectPosition.Third)
            End If
            result.Add(InjectPosition.Second)
        ElseIf containsThirdInject And Not containsFourthInject Then
            result.Add(InjectPosition.Third)
        End If

        If containsFirstInject AndAlso containsSecondInject Then
            _gridWrapper.SetCoveredCell(rowIndex, 2, rowIndex, 3, "")
            If result.Contains(InjectPosition.Third) Then
                result.Remove(InjectPosition.Third)
            End If
            result.Add(InjectPosition.First)
        ElseIf containsSecondInject And Not containsThirdInject Then
            result.Add(InjectPosition.Second)
        End If

        ' First alone gets its own box; together with Second it was already handled by the span
        ' above.
        If containsFirstInject And Not containsSecondInject Then
            result.Add(InjectPosition.First)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Adds 7 back, as each last index is one less than its step's inject count. Example: 2 GST
    ''' (1), 1 Sample (0) and five absent steps (-1 each) give 1 + 0 - 5 + 7 = 3.
    ''' </summary>
    Private Function TotalNumberOfInjects() As Integer
        Return (Me._lastGSTInjectIndex + Me._lastNickelInjectIndex + Me._lastOligoInjectIndex + Me._lastCaptureInjectIndex + Me._lastSampleInjectIndex + Me._lastEnhancementInjectIndex + Me._lastRegenerationInjectIndex) + 7

    End Function

    ''' <summary>
    ''' Returns True or throws, never False, so each setter stores only when the lengths match.
    ''' Example: numberOfInjects 3 with a two-element array throws the too-few ArgumentException
    ''' naming positions; a Nothing array fails on .Length.
    ''' </summary>
    Private Shared Function CheckArrayLength(ByVal numberOfInjects As Integer, ByVal positions() As InjectPosition) As Boolean
        If numberOfInjects <> positions.Length Then
            If numberOfInjects > positions.Length Then
                Throw New ArgumentException("The positions array contains to few elements", "positions")
            Else
                Throw New ArgumentException("The positions array contains to many elements", "positions")
            End If
        End If
        Return True
    End Function
#End Region

#Region "SetColumnFromToGraphic"

    ''' <summary>
    ''' Sets the grid up once: static, bordered, non-selectable cells, hidden column 0 and row 0 as
    ''' the visible header row, then six columns. Row 0's columns 1-2 and 5-6 are covered so the
    ''' outer header labels reach over the side columns.
    ''' </summary>
    Private Sub PrepareDialogSequenceGrid()
        With Me._dialogSequenceGrid
            .RefreshCurrentCellBehavior = GridRefreshCurrentCellBehavior.RefreshRow
            .ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible

            ' Static cells show text without an editor; DrawArrow switches single cells to
            ' ImageCell.
            .BaseStylesMap("Standard").StyleInfo.CellType = "Static"
            .Cols.Hidden(0) = True
            .Rows.Hidden(0) = False
            .Cols.HeaderCount = 0
            .Rows.HeaderCount = 0
            .ColCount = 0
            .RowCount = 0

            .BaseStylesMap("Standard").StyleInfo.TextColor = Color.Black
            .BaseStylesMap("Column Header").StyleInfo.TextColor = Color.Black
            .BaseStylesMap("Column Header").StyleInfo.TextAlign = GridTextAlign.Default

            'Don't Column header wrapped
            .BaseStylesMap("Header").StyleInfo.WrapText = False

            'background color for general area
            .Model.Properties.BackgroundColor = Color.White

            ' Clears only the OleDropTarget bit and keeps every other controller option, so
            ' nothing can be dropped onto the grid.
            .ControllerOptions = .ControllerOptions And (Not GridControllerOptions.OleDropTarget)

            Dim tBorder As New GridBorder(GridBorderStyle.Solid)
            .BaseStylesMap("Standard").StyleInfo.Borders.Right = tBorder
            .BaseStylesMap("Standard").StyleInfo.Borders.Bottom = tBorder
            .BaseStylesMap("Standard").StyleInfo.Borders.Top = tBorder
            .BaseStylesMap("Standard").StyleInfo.Borders.Left = tBorder

            .ReadOnly = True
            .AllowSelection = GridSelectionFlags.None
            .ColCount = NUMBER_OF_COLUMNS

            Me._gridWrapper.SetCoveredCell(0, 1, 0, 2, "")
            Me._gridWrapper.SetCoveredCell(0, 5, 0, .ColCount, "")
            .Item(0, 1).Text = "Flow Cell 1"
            .Item(0, FC2_COLUMN).Text = "Flow Cell 2"
            .Item(0, FC3_COLUMN).Text = "Flow Cell 3"
            .Item(0, FC4_COLUMN).Text = "Flow Cell 4"
        End With
        Me._gridWrapper.SetResizeOption(GridResizeCellsBehavior.None, True, True, True)
        Me._gridWrapper.UsedMouseButtonsForCellSelection = MouseButtons.None

    End Sub

    ''' <summary>
    ''' Splits the width minus the two 5-pixel side columns evenly over the four flow-cell columns.
    ''' Example: a width of 500 gives CInt(490 * 0.25) = CInt(122.5), which rounds to even, 122 per
    ''' column.
    ''' </summary>
    Private Sub SetColumnWidth()
        Me._dialogSequenceGrid.ColWidths(1) = SIDE_COLUMN_WIDTH
        Me._dialogSequenceGrid.ColWidths(FC1_COLUMN) = CInt((Me.Width - 10) * 0.25)
        Me._dialogSequenceGrid.ColWidths(FC2_COLUMN) = CInt((Me.Width - 10) * 0.25)
        Me._dialogSequenceGrid.ColWidths(FC3_COLUMN) = CInt((Me.Width - 10) * 0.25)
        Me._dialogSequenceGrid.ColWidths(FC4_COLUMN) = CInt((Me.Width - 10) * 0.25)
        Me._dialogSequenceGrid.ColWidths(6) = SIDE_COLUMN_WIDTH
    End Sub

#End Region

#Region "DrawingElements"
    ''' <summary>
    ''' Places an arrow image on the row above the inject at currentrow, in the column of the inject
    ''' it points to. For None, columns 3-4 are spanned and the arrow goes into column 3, so it sits
    ''' in the span of flow cells 2 and 3.
    ''' </summary>
    Private Sub DrawArrow(ByVal currentrow As Integer, ByVal previousPosition As InjectPosition, ByVal nextPosition As InjectPosition)
        currentrow = currentrow - 1
        Dim imagePosition As Integer

        Select Case nextPosition
            Case InjectPosition.None
                _gridWrapper.SetCoveredCell(currentrow, 3, currentrow, 4, "")
                imagePosition = 3
            Case InjectPosition.First
                imagePosition = 2
            Case InjectPosition.Second
                imagePosition = 3
            Case InjectPosition.Third
                imagePosition = 4
            Case InjectPosition.Fourth
                imagePosition = 5
        End Select

        ' The cell type must be the ImageCell model registered in the constructor; the image goes
        ' into Tag.
        Me._dialogSequenceGrid(currentrow, imagePosition).CellType = "ImageCell"
        Me._dialogSequenceGrid(currentrow, imagePosition).Tag = Me._imageList.Images(BitMapIndexes.nextArrow)
    End Sub

    ''' <summary>
    ''' Writes the same label into every column in pictureColumn, each with bold 10-point text and a
    ''' thick red border; for a spanned pair only the left column is listed, so one box covers both.
    ''' </summary>
    Private Sub DrawTextBox(ByVal text As String, ByVal rowIndex As Integer, ByVal pictureColumn As List(Of InjectPosition))
        Dim borderForText As New GridBorder(GridBorderStyle.Standard, Color.Red, GridBorderWeight.Thick)
        For Each column As InjectPosition In pictureColumn
            ' The grid column comes from GetGridColumn: First goes to column 2, Second to column
            ' 3, Third to column 4, Fourth to column 5.
            With Me._dialogSequenceGrid(rowIndex, GetGridColumn(column))
                .Font.Bold = True
                .Font.Size = 10
                .VerticalAlignment = GridVerticalAlignment.Middle
                .HorizontalAlignment = GridHorizontalAlignment.Right
                .Text = text
                .Borders.Top = borderForText
                .Borders.Left = borderForText
                .Borders.Bottom = borderForText
                .Borders.Right = borderForText
                .TextMargins.Top = 0
                .TextMargins.Bottom = 0
            End With
        Next
        borderForText = Nothing
    End Sub

    ''' <summary>
    ''' Anything other than a single named flag falls back to its numeric value plus one, so None
    ''' (0) gives column 1. GetInjectColumn only returns single flags, so DrawTextBox never reaches
    ''' the fallback.
    ''' </summary>
    Private Shared Function GetGridColumn(ByVal position As InjectPosition) As Integer
        Select Case position
            Case InjectPosition.First
                Return FC1_COLUMN
            Case InjectPosition.Second
                Return FC2_COLUMN
            Case InjectPosition.Third
                Return FC3_COLUMN
            Case InjectPosition.Fourth
                Return FC4_COLUMN
        End Select
        Return CInt(position) + 1
    End Function
#End Region

#Region "ResizeControl"
    ''' <summary>
    ''' Clamps the width to CONTROL_MIN_WIDTH before recomputing column widths; setting Width here
    ''' raises Resize again, which then passes the check. Any exception is shown in a dialog over
    ''' the parent form and not rethrown.
    ''' </summary>
    Private Sub InjectionSequenceGraphics_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            If Me.Width < CONTROL_MIN_WIDTH Then
                Me.Width = CONTROL_MIN_WIDTH
            End If
            SetColumnWidth()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

End Class
