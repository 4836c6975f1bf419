Imports Solrato.Help

Public Class GridMainForm

    Public Sub New()
        InitializeComponent()
        With _dataGridView
            ' Copies without header text, so a copied block pastes back as data only.
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False ' There seems to be a bug in .net 2.0 for this (DataMember and Data Source), because if you try to paste data in a "floating" row it crashes!
        End With

        InitalizeRackCombo()

        _debugButton.Visible = False
        _debugButton.Enabled = False
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Try
            Me.Text = My.Application.Info.Title
            ' If loading fails, the form closes before it is shown.
            If MainFormView.OnMainFormLoad() Then
                SampleDataHandler.DisplaySampleInformiatonInOneTable(_dataGridView)
            Else
                Me.Close()
            End If


        Catch ex As System.Exception
            ' Load errors are reported, but the form stays open.
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' What we read and write from the settings file 
    ''' The issue is that is should be one per dataset as we have one dataset per 
    ''' microtiterplate. This is not how it is working though (yet)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitalizeRackCombo()

        Dim pathname As String
        Dim sampleDataSet As New sampleData

        ' Due to the setup of this project the rack types are hardcoded.
        _sampleRackCombo.Items.Add(New RackType("384DWM", "384 Deep Well Microplate", 24, "P"))
        _sampleRackCombo.Items.Add(New RackType("384WM", "384 Well Microplate", 24, "P"))
        _sampleRackCombo.Items.Add(New RackType("96DWM", "96 Deep Well Microplate", 12, "H"))
        _sampleRackCombo.Items.Add(New RackType("96WM", "96 Well Microplate", 12, "H"))

        _reagentRackCombo.Items.Add(New RackType("RR1", "Reagent Rack 1", 4, "E"))
        _reagentRackCombo.Items.Add(New RackType("RR2", "Reagent Rack 2", 6, "G", "ADG", 3))

        ' These indices follow the Add order above; reordering the items changes the defaults.
        _sampleRackCombo.SelectedIndex = 3
        _reagentRackCombo.SelectedIndex = 1

        Try
            If My.Settings.FileNames.Count > 0 Then
                pathname = SavedFileHandler.GetLatestSavedFileName

                ' A missing save file leaves the dataset empty, so the defaults stand.
                If System.IO.File.Exists(pathname) Then
                    sampleDataSet.ReadXml(pathname)
                End If

                For Each GeneralSettingsRow As sampleData.GeneralSettingsRow In sampleDataSet.GeneralSettings.Rows
                    If GeneralSettingsRow.Setting = "Rack1" Then
                        ' The saved value must match an item's displayed text to select it. If
                        ' there are duplicate settings, the last one wins.
                        _sampleRackCombo.Text = GeneralSettingsRow.Value
                    End If
                    If GeneralSettingsRow.Setting = "Rack2" Then
                        _reagentRackCombo.Text = GeneralSettingsRow.Value
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            ' Runs even when reading the save file fails, so the setting always matches the combo.
            ProgramSettings.SampleRackType = CType(_sampleRackCombo.SelectedItem, RackType)
        End Try
    End Sub

    Private Sub PasteClipboard()
        Try

            Dim strpastestring As String

            'Get the Text In the Clipboard
            strpastestring = Clipboard.GetText

            'Split the text
            Dim strArray0() As String
            Dim strSeparator(0) As String
            strSeparator(0) = ControlChars.CrLf
            ' Records split only on CrLf, so text using bare LF line breaks arrives as one record.
            strArray0 = strpastestring.Split(strSeparator, StringSplitOptions.None)
            ' A trailing line break leaves an empty last record, which is not pasted.
            If strArray0.Length > 1 AndAlso strArray0(strArray0.Length - 1).Length = 0 Then
                ReDim Preserve strArray0(strArray0.Length - 2)
            End If

            'Store initial selection and first row/col.
            Dim rowSelectIndex As Integer = Integer.MaxValue
            Dim startColIndex As Integer = Integer.MaxValue
            Dim colDisplayIndex As Integer = Integer.MaxValue
            Dim colSelectIndex As Integer

            ' With no displayed cell both indices stay 0.
            Dim firstDisplayedRowIndex As Integer
            Dim firstDisplayedColIndex As Integer
            If Not _dataGridView.FirstDisplayedCell Is Nothing Then
                firstDisplayedRowIndex = _dataGridView.FirstDisplayedCell.RowIndex
                firstDisplayedColIndex = _dataGridView.FirstDisplayedCell.ColumnIndex
            End If

            ' We will need this locations later.
            Dim currentRowIndex As Integer = _dataGridView.CurrentCell.RowIndex
            Dim currentColumnIndex As Integer = _dataGridView.CurrentCell.ColumnIndex

            ' Here is the trick:
            ' 1) We will try not to update the databinding every time.
            ' 2) If something is not working or if we are editing the cell we wont copy the information anyway.
            ' But before we raise an exception we will have to restore the clipboard!
            Dim sampleDataSet As System.Data.DataSet = TryCast(_dataGridView.DataSource, System.Data.DataSet)
            ' So create a copy of the dataset shown in the datagridview.
            Dim copyOfSampleDataSet As System.Data.DataSet = SampleDataHandler.CreateCopyOfFlatDataset(sampleDataSet)
            ' And we will change the values in this copy if we continue the paste. And let the DataGridview update.
            Dim copyOfSampleDataSetTable As System.Data.DataTable = copyOfSampleDataSet.Tables(0)

            ' Insert into the dataset
            If _dataGridView.CurrentCell.IsInEditMode Then
                ' Text with a tab or line break can't go into the cell being edited. The clipboard
                ' is cleared while the warning shows and then set back, so the copied text is not
                ' lost. BeginEdit(False) resumes editing without selecting the cell text. Single
                ' values are left to the editing control.
                If strpastestring.Contains(ControlChars.Tab) Or strpastestring.Contains(ControlChars.CrLf) Then
                    System.Windows.Forms.Clipboard.Clear()
                    MessageBox.Show(My.Resources.INVALID_CLIPBOARD, My.Application.Info.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    System.Windows.Forms.Clipboard.SetText(strpastestring)
                    _dataGridView.BeginEdit(False)
                End If
                Return
            End If

            Dim columnIndex As Integer
            Dim rowIndex As Integer

            ' With one selected cell the paste starts at the current cell.
            If _dataGridView.SelectedCells.Count = 1 Then
                startColIndex = _dataGridView.CurrentCell.ColumnIndex
                rowIndex = _dataGridView.CurrentCell.RowIndex
            Else
                For Each singleCell As DataGridViewCell In _dataGridView.SelectedCells
                    rowSelectIndex = Math.Min(singleCell.RowIndex, rowSelectIndex)
                    ' The start column is the selected cell with the lowest DisplayIndex, so
                    ' reordered columns paste from the leftmost one on screen. The start row and
                    ' column may come from different selected cells.
                    If _dataGridView.Columns(singleCell.ColumnIndex).DisplayIndex < colDisplayIndex Then
                        startColIndex = singleCell.ColumnIndex
                        colDisplayIndex = _dataGridView.Columns(singleCell.ColumnIndex).DisplayIndex
                    End If
                Next
                rowIndex = rowSelectIndex
            End If

            For Each strthisRecord As String In strArray0
                ' Records past the last grid row are dropped. The grid has no new row, so a paste
                ' never adds rows.
                If ((rowIndex >= _dataGridView.RowCount) OrElse (strthisRecord Is Nothing)) Then Exit For

                Dim strFields() As String
                strFields = strthisRecord.Split(ControlChars.Tab)

                Dim columnOffset As Integer = 0

                For columnIndex = 0 To strFields.GetLength(0) - 1

                    Try
                        If columnIndex = 0 Then
                            colSelectIndex = startColIndex
                        Else
                            ' GetNextColumn walks only visible, non-read-only columns. At the last
                            ' column it returns Nothing, so .Index throws, and the remaining
                            ' fields of that record are dropped.
                            colSelectIndex = _dataGridView.Columns.GetNextColumn(_dataGridView.Columns(colSelectIndex), DataGridViewElementStates.Visible, DataGridViewElementStates.ReadOnly).Index
                        End If
                    Catch ex As System.Exception
                        ' Nowhere left to paste
                        Exit For
                    End Try

                    If ((colSelectIndex + columnOffset) >= _dataGridView.ColumnCount) Then Exit For

                    Dim cell As DataGridViewCell = _dataGridView.Item(colSelectIndex + columnOffset, rowIndex)
                    ' Only one hidden cell is skipped per field, and the offset carries over to
                    ' the rest of the record.
                    If Not cell.Visible Then
                        columnOffset += 1
                        If ((colSelectIndex + columnOffset) >= _dataGridView.ColumnCount) Then Exit For
                        cell = _dataGridView.Item(colSelectIndex + columnOffset, rowIndex)
                    End If
                    Dim col As ColumnBase = TryCast(_dataGridView.Columns.Item(colSelectIndex + columnOffset), ColumnBase)
                    If Not (col Is Nothing) Then
                        ' Values are converted with the current culture, so decimal separators
                        ' follow the regional settings. A field that won't convert throws
                        ' FormatException before the grid is rebound, so the grid keeps the old
                        ' dataset and nothing from the paste is applied.
                        copyOfSampleDataSetTable.Rows(rowIndex).Item(col.DataSetColumnIndex) = Convert.ChangeType(strFields(columnIndex), cell.ValueType, System.Globalization.CultureInfo.CurrentCulture)
                    End If

                Next
                rowIndex += 1
            Next

            ' Remove values that might have been inserted in cells that should be read-only!
            SampleDataHandler.RemoveValuesForCellsThatShallBeReadOnly(copyOfSampleDataSet)

            ' The grid is rebound to the copy only after every field is stored. Read-only values
            ' are cleared first, and column state is reapplied after the rebind.
            _dataGridView.DataSource = Nothing
            If Not (copyOfSampleDataSet Is Nothing) Then
                _dataGridView.DataSource = copyOfSampleDataSet
                ' The table name member will bind the datagridview.
                _dataGridView.DataMember = copyOfSampleDataSetTable.TableName
            End If

            ' And make sure we lose the references for the old datasets.
            If Not (sampleDataSet Is Nothing) Then
                ' The old dataset is disposed only once the grid no longer binds to it.
                sampleDataSet.Dispose()
                sampleDataSet = Nothing
            End If

            ' Restores the scroll position recorded before rebinding.
            If ((_dataGridView.RowCount >= firstDisplayedRowIndex) AndAlso (_dataGridView.ColumnCount >= firstDisplayedColIndex)) Then
                _dataGridView.FirstDisplayedCell = _dataGridView.Item(firstDisplayedColIndex, firstDisplayedRowIndex)
            End If
            ' Set the current cell back!
            _dataGridView.CurrentCell = _dataGridView.Item(currentColumnIndex, currentRowIndex)
            SampleDataHandler.UpdateColumnState(_dataGridView)

        Catch ex As System.FormatException
            ' The thrown exeption dosn´t get caught by the peramiters of the try/catch statement.
            MessageBox.Show(My.Resources.PASTED_DATA_NOT_VALID, My.Application.Info.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub CopyClipboard()
        System.Windows.Forms.Clipboard.SetDataObject(_dataGridView.GetClipboardContent)
    End Sub

    ''' <summary>
    ''' A missing file is a no-op, and delete failures are ignored.
    ''' </summary>
    Private Shared Sub RemoveFile(ByVal tempHelpFileName As String)
        Try
            If System.IO.File.Exists(tempHelpFileName) Then
                System.IO.File.Delete(tempHelpFileName)
            End If
        Catch ex As Exception
        End Try
    End Sub
#Region " Form control events "
    ''' <summary>
    ''' Cancel button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Try
            Me.Close()
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Send Button clicked, so lets Write the file.
    ''' But first check if we should have any warnings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _sendButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _sendButton.Click
        Try
            Dim hierarcicalDataSet As sampleData
            Dim formatedSampleDataSet As System.Data.DataSet = CType(_dataGridView.DataSource, System.Data.DataSet)
            ' This runs before validation, so the flat dataset is checked with the step index
            ' already filled in.
            SampleDataHandler.UpdateAssayStepIndexIfOnlyOneAssayStep(formatedSampleDataSet)

            If SampleDataHandler.ValidateFlatDataSet(formatedSampleDataSet) Then
                ' Then we should try to create a class based on the dataset we have! Otherwise
                ' we will have to end up checking the formats of the different cells in the DataGridView.
                hierarcicalDataSet = SampleDataHandler.TransformFromDataSet(formatedSampleDataSet)

                ' After this we also have to check that we don´t have several occurences of 
                ' the same method name.
                If SampleDataHandler.ValidateHierarchicalDataSet(hierarcicalDataSet, formatedSampleDataSet) Then


                    ' Should be OK to write the datafile.
                    If Not ProgramSettings.SampleInformation Is Nothing Then
                        ' The previous sample information is disposed before being replaced. It is
                        ' replaced even if the write below fails.
                        ProgramSettings.SampleInformation.Dispose()
                        ProgramSettings.SampleInformation = Nothing
                    End If
                    ProgramSettings.SampleInformation = hierarcicalDataSet
                    ' Write the XML to the two XML files needed,
                    If SampleDataHandler.WriteSampleInformationToXML Then
                        ' and save the updated formated dataset information to the save file.
                        SampleDataHandler.PerformSaveOfSampleDataSet()
                        ' The form closes only after the sample files are written and the grid is
                        ' saved. On a write failure it stays open with the data intact.
                        Me.Close()
                    Else
                        MessageBox.Show(My.Resources.FAILED_WRITE_SAMPLE_FILE, My.Application.Info.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    End If
                End If
            End If

        Catch ex As S200ImportExceptionBase
            ' Put the focus back on the datagrid and edit or look at the current cell!
            _dataGridView.Focus()
            _dataGridView.ClearSelection()
            ' The exception names the column and row of the bad value. A hidden cell is not
            ' selected, but the message is still shown.
            Dim dataGridViewCell As DataGridViewCell = _dataGridView.Item(_dataGridView.Columns(ex.ColumnName).Index, ex.RowNumber)
            If dataGridViewCell.Visible Then
                dataGridViewCell.Selected = True
                _dataGridView.CurrentCell = dataGridViewCell
            End If
            MessageBox.Show(ex.GetErrorMessage(), ex.GetErrorMessageCaption(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

#End Region
#Region " DataGridView  Events "
    ''' <summary>
    ''' End cell edit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _dataGridView_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _dataGridView.CellEndEdit
        Dim rowProcessStepIndex As Integer

        Try
            Dim formatedSampleDataSet As System.Data.DataSet = TryCast(_dataGridView.DataSource, System.Data.DataSet)
            If formatedSampleDataSet IsNot Nothing Then
                ' The edited row is marked unchanged right after every edit.
                formatedSampleDataSet.Tables(0).Rows(e.RowIndex).AcceptChanges()
            End If

            ' The assay step dropdown should update the column state
            If TypeOf (_dataGridView.Columns(e.ColumnIndex)) Is AssayStepIndexGridColumn Then
                ' What is the assay step index value?
                Dim rowProcessStepCell As DataGridViewCell = _dataGridView.Item(e.ColumnIndex, e.RowIndex)

                ' An empty or non-integer step value is cleared, and Int32.MinValue is passed on
                ' so the state of all visible columns is recomputed for this row.
                If Information.IsDBNull(rowProcessStepCell.Value) OrElse (rowProcessStepCell IsNot Nothing AndAlso Not Integer.TryParse(CStr(rowProcessStepCell.Value), rowProcessStepIndex)) Then
                    ' Make sure we don´t have any value if the value is not valid
                    _dataGridView.Item(e.ColumnIndex, e.RowIndex).Value = String.Empty
                    ' Update the colum state for all columns, maybe we should filter the rowProcessStepIndex but if we have data
                    ' where the rowProcessStepIndex is not the same the column state will be NON-UNIQUE so that won´t work!
                    rowProcessStepIndex = Int32.MinValue
                End If
                ' In any case update the column state for ALL columns that are visible.
                SampleDataHandler.UpdateColumnState(_dataGridView, e.RowIndex, rowProcessStepIndex, True)
            End If
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub
    ''' <summary>
    ''' Handle paste of information
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _dataGridView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _dataGridView.KeyDown
        Try
            ' Ctrl+V, Ctrl+Insert and Shift+Insert all paste.
            If ((e.Control = True AndAlso e.KeyCode = Keys.V) OrElse (e.Control = True AndAlso e.KeyCode = Keys.Insert) OrElse (e.Shift = True AndAlso e.KeyCode = Keys.Insert)) Then
                ' PASTE
                PasteClipboard()
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso _dataGridView.CurrentCell.IsInEditMode = False Then
                ClearSelectedCells()
            End If
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Connect a keysDown of the editing controll
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataGridView_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles _dataGridView.EditingControlShowing
        ' We trap some keys in the control.
        RemoveHandler CType(e.Control, TextBox).KeyDown, AddressOf DataGridView_EditingModeKeyDown
        ' The editing control is reused for each edit, so the handler is removed before it is
        ' added to keep it attached once.
        AddHandler CType(e.Control, TextBox).KeyDown, AddressOf DataGridView_EditingModeKeyDown
    End Sub

    ''' <summary>
    ''' Handle paste of information
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataGridView_EditingModeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If ((e.Control = True AndAlso e.KeyCode = Keys.V) OrElse (e.Control = True AndAlso e.KeyCode = Keys.Insert) OrElse (e.Shift = True AndAlso e.KeyCode = Keys.Insert)) Then
                PasteClipboard()
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso _dataGridView.CurrentCell.IsInEditMode = False Then
                ClearSelectedCells()
            End If
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub
#End Region
#Region " CopyPaste contextmenu events "
    ''' <summary>
    ''' Copy to clipboard
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Try
            CopyClipboard()
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Paste From clipboard
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        Try
            PasteClipboard()
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Delete selected cells
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ClearSelectedCellsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearSelectedCellsToolStripMenuItem.Click
        ClearSelectedCells()
    End Sub
#End Region

#Region " Help Button event"
    Private Sub _aboutButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _aboutButton.Click
        Try
            AboutBox.ShowDialog()
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "MethodBuilder_Import")
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message, Me.Text)
        End Try
    End Sub

    Private Sub _sampleRackCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _sampleRackCombo.SelectedIndexChanged
        ' Keeps the program setting in step with the combo for every selection change, including
        ' the defaults set at startup.
        ProgramSettings.SampleRackType = CType(_sampleRackCombo.SelectedItem, RackType)
    End Sub

    Private Sub _reagentRackCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reagentRackCombo.SelectedIndexChanged
        ProgramSettings.ReagentRackType = CType(_reagentRackCombo.SelectedItem, RackType)
    End Sub


#End Region

    Private Sub ClearSelectedCells()
        ' Store initial selection and first row/col.

        Dim rowSelectIndex As Integer = _dataGridView.CurrentCell.RowIndex
        Dim colSelectIndex As Integer = _dataGridView.CurrentCell.ColumnIndex

        Dim formatedSampleDataSet As System.Data.DataSet = TryCast(_dataGridView.DataSource, System.Data.DataSet)
        ' So create a copy of the dataset shown in the datagridview.
        Dim copyOfSampleDataSet As System.Data.DataSet = SampleDataHandler.CreateCopyOfFlatDataset(formatedSampleDataSet)
        ' And we will change the values in this copy if we continue the paste. And let the DataGridview update.
        Dim copyOfSampleDataSetTable As System.Data.DataTable = copyOfSampleDataSet.Tables(0)

        Try
            With _dataGridView
                If .SelectedCells.Count > 0 Then
                    For Each singleCell As DataGridViewCell In .SelectedCells
                        ' Hidden and read-only cells keep their values.
                        If singleCell.Visible AndAlso singleCell.ReadOnly = False Then
                            ' Clear does not always work on single cells so we will have to assign it to an empty value ourself.
                            Dim col As ColumnBase = TryCast(_dataGridView.Columns.Item(singleCell.ColumnIndex), ColumnBase)
                            copyOfSampleDataSetTable.Rows(singleCell.RowIndex).Item(col.DataSetColumnIndex) = String.Empty
                        End If
                    Next
                End If
            End With

            ' And make sure we lose the references for the old datasets.
            _dataGridView.DataSource = Nothing
            If Not (copyOfSampleDataSet Is Nothing) Then
                ' The cleared values live only in the copy until it is bound here.
                _dataGridView.DataSource = copyOfSampleDataSet
                ' The table name member will bind the datagridview.
                _dataGridView.DataMember = copyOfSampleDataSetTable.TableName
            End If
            If Not (formatedSampleDataSet Is Nothing) Then
                formatedSampleDataSet.Dispose()
                formatedSampleDataSet = Nothing
            End If

            ' Set the current cell back!
            _dataGridView.CurrentCell = _dataGridView.Item(colSelectIndex, rowSelectIndex)
            ' Update assay step if needed all rows visible.
            Dim ASIndex As Integer
            For rowIndex As Integer = 0 To _dataGridView.Rows.Count - 1
                ' Column 0 is parsed as the assay step index. Rows where it isn't an integer keep
                ' their column state.
                If Integer.TryParse(CStr(_dataGridView.Item(0, rowIndex).Value), ASIndex) Then
                    SampleDataHandler.UpdateColumnState(_dataGridView, rowIndex, ASIndex, False)
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

End Class
