Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules.Grid
Imports Syncfusion.Windows.Forms.Grid

''' <summary>
''' Modal dialog showing a method's audit trail. It is opened only through DoModal, since the
''' constructor is private. In save mode it asks for comments on the unsaved changes; otherwise it
''' only shows them.
''' </summary>
Friend Class AuditTrailDialogBox

#Region " Private members "

    ''' <summary>
    ''' An instance of the Audit trail for the current method
    ''' </summary>
    Private _auditTrailInstance As AuditTrail

    ''' <summary>
    ''' Grid wrapper class for the saved changes grid
    ''' </summary>
    Private _savedAuditTrailGridWrapper As GridWrapper

    ''' <summary>
    ''' Grid wrapper class for the unsaved changes grid
    ''' </summary>
    Private _unSavedAuditTrailGridWrapper As GridWrapper

    ''' <summary>
    ''' Is there a need for the user to enter a comment or not
    ''' </summary>
    Private _commentNeeded As Boolean = True

    Private Const VER_COLUMN_TEXT As String = "Ver"
    Private Const DATE_COLUMN_TEXT As String = "Date"
    Private Const USER_COLUMN_TEXT As String = "User"
    Private Const CHANGE_COLUMN_TEXT As String = "Change"
    Private Const COMMENT_COLUMN_TEXT As String = "Comment"

    Private Const VER_COLUMN_WIDTH As Integer = 45
    Private Const DATE_COLUMN_WIDTH As Integer = 165
    Private Const USER_COLUMN_WIDTH As Integer = 150
    Private Const CHANGE_COLUMN_WIDTH As Integer = 300
    Private Const COMMENT_COLUMN_WIDTH As Integer = 300

    Private Const COL_ALIGN_LEFT As Integer = 0
    Private Const COL_ALIGN_RIGHT As Integer = 1

    ''' <summary>
    ''' This form name
    ''' </summary>
    Private Const FORM_NAME As String = "Audit Trail"

    ''' <summary>
    ''' The grid types of the dialog
    ''' </summary>
    Friend Enum GridType
        Saved = 0
        Unsaved = 1
    End Enum

#End Region

#Region " Public members "

    ''' <summary>
    '''  Shows the AuditTrailstate DialogBox
    ''' </summary>
    ''' <param name="auditTrailInstance"></param>
    ''' <param name="parent"></param>
    ''' <returns>Ok if the parameters were changed successfully</returns>
    Public Shared Function DoModal(ByVal parent As Form, ByVal auditTrailInstance As AuditTrail, ByVal savingFile As Boolean) As DialogResult
        'Instantiate dialogbox
        Dim theDialogBox As New AuditTrailDialogBox

        ' These fields must be set before the grids are filled, because FillGrid reads
        ' _auditTrailInstance.
        theDialogBox._auditTrailInstance = auditTrailInstance
        theDialogBox._commentNeeded = savingFile
        ' InitializeGrid creates the wrappers passed to FillGrid below. Calling FillGrid first
        ' would pass Nothing.
        theDialogBox.InitializeGrid()
        theDialogBox.FillGrid(theDialogBox._unSavedAuditTrailGridControl, theDialogBox._unSavedAuditTrailGridWrapper, GridType.Unsaved)
        theDialogBox.FillGrid(theDialogBox._savedAuditTrailGridControl, theDialogBox._savedAuditTrailGridWrapper, GridType.Saved)

        'Determine if the form is to be maedfor saving or just audit trail view
        If savingFile Then
            theDialogBox._unSavedChangesLabel.Text = String.Format("You are about to save version {0}. Provide a comment for at least one of the performed changes.", theDialogBox._auditTrailInstance.UnsavedAuditTrail.Version.ToString)
            theDialogBox.Text = "Provide Comments For Unsaved Changes"
            ' In save mode the tab control is hidden, and the unsaved grid is moved onto the form
            ' itself, between the label and the buttons panel.
            theDialogBox.TabControl1.Visible = False
            theDialogBox._unSavedAuditTrailGridControl.Parent = theDialogBox
            theDialogBox._unSavedAuditTrailGridControl.Dock = DockStyle.None
            theDialogBox._unSavedAuditTrailGridControl.Location = New Point(8, _
                                                                            theDialogBox._unSavedChangesLabel.Top + theDialogBox._unSavedChangesLabel.Height + 8)
            ' Size reads the grid's Top, so it must come after the Location line. With the
            ' designer sizes, the grid starts at 8 + 16 + 8 = 32 and is 398 - 8 - 32 = 358 pixels
            ' high. FillGrid has already sized the comment column from the grid's earlier width,
            ' and this line does not recompute it.
            theDialogBox._unSavedAuditTrailGridControl.Size = New Size(theDialogBox._buttonsPanel.Width - 16, _
                                                                       theDialogBox._buttonsPanel.Top - 8 - theDialogBox._unSavedAuditTrailGridControl.Top)
            ' Anchored on all sides after placement, so the grid keeps its margins when the form
            ' is resized.
            theDialogBox._unSavedAuditTrailGridControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
            ' OK stays disabled until the verify check box is ticked.
            theDialogBox._okButton.Enabled = False
        Else
            theDialogBox._unSavedChangesLabel.Visible = False
            ' Whatever CheckedChanged does to the OK button here, the state set on the next line
            ' is the one that stays in view mode.
            theDialogBox._verifyCheckBox.Checked = False
            theDialogBox._verifyCheckBox.Visible = False
            ' In view mode OK is enabled only when the audit trail is activated.
            theDialogBox._okButton.Enabled = auditTrailInstance.Activated
        End If

        'Set the form position in parants center
        theDialogBox.StartPosition = FormStartPosition.CenterParent
        ' parent must not be Nothing, since its Icon is read here and it becomes the dialog's
        ' owner.
        theDialogBox.Icon = parent.Icon

        'Show the form, via code to be able to set owner
        theDialogBox.ShowDialog(parent)

        'Return the dialog result
        Return theDialogBox.DialogResult
    End Function

    ''' <summary>
    ''' Takes care of all print sections related to the Run report
    ''' </summary>
    ''' <param name="report">The ReportConfiguration object</param>
    Public Shared Sub DefinePrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration)
        report.AddReportSection("AuditTrail", FORM_NAME, Nothing, True)
    End Sub

    ''' <summary>
    ''' Takes care of all print data related to the Run report
    ''' </summary>
    ''' <param name="auditTrail">The audit trail to print</param>
    ''' <param name="eventArgs">The event argument</param>
    Public Shared Sub DefinePrintSectionData(ByVal auditTrail As AuditTrail, ByVal eventArgs As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs)
        'Fill table with unsaved data
        If auditTrail.UnsavedAuditTrail.AuditTrailEntrys.Count > 0 Then
            ' This adds an empty row before the unsaved changes.
            eventArgs.TableRows.AddTableRow()
            For Each theChange As AuditTrailChangeItem In auditTrail.UnsavedAuditTrail.AuditTrailEntrys
                With eventArgs.TableRows.AddTableRow
                    .SetColumnVariable("Table.TableName", "Unsaved Changes")
                    .SetColumnVariable("Table.Change", theChange.ChangeDescription)
                    .SetColumnVariable("Table.Comment", theChange.Comment)
                End With
            Next
        End If

        'Fill the table with saved data
        If auditTrail.FileVersionItems.Count > 0 Then
            For Each theVersion As AuditTrailFileVersionItem In auditTrail.FileVersionItems
                ' i restarts for each version, so the user, date and version number print only on
                ' that version's first change row. A version with no changes adds no rows to the
                ' report, while the Excel export still writes its version row.
                Dim i As Integer = 1
                For Each theChange As AuditTrailChangeItem In theVersion.AuditTrailEntrys
                    With eventArgs.TableRows.AddTableRow
                        If i = 1 Then
                            .SetColumnVariable("Table.User", theVersion.User)
                            ' Short date and short time follow the current culture. The Excel
                            ' export uses ChangeDate.ToString instead.
                            .SetColumnVariable("Table.Date", theVersion.ChangeDate.ToShortDateString & " " & theVersion.ChangeDate.ToShortTimeString)
                            .SetColumnVariable("Table.Version", theVersion.Version.ToString)
                        End If
                        ' Saved rows carry the form name as table name, while unsaved rows carry
                        ' "Unsaved Changes".
                        .SetColumnVariable("Table.TableName", FORM_NAME)
                        .SetColumnVariable("Table.Change", theChange.ChangeDescription)
                        .SetColumnVariable("Table.Comment", theChange.Comment)
                        i += 1
                    End With
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Takes care of all export to excel functionality
    ''' </summary>
    ''' <param name="data">The DataManager object holding the data</param>
    ''' <param name="worksheet">The worksheet to insert the info into</param>
    Public Shared Sub ExportToExcel(ByVal data As DataManager, ByVal worksheet As S200.SharedModules.ExportToExcel.ExcelWorkSheet)
        Dim theAuditTrail As AuditTrail = data.AuditTrail
        Dim rowNumber As Integer

        'Insert data from the Unsaved audit trail if there exists any
        If theAuditTrail.UnsavedAuditTrail.AuditTrailEntrys.Count > 0 Then
            worksheet.InsertTextRow("Unsaved Changes")
            worksheet.InsertTextRow("", CHANGE_COLUMN_TEXT, COMMENT_COLUMN_TEXT)
            For Each theAuditTrailChange As AuditTrailChangeItem In theAuditTrail.UnsavedAuditTrail.AuditTrailEntrys
                worksheet.InsertTextRow("", theAuditTrailChange.ChangeDescription, theAuditTrailChange.Comment)
            Next
            ' Leaves an empty row between the unsaved and saved sections.
            worksheet.GotoNextRow()
        End If

        'Insert data from the Saved audit trail if there exists any
        If theAuditTrail.FileVersionItems.Count > 0 Then
            worksheet.InsertTextRow(FORM_NAME)
            ' From here on, cells are addressed explicitly by rowNumber, starting on the
            ' worksheet's current row.
            rowNumber = worksheet.CurrentRowNumber
            worksheet.InsertText("Version", New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 2))
            worksheet.InsertText(DATE_COLUMN_TEXT, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 3))
            worksheet.InsertText(USER_COLUMN_TEXT, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 4))
            worksheet.InsertText(CHANGE_COLUMN_TEXT, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 5))
            worksheet.InsertText(COMMENT_COLUMN_TEXT, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 6))
            rowNumber += 1

            For Each theVersionItem As AuditTrailFileVersionItem In theAuditTrail.FileVersionItems
                ' Version, date and user are written once, on the version's first row. Each change
                ' then takes its own row in columns 5 and 6. A version without changes still takes
                ' one row.
                worksheet.InsertText(theVersionItem.Version.ToString, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 2))
                worksheet.InsertText(theVersionItem.ChangeDate.ToString, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 3))
                worksheet.InsertText(theVersionItem.User, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 4))
                If theVersionItem.AuditTrailEntrys.Count > 0 Then
                    For Each theAuditTrailChange As AuditTrailChangeItem In theVersionItem.AuditTrailEntrys
                        worksheet.InsertText(theAuditTrailChange.ChangeDescription, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 5))
                        worksheet.InsertText(theAuditTrailChange.Comment, New S200.SharedModules.ExportToExcel.ExcelCell(rowNumber, 6))
                        rowNumber += 1
                    Next
                Else
                    rowNumber += 1
                End If
            Next
        End If
    End Sub

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Initializes the grid data
    ''' </summary>
    Private Sub InitializeGrid()

        ' One set of lists serves both grids. FormatGrid copies the values into the grid before
        ' the lists are cleared.
        Dim theColNames As New ArrayList
        Dim theColWidths As New ArrayList
        Dim theColAlignments As New ArrayList

        ' Both wrappers add their copy menu to this one ContextMenu.
        Dim theContextMenu As New ContextMenu

        'Create instance of gridwrapper
        _unSavedAuditTrailGridWrapper = New GridWrapper(_unSavedAuditTrailGridControl, Nothing)
        _unSavedAuditTrailGridWrapper.AddCopyPasteMenu(theContextMenu, True, True, True, False, True)

        'Set the column specific details
        theColNames.Add(CHANGE_COLUMN_TEXT)
        theColNames.Add(COMMENT_COLUMN_TEXT)

        theColWidths.Add(CHANGE_COLUMN_WIDTH)
        theColWidths.Add(COMMENT_COLUMN_WIDTH)

        theColAlignments.Add(COL_ALIGN_LEFT)
        theColAlignments.Add(COL_ALIGN_LEFT)

        'Format grid
        FormatGrid(_unSavedAuditTrailGridControl, theColNames, theColWidths, theColAlignments, _unSavedAuditTrailGridWrapper)

        'Reset collections for the second grid
        theColNames.Clear()
        theColWidths.Clear()
        theColAlignments.Clear()

        'Create instance of gridwrapper
        _savedAuditTrailGridWrapper = New GridWrapper(_savedAuditTrailGridControl, Nothing)
        _savedAuditTrailGridWrapper.AddCopyPasteMenu(theContextMenu, True, True, True, False, True)

        'Set the column specific details
        theColNames.Add(VER_COLUMN_TEXT)
        theColNames.Add(DATE_COLUMN_TEXT)
        theColNames.Add(USER_COLUMN_TEXT)
        theColNames.Add(CHANGE_COLUMN_TEXT)
        theColNames.Add(COMMENT_COLUMN_TEXT)

        theColWidths.Add(VER_COLUMN_WIDTH)
        theColWidths.Add(DATE_COLUMN_WIDTH)
        theColWidths.Add(USER_COLUMN_WIDTH)
        theColWidths.Add(CHANGE_COLUMN_WIDTH)
        theColWidths.Add(COMMENT_COLUMN_WIDTH)

        theColAlignments.Add(COL_ALIGN_RIGHT)
        theColAlignments.Add(COL_ALIGN_RIGHT)
        theColAlignments.Add(COL_ALIGN_LEFT)
        theColAlignments.Add(COL_ALIGN_LEFT)
        theColAlignments.Add(COL_ALIGN_LEFT)

        'Format grid
        FormatGrid(_savedAuditTrailGridControl, theColNames, theColWidths, theColAlignments, _savedAuditTrailGridWrapper)
    End Sub

    ''' <summary>
    ''' Formats grid so that it is accordningly to Solrato standard
    ''' </summary>
    ''' <param name="grid">The grid to format</param>
    ''' <param name="colNames">Array with column names</param>
    ''' <param name="colWidths">Array with column widths</param>
    ''' <param name="colAlignment">Array with column alignments</param>
    ''' <param name="theGridWrapper">The gridwrapper associated with the grid</param>
    Private Shared Sub FormatGrid(ByVal grid As GridControl, ByVal colNames As ArrayList, ByVal colWidths As ArrayList, ByVal colAlignment As ArrayList, ByVal theGridWrapper As GridWrapper)
        grid.ReadOnly = False

        'Remove all cells
        theGridWrapper.ClearCellsInGrid(True)

        'Remove the yellowish color from all headers
        theGridWrapper.RemoveYellowishColorToneInHeaders()

        'Set grid to ignore hidden columns when user double clicks a cell
        theGridWrapper.PreventHiddenColumsFromShowingOnDoubleClick = True

        'Add a cell model to support sorting
        grid.CellModels.Add("ColumnHeaderCell", New GridSortColumnHeaderCellModel(grid.Model))

        'Set background color
        theGridWrapper.SetBackgroundColor(Color.White)

        'Check to ensure that a column of zero width will never be set
        theGridWrapper.ColumnsResizePreventZeroSizeColumns = True

        'Freeze the headers to avoid accidental change of numbers of column
        theGridWrapper.FreezeHeaderRows()

        'Allow undo in grid
        grid.CommandStack.Enabled = True

        'Grid border and appearence
        grid.BorderStyle = BorderStyle.FixedSingle
        theGridWrapper.HideDefaultHeaderColumn(True)

        'Size 
        grid.DefaultColWidth = 50
        grid.DefaultRowHeight = 20

        'Set the cell selection mouse button explicitly to the left button
        grid.SelectCellsMouseButtonsMask = MouseButtons.Left
        grid.HScrollBar.Enabled = True

        'Disallow drag and drop to new location in grid
        theGridWrapper.DisableDragNDrop()

        grid.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.Table Or GridSelectionFlags.Cell Or GridSelectionFlags.Multiple Or GridSelectionFlags.Shift Or GridSelectionFlags.Keyboard Or GridSelectionFlags.AlphaBlend

        ' If the name and width lists differ in length, maxColNumber stays 0 and the grid gets no
        ' columns. colAlignment is not checked and needs at least as many entries as colNames.
        Dim maxColNumber As Integer
        'Check to make sure that we have the correct sizes
        If colNames.Count = colWidths.Count Then
            maxColNumber = colNames.Count
        End If

        grid.ReadOnly = False
        theGridWrapper.BeginUpdate()

        grid.RowCount = 0
        grid.ColCount = maxColNumber
        grid.RowHeights(0) = 15

        For i As Integer = 1 To maxColNumber
            grid(0, i).Text = colNames(i - 1)
            grid.ColWidths(i) = colWidths(i - 1)
            grid.ColStyles(i).HorizontalAlignment = colAlignment(i - 1)
        Next

        'We need to find the total column width for the grid
        Dim grd_column_width_total As Integer = 0
        ' GetTotal starts at column 0, the row header column. For the saved grid, columns 1 to 5
        ' add 45 + 165 + 150 + 300 + 300 = 960, and the width below adds 2 border pixels and the
        ' scroll bar.
        grd_column_width_total = grid.ColWidths.GetTotal(0, grid.ColCount)

        'Set the grid width using the column widths
        grid.Width = grd_column_width_total + 2 + SystemInformation.VerticalScrollBarWidth

        theGridWrapper.EndUpdate(True)


        ' The grid is left read-only after formatting. FillGrid makes it writable again while it
        ' fills the rows.
        grid.ReadOnly = True

    End Sub

    ''' <summary>
    ''' Empty "non public" constructor
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the grid with the data in the current audit trail
    ''' </summary>
    ''' <param name="grid">The grid to fill</param>
    ''' <param name="gridWrapper">The gridwrapper for the grid</param>
    ''' <param name="theGridType">Is it the saved or unsaved tabbla that is to be filled</param>
    Private Sub FillGrid(ByVal grid As GridControl, ByVal gridWrapper As GridWrapper, ByVal theGridType As GridType)
        'Make sure the model is empty and ready to get new data
        gridWrapper.BeginUpdate()
        ' The grid stays writable after filling. From here on, column styles decide which cells
        ' can be edited.
        grid.ReadOnly = False
        grid.RowCount = 0
        'Fill the grid
        Select Case theGridType
            Case GridType.Unsaved
                'Add the items into the grid. And handle the Nothing situation
                If _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys.Count > 0 Then
                    Dim rowNumber As Integer
                    For Each theItem As AuditTrailChangeItem In _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys
                        rowNumber += 1
                        gridWrapper.AddRowToGridModel()
                        grid(rowNumber, 1).CellValue = theItem.ChangeDescription
                        ' The entry is kept in the Tag so SaveCommentChanges writes each comment
                        ' back to the same object, whatever the row order.
                        grid(rowNumber, 1).Tag = theItem
                        grid(rowNumber, 2).CellValue = theItem.Comment
                    Next
                Else
                    'Insert message and set column as read only
                    grid.RowCount = 1
                    grid.Item(1, 1).CellValue = "No unsaved changes exists"
                    grid.Item(1, 1).ReadOnly = True
                    grid.ColCount = 1
                    grid.HideRows.SetRange(0, 0, True)
                End If
            Case GridType.Saved
                Dim rowNumber As Integer
                ' A version's first change shares its row with the version, date and user. Every
                ' change then advances rowNumber, and the next version advances it once more. For
                ' example, a version at row 1 with two changes fills rows 1 and 2, row 3 stays
                ' empty, and the next version starts at row 4.
                For Each theItem As AuditTrailFileVersionItem In _auditTrailInstance.FileVersionItems
                    rowNumber += 1
                    gridWrapper.AddRowToGridModel()
                    grid.Item(rowNumber, 1).CellValue = theItem.Version
                    grid.Item(rowNumber, 2).CellValue = theItem.ChangeDate
                    grid.Item(rowNumber, 3).CellValue = theItem.User
                    'Add the version... no need to nothing check since only changes will be logged
                    For Each theChangeItem As AuditTrailChangeItem In theItem.AuditTrailEntrys
                        grid.Item(rowNumber, 4).CellValue = theChangeItem.ChangeDescription
                        grid.Item(rowNumber, 5).CellValue = theChangeItem.Comment
                        rowNumber += 1
                        gridWrapper.AddRowToGridModel()
                    Next
                Next
        End Select

        'Resize the rows
        grid.RowHeights.ResizeToFit(GridRangeInfo.Table())
        'Set the current tab
        If _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys.Count = 0 Then
            ' This runs on both FillGrid calls with the same result. The unsaved tab opens when
            ' there are unsaved changes, otherwise the audit trail tab.
            TabControl1.SelectedTab = _auditTrailTabPage
        Else
            TabControl1.SelectedTab = _unsavedChangesTabPage
        End If
        ' The last column holds the comments, and only in the unsaved grid can it be edited. Text
        ' wraps and AutoSize is off, so the width set below is kept.
        If theGridType = GridType.Unsaved Then
            grid.ColStyles(grid.ColCount).ReadOnly = False
            grid.ColStyles(grid.ColCount).WrapText = True
            grid.ColStyles(grid.ColCount).AutoSize = False
        Else
            grid.ColStyles(grid.ColCount).ReadOnly = True
            grid.ColStyles(grid.ColCount).WrapText = True
            grid.ColStyles(grid.ColCount).AutoSize = False
        End If
        'Resize the colums before we set new size to last column
        grid.EndUpdate(True)
        ' Columns are fitted to their content except the last one, which gets the remaining width
        ' below.
        gridWrapper.ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount - 1, True, False)

        'Fix so that we can see all fields in the grid and the last column is a bit wider than the others
        Dim totalWidth As Integer
        For i As Integer = 1 To grid.ColCount - 1
            totalWidth += grid.ColWidths.Item(i)
            grid.ColStyles(i).ReadOnly = True
        Next
        ' The last column takes whatever width the other columns leave. For a 728-pixel grid whose
        ' other columns total 250, with a 17-pixel scroll bar, it gets 728 - 250 - 2 - 17 = 459.
        ' When the placeholder message is shown, the loop above adds nothing and column 1 gets the
        ' whole width.
        grid.ColWidths(grid.ColCount) = grid.Width - totalWidth - 2 - SystemInformation.VerticalScrollBarWidth

        'Set the height so we can se many rows in the gris 
        If grid.Height = 0 Then
            grid.Size = New Size(grid.Width, 100)
        End If

        'Refresh the grid
        grid.Refresh()
    End Sub

    ''' <summary>
    ''' User presses cancel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Try
            DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' User pressed OK
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        ' Comments are written back only after Verify passes, and Cancel writes none, so the audit
        ' trail entries change only on a successful OK.
        Try
            'Check so that an comment has been provided if needed
            If Not Verify() Then
                Exit Sub
            End If
            'Save all the entered comments in the actual audit trail
            SaveCommentChanges()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the save button if the check box is checked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _verifyCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _verifyCheckBox.CheckedChanged
        Try
            _okButton.Enabled = _verifyCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Show Help
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            ' Save mode and view mode open different help topics.
            If _commentNeeded Then
                [Global].MyShowHelpTopic(Me, HelpTopics.AuditTrail_QuerySave)
            Else
                [Global].MyShowHelpTopic(Me, HelpTopics.AuditTrail)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _unSavedAuditTrailGridControl_ColWidthsChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowColSizeChangedEventArgs) Handles _unSavedAuditTrailGridControl.ColWidthsChanged
        Try
            ' Wrapped text height depends on column width, so rows are refitted whenever a width
            ' changes.
            _unSavedAuditTrailGridControl.RowHeights.ResizeToFit(GridRangeInfo.Table())
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _savedAuditTrailGridControl_ColWidthsChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowColSizeChangedEventArgs) Handles _savedAuditTrailGridControl.ColWidthsChanged
        Try
            _savedAuditTrailGridControl.RowHeights.ResizeToFit(GridRangeInfo.Table())
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>Verifies that a comment has been made for at least one of the unsaved changes that has been made
    ''' if not an infomationmessage is shown. This is done if  _commentNeeded = true and _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys contains data</summary>
    Private Function Verify() As Boolean

        Dim comment As String

        'We need to check so that a comment has been made for the unsaved chages
        If _commentNeeded And _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys.Count > 0 Then
            'Check all rows in last col. At least one needs to have a comment.
            For rowNumber As Integer = 1 To _unSavedAuditTrailGridControl.RowCount()
                'Check if the current cell contains any text.
                comment = Convert.ToString(_unSavedAuditTrailGridControl.Item(rowNumber, _unSavedAuditTrailGridControl.ColCount()).CellValue).Trim
                ' Trim means a comment made only of spaces does not count. One non-empty comment
                ' on any data row is enough, and the header row 0 is not checked.
                If comment.Length > 0 Then
                    'Some text has been entered.
                    'We then let the user accept
                    Return True
                End If
            Next
            ' Focus returns to the grid so the user can type a comment after closing the message.
            _unSavedAuditTrailGridControl.Focus()
            MyMessageBox.Show(MessageResourceId.AuditTrailCommentNeeded, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        'All is ok accept the action
        Return True

    End Function

    ''' <summary>Saves the coment for the current audit trail instance</summary>
    Private Sub SaveCommentChanges()
        'Save the audit trail comments if any made
        If _auditTrailInstance.UnsavedAuditTrail.AuditTrailEntrys.Count > 0 Then
            'Save the changes in the unsaved part of the audit trail
            For rowNum As Integer = 1 To _unSavedAuditTrailGridControl.RowCount()
                'update the current changes comments.We use the current row as the index to the audit trail log
                CType(_unSavedAuditTrailGridControl.Item(rowNum, 1).Tag, AuditTrailChangeItem).Comment = CType(_unSavedAuditTrailGridControl.Item(rowNum, _unSavedAuditTrailGridControl.ColCount()).CellValue, String)
            Next
        End If

    End Sub

#End Region

End Class
