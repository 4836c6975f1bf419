' Shows the version history of one published procedure in a read-only grid and lets the user
' cancel the publication, publish a new version, view a selected version, open help or print the
' history. DoModal is the only way in: it stores the procedure and directories, sets up the grid
' columns once, fills the rows, sets the cancel button state, shows the form and always disposes
' it. Each action that can change the version list then refills the grid and recomputes the cancel
' button. Grid rows and printed table rows both come from PublishedProcedureVersions in
' enumeration order, and each grid row keeps its item in the Tag of column 1.
Option Strict On
Option Explicit On 

Imports Solrato.ExceptionManagement
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms,Syncfusion.Windows.Forms.Grid,Syncfusion.Drawing
Imports Solrato.Windows.Forms

Friend Class PublishedProcedureVersionsDialogBox
    Inherits Windows.Forms.CloseableBaseForm

    ''' <summary>
    ''' Set only in DoModal and read by every handler; the cancel handler adds to its version list
    ''' and saves it.
    ''' </summary>
    Private _publishedProcedure As PublishedProcedureItem
    ''' <summary>
    ''' Created in DoModal before grid setup, because InitializeVersionsGrid and UpdateVersionsGrid
    ''' both work through it.
    ''' </summary>
    Private _gridWrapper As SharedModules.Grid.GridWrapper
