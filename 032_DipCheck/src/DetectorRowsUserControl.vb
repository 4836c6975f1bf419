Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Solrato.ExceptionManagement

Public Class DetectorRowsUserControl
    Implements IVerifyNumber

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New
#End Region

#Region "Public methods"
    '** *******************************************************
    '**
    '** Name: Init
    '**
    '** Abstract: Initialise dialog from class
    '**
    '** Input: DipSettings class
    '**
    '** Result: No values returned
    '**
    '** Remark:
    ''' <summary>
    ''' Initiate this control with the Dip settings.
    ''' </summary>
    ''' <param name="dipSettings">The settings to be used.</param>
    <CLSCompliant(False)> _
    Public Sub Init(ByVal dipSettings As DipSettings)

        Try
            _dipSettings = dipSettings

            _userDefinedRowSelections = New UserDefinedRowSelections(dipSettings.ProcessingUnit)
            Try
                ' Test warning of that not persisted
                If (Not _userDefinedRowSelections.IsPersisted) And Not _warningDisplayed Then
                    ' _warningDisplayed is Shared, so this warning appears at most once per
                    ' process, however many instances of the control are created.
                    MessageBox.Show(_userDefinedRowSelections.ReasonNotPersisted, FindForm.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    _warningDisplayed = True
                End If
            Catch ex As Exception
                ' We can go on with non selected rows or get error message
                ExceptionManager.Instance.ShowDialog(ParentForm, ex)
            End Try
            ' Persistence is checked on the fresh instance above; only after that is it replaced
            ' by the stored selections.
            _userDefinedRowSelections = _userDefinedRowSelections.GetFromStorage

            ' Init the rows list 
            Dim item As ListViewItem
            ' The list must be filled before the read mode radio is checked below, because setting
            ' Checked runs the CheckedChanged handlers, which read and change these items.
            For Each row As RowData In dipSettings.SpotMapTable
                item = New ListViewItem(row.ToString)
                item.Checked = row.Selected
                ' The Tag is how the ItemCheck handler finds the row and sets its Selected value
                ' when a box changes.
                item.Tag = row
                _rowsListView.Items.Add(item)
            Next

            ' Read mode selection
            Select Case dipSettings.ReadMode
                Case ReadMode.AllRows
                    _readTypeAllRows.Checked = True
                Case ReadMode.IfcRows
                    _readTypeIFCrows.Checked = True
                Case ReadMode.SelectedRows1
                    _readTypeSelectedRows1.Checked = True
                Case ReadMode.SelectedRows2
                    _readTypeSelectedRows2.Checked = True
                Case ReadMode.SelectedRows3
                    _readTypeSelectedRows3.Checked = True
                Case ReadMode.RowsDuringRun
                    _readTypeRowsDuringRun.Checked = True
            End Select

            ' Read the rows labels from the field values
            _readTypeSelectedRows1.Text = _userDefinedRowSelections.Items(0).Name
            ' Items must hold at least three entries; each radio button is tied to a fixed index,
            ' 0 to 2.
            _readTypeSelectedRows2.Text = _userDefinedRowSelections.Items(1).Name
            _readTypeSelectedRows3.Text = _userDefinedRowSelections.Items(2).Name


            ' Grouped row  selection
            If String.Compare(dipSettings.ProcessingUnit, "SPRAC", True) = 0 Then
                ' **************************************************************
                ' This is a SPR instrument -> use groups
                ' **************************************************************

                If dipSettings.GroupedRowsSingel > 0 Then
                    _selectedGroupMode.Items.Add(dipSettings.GroupedRowsSingel)
                End If
                ' Only positive group sizes are offered; if both are zero the combo box stays
                ' empty.
                If dipSettings.GroupedRowsGrouped > 0 Then
                    _selectedGroupMode.Items.Add(dipSettings.GroupedRowsGrouped)
                End If

                ' Set selection value from DipSetting
                If dipSettings.SelectedRowMode > 0 Then
                    ' If SelectedRowMode is not one of the listed sizes, nothing is selected.
                    _selectedGroupMode.SelectedItem = dipSettings.SelectedRowMode
                End If
            Else
                ' **************************************************************
                ' Not an SPR instrument -> do not use groups
                ' **************************************************************

                _selectedGroupMode.Visible = False
                ' For other processing units Save leaves SelectedRowMode unchanged.
                _subrowLabel.Visible = False
            End If

            ' Read format
            If dipSettings.ReadFormat = ReadFormat.Raw Then
                _readRawDipsRadioButton.Checked = True
            Else
                _readNormalizedDipsRadioButton.Checked = True     ' Normalized dips
            End If

        Catch ex As Exception
            ' Send to Exception Handler
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub 'Init

    ''' <summary>
    ''' Save the settings to the dip setting
    ''' </summary>
    ''' <param name="dipSettings">The settings to be changed.</param>
    <CLSCompliant(False)> _
    Public Sub Save(ByVal dipSettings As DipSettings)

        Try
            ' Save Read Type
            If _readTypeAllRows.Checked Then
                dipSettings.ReadMode = ReadMode.AllRows
            ElseIf _readTypeSelectedRows1.Checked Then
                dipSettings.ReadMode = ReadMode.SelectedRows1
            ElseIf _readTypeSelectedRows2.Checked Then
                dipSettings.ReadMode = ReadMode.SelectedRows2
            ElseIf _readTypeSelectedRows3.Checked Then
                dipSettings.ReadMode = ReadMode.SelectedRows3
            ElseIf _readTypeRowsDuringRun.Checked Then
                dipSettings.ReadMode = ReadMode.RowsDuringRun
            Else
                ' Anything not matched above, including no radio checked, is saved as IfcRows.
                dipSettings.ReadMode = ReadMode.IfcRows   ' IFC rows
            End If

            ' Save selected row mode value
            If String.Compare(dipSettings.ProcessingUnit, "SPRAC", True) = 0 Then
                ' With nothing selected, CType of Nothing gives 0, so SelectedRowMode is saved as
                ' 0.
                dipSettings.SelectedRowMode = CType(_selectedGroupMode.SelectedItem, Integer)
            End If

            ' Save read format
            If _readRawDipsRadioButton.Checked Then
                dipSettings.ReadFormat = ReadFormat.Raw
            Else
                dipSettings.ReadFormat = ReadFormat.Normalized
            End If

            ' Unchecking the user defined radios runs their handler, which copies the current list
            ' checks into the active selection; this must happen before SaveToStorage or the
            ' latest edits are not stored.
            _readTypeSelectedRows1.Checked = False
            _readTypeSelectedRows2.Checked = False
            _readTypeSelectedRows3.Checked = False
            _userDefinedRowSelections.SaveToStorage()

        Catch ex As Exception
            ' Send to Exception Handler
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub 'Save

    ''' <summary>
    ''' Test if selected
    ''' </summary>
    ''' <param name="number">The row to test.</param>
    ''' <returns>Selected or not.</returns>
    Public Function IsSelectedNumber(ByVal number As Integer) As Boolean Implements IVerifyNumber.IsSelectedNumber

        ' number is 1-based: number 1 reads item 0, and anything outside 1 to Items.Count is
        ' reported as not selected.
        If (number < 1) Or (number > _rowsListView.Items.Count) Then
            Return False
        End If

        Return _rowsListView.Items.Item(number - 1).Checked
    End Function

#End Region

#Region "Private methods"
    '** *******************************************************
    '**
    '** Name: _rowsListView_ItemCheck
    '**
    '** Abstract: Change the selection
    '**
    '** Input: Row number
    '**        New check value
    '**
    '** Result: No values returned
    '**
    '** Remark:
    ''' <summary>
    ''' Check if enabled.
    ''' </summary>
    ''' <param name="sender"> Not used.</param>
    ''' <param name="e">The row not used.</param>
    Private Sub _rowsListView_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles _rowsListView.ItemCheck
        Try
            ' Programmatic check changes also pass through here, so callers set _rowsListEnabled
            ' to True first; while it is False every change is reverted.
            If Not _rowsListEnabled Then
                ' Cannot change value
                e.NewValue = e.CurrentValue
                Return
            End If

            ' Get the row data and change the selection
            Dim row As RowData = CType(_rowsListView.Items.Item(e.Index).Tag, RowData)
            If e.NewValue = CheckState.Checked Then
                row.Selected = True
            Else
                row.Selected = False
            End If

        Catch ex As Exception
            ' Send to Exception Handler
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
    '** *******************************************************
    '**
    '** Name: _readTypeSelectedRows_CheckedChanged
    '**
    '** Abstract: Change selected row lists
    '**
    '** Input: Type of checked row selection
    '**
    '** Result: No values returned
    '**
    '** Remark:
    ''' <summary>
    ''' Enable or disable the control.
    ''' </summary>
    ''' <param name="sender">The radio button for which value was changed.</param>
    ''' <param name="e">The event not used.</param>
    Private Sub _readTypeSelectedRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _readTypeSelectedRows1.CheckedChanged, _readTypeSelectedRows2.CheckedChanged, _readTypeSelectedRows3.CheckedChanged

        Dim button As RadioButton = CType(sender, RadioButton)
        Dim index As Integer

        ' The old radio in the group gets this event with Checked False, so its selection is saved
        ' from the list in the Else branch below.
        If button.Checked Then
            _readingFormatGroupBox.Enabled = True
            ' Must be True before the loops below; otherwise ItemCheck reverts every check and
            ' row.Selected is not updated.
            _rowsListEnabled = True
            _rowsListView.ForeColor = Control.DefaultForeColor

            ' Remove all selections
            For index = 0 To _rowsListView.Items.Count - 1
                _rowsListView.Items(index).Checked = False
            Next

            ' Get the user defined item
            Dim userDefinedIndexList As List(Of Integer) = Nothing
            If DirectCast(sender, RadioButton) Is _readTypeSelectedRows1 Then
                userDefinedIndexList = _userDefinedRowSelections.Items(0).Selection
            End If
            If (sender Is _readTypeSelectedRows2) Then
                userDefinedIndexList = _userDefinedRowSelections.Items(1).Selection
            End If
            If (sender Is _readTypeSelectedRows3) Then
                userDefinedIndexList = _userDefinedRowSelections.Items(2).Selection
            End If

            ' Stored indexes are zero-based list positions; any index at or past the current row
            ' count is skipped.
            For Each index In userDefinedIndexList
                If index < _rowsListView.Items.Count Then
                    _rowsListView.Items(index).Checked = True
                End If
            Next
        Else
            ' Save selection in tmp
            Dim userDefinedRowItems As New List(Of Integer)

            ' Get the selected rows
            For index = 0 To _rowsListView.Items.Count - 1
                If _rowsListView.Items(index).Checked Then userDefinedRowItems.Add(index)
            Next

            ' Save the user defined item
            If sender Is _readTypeSelectedRows1 Then _userDefinedRowSelections.Items(0).Selection = userDefinedRowItems
            If sender Is _readTypeSelectedRows2 Then _userDefinedRowSelections.Items(1).Selection = userDefinedRowItems
            If sender Is _readTypeSelectedRows3 Then _userDefinedRowSelections.Items(2).Selection = userDefinedRowItems
        End If
    End Sub '_readTypeSelectedRows_CheckedChanged
    '** *******************************************************
    '**
    '** Name: _readType_CheckedChanged
    '**
    '** Abstract: Change selection of all rows
    '**
    '** Input: Type of checked row selection
    '**
    '** Result: No values returned
    '**
    '** Remark:
    '''<summary>
    ''' Change row selection.
    ''' </summary>
    ''' <param name="sender">The radio button clicked.</param>
    ''' <param name="e">The unused event.</param>
    Private Sub _readType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _readTypeAllRows.CheckedChanged, _readTypeIFCrows.CheckedChanged, _readTypeRowsDuringRun.CheckedChanged
        Try
            If _readTypeAllRows.Checked Then
                ' All rows
                _readingFormatGroupBox.Enabled = True
                _rowsListEnabled = True
                ' The list is unlocked only while rows are checked in code, so ItemCheck updates
                ' row.Selected; it is locked and greyed again afterwards.
                For index As Integer = 0 To _rowsListView.Items.Count - 1
                    _rowsListView.Items(index).Checked = True
                Next
                _rowsListEnabled = False
                _rowsListView.ForeColor = SystemColors.GrayText

            ElseIf _readTypeIFCrows.Checked Then
                ' IFC rows
                _readingFormatGroupBox.Enabled = True
                _rowsListEnabled = True
                For index As Integer = 0 To _rowsListView.Items.Count - 1
                    Dim row As RowData = CType(_rowsListView.Items.Item(index).Tag, RowData)
                    ' Rows with FlowCell greater than 0 are checked and all others are cleared, so
                    ' no earlier selection remains.
                    If row.FlowCell > 0 Then
                        _rowsListView.Items(index).Checked = True
                    Else
                        _rowsListView.Items(index).Checked = False
                    End If
                Next
                _rowsListEnabled = False
                _rowsListView.ForeColor = SystemColors.GrayText

            ElseIf _readTypeRowsDuringRun.Checked Then
                ' Rows during run
                _rowsListEnabled = False
                _rowsListView.ForeColor = SystemColors.GrayText
                ' Normalized is forced before the format box is disabled, so the user cannot
                ' switch back to raw in this mode.
                _readNormalizedDipsRadioButton.Checked = True
                _readingFormatGroupBox.Enabled = False
            End If
        Catch ex As Exception
            ' Send to Exception Handler
            ExceptionManager.Instance.ShowDialog(ParentForm, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rename the selection
    ''' </summary>
    ''' <param name="sender">Not used.</param>
    ''' <param name="e">Not used.</param>
    Private Sub _renameButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _renameButton.Click
        ' The dialog gets the same selections object and renames entries in it, so the labels are
        ' read back from it after OK.
        Dim renameDialog As New RenameUserDefinedDialog(_userDefinedRowSelections)
        Dim result As DialogResult = renameDialog.ShowDialog
        renameDialog.Dispose()

        ' The user choose to cancel, so let us do nothing!
        If DialogResult.OK <> result Then Return

        ' We got an existing selection inserted -> update all renamed values
        _readTypeSelectedRows1.Text = _userDefinedRowSelections.Items(0).Name
        _readTypeSelectedRows2.Text = _userDefinedRowSelections.Items(1).Name
        _readTypeSelectedRows3.Text = _userDefinedRowSelections.Items(2).Name
    End Sub

#End Region

#Region "Private variables"
    ''' <summary>
    ''' Starts True so the list is editable until a predefined read type locks it.
    ''' </summary>
    Private _rowsListEnabled As Boolean = True
    Private _dipSettings As DipSettings = Nothing
    Private _userDefinedRowSelections As UserDefinedRowSelections = Nothing
    Private Shared _warningDisplayed As Boolean = False
#End Region

End Class
