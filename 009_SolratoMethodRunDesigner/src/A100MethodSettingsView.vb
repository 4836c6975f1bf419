' Shows and edits the method settings held by the MethodManager singleton. The constructor runs
' three steps in order: it shows or hides panels according to the manager's feature flags, fills
' the combo boxes with the available values, and then selects the stored values and builds the
' generic-settings grid. User edits go back to the manager through combo selection changes, text
' box Leave events and grid edit completion. The combo and temperature handlers write nothing
' while _UIUpdateInProgress is True, so setting selections during setup is not echoed back. The
' handlers show any exception in an ExceptionManager dialog owned by the parent form.
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports Solrato.ExceptionManagement

Public Class A100MethodSettingsView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Starts True so that change events raised while InitializeComponent and Initialize set
    ''' control values are ignored; the constructor clears it only after setup has finished.
    ''' </summary>
    Private _UIUpdateInProgress As Boolean = True
    ''' <summary>
    ''' Maximum number of characters a generic-setting value cell may hold; the grid's
    ''' CurrentCellKeyPress handler enforces it.
    ''' </summary>
    Private Const _MAX_STRING_LENGHT As Integer = 30

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Initialize()
        _UIUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' The order matters: the combo boxes must be filled by PrepareMethodSettingsControls before
    ''' PopulateControlsWithData can search them for the stored values.
    ''' </summary>
    Private Sub Initialize()
        _UIUpdateInProgress = True
        SetVisibleControls()
        PrepareMethodSettingsControls()
        PopulateControlsWithData()
        _UIUpdateInProgress = False

    End Sub

    Private Sub SetVisibleControls()

        If MethodManager.Instance.useMethodSettingConcentrationUnit Then
            _concentrationUnitPanel.Visible = True
        Else
            _concentrationUnitPanel.Visible = False
        End If

        If MethodManager.Instance.useMethodSettingTemperatureAfterRun Then
            _temperatureAfterPanel.Visible = True
        Else
            _temperatureAfterPanel.Visible = False
        End If

        ' When the prepare-run protocol is unused, the group box is both hidden and disabled, but
        ' PopulateControlsWithData still copies PrepareRunInformation into its text box.
        If MethodManager.Instance.UsePrepareRunProtocol Then
            _prepareRunInformationGroupBox.Visible = True
            _prepareRunInformationGroupBox.Enabled = True
        Else
            _prepareRunInformationGroupBox.Visible = False
            _prepareRunInformationGroupBox.Enabled = False
        End If

    End Sub

    Private Sub PrepareMethodSettingsControls()

        ' Combo items are the keys of the manager's KeyValueList, and the stored setting is later
        ' matched against these keys.
        If MethodManager.Instance.useMethodSettingConcentrationUnit Then

            _concentrationUnitComboBox.Items.Clear()
            Dim valueList As KeyValueList = MethodManager.Instance.GetMethodSettingAvailiableConcentrationUnits
            For i As Integer = 0 To valueList.Count - 1
                _concentrationUnitComboBox.Items.Add(valueList.Item(i).Key)
            Next

            ' Selects the first entry as a default; on an empty list this assignment throws
            ' ArgumentOutOfRangeException out of the constructor. Because the guard flag is still
            ' True, this default is not written to the manager.
            _concentrationUnitComboBox.SelectedIndex = 0

        End If

        If MethodManager.Instance.useMethodSettingSampleRackName Then

            _sampleRackNameComboBox.Items.Clear()
            Dim valueList As KeyValueList = MethodManager.Instance.GetMethodSettingAvailiableSampleRackNames
            For i As Integer = 0 To valueList.Count - 1
                _sampleRackNameComboBox.Items.Add(valueList.Item(i).Key)
            Next

            _sampleRackNameComboBox.SelectedIndex = 0

        End If

    End Sub

    ''' <summary>
    ''' The combo matches use case-sensitive String.Equals. If the stored value is "mg/L" and the
    ''' items are "mM" and "mg/L", index 1 is selected. If nothing matches, index 0 from
    ''' PrepareMethodSettingsControls stays shown and the manager's value is left unchanged.
    ''' </summary>
    Private Sub PopulateControlsWithData()

        If MethodManager.Instance.useMethodSettingConcentrationUnit Then

            For i As Integer = 0 To _concentrationUnitComboBox.Items.Count - 1
                If CType(_concentrationUnitComboBox.Items(i), String).Equals(MethodManager.Instance.MethodSettingConcentrationUnitValue) Then
                    _concentrationUnitComboBox.SelectedIndex = i
                    Exit For
                End If
            Next

        End If

        If MethodManager.Instance.useMethodSettingSampleRackName Then

            For i As Integer = 0 To _sampleRackNameComboBox.Items.Count - 1
                If CType(_sampleRackNameComboBox.Items(i), String).Equals(MethodManager.Instance.MethodSettingSampleRackName) Then
                    _sampleRackNameComboBox.SelectedIndex = i
                    Exit For
                End If
            Next

        End If

        If MethodManager.Instance.useMethodSettingTemperatureAfterRun Then
            ' The temperature is shown as an integer string; _temperatureAfterTextBox_Leave parses
            ' it back with CInt.
            _temperatureAfterTextBox.Text = MethodManager.Instance.MethodSettingTemperatureAfterRunValue.ToString
        End If

        ' A Nothing list hides and disables the whole generic-settings group instead of building
        ' the grid.
        InitializeGenericMethodSettingGrid(MethodManager.Instance.GenericMethodSettings)

        _prepareRunInformationTextBox.Text = MethodManager.Instance.PrepareRunInformation

    End Sub

    ''' <summary>
    ''' Layout: row 0 holds the headers, column 0 is hidden, column 1 holds the name, column 2 holds
    ''' the editable value and column 3 the description. List entry i goes to row i + 1, so three
    ''' settings give RowCount 3 with data in rows 1 to 3.
    ''' </summary>
    Private Sub InitializeGenericMethodSettingGrid(ByVal settings As KeyValueList)

        Dim grid As Syncfusion.Windows.Forms.Grid.GridControl = _genericSettingsGridControl
        Dim wrapper As New GridWrapper(grid)

        With wrapper

            ' Both base styles are created before the Nothing check, so they exist even when the
            ' grid ends up hidden.
            .CreateBaseStyle("StaticCell")
            .SetBaseStyleBackColor("StaticCell", Color.White)
            .SetBaseStyleTextColor("StaticCell", Color.Black)
            .SetBaseStyleAutosize("StaticCell", True)
            .SetBaseStyleWrapText("StaticCell", False)
            .SetBaseStyleReadOnly("StaticCell", True)
            .SetBaseStyleEnabled("StaticCell", False)

            .SetBaseStyleCellBorders("StaticCell", Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)

            .CreateBaseStyle("EditCell")
            .SetBaseStyleCellType("EditCell", GridCellType.textBoxCell)
            .SetBaseStyleEnabled("EditCell", True)
            .SetBaseStyleCellBorders("EditCell", CType(6, Syncfusion.Windows.Forms.Grid.GridBorderStyle))

            ' Returning here happens before BeginUpdate, so there is no EndUpdate to pair with it.
            If settings Is Nothing Then

                _genericSettingsGroupBox.Enabled = False
                _genericSettingsGroupBox.Visible = False
                Return

            End If

            .DisableDragNDrop()
            .RemoveYellowishColorToneInHeaders()
            .ForceTextOnlyPasteWhenCopyingMultipleCells()
            .ColumnsResizeEnableAutoResizeOnDoubleClick = True
            .ColumnsResizePreventZeroSizeColumns = True
            .FreezeHeaderRows()
            .SetBackgroundColor(Color.White)
            .SetEnterKeyBehaviour(Syncfusion.Windows.Forms.Grid.GridDirectionType.Right)

            grid.Model.Options.WrapCellBehavior = Syncfusion.Windows.Forms.Grid.GridWrapCellBehavior.WrapGrid
            grid.BorderStyle = BorderStyle.Fixed3D

            .BeginUpdate()

            grid.RowCount = settings.Count
            grid.ColCount = 3

            grid.HideCols(0) = True

            ' Only the value column uses the editable style; the name and description columns are
            ' read-only and disabled.
            grid.ColStyles(1).BaseStyle = "StaticCell"
            grid.ColStyles(2).BaseStyle = "EditCell"
            grid.ColStyles(3).BaseStyle = "StaticCell"

            'Fill in the grid Header rows.
            grid(0, 1).Text = "Setting"
            grid(0, 2).Text = "Value"
            grid(0, 3).Text = "Description"

            Dim genSetting As GenericSetting

            For i As Integer = 0 To settings.Count - 1

                Dim entry As DictionaryEntry = settings.Item(i)
                Dim key As String = CType(entry.Key, String)
                genSetting = CType(entry.Value, GenericSetting)

                grid(i + 1, 1).Text = genSetting.Name
                ' The Tag stores the list key, not the displayed Name; the edit-complete handler
                ' uses it to find the GenericSetting to update.
                grid(i + 1, 2).Tag = key
                grid(i + 1, 2).Text = genSetting.Value
                grid(i + 1, 3).Text = genSetting.Description

            Next

            ' Fits all columns to the text just filled in, including the header row.
            .ResizeColumnsToFitContents(0, 0, grid.RowCount, grid.ColCount, True, True)

            ' After fitting, the value column is widened by a further 100 so longer values can be
            ' typed than those currently shown.
            grid.ColWidths.SetSize(2, grid.ColWidths.GetSize(2) + 100)

            .EndUpdate(True)

        End With


    End Sub

    Private Sub _concentrationUnitComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _concentrationUnitComboBox.SelectedIndexChanged
        Try
            ' Skipped during setup so that assigning SelectedIndex in the constructor does not
            ' overwrite the manager's value.
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingConcentrationUnitValue = CType(_concentrationUnitComboBox.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _sampleRackNameComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _sampleRackNameComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingSampleRackName = CType(_sampleRackNameComboBox.SelectedItem, String)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _temperatureAfterTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _temperatureAfterTextBox.Leave
        Try
            If Not _UIUpdateInProgress Then
                ' CInt throws on empty text or on a digit string too large for Integer. The
                ' exception is shown in the dialog and the manager keeps its previous value.
                MethodManager.Instance.MethodSettingTemperatureAfterRunValue = CInt(_temperatureAfterTextBox.Text)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers this one has no guard-flag check, so it writes the text every time
    ''' the box loses focus.
    ''' </summary>
    Private Sub _notebookTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _prepareRunInformationTextBox.Leave
        Try
            MethodManager.Instance.PrepareRunInformation = _prepareRunInformationTextBox.Text
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    'Allows only numeric and backspace keys to be entered in the TextBoxes.
    Private Sub NumericTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _temperatureAfterTextBox.KeyPress
        ' Only digits can be typed, so a minus sign or decimal point is rejected and negative or
        ' fractional temperatures cannot be entered.
        Try

            Dim allowedKeysStr As String = "0123456789"

            ' For Ctrl+V the whole clipboard text must be digits. Pasting "12a" is blocked with a
            ' beep, and so is a clipboard holding no text, because GetData then returns Nothing.
            If e.KeyChar = Chr(22) Then ' Let CTRL+V pass

                Dim clipboardData As String
                Dim textToPaste As String

                Dim iData As IDataObject = Clipboard.GetDataObject
                clipboardData = iData.GetData(DataFormats.Text)

                textToPaste = clipboardData
                If textToPaste Is Nothing Then
                    e.Handled = True
                    Beep()
                    Exit Sub
                End If

                For i As Integer = 0 To textToPaste.Length - 1
                    If allowedKeysStr.IndexOf(textToPaste.Substring(i, 1)) = -1 Then
                        e.Handled = True
                        Beep()
                        Exit Sub
                    End If
                Next

            Else

                ' Ctrl+C, Ctrl+X, backspace and tab fall through unhandled; any other character
                ' that is not a digit is suppressed and beeps.
                If e.KeyChar = ChrW(3) Or e.KeyChar = ChrW(24) Then ' Let CTRL C/X pass
                ElseIf e.KeyChar = ChrW(Keys.Back) Or e.KeyChar = vbTab Then ' Let backspace & tab keys pass
                ElseIf allowedKeysStr.IndexOf(e.KeyChar) = -1 Then ' Is the char not in the allowedKeysStr
                    e.Handled = True
                    Beep()
                End If

            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only column 2 cells carry a Tag, and they are the only editable cells. The key read from the
    ''' Tag is used to look up the GenericSetting in the manager's list, whose Value is then set to
    ''' the edited text.
    ''' </summary>
    Private Sub _genericSettingsGridControl_CurrentCellEditingComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _genericSettingsGridControl.CurrentCellEditingComplete

        With _genericSettingsGridControl
            Try

                Dim methodSettingName As String
                Dim settings As KeyValueList = MethodManager.Instance.GenericMethodSettings

                methodSettingName = CType(.Item(.CurrentCell.RowIndex(), .CurrentCell.ColIndex).Tag, String)
                CType(settings.ItemValue(methodSettingName), GenericSetting).Value = .Item(.CurrentCell.RowIndex(), .CurrentCell.ColIndex).Text

            Catch ex As Exception
                ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
            End Try
        End With
    End Sub

    Private Sub _genericSettingsGridControl_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _genericSettingsGridControl.CurrentCellKeyDown
        With _genericSettingsGridControl
            Try
                ' Data rows run from 1 to RowCount, so RowIndex = RowCount means the last row.
                ' There Enter moves the current cell back to row 0 in the same column instead of
                ' past the end.
                If (e.KeyCode = Keys.Enter And .CurrentCell.RowIndex = .RowCount) Then
                    .CurrentCell.MoveTo(0, .CurrentCell.ColIndex)
                End If
            Catch ex As Exception
                ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
            End Try
        End With

    End Sub

    Private Sub _genericSettingsGridControl_CurrentCellKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _genericSettingsGridControl.CurrentCellKeyPress
        Try
            ' The check sees the text before the pressed key is added. At 29 characters one more
            ' keystroke is allowed, reaching 30, and later keystrokes are dropped.
            If _genericSettingsGridControl.CurrentCell.Renderer.ControlText.Length >= _MAX_STRING_LENGHT Then
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

End Class
