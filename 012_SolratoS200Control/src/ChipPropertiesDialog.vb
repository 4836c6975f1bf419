' Shows a read-only modal summary of one instrument chip: label fields for the chip itself and a
' grid with one row per flow cell. DoModal is the only way in, since the constructor is private.
' It creates the dialog, and InitializeDialog lays out the grid columns, calls FillGrid to write
' the data, and then locks the grid. Both of those methods derive the same column offset from
' whether any spot defines a ligand molecular weight, so the result-file column moves one place
' left when the weight column is left out. The grid supports Ctrl+C copying, and the help button
' opens the chip-properties topic.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.Windows.Forms
Imports Solrato.S200.SharedModules.Grid

''' <summary>
''' Describes the properties for one instrument chip.
''' </summary>
Public Class ChipPropertiesDialog
    Inherits CloseableBaseForm

#Region "Instance management"

    Private Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Member variables"

    ''' <summary>
    ''' Created in InitializeDialog and reused by the Ctrl+C handler, which relies on the dialog
    ''' having been initialized before it is shown.
    ''' </summary>
    Private _instrumentChipGridWrapper As GridWrapper
    ''' <summary>
    ''' Grid column indices; column 0 is hidden, so visible data starts at column 1.
    ''' GRIDCOLUMN_IMMOBRESFILE plus the offset of 0 or -1 also gives the column count: 6 with the
    ''' molecular-weight column, 5 without.
    ''' </summary>
    Private Const GRIDCOLUMN_NAME As Integer = 1
    Private Const GRIDCOLUMN_IMMOBDATE As Integer = 2
    Private Const GRIDCOLUMN_LIGANDLEVEL As Integer = 3
    Private Const GRIDCOLUMN_LIGANDNAME As Integer = 4
    Private Const GRIDCOLUMN_LIGANDMW As Integer = 5
    Private Const GRIDCOLUMN_IMMOBRESFILE As Integer = 6

#End Region

