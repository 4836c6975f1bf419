' Shows the method settings held by the MethodManager singleton and writes each user edit straight
' back to it. The constructor runs Initialize, which shows or hides panels according to
' MethodManager's use flags, fills the combo boxes with the available values, and then selects the
' stored values and builds the generic-settings grid. The combos must be filled before the stored
' values are matched against their items. _UIUpdateInProgress is raised while controls are filled,
' so the guarded handlers ignore the change events that this raises. Every handler reports
' exceptions through an ExceptionManager dialog owned by the parent form.
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model

Public Class MethodSettingsView

    ''' <summary>
    ''' Starts True so that change events raised during InitializeComponent are not written to
    ''' MethodManager. Only the combo, LostFocus and TextChanged handlers check it; the checkbox,
    ''' Leave and grid handlers always act.
    ''' </summary>
    Private _UIUpdateInProgress As Boolean = True

#Region "Contruction and Destruction"
    ''' <summary>
    ''' Designer controls must exist before Initialize can fill them, so InitializeComponent runs
    ''' first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.Initialize()
        ' From here on, guarded change events count as user edits and are forwarded to
        ' MethodManager.
        _UIUpdateInProgress = False
    End Sub
#End Region

#Region "Initialize"
    Private Sub Initialize()
        ' The detector area stays hidden unless a host sets this property to True, usually after
        ' SetDetectorSelectorControl.
        ShowDetectorSelector = False
        _UIUpdateInProgress = True
        ' Visibility comes first so PopulateControlsWithData can later read the molecule-weight
        ' combo's visibility to choose between combo and label.
        SetVisibleControls()
        PrepareMethodSettingsControls()
        PopulateControlsWithData()
        _UIUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Each optional panel is shown only when MethodManager's matching use flag is set. The
    ''' prepare-run group box is also disabled when hidden, so it cannot take focus.
    ''' </summary>
    Private Sub SetVisibleControls()
        If MethodManager.Instance.useMethodSettingConcentrationUnit Then
            _concentrationUnitPanel.Visible = True
        Else
            _concentrationUnitPanel.Visible = False
        End If
        If MethodManager.Instance.useMethodSettingMoleculeWeightUnit Then
            _moleculeWeightPanel.Visible = True
        Else
            _moleculeWeightPanel.Visible = False
        End If
        If MethodManager.Instance.useMethodSettingBufferChange Then
            _bufferChangePanel.Visible = True
        Else
            _bufferChangePanel.Visible = False
        End If
        If MethodManager.Instance.useMethodSettingTemperatureAfterRun Then
            _temperatureAfterPanel.Visible = True
        Else
            _temperatureAfterPanel.Visible = False
        End If
        If MethodManager.Instance.useMethodSettingDataCollectionRate Then
            _dataCollectionRatePanel.Visible = True
        Else
            _dataCollectionRatePanel.Visible = False
        End If
        If MethodManager.Instance.useMethodSettingRackTemperature Then
            _rackTemperaturePanel.Visible = True
        Else
            _rackTemperaturePanel.Visible = False
        End If
        If MethodManager.Instance.UsePrepareRunProtocol Then
            Me._prepareRunInformationGroupBox.Visible = True
            Me._prepareRunInformationGroupBox.Enabled = True
        Else
            Me._prepareRunInformationGroupBox.Visible = False
            Me._prepareRunInformationGroupBox.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads each enabled combo with the keys of MethodManager's available-value list and
    ''' preselects the first entry. A stored value that is not found later leaves that first entry
    ''' selected.
    ''' </summary>
    Private Sub PrepareMethodSettingsControls()
        Dim list As KeyValueList
        ' Concentration Unit settings
        If MethodManager.Instance.useMethodSettingConcentrationUnit Then
            _concentrationUnitComboBox.Items.Clear()
            list = MethodManager.Instance.GetMethodSettingAvailiableConcentrationUnits
            For i As Integer = 0 To list.Count - 1
                _concentrationUnitComboBox.Items.Add(list.Item(i).Key)
            Next
            ' The unit list must hold at least one entry, because index 0 is selected
            ' unconditionally.
            _concentrationUnitComboBox.SelectedIndex = 0
        End If

        ' Molecule weight settings
        If MethodManager.Instance.useMethodSettingMoleculeWeightUnit Then
            _moleculeWeightComboBox.Items.Clear()
            list = MethodManager.Instance.GetMethodSettingAvailiableMoleculeWeightUnits
            ' A choice is offered only with two or more units. With one unit or none, the whole
            ' panel is hidden and disabled, and the combo's visibility is not set here.
            If list.Count > 1 Then
                For i As Integer = 0 To list.Count - 1
                    _moleculeWeightComboBox.Items.Add(list.Item(i).Key)
                Next
                _moleculeWeightComboBox.SelectedIndex = 0
                _moleculeWeightComboBox.Visible = True
                _molecularWeightUnitLabel.Visible = False
            Else
                ' only one value so no point in a combo
                _moleculeWeightPanel.Visible = False
                _moleculeWeightPanel.Enabled = False
            End If
        End If

        ' Initialize data collection rate if possible
        If MethodManager.Instance.useMethodSettingDataCollectionRate Then
            _dataCollectionRateComboBox.Items.Clear()
            ' Selecting index 0 below requires this list to be non-empty, as with the
            ' concentration units.
            list = MethodManager.Instance.GetMethodSettingsAvailiableDataCollectionRateValues
            For i As Integer = 0 To list.Count - 1
                _dataCollectionRateComboBox.Items.Add(list.Item(i).Key)
            Next
            _dataCollectionRateComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Copies MethodManager's current values into the controls. It runs only while
    ''' _UIUpdateInProgress is True, so the guarded handlers do not echo these assignments back.
    ''' </summary>
    Private Sub PopulateControlsWithData()
        Dim i As Integer
        ' Concentration Unit settings
        If MethodManager.Instance.useMethodSettingConcentrationUnit Then
            ' Linear match by exact string against the item text. For example, with items A, B, C
            ' and a stored B, index 1 is selected. If nothing matches, the index 0 set earlier
            ' stays.
            For i = 0 To _concentrationUnitComboBox.Items.Count - 1
                If CStr(_concentrationUnitComboBox.Items(i)).Equals(MethodManager.Instance.MethodSettingConcentrationUnitValue) Then
                    _concentrationUnitComboBox.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

        ' Molecule weight settings
        If MethodManager.Instance.useMethodSettingMoleculeWeightUnit Then
            ' The combo reads as visible only on the multi-unit path, because Visible also
            ' reflects the hidden parent panel. Otherwise, the single stored unit is shown as
            ' label text.
            If _moleculeWeightComboBox.Visible Then
                For i = 0 To _moleculeWeightComboBox.Items.Count - 1
                    If CStr(_moleculeWeightComboBox.Items(i)).Equals(MethodManager.Instance.MethodSettingMoleculeWeightUnitValue) Then
                        _moleculeWeightComboBox.SelectedIndex = i
                        Exit For
                    End If
                Next
            Else
                _molecularWeightUnitLabel.Text = MethodManager.Instance.MethodSettingMoleculeWeightUnitValue
            End If
        End If

        'Buffer change settings
        If MethodManager.Instance.useMethodSettingBufferChange Then
            _bufferChangeCheckBox.Checked = MethodManager.Instance.MethodSettingBufferChangeValue
        End If

        ' Temperature after run
        If MethodManager.Instance.useMethodSettingTemperatureAfterRun Then
            ' Setting Checked raises the unguarded CheckedChanged handler, which writes the same
            ' flag back to MethodManager and sets the text box the same way as the lines below.
            If MethodManager.Instance.MethodSettingsTemperatureAfterRunUsed Then
                _specifyTemperatureAfterRunCheckBox.Checked = True
                _temperatureAfterTextBox.Text = MethodManager.Instance.MethodSettingTemperatureAfterRunValue.ToString
                _temperatureAfterTextBox.Enabled = True
            Else
                _specifyTemperatureAfterRunCheckBox.Checked = False
                _temperatureAfterTextBox.Text = ""
                _temperatureAfterTextBox.Enabled = False
            End If
        End If

        'Rack temperature 
        If MethodManager.Instance.useMethodSettingRackTemperature Then
            _rackTemperatureTextBox.Text = MethodManager.Instance.MethodSettingsRackTemperature.ToString
            ' If this changes Checked to True, the CheckedChanged handler runs at once, clears the
            ' text just set and disables the box. A varying rack temperature therefore ends with
            ' an empty text box.
            _rackTemperatureVariesCheckBox.Checked = MethodManager.Instance.MethodSettingsRackTemperatureVaries
            If _rackTemperatureVariesCheckBox.Checked Then
                _rackTemperatureTextBox.Enabled = False
            End If
        End If

        ' Data collection rate
        If MethodManager.Instance.useMethodSettingDataCollectionRate Then
            For i = 0 To _dataCollectionRateComboBox.Items.Count - 1
                If CStr(_dataCollectionRateComboBox.Items(i)).Equals(MethodManager.Instance.MethodSettingDataCollectionRate) Then
                    _dataCollectionRateComboBox.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

        ' Generic method settings
        InitializeGenericMethodSettingGrid(MethodManager.Instance.GenericMethodSettings)

        ' Prepare run information
        Me._prepareRunInformationTextBox.Text = MethodManager.Instance.PrepareRunInformation
    End Sub

    ''' <summary>
    ''' Builds a two-column grid: a read-only name column and an editable value column. The setting
    ''' key is stored in each value cell's Tag. A Nothing list hides the whole group box after the
    ''' base styles are created.
    ''' </summary>
    Private Sub InitializeGenericMethodSettingGrid(ByVal settings As KeyValueList)
        Dim g As GridControl = _genericSettingsGridControl
        Dim gw As New GridWrapper(g)
        With gw
            ' StaticCell is a read-only, disabled style for the name column, so only the EditCell
            ' column accepts input.
            .CreateBaseStyle("StaticCell")
            .SetBaseStyleBackColor("StaticCell", Color.White)
            .SetBaseStyleTextColor("StaticCell", Color.Black)
            .SetBaseStyleAutosize("StaticCell", True)
            .SetBaseStyleWrapText("StaticCell", False)
            .SetBaseStyleReadOnly("StaticCell", True)
            .SetBaseStyleEnabled("StaticCell", False)
            .SetBaseStyleCellBorders("StaticCell", CType(7, GridBorderStyle))

            .CreateBaseStyle("EditCell")
            .SetBaseStyleCellType("EditCell", GridCellType.textBoxCell)
            .SetBaseStyleEnabled("EditCell", True)
            .SetBaseStyleCellBorders("EditCell", CType(7, GridBorderStyle))
        End With
        g.BorderStyle = BorderStyle.Fixed3D

        If settings Is Nothing Then
            _genericSettingsGroupBox.Enabled = False
            _genericSettingsGroupBox.Visible = False
            ' Returning here skips the row setup below, which would fail on a Nothing list.
            Return
        Else
            gw.DisableDragNDrop()
            gw.RemoveYellowishColorToneInHeaders()
            gw.ForceTextOnlyPasteWhenCopyingMultipleCells()
            gw.ColumnsResizeEnableAutoResizeOnDoubleClick = True
            gw.ColumnsResizePreventZeroSizeColumns = True
            gw.FreezeHeaderRows()
            gw.SetBackgroundColor(Color.White)
            gw.SetEnterKeyBehaviour(CType(3, Syncfusion.Windows.Forms.Grid.GridDirectionType))
        End If

        gw.BeginUpdate()
        ' Row 0 is the header row, so settings occupy rows 1 through settings.Count. Column 0 is
        ' the row header and is hidden.
        g.RowCount = settings.Count
        g.ColCount = 2
        g.HideCols(0) = True
        g.ColStyles(1).BaseStyle = "StaticCell"
        g.ColStyles(2).BaseStyle = "EditCell"

        'headers
        g(0, 1).Text = "Position"
        g(0, 2).Text = "Name"

        Dim settingKey As String
        Dim settingValue As GenericSetting
        Dim de As DictionaryEntry
        For i As Integer = 0 To settings.Count - 1
            'must be done this way because this KeyValueLst is a special class inhibiting the use
            'of enumerators 
            de = settings.Item(i)
            ' List entries are read by index as DictionaryEntry pairs: the key goes into the Tag,
            ' and the GenericSetting supplies the name and the value.
            settingKey = CStr(de.Key)
            settingValue = CType(de.Value, GenericSetting)
            g(i + 1, 1).Text = settingValue.Name
            g(i + 1, 2).Tag = settingKey ' hide setting key value in a tag so it can be recuperated on changes
            g(i + 1, 2).Text = settingValue.Value
        Next
        ' The autosize pass runs first, and then the two fixed widths below override it.
        gw.ResizeColumnsToFitContents(0, 0, g.RowCount, g.ColCount, True, True)
        g.ColWidths.SetSize(1, 60)
        ' The value column fills the remaining client width. For example, a 300-pixel grid with a
        ' 17-pixel scrollbar gives 300 - 60 - 17 - 4 = 219.
        g.ColWidths.SetSize(2, g.Width - g.ColWidths(1) - SystemInformation.VerticalScrollBarWidth() - 4)
        ' With WantTabKey off, Tab moves focus out of the grid instead of between cells.
        g.WantTabKey = False        'http://www.syncfusion.com/kb/default.asp?kbid=1297
        ' Focus starts on the first setting's name cell. EndUpdate then repaints once with all
        ' changes applied.
        g.CurrentCell.MoveTo(1, 1)
        gw.EndUpdate(True)
    End Sub