''' <summary>
''' This and the templates directory are passed unchanged to the new-version and view dialogs.
''' </summary>
Private _saveAsDirectory As String
Private _templatesDirectory As String

    ' ******** Private CTOR ********
    Private Sub New()

        ' The constructor is private, so instances come only from DoModal, which fills the fields
        ' before the form is shown.
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The fields must be assigned before the grid methods run, since those read _gridWrapper and
    ''' _publishedProcedure. parent must not be Nothing because its Icon is read. If any setup step
    ''' throws, Finally still disposes the dialog and the exception reaches the caller.
    ''' </summary>
    Friend Shared Function DoModal(ByVal parent As Form, ByVal publishedProcedure As PublishedProcedureItem, ByVal saveAsDirectory As String, ByVal templatesDirectory As String) As DialogResult

        ' Create dialog box
        Dim dlg As New PublishedProcedureVersionsDialogBox

        Try

        dlg._publishedProcedure = publishedProcedure
        dlg._gridWrapper = New SharedModules.Grid.GridWrapper(dlg._versionsGridControl, Nothing)
    dlg._saveAsDirectory = saveAsDirectory
    dlg._templatesDirectory = templatesDirectory

        dlg._nameTextBox.Text = publishedProcedure.Name
        dlg._fileNameTextBox.Text = publishedProcedure.FileName

        ' Headers and column widths are set once here; UpdateVersionsGrid only sets the row count
        ' and row contents, so it can be called again after every change.
        dlg.InitializeVersionsGrid()
        dlg.UpdateVersionsGrid()

        dlg.UpdateUserInterface()

        dlg.Icon = parent.Icon
        dlg.StartPosition = FormStartPosition.CenterParent

        dlg.ShowDialog(parent)

        ' DialogResult is still readable here because Dispose runs only afterwards, in Finally.
        Return dlg.DialogResult

        Finally
            dlg.Dispose()
        End Try

    End Function

    Private Sub InitializeVersionsGrid()

        ' ReadOnly is lifted while cells are configured and set back to True at the end of the
        ' method.
        _versionsGridControl.ReadOnly = False
        _gridWrapper.ClearCellsInGrid(True)
        _gridWrapper.RemoveYellowishColorToneInHeaders()
        _gridWrapper.PreventHiddenColumsFromShowingOnDoubleClick = True

        _versionsGridControl.CellModels.Add("ColumnHeaderCell", New GridSortColumnHeaderCellModel(_versionsGridControl.Model))
        _gridWrapper.SetBackgroundColor(Color.White)
        _gridWrapper.ColumnsResizePreventZeroSizeColumns = True
        _gridWrapper.FreezeHeaderRows()
        ' With the command stack disabled, grid changes are not recorded for undo.
        _versionsGridControl.CommandStack.Enabled = False
        _versionsGridControl.ListBoxSelectionMode = SelectionMode.One
        _versionsGridControl.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GrayWhenLostFocus
        _versionsGridControl.BorderStyle = BorderStyle.FixedSingle
        _gridWrapper.HideDefaultHeaderColumn(True)
        _versionsGridControl.DefaultColWidth = 50
        _versionsGridControl.DefaultRowHeight = 20
        _versionsGridControl.SelectCellsMouseButtonsMask = System.Windows.Forms.MouseButtons.Left
        _versionsGridControl.HScroll = True
        _versionsGridControl.ActivateCurrentCellBehavior = GridCellActivateAction.None
        _gridWrapper.DisableDragNDrop()

        _versionsGridControl.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.Table Or GridSelectionFlags.Cell Or GridSelectionFlags.Multiple Or GridSelectionFlags.Shift Or GridSelectionFlags.Keyboard Or GridSelectionFlags.AlphaBlend

        _versionsGridControl.ReadOnly = False
        _gridWrapper.BeginUpdate()
        ' Zero rows leaves only header row 0; the data rows are added by UpdateVersionsGrid.
        _versionsGridControl.RowCount = 0


        _gridWrapper.Grid.WantTabKey = False

        ' Column 0 is the hidden default header column, so headers occupy columns 1 to 7.
        _versionsGridControl(0, 1).Text = "Version"
        _versionsGridControl(0, 1).TextAlign = GridTextAlign.MiddleCenter
        _versionsGridControl(0, 2).Text = "Status"
        _versionsGridControl(0, 2).TextAlign = GridTextAlign.MiddleLeft
        _versionsGridControl(0, 3).Text = "Effective Date"
        _versionsGridControl(0, 3).TextAlign = GridTextAlign.MiddleLeft
        _versionsGridControl(0, 4).Text = "User"
        _versionsGridControl(0, 4).TextAlign = GridTextAlign.MiddleLeft
        _versionsGridControl(0, 5).Text = "Date"
        _versionsGridControl(0, 5).TextAlign = GridTextAlign.MiddleLeft
        _versionsGridControl(0, 6).Text = "Content"
        _versionsGridControl(0, 6).TextAlign = GridTextAlign.MiddleLeft
        _versionsGridControl(0, 7).Text = "Comment"
        _versionsGridControl(0, 7).TextAlign = GridTextAlign.MiddleLeft
        ' Widths map in order to columns 1 to 7: Version 60, Status 60, Effective Date 80, User
        ' 70, Date 70, Content 140, Comment 200, which is 680 in total.
        _gridWrapper.Grid.SetColWidth(1, 7, New Integer() {60, 60, 80, 70, 70, 140, 200})

        _gridWrapper.EndUpdate(True)

        _versionsGridControl.ReadOnly = True
    End Sub

    Private Sub UpdateVersionsGrid()

        ' Data starts at row 1 because row 0 holds the headers.
        Dim intRow As Integer = 1


        With _gridWrapper

            .BeginUpdate()

            ' Read-only grid during painting
            .Grid.ReadOnly = False

            ' Add info text label row
            .Grid.ColCount = 7
            ' One row per version, so three versions give rows 1 to 3. With no versions the count
            ' is 0 and the selection below targets row 0.
            .Grid.RowCount = _publishedProcedure.PublishedProcedureVersions.Count

            .HideDefaultHeaderColumn(True)

            For Each ver As PublishedProcedureVersionItem In _publishedProcedure.PublishedProcedureVersions

                ' The Tag lets the view handler map a selected row back to its version item.
                .Grid(intRow, 1).Tag = ver
                .Grid(intRow, 1).Text = ver.Version
                .Grid(intRow, 2).Text = ver.Status.ToString
                ' Only Publish entries show an effective date; other types, such as Cancel
                ' entries, leave the cell blank.
                If ver.Type = PublishedProcedureVersionType.Publish Then
                    .Grid(intRow, 3).Text = ver.EffectiveDate.ToShortDateString
                Else
                    .Grid(intRow, 3).Text = ""
                End If
                .Grid(intRow, 4).Text = ver.PublishedBy
                .Grid(intRow, 5).Text = ver.PublishedDate.ToShortDateString
                ' Content holds two lines, the run template type name and the evaluation template
                ' type name, separated by a line feed; the resize below makes the row tall enough
                ' for both.
                .Grid(intRow, 6).Text = ver.RunTemplate.TypeName & Microsoft.VisualBasic.vbLf & ver.EvaluationTemplate.TypeName
                .Grid(intRow, 7).Text = ver.Comment

                intRow = intRow + 1

            Next

            .ResizeRowsToFitContents(0, 0, .Grid.RowCount, .Grid.ColCount, True, True)

            ' Clear current selections
            .Grid.Selections.Clear()

            ' Reselect the last selected row
            .Grid.Selections.Add(GridRangeInfo.Row(.Grid.RowCount))
            ' The current cell moves to column 1 of the last row, which shows the last item in the
            ' collection, without activating an editor.
            _versionsGridControl.CurrentCell.SetCurrentCellNoActivate(.Grid.RowCount, 1)

            ' Give the grid focus
            .Grid.Focus()

            .EndUpdate(True)

            ' Read-only grid when painting is complete
            .Grid.ReadOnly = True

        End With

    End Sub

    Private Sub UpdateUserInterface()

        ' Enabled only when at least one version exists and GetLastCancelledVersion returns
        ' Nothing, so once a cancellation is saved the button stays disabled.
        _cancelPublicationButton.Enabled = _publishedProcedure.PublishedProcedureVersions.Count >= 1 AndAlso _publishedProcedure.GetLastCancelledVersion Is Nothing

    End Sub

    Private Sub _cancelPublicationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelPublicationButton.Click
        Dim comment As String = ""
        Dim username As String = ""

        Try

            ' The two strings are handed to CancelPublicationDialogBox; after OK they become the
            ' entry's comment and publisher.
            If CancelPublicationDialogBox.DoModal(Me, comment, username) = DialogResult.OK Then

                Dim proc As New PublishedProcedureVersionItem(0, PublishedProcedureVersionType.Cancel, Now, comment)

                proc.SetStatus(PublishedProcedureVersionStatus.Canceled)
                  
                proc.SetPublishedBy(username)
                ' The entry's constructor date and its published date each read Now separately.
                proc.SetPublishedDate(Now)
                ' The entry is added before Save so that the saved list includes it. If Save
                ' throws, the entry is taken out again, the error is shown and the grid and
                ' buttons are not refreshed.
                _publishedProcedure.PublishedProcedureVersions.Add(proc)
                Try
                    _publishedProcedure.Save(Nothing)
                Catch
                    _publishedProcedure.PublishedProcedureVersions.Remove(proc)
                    ' Rethrowing sends the error to the outer Catch, which shows it, so the grid
                    ' and buttons keep their previous state.
                    Throw
                End Try
                UpdateVersionsGrid()

                UpdateUserInterface()

            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _publishNewVersionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _publishNewVersionButton.Click

        Try

            ' The dialog receives the procedure itself; the grid and button are refreshed from its
            ' version list only when the result is OK.
            If NewPublishedProcedureDialogBox.DoModal(Me, _saveAsDirectory, _templatesDirectory, _publishedProcedure) = DialogResult.OK Then

                UpdateVersionsGrid()

                UpdateUserInterface()

            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _viewVersionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _viewVersionButton.Click

        Dim version As PublishedProcedureVersionItem
        Dim row As Integer

        Try

            ' Viewing needs exactly one selection range; with none or several the click does
            ' nothing.
            If _gridWrapper.Grid.Selections.Count <> 1 Then
                Return
            End If

            ' The top row of the range is used, so selecting row 3 gives row 3.
            row = _gridWrapper.Grid.Selections.Ranges(0).Top

            Try
                ' Header row 0 has no Tag, and indexing a bad row is caught below; both cases
                ' return quietly.
                If _gridWrapper.Grid(row, 1).Tag Is Nothing Then
                    Return
                End If
            Catch
                Return
            End Try

            version = DirectCast(_gridWrapper.Grid(row, 1).Tag, PublishedProcedureVersionItem)

            ViewPublishedProcedureVersionDialogBox.DoModal(Me, version, _publishedProcedure.Name, _saveAsDirectory, _templatesDirectory)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click

        Try

            ' Errors raised while opening help are shown in the standard exception dialog.
            PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.ProcedureVersions)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _printButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printButton.Click

        Dim reportManager As ReportControl.ReportManager
        Dim reportConfiguration As ReportControl.ReportConfiguration = New ReportControl.ReportConfiguration
        Dim printerName As String = Nothing

        Try

            ' Display PrinterDialogBox
            If S200.SharedModules.SimplePrinterDialog.DoModal(Me, printerName) <> DialogResult.OK Then
                ' Cancelling the printer dialog stops before any report is built.
                Return
            End If
            ' The report has one section, named PublishedProcedures, using the Default layout.
            reportConfiguration.addReportSection( _
                "PublishedProcedures", _
                "Published procedures", _
                Nothing, _
                True)
            reportConfiguration.reportLayoutName = "Default"
            reportManager = New ReportControl.ReportManager(False)

            Try

                ' The handler fills the section's variables and table while PrintReport runs.
                AddHandler reportManager.PrepareReportSection, New ReportControl.ReportManager.PrepareReportSectionEventHandler(AddressOf reportManager_PrepareReportSection)
                reportManager.PrintReport(Me, printerName, reportConfiguration)

            Finally

                ' Removal happens even if PrintReport throws; a new delegate to the same method
                ' and target compares equal, so it removes the one added above.
                RemoveHandler reportManager.PrepareReportSection, New ReportControl.ReportManager.PrepareReportSectionEventHandler(AddressOf reportManager_PrepareReportSection)

            End Try

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub reportManager_PrepareReportSection(ByVal sender As Object, ByVal e As Windows.Forms.ReportControl.PrepareReportSectionEventArgs)
        ' Now is read once so the printed date and time come from the same moment.
        Dim printDate As DateTime = Now
        With e
            ' The instrument id and dirty flag are fixed values here.
            .variables.setVariable("PageHeader.InstrumentId", "N/A")
            .variables.setVariable("PageHeader.FileIsDirty", "False")
            .variables.setVariable("PageHeader.PrintDateAndTime", printDate.ToShortDateString() + " " + printDate.ToLongTimeString())
            .variables.setVariable("PageHeader.FileName", _publishedProcedure.FileName)
            .variables.setVariable("PageHeader.SoftwareName", PublishedProceduresManager.SoftwareName)
            .variables.setVariable("PageHeader.SoftwareVer", PublishedProceduresManager.SoftwareVersion)
            .variables.setVariable("PageHeader.Title", _publishedProcedure.Name)
            .variables.setVariable("Settings.ProcedureName", _publishedProcedure.Name)
            .variables.setVariable("Settings.FileName", _publishedProcedure.FileName)

            Dim tempTableRowItem1 As Windows.Forms.ReportControl.TableRowItem
            ' One table row per version, in the same order and with the same text as the grid,
            ' including the rule that only Publish entries get an effective date.
            For Each pubProcVerItem As PublishedProcedureVersionItem In _publishedProcedure.PublishedProcedureVersions
                tempTableRowItem1 = .tableRows.addTableRow
                tempTableRowItem1.setColumnVariable("Table.Status", pubProcVerItem.Status.ToString)
                tempTableRowItem1.setColumnVariable("Table.Version", pubProcVerItem.Version)
                tempTableRowItem1.setColumnVariable("Table.Content", pubProcVerItem.RunTemplate.TypeName & Microsoft.VisualBasic.vbLf & pubProcVerItem.EvaluationTemplate.TypeName)
                tempTableRowItem1.setColumnVariable("Table.Date", pubProcVerItem.PublishedDate.ToShortDateString)
                tempTableRowItem1.setColumnVariable("Table.Comment", pubProcVerItem.Comment)
                If pubProcVerItem.Type = PublishedProcedureVersionType.Publish Then
                    tempTableRowItem1.setColumnVariable("Table.EffectiveDate", pubProcVerItem.EffectiveDate.ToShortDateString)
                Else
                    tempTableRowItem1.setColumnVariable("Table.EffectiveDate", "")
                End If
                tempTableRowItem1.setColumnVariable("Table.User", pubProcVerItem.PublishedBy)
            Next

        End With

    End Sub

End Class