#Region "GUI and public methods"

    ''' <summary>
    ''' Builds, lays out and shows the dialog centered over parent, then returns how it was closed.
    ''' A Nothing chip leaves the labels and grid with their designer contents.
    ''' </summary>
    Public Shared Function DoModal(ByVal parent As Form, ByRef instrumentChip As ChipInformation) As System.Windows.Forms.DialogResult
        Dim dlg As New ChipPropertiesDialog
        dlg.InitializeDialog(instrumentChip)
        dlg.StartPosition = FormStartPosition.CenterParent
        dlg.ShowDialog(parent)
        Return dlg.DialogResult
    End Function

    Private Sub InitializeDialog(ByRef instrumentChip As ChipInformation)
        _instrumentChipGridWrapper = New GridWrapper(_instrumentChipGrid, Nothing)
        Dim ligandMWDefined As Boolean = Me.IsLigandMWDefinedInChipInformation(instrumentChip)
        ' IIf returns Object, hence the CInt. For example, if no spot defines a molecular weight,
        ' the offset is -1 and "Result file" lands in column 5 instead of 6.
        Dim gridOffset As Integer = CInt(IIf(ligandMWDefined, 0, -1))
        With _instrumentChipGridWrapper
            .Grid(0, GRIDCOLUMN_NAME).Text = "Flow cell"
            ' Widths are fractions of the grid width; on a 1000-pixel grid the columns get 100,
            ' 150, 150, 200, the optional 100, and 390 pixels.
            .Grid.ColWidths(GRIDCOLUMN_NAME) = CInt(.Grid.Width * 0.1)
            .Grid.ColStyles(GRIDCOLUMN_NAME).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left

            .Grid(0, GRIDCOLUMN_IMMOBDATE).Text = "Immobilization date"
            .Grid.ColWidths(GRIDCOLUMN_IMMOBDATE) = CInt(.Grid.Width * 0.15)
            .Grid.ColStyles(GRIDCOLUMN_IMMOBDATE).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left

            .Grid(0, GRIDCOLUMN_LIGANDLEVEL).Text = "Final Response [RU]"
            .Grid.ColWidths(GRIDCOLUMN_LIGANDLEVEL) = CInt(.Grid.Width * 0.15)
            .Grid.ColStyles(GRIDCOLUMN_LIGANDLEVEL).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Right

            .Grid(0, GRIDCOLUMN_LIGANDNAME).Text = "Ligand"
            .Grid.ColWidths(GRIDCOLUMN_LIGANDNAME) = CInt(.Grid.Width * 0.2)
            .Grid.ColStyles(GRIDCOLUMN_LIGANDNAME).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
            .Grid.ColStyles(GRIDCOLUMN_LIGANDNAME).WrapText = True

            If ligandMWDefined Then
                .Grid(0, GRIDCOLUMN_LIGANDMW).Text = "Ligand MW [Da]"
                .Grid.ColWidths(GRIDCOLUMN_LIGANDMW) = CInt(.Grid.Width * 0.1)
                .Grid.ColStyles(GRIDCOLUMN_LIGANDMW).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
            End If

            .Grid(0, GRIDCOLUMN_IMMOBRESFILE + gridOffset).Text = "Result file"
            .Grid.ColWidths(GRIDCOLUMN_IMMOBRESFILE + gridOffset) = CInt(.Grid.Width * 0.39)
            .Grid.ColStyles(GRIDCOLUMN_IMMOBRESFILE + gridOffset).TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
            .Grid.ColStyles(GRIDCOLUMN_IMMOBRESFILE + gridOffset).WrapText = True

            .DisableDragNDrop()
            ' Fits the header row to its header text across column 1 through the last visible
            ' column.
            .ResizeRowsToFitContents(0, 1, 0, GRIDCOLUMN_IMMOBRESFILE + gridOffset, True, False)
            ' Resizing stays at None while the grid is set up and filled, and is switched to
            ' ResizeSingle only once the data is in.
            .SetResizeOption(Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None, True, True, False)
            .FreezeHeaderRows()
            .PreventHiddenColumsFromShowingOnDoubleClick = True
            .ColumnsResizeEnableAutoResizeOnDoubleClick = False
            .ColumnsResizePreventZeroSizeColumns = False
            .HiddenColumn(0, True)
            .Grid.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
            .Grid.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.None
            .Grid.WantTabKey = False
            ' Filling comes after the layout is set and before ReadOnly is switched on.
            Me.FillGrid(instrumentChip, _instrumentChipGridWrapper)
            .SetResizeOption(Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.ResizeSingle, False, False, False)
            .Grid.ReadOnly = True
        End With
    End Sub

    ''' <summary>
    ''' Decides whether the molecular-weight column is shown at all. It returns True at the first
    ''' spot that defines a weight, and False for a missing chip or a missing or empty spot list.
    ''' </summary>
    Private Function IsLigandMWDefinedInChipInformation(ByRef instrumentChip As ChipInformation) As Boolean
        If instrumentChip Is Nothing OrElse instrumentChip.SpotInformations Is Nothing OrElse instrumentChip.SpotInformations.Count = 0 Then
            Return False
        End If
        For Each spotInfo As SpotInformationItem In instrumentChip.SpotInformations
            If spotInfo.LigandMolecularWeightIsDefined Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub FillGrid(ByVal chip As ChipInformation, ByVal gridWrapper As GridWrapper)
        ' Recomputed from the same chip, so it agrees with the layout InitializeDialog chose.
        Dim ligandMWDefined As Boolean = Me.IsLigandMWDefinedInChipInformation(chip)
        Dim gridOffset As Integer = CInt(IIf(ligandMWDefined, 0, -1))

        ' A missing chip leaves both the labels and the grid untouched.
        If chip IsNot Nothing Then
            _chipIdLabel.Text = chip.ChipId
            _chipLotNrLabel.Text = chip.ChipLotNumber
            _chipTypeLabel.Text = chip.ChipName
            _firstUseDateLabel.Text = chip.FirstDockDate.ToShortDateString
            _ifcTypeLabel.Text = chip.ImmobilizedWithIfc

            With gridWrapper
                ' Cell writes are batched between BeginUpdate and EndUpdate.
                .BeginUpdate()
                .Grid.ColCount = GRIDCOLUMN_IMMOBRESFILE + gridOffset
                ' One row per flow cell. Row 0 holds the headers, so data runs from row 1 to
                ' Count. A chip without a spot list gets no data rows.
                Dim spots As SpotInformationItemCollection = If(chip.SpotInformations, New SpotInformationItemCollection(chip))
                .Grid.RowCount = spots.Count
                Dim row As Integer = 1
                For Each spotInfo As SpotInformationItem In spots
                    .Grid(row, GRIDCOLUMN_NAME).Text = spotInfo.Name
                    .Grid(row, GRIDCOLUMN_IMMOBDATE).Text = spotInfo.ImmobilizationDate()
                    .Grid(row, GRIDCOLUMN_LIGANDLEVEL).Text = spotInfo.LigandLevel()
                    .Grid(row, GRIDCOLUMN_LIGANDNAME).Text = spotInfo.LigandName
                    ' When the weight column exists, spots without a weight leave their cell
                    ' empty. When it doesn't, no spot passes this test, so nothing is written into
                    ' column 5, where the result file now sits.
                    If spotInfo.LigandMolecularWeightIsDefined Then
                        .Grid(row, GRIDCOLUMN_LIGANDMW).Text = spotInfo.LigandMolecularWeight.ToString(Globalization.CultureInfo.CurrentCulture)
                    End If
                    .Grid(row, GRIDCOLUMN_IMMOBRESFILE + gridOffset).Text = spotInfo.ImmobilizationResultFile
                    ' Fits each data row's height to its wrapped ligand and result-file text.
                    .ResizeRowsToFitContents(row, 1, row, GRIDCOLUMN_IMMOBRESFILE + gridOffset, False, False)
                    row += 1
                Next
                .EndUpdate(True)
            End With
        End If
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        ' Errors are shown in the exception dialog instead of escaping the event handler.
        Try
            Call MyShowHelpTopic(Me, HelpTopics.ChipProperties)
        Catch ex As Exception
            Call ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentChipGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _instrumentChipGrid.KeyDown
        Try
            ' Only Ctrl+C is handled here, copying through the wrapper; other keys are left to the
            ' grid.
            If e.Control AndAlso e.KeyCode = Keys.C Then
                _instrumentChipGridWrapper.ClipboardCopy(True)
            End If
        Catch ex As Exception
            Call ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

End Class