#End Region

#Region "Control Event Handlers"
    ''' <summary>
    ''' Visible and Enabled are kept equal, so a hidden detector area cannot receive input. The
    ''' getter reads Visible only.
    ''' </summary>
    Public Property ShowDetectorSelector() As Boolean
        Get
            Return _detectionSettingsPanel.Visible
        End Get
        Set(ByVal Value As Boolean)
            _detectionSettingsPanel.Visible = Value
            _detectionSettingsPanel.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Replaces any hosted control with the given one, sizes the panel to its height and docks it
    ''' to fill. The panel's visibility is not changed here.
    ''' </summary>
    Public Sub SetDetectorSelectorControl(ByVal detectionSelectorControl As Control)
        _detectionSettingsPanel.Controls.Clear()
        _detectionSettingsPanel.Height = detectionSelectorControl.Height
        detectionSelectorControl.Parent = _detectionSettingsPanel
        detectionSelectorControl.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' The combo items are plain strings, so SelectedItem converts directly to the stored unit
    ''' value.
    ''' </summary>
    Private Sub _concentrationUnitComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _concentrationUnitComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingConcentrationUnitValue = CStr(Me._concentrationUnitComboBox.SelectedItem)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _dataCollectionRateComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dataCollectionRateComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingDataCollectionRate = CStr(Me._dataCollectionRateComboBox.SelectedItem)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _moleculeWeightComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _moleculeWeightComboBox.SelectedIndexChanged
        Try
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingMoleculeWeightUnitValue = CStr(Me._moleculeWeightComboBox.SelectedItem)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the text on focus loss. Text that CInt cannot convert, including an empty box, raises
    ''' an exception that is shown in the error dialog; the stored value is then left unchanged.
    ''' </summary>
    Private Sub _rackTemperatureTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rackTemperatureTextBox.LostFocus
        Try
            If Not _UIUpdateInProgress Then
                MethodManager.Instance.MethodSettingsRackTemperature = CInt(Me._rackTemperatureTextBox.Text)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unguarded, so any text, including empty text, is stored when focus leaves the box.
    ''' </summary>
    Private Sub _notebookTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _prepareRunInformationTextBox.Leave
        Try
            MethodManager.Instance.PrepareRunInformation = Me._prepareRunInformationTextBox.Text
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restricts both temperature boxes to the digits 0-9, so minus signs and decimal points cannot
    ''' be typed. A paste is allowed through only when every character of the clipboard text is a
    ''' digit.
    ''' </summary>
    Private Sub NumericTextBoxes_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _temperatureAfterTextBox.KeyPress, _rackTemperatureTextBox.KeyPress
        ' This handler only lets the numeric characters through.  Used for text box
        ' controls that need to contain only numeric data.
        Dim NumberSet As String = "0123456789"
        'If it's a paste, check the whole string
        Try
            ' Ctrl+V arrives as character 22. The clipboard text is checked here, and the text box
            ' itself performs the paste when it is allowed.
            If e.KeyChar = Microsoft.VisualBasic.ChrW(22) Then
                Dim sPaste As String = CStr(Clipboard.GetDataObject.GetData(DataFormats.Text))
                ' The clipboard holds no text, so the paste is blocked.
                If sPaste Is Nothing Then
                    e.Handled = True
                    Beep()
                    Exit Sub
                End If
                For i As Integer = 0 To sPaste.Length() - 1
                    If NumberSet.IndexOf(sPaste.Substring(i, 1)) = -1 Then
                        e.Handled = True
                        Beep()
                        Exit Sub
                    End If
                Next
                'Cut / Copy
            ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(3) Or e.KeyChar = Microsoft.VisualBasic.ChrW(24) Then
                Exit Sub
                'Backspace, tab
            ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Back) Or e.KeyChar = vbTab Then
                Exit Sub
                'Not a paste or copy/cut - just a single character
            Else
                ' Any other single character must be a digit, or it is swallowed with a beep.
                If NumberSet.IndexOf(e.KeyChar) = -1 Then
                    e.Handled = True
                    Beep()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the setting through the key stored in the edited cell's Tag. It then writes the cell
    ''' text into that GenericSetting object inside MethodManager's list, so the model is updated in
    ''' place.
    ''' </summary>
    Private Sub _genericSettingsGridControl_CurrentCellEditingComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles _genericSettingsGridControl.CurrentCellEditingComplete
        Dim g As GridControl = _genericSettingsGridControl
        Try
            Dim settings As KeyValueList = MethodManager.Instance.GenericMethodSettings
            Dim settingKey As String
            Dim setting As Object
            settingKey = CStr(g(g.CurrentCell.RowIndex, g.CurrentCell.ColIndex).Tag)
            setting = settings.ItemValue(settingKey)
            CType(setting, GenericSetting).Value = g(g.CurrentCell.RowIndex, g.CurrentCell.ColIndex).Text
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unguarded, so it also runs when PopulateControlsWithData sets Checked. Clearing the text
    ''' raises TextChanged with empty text, which stores nothing. Unchecking restores the stored
    ''' rack temperature.
    ''' </summary>
    Private Sub _rackTemperatureVariesCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rackTemperatureVariesCheckBox.CheckedChanged
        Try
            MethodManager.Instance.MethodSettingsRackTemperatureVaries = Me._rackTemperatureVariesCheckBox.Checked
            If _rackTemperatureVariesCheckBox.Checked Then
                _rackTemperatureTextBox.Enabled = False
                _rackTemperatureTextBox.Text = ""
            Else
                _rackTemperatureTextBox.Enabled = True
                _rackTemperatureTextBox.Text = MethodManager.Instance.MethodSettingsRackTemperature.ToString
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the text raises TextChanged with empty text, so the stored after-run value is kept
    ''' while the option is off and is shown again when it is re-checked.
    ''' </summary>
    Private Sub _specifyTemperatureAfterRunCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _specifyTemperatureAfterRunCheckBox.CheckedChanged
        Try
            MethodManager.Instance.MethodSettingsTemperatureAfterRunUsed = Me._specifyTemperatureAfterRunCheckBox.Checked
            If _specifyTemperatureAfterRunCheckBox.Checked Then
                _temperatureAfterTextBox.Enabled = True
                _temperatureAfterTextBox.Text = MethodManager.Instance.MethodSettingTemperatureAfterRunValue.ToString
            Else
                _temperatureAfterTextBox.Enabled = False
                _temperatureAfterTextBox.Text = ""
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _genericSettingsGridControl_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _genericSettingsGridControl.CurrentCellKeyDown
        Dim gc As GridControl = _genericSettingsGridControl
        Try
            ' Enter on the last data row moves the current cell to row 0 of the same column,
            ' instead of moving past the end of the grid.
            If e.KeyCode = Keys.Enter And gc.CurrentCell.RowIndex = gc.RowCount Then
                gc.CurrentCell.MoveTo(0, gc.CurrentCell.ColIndex)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maximum number of characters accepted in a generic-setting value cell.
    ''' </summary>
    Private Const _MAX_STRING_LENGHT As Integer = 30
    Private Sub _genericSettingsGridControl_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _genericSettingsGridControl.CurrentCellKeyPress
        Try
            ' At 30 characters or more, the key is swallowed. Text that is already longer is cut
            ' to its first 30 characters. For example, a 32-character value becomes 30 characters,
            ' and the typed key is dropped.
            If _genericSettingsGridControl.CurrentCell.Renderer.ControlText.Length >= _MAX_STRING_LENGHT Then
                If _genericSettingsGridControl.CurrentCell.Renderer.ControlText.Length > _MAX_STRING_LENGHT Then
                    _genericSettingsGridControl.CurrentCell.Renderer.ControlText = _genericSettingsGridControl.CurrentCell.Renderer.ControlText.Substring(0, _MAX_STRING_LENGHT)
                End If
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the value on every keystroke, so typing 2 and then 5 writes 2 and then 25. Empty text
    ''' writes nothing. Text that is not a valid integer is replaced by the stored value, and that
    ''' replacement raises this handler again with valid text.
    ''' </summary>
    Private Sub _rackTemperatureTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rackTemperatureTextBox.TextChanged
        Try
            If Not _UIUpdateInProgress Then
                Try
                    If _rackTemperatureTextBox.Text.Length > 0 Then
                        Dim value As Integer
                        value = CInt(Me._rackTemperatureTextBox.Text)
                        MethodManager.Instance.MethodSettingsRackTemperature = value
                    End If
                Catch excpt As Exception
                    _rackTemperatureTextBox.Text = MethodManager.Instance.MethodSettingsRackTemperature
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same per-keystroke update as the rack temperature. Empty text, as left when the after-run
    ''' option is unchecked, keeps the previously stored value.
    ''' </summary>
    Private Sub _temperatureAfterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _temperatureAfterTextBox.TextChanged
        Try
            If Not _UIUpdateInProgress Then
                Try
                    If _temperatureAfterTextBox.Text.Length > 0 Then
                        Dim value As Integer
                        value = CInt(_temperatureAfterTextBox.Text)
                        MethodManager.Instance.MethodSettingTemperatureAfterRunValue = value
                    End If
                Catch excpt As Exception
                    _temperatureAfterTextBox.Text = MethodManager.Instance.MethodSettingTemperatureAfterRunValue
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

End Class
