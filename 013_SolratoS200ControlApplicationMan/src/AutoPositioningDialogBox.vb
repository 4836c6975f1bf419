' Shows a method's position regions in a grid so the user can reorder them and edit their
' automatic-positioning settings, then hands them on for positioning. The constructor clones each
' region that has at least one position variable into _localRegions, and snapshots that list in
' _originalRegionsOrder. Each grid row keeps its clone in the Tag of hidden column 0, so the grid
' event handlers write user edits straight into those clones. IsDirty compares the clones with the
' snapshot and with the method's regions to decide whether Apply is enabled. Apply and OK raise
' ApplyAutoPositioning with the clones and show any vial mapping issues the handler returns.
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.Framework
Imports Syncfusion.Windows.Forms.Grid

Friend Class AutoPositioningDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region " Fields "

    ''' <summary>
    ''' Grid column indexes. Row 0 holds the captions and column 0 is hidden; it only carries the
    ''' region object for each row.
    ''' </summary>
    Const _REGION_GRID_NAME_COLUMN As Integer = 1
    Const _REGION_GRID_COLOR_COLUMN As Integer = 2
    Const _REGION_GRID_FILLORDER_COLUMN As Integer = 3
    Const _REGION_GRID_ANCHOR_COLUMN As Integer = 4
    Const _REGION_GRID_RACK_COLUMN As Integer = 5
    Const _REGION_GRID_VIAL_COLUMN As Integer = 6
    Const _REGION_GRID_POOLING_COLUMN As Integer = 7
    Const _REGION_GRID_SORTBY1_COLUMN As Integer = 8
    Const _REGION_GRID_SORTBY2_COLUMN As Integer = 9

    ''' <summary>
    ''' ColCount does not count the header column, so 9 gives indexes 0 through 9: the hidden column
    ''' plus the nine data columns.
    ''' </summary>
    Const _MAX_COLUMNS As Integer = 9

    ''' <summary>
    ''' Working copies edited by the dialog. Each row's column 0 Tag points at one of these, and row
    ''' N shows item N-1.
    ''' </summary>
    Private _localRegions As MDLMethodPositionRegionList
    ''' <summary>
    ''' IsDirty compares these entries to _localRegions by reference, so moving a region up or down
    ''' counts as a change until the next apply takes a new snapshot.
    ''' </summary>
    Private _originalRegionsOrder As MDLMethodPositionRegionList
    Private _mdlMethod As MDLMethod
    Private _wizardService As WizardService

    ''' <summary>
    ''' Starts at -1 so the first activation of any data row raises RegionSelected.
    ''' </summary>
    Private _lastRowIndex As Integer = -1

    Private _colorListBox As ColorListBox

    ''' <summary>
    ''' These maps turn each enum value into its display string for the combo columns, and turn the
    ''' chosen string back into the value when an edit completes.
    ''' </summary>
    Private _fillOrderMap As New EnumToResourceMap(GetType(FillOrder))
    Private _anchorPositionMap As New EnumToResourceMap(GetType(AnchorPosition))
    Private _useVialSizeMap As New EnumToResourceMap(GetType(UseVialSize))
    Private _regionRackTypeMap As New EnumToResourceMap(GetType(RegionRackType))
    Private _positionPoolingMap As New EnumToResourceMap(GetType(PositionPooling))

    ''' <summary>
    ''' The suffixes are appended to property names to build the sort choices, and
    ''' CurrentCellEditingComplete strips them off again, so both places must use these same fields.
    ''' </summary>
    Private _ascendingSuffix As String = StringTable.GetString(StringResourceId.AscendingSuffix)
    Private _descendingSuffix As String = StringTable.GetString(StringResourceId.DescendingSuffix)
    Private _none As String = StringTable.GetString(StringResourceId.NoneRackName)

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Regions are copied before InitializeComponent, but the grid can only be set up after it,
    ''' because _grid is created there. UpdateButtons runs last because it reads the grid's current
    ''' cell.
    ''' </summary>
    Friend Sub New(ByVal mdlMethod As MDLMethod, ByVal wizardService As WizardService)
        MyBase.New()

        _mdlMethod = mdlMethod

        _wizardService = wizardService

        ' Copy the regions into a temporary ordered list.  This list can then
        ' be modified by the dialog and then saved back into the MDLMethodPositionRegion
        ' if the user clicks ok
        '
        _localRegions = New MDLMethodPositionRegionList
        ' Only the regions that are already defined are shown in the dialog because we need them to have a text that can be shown
        Dim region As MDLMethodPositionRegion
        For Each region In mdlMethod.Regions
            ' Regions with no position variables are skipped, so the grid can hold fewer rows than
            ' the method has regions.
            If region.PositionVariables.Count > 0 Then
                _localRegions.Add(region.Clone)
            End If
        Next
        ' This snapshot is the baseline that IsDirty uses to detect reordering.
        _originalRegionsOrder = _localRegions.Clone()

        InitializeComponent()

        InitializeRegionGrid()
        FillGridWithRegions()

        UpdateButtons()
        MyBase.Icon = ControlSoftware.MainForm.Icon
    End Sub

    ''' <summary>
    ''' Builds only the designer controls; the region lists, grid columns and services stay unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

#Region " Initialization Code "

    Private Sub InitializeRegionGrid()
        _colorListBox = New ColorListBox()

        'Setup _colorlistBox
        'Create a color collection of the known web colors, excluding the colors that are too light.
        Dim newColor As Drawing.Color
        With _colorListBox.Items
            For Each color As Drawing.KnownColor In [Enum].GetValues(GetType(Drawing.KnownColor))
                ' Skips the enum values before AliceBlue, which include Transparent and the system
                ' colors.
                If color >= Drawing.KnownColor.AliceBlue Then
                    newColor = Drawing.Color.FromKnownColor(color)
                    ' A color is kept if any channel is below 240. White (255,255,255) and
                    ' AliceBlue (240,248,255) are dropped, while Navy (0,0,128) is kept.
                    If newColor.R < 240 OrElse newColor.G < 240 OrElse newColor.B < 240 Then
                        .Add(newColor)
                    End If
                End If
            Next
        End With

        With _grid
            ' Freezes the leading columns so the region name stays in view while the other columns
            ' scroll horizontally.
            .Cols.FrozenCount = 2
            .ReadOnly = False
            .RowCount = 0
            .ColCount = _MAX_COLUMNS

            .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            ' Tab, Enter and Escape are left to the form instead of being used for grid navigation
            ' or editing.
            .WantTabKey = False
            .WantEnterKey = False
            .WantEscapeKey = False

            ' setup the color list box
            .CellModels.Add("ColorDropDown", _
                            New ColorDropDownCellModel(.Model, _colorListBox))

            ' set the captions of column header
            .BaseStylesMap("Column Header").StyleInfo.TextAlign = Syncfusion.Windows.Forms.Grid.GridTextAlign.Left
            .BaseStylesMap("Column Header").StyleInfo.ReadOnly = True
            .BaseStylesMap("Header").StyleInfo.ReadOnly = True
            .BaseStylesMap("Header").StyleInfo.WrapText = False

            ' Column 0 stays hidden because it exists only to carry each row's region in its Tag.
            .Cols.Hidden(0) = True
            'first column is rown header

            Me._grid.Item(0, _REGION_GRID_NAME_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnRegion)
            Me._grid.Item(0, _REGION_GRID_COLOR_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnColor)
            Me._grid.Item(0, _REGION_GRID_FILLORDER_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnOrientation)
            Me._grid.Item(0, _REGION_GRID_ANCHOR_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnAnchor)
            Me._grid.Item(0, _REGION_GRID_RACK_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnRack)
            Me._grid.Item(0, _REGION_GRID_VIAL_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnVialSize)
            Me._grid.Item(0, _REGION_GRID_POOLING_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnPooling)
            Me._grid.Item(0, _REGION_GRID_SORTBY1_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnFirstSortBy)
            Me._grid.Item(0, _REGION_GRID_SORTBY2_COLUMN).Text = StringTable.GetString(StringResourceId.AutoPosColumnThenSortBy)


            ' set first col static
            .ColStyles(_REGION_GRID_NAME_COLUMN).CellType = "Static"

            'column with color: Set celltype = ColorDropDown and DropDownStyle = Exclusive (the user can only pick from the list)
            With .ColStyles(_REGION_GRID_COLOR_COLUMN)
                .CellType = "ColorDropDown"
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With

            ' set fillorder to comboBox
            With .ColStyles(_REGION_GRID_FILLORDER_COLUMN)
                .CellType = "ComboBox"
                .ChoiceList = _fillOrderMap.ResourceStringList
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With

            'RegionRackSize
            With .ColStyles(_REGION_GRID_RACK_COLUMN)
                .CellType = "ComboBox"
                .ChoiceList = _regionRackTypeMap.ResourceStringList
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With

            'Vial Size
            With .ColStyles(_REGION_GRID_VIAL_COLUMN)
                .CellType = "ComboBox"
                .ChoiceList = _useVialSizeMap.ResourceStringList
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With


            ' set the pooling
            With .ColStyles(_REGION_GRID_POOLING_COLUMN)
                .CellType = "ComboBox"
                .ChoiceList = _positionPoolingMap.ResourceStringList
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With

            ' set Anchor to comboBox
            With .ColStyles(_REGION_GRID_ANCHOR_COLUMN)
                .CellType = "ComboBox"
                .ChoiceList = _anchorPositionMap.ResourceStringList
                .DropDownStyle = Syncfusion.Windows.Forms.Grid.GridDropDownStyle.Exclusive
            End With


            ' Clipboard, drag selection and OLE drag-drop are disabled. Cell values can then only
            ' change through the drop-downs, and their edits are mirrored into the regions in
            ' CurrentCellEditingComplete.
            .Model.CutPaste.ClipboardFlags = GridDragDropFlags.Disabled

            ' exclude drag selection and OLE drag and drop from the controller
            .ControllerOptions = .ControllerOptions And (Not (GridControllerOptions.DragSelectRowOrColumn Or GridControllerOptions.OleDataSource Or GridControllerOptions.OleDropTarget))

            ' which elements in the grid are selectable?
            .Model.Options.AllowSelection = GridSelectionFlags.Any
            .ListBoxSelectionMode = SelectionMode.One

            ' column Resize
            .ResizeColsBehavior = GridResizeCellsBehavior.None
            .ResizeRowsBehavior = GridResizeCellsBehavior.None

            ' scrollbar mode
            .VScrollBehavior = GridScrollbarMode.Automatic
            .HScrollBehavior = GridScrollbarMode.Automatic

            ' Scrolls one step down and one step back, so the final scroll position is unchanged.
            .VScrollBar.SendScrollMessage(System.Windows.Forms.ScrollEventType.SmallIncrement)
            .VScrollBar.SendScrollMessage(System.Windows.Forms.ScrollEventType.SmallDecrement)


            ' The table style is the default for every cell, so these settings apply to all cells
            ' unless a column or cell style overrides them.
            Dim s As GridStyleInfo = .TableStyle
            s.AllowEnter = False
            s.FloatCell = False
            s.FloodCell = False

        End With

    End Sub

#End Region

#Region " Grid Helper Methods "
    ''' <summary>
    ''' Rebuilds every row from _localRegions in list order. The move buttons call it after
    ''' reordering the list, so the rows follow the new order.
    ''' </summary>
    Private Sub FillGridWithRegions()

        ' Disable drawing on the grid while we modify its contents
        _grid.BeginUpdate()
        ' Data rows are numbered 1 to Count; row 0 holds the column captions.
        _grid.RowCount = _localRegions.Count

        Dim rowIndex As Integer = 1
        Dim region As MDLMethodPositionRegion
        For Each region In _localRegions
            AddRegionToRegionGrid(region, rowIndex)
            rowIndex = rowIndex + 1
        Next

        ' Widths are fitted to the content first, then the color column is widened to the list
        ' box, since its shown text is only the color name.
        _grid.ColWidths.ResizeToFit(GridRangeInfo.Cells(0, 0, _grid.RowCount, _grid.ColCount))
        _grid.ColWidths(_REGION_GRID_COLOR_COLUMN) = _colorListBox.Width

        _grid.EndUpdate()

        _grid.Refresh()

    End Sub

    Private Sub AddRegionToRegionGrid(ByVal region As MDLMethodPositionRegion, ByVal rowIndex As Integer)
        ' The row keeps a reference to the region itself, not a copy. The editing and move
        ' handlers read it back to change or reorder that region.
        _grid.Item(rowIndex, 0).Tag = region

        _grid.Item(rowIndex, _REGION_GRID_NAME_COLUMN).Text = region.Name
        ' The color is kept twice: as a Color in Tag, which the editing handler reads, and as the
        ' known-color name shown in the cell.
        _grid.Item(rowIndex, _REGION_GRID_COLOR_COLUMN).Tag = region.Color
        _grid.Item(rowIndex, _REGION_GRID_COLOR_COLUMN).CellValue = region.Color.ToKnownColor().ToString

        _grid.Item(rowIndex, _REGION_GRID_FILLORDER_COLUMN).Text = _fillOrderMap.GetStringFromEnumValue(CInt(region.FillOrder))

        _grid.Item(rowIndex, _REGION_GRID_ANCHOR_COLUMN).Text = _anchorPositionMap.GetStringFromEnumValue(CInt(region.AnchorPosition))

        _grid.Item(rowIndex, _REGION_GRID_RACK_COLUMN).Text = _regionRackTypeMap.GetStringFromEnumValue(CInt(region.Rack))

        _grid.Item(rowIndex, _REGION_GRID_VIAL_COLUMN).Text = _useVialSizeMap.GetStringFromEnumValue(CInt(region.UseVialSize))

        _grid.Item(rowIndex, _REGION_GRID_POOLING_COLUMN).Text = _positionPoolingMap.GetStringFromEnumValue(CInt(region.Pooling))

        ' set the text based on the region property name and the sort order
        Dim sortColumnValues As New Specialized.StringCollection
        sortColumnValues.Add(_none)

        Dim property_name As String
        For Each property_name In region.GetPositionPropertyList
            sortColumnValues.Add(property_name & _ascendingSuffix)
            sortColumnValues.Add(property_name & _descendingSuffix)
        Next

        Dim sortColumnSettings As New GridStyleInfo
        sortColumnSettings.CellType = "ComboBox"
        sortColumnSettings.ChoiceList = sortColumnValues
        sortColumnSettings.DropDownStyle = GridDropDownStyle.Exclusive
        ' The style is applied to both sort cells of this row only, because each region can expose
        ' a different property list.
        _grid.ChangeCells(GridRangeInfo.Cells(rowIndex, _REGION_GRID_SORTBY1_COLUMN, rowIndex, _REGION_GRID_SORTBY2_COLUMN), sortColumnSettings)

        Dim i As Integer
        ' region(0) is the first sort key and region(1) the second. A key with an empty property
        ' name is shown as the None choice.
        For i = 0 To 1
            Dim sortColumnValue As String
            If region(i).PropertyName = "" Then
                sortColumnValue = _none
            Else
                sortColumnValue = region(i).PropertyName & _
                                  IIf(region(i).SortOrder = SortOrder.Ascending, _
                                      _ascendingSuffix, _descendingSuffix)
            End If

            _grid.Item(rowIndex, _REGION_GRID_SORTBY1_COLUMN + i).Text = sortColumnValue
        Next

    End Sub

#End Region

#Region " Dialog Helper Methods "

    ''' <summary>
    ''' Returns True at the first region whose position no longer matches the snapshot, or whose
    ''' settings differ from the method's region with the same name. An empty list returns False.
    ''' </summary>
    Private Function IsDirty() As Boolean
        Dim index As Integer = 0
        Dim region As MDLMethodPositionRegion
        For Each region In _localRegions

            ' make sure the order is the same
            If _originalRegionsOrder.Item(index) IsNot region Then
                Return True
            End If

            ' see if the settings are different than the region in the method
            If Not region.AreSettingsEqual(_mdlMethod.Regions.Item(region.Name)) Then
                Return True
            End If
            index = index + 1

        Next

        Return False
    End Function

    ''' <summary>
    ''' A value of -1 means the grid's current row is used. The activating handler passes the row it
    ''' is about to activate, because the current cell has not moved yet.
    ''' </summary>
    Private Sub UpdateButtons(Optional ByVal newRowIndex As Integer = -1)

        ' sanity check, we are using the current region
        If newRowIndex = -1 Then
            newRowIndex = _grid.CurrentCell.RowIndex
        End If

        ' we are using  rows that start from 1
        Dim upRow As Integer = newRowIndex - 1
        Dim downRow As Integer = newRowIndex + 1

        ' make sure we have a valid row to move down
        '
        If newRowIndex > -1 AndAlso downRow <= _grid.RowCount Then
            _moveDownButton.Enabled = True
        Else
            _moveDownButton.Enabled = False
        End If

        ' make sure we have a valid row to move up
        '
        If newRowIndex > -1 AndAlso upRow >= 1 Then
            _moveUpButton.Enabled = True
        Else
            _moveUpButton.Enabled = False
        End If

        ' the apply button is enabled if the dialog box is dirty
        _applyButton.Enabled = IsDirty()

    End Sub

    ''' <summary>
    ''' Returns True only when the raise finished without an exception and reported no mapping
    ''' issues. OK uses this result to decide whether to close.
    ''' </summary>
    Private Function PerformAutoPositioning() As Boolean
        Try
            Dim vialMappingIssues As VialMappingIssueList = Nothing
            ' The handler sends its issues back through the ByRef argument. If no handler is
            ' attached, RaiseEvent does nothing, vialMappingIssues stays Nothing, and the result
            ' is True.
            RaiseEvent ApplyAutoPositioning(VialMappingFlags.IgnoreDefaultPositions Or VialMappingFlags.IgnorePredefinedPositions, _localRegions, vialMappingIssues)
            ' Taking a new snapshot makes the current order the clean baseline, so UpdateButtons
            ' can disable Apply once the settings also match.
            _originalRegionsOrder = _localRegions.Clone()
            UpdateButtons()
            If vialMappingIssues IsNot Nothing AndAlso Not vialMappingIssues.IsEmpty() Then
                VialMappingIssuesDialogBox.DoModal(Me, vialMappingIssues)
                ' When there are issues they are shown, and False keeps the dialog open so the
                ' user can adjust the regions.
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Report callback: it gives the report section the regions as HTML from the working copies, so
    ''' unapplied edits are printed too, then lets the wizard service add its template variables.
    ''' </summary>
    Private Sub DefinePrintAutomaticPositioningSectionData(ByVal e As PrepareReportSectionEventArgs)
        e.Variables.SetVariable("AutomaticPositioningHTML", _
                                _localRegions.GetPrintoutHTML())

        _wizardService.DefineTemplateAssociatedPrintVariables(e)
    End Sub
#End Region

#Region " Dialog Control Handlers "

#Region "Button Clicks"
    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            If PerformAutoPositioning() Then
                ' Setting DialogResult closes the dialog. The result is Cancel even after a
                ' successful apply, because the changes have already gone out through
                ' ApplyAutoPositioning.
                Me.DialogResult = DialogResult.Cancel
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    Private Sub _applyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _applyButton.Click
        Try
            ' The result is ignored, so the dialog stays open whether or not there were mapping
            ' issues.
            PerformAutoPositioning()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            [Global].MyShowHelpTopic(Me, [Global].HelpTopics.AutomaticPositioning)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _printButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printButton.Click
        Try
            Dim _reportConfiguration As New ReportConfiguration
            ' The section name must match the report template;
            ' DefinePrintAutomaticPositioningSectionData fills its variables.
            _reportConfiguration.AddReportSection("Template-AutomaticPositioning", "Automatic Positioning", _
                                                  Nothing, True)
            ControlSoftware.PrintReport(_reportConfiguration, _
                                        AddressOf DefinePrintAutomaticPositioningSectionData, False, True)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _moveUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moveUpButton.Click
        Try
            Dim newRowIndex As Integer = _grid.CurrentCell.RowIndex - 1

            ' The current row must be 2 or higher; row 1 is already at the top and row 0 is the
            ' header.
            If newRowIndex > 0 Then
                Dim region As MDLMethodPositionRegion
                region = DirectCast(_grid.Item(_grid.CurrentCell.RowIndex, 0).Tag, MDLMethodPositionRegion)

                ' The list is reordered first, then the current cell is moved, then the grid is
                ' rebuilt from the list so the rows show the new order.
                _localRegions.MoveUp(region)

                ' modify the grid so that the current cell is the
                ' row we just moved
                _grid.CurrentCell.MoveTo(newRowIndex, _grid.CurrentCell.ColIndex)
                FillGridWithRegions()
            End If

            ' Runs even when nothing moved, so the buttons and Apply state always match the
            ' current row.
            UpdateButtons()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _moveDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _moveDownButton.Click
        Try
            Dim newRowIndex As Integer = _grid.CurrentCell.RowIndex + 1

            ' must make sure region is valid
            If newRowIndex <= _grid.RowCount Then

                Dim region As MDLMethodPositionRegion
                region = DirectCast(_grid.Item(_grid.CurrentCell.RowIndex, 0).Tag, MDLMethodPositionRegion)

                _localRegions.MoveDown(region)
                ' modify the grid so that the current cell is the
                ' row we just moved
                _grid.CurrentCell.MoveTo(newRowIndex, _grid.CurrentCell.ColIndex)
                FillGridWithRegions()
            End If

            UpdateButtons()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

#Region "Grid Events"


    ''' <summary>
    ''' Raised with the region of a newly activated data row, so listeners can follow the selection.
    ''' </summary>
    Public Event RegionSelected(ByVal region As MDLMethodPositionRegion)


    Private Sub _grid_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles _grid.CurrentCellActivating
        Try
            ' Activation of the read-only name column is sent to the hidden column 0 instead.
            If e.ColIndex = _REGION_GRID_NAME_COLUMN Then
                e.ColIndex = 0
            End If
            UpdateButtons(e.RowIndex)

            ' find out which the active region row has changed
            ' do we need to raise this event if the same row is activated?
            If _lastRowIndex <> e.RowIndex AndAlso e.RowIndex > 0 Then
                _lastRowIndex = e.RowIndex
                RaiseEvent RegionSelected(DirectCast(_grid.Item(e.RowIndex, 0).Tag, MDLMethodPositionRegion))
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub


    Private Sub _grid_CurrentCellEditingComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _grid.CurrentCellEditingComplete
        Try
            If _grid.CurrentCell.RowIndex > 0 Then
                ' which cell is being modified?

                Dim region As MDLMethodPositionRegion
                ' The cell's display text is what gets parsed. Every column except color maps it
                ' back through its enum map or the sort suffixes.
                Dim text As String = _grid.Item(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex).Text

                region = DirectCast(_grid.Item(_grid.CurrentCell.RowIndex, 0).Tag, MDLMethodPositionRegion)

                ' update the item for the row we are currently on
                Select Case _grid.CurrentCell.ColIndex

                    Case _REGION_GRID_RACK_COLUMN
                        region.Rack = CType(_regionRackTypeMap.GetEnumValueFromString(text), RegionRackType)

                    Case _REGION_GRID_VIAL_COLUMN
                        region.UseVialSize = CType(_useVialSizeMap.GetEnumValueFromString(text), UseVialSize)

                    Case _REGION_GRID_FILLORDER_COLUMN
                        region.FillOrder = CType(_fillOrderMap.GetEnumValueFromString(text), FillOrder)

                    Case _REGION_GRID_ANCHOR_COLUMN
                        region.AnchorPosition = CType(_anchorPositionMap.GetEnumValueFromString(text), AnchorPosition)

                    Case _REGION_GRID_POOLING_COLUMN
                        region.Pooling = CType(_positionPoolingMap.GetEnumValueFromString(text), PositionPooling)

                    Case _REGION_GRID_SORTBY1_COLUMN, _REGION_GRID_SORTBY2_COLUMN

                        Dim sortData As New MDLMethodPositionRegion.PositioningSortData

                        ' set the property name
                        If String.Compare(text, _none, True) = 0 Then
                            sortData.PropertyName = ""
                        ElseIf text.EndsWith(_ascendingSuffix) Then
                            sortData.PropertyName = text.Substring(0, text.Length - _ascendingSuffix.Length)
                            sortData.SortOrder = SortOrder.Ascending
                        Else
                            ' Any other text is taken to end with the descending suffix, as every
                            ' entry in the row's choice list does.
                            sortData.PropertyName = text.Substring(0, text.Length - _descendingSuffix.Length)
                            sortData.SortOrder = SortOrder.Descending
                        End If

                        ' Column 8 maps to sort key 0 and column 9 to sort key 1.
                        region(_grid.CurrentCell.ColIndex - _REGION_GRID_SORTBY1_COLUMN) = sortData

                    Case _REGION_GRID_COLOR_COLUMN
                        Try
                            ' The color comes from the cell's Tag, not its text. If the Tag is not
                            ' a Color, the dialog beeps and the Tag is reset to the region's
                            ' current color.
                            region.Color = CType(_grid.Item(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex).Tag, Drawing.Color)
                        Catch ex As Exception
                            Beep()
                            _grid.Item(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex).Tag = region.Color
                        End Try

                End Select

                ' The region may now differ from the method, so the Apply state is evaluated
                ' again.
                UpdateButtons(-1)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _grid_ClearingCells(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridClearingCellsEventArgs) Handles _grid.ClearingCells
        ' don't do anything if we are trying to clear the cell
        ' useful if a user presses the delete key as we don't want the delete key
        ' char to be used to clear the cell
        Try
            ' Marking the clear as handled blocks it, so keys such as Delete cannot blank a cell
            ' whose value the regions depend on.
            e.Handled = True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _grid_CurrentCellCloseDropDown(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.PopupClosedEventArgs) Handles _grid.CurrentCellCloseDropDown
        Try
            ' The edit ends as soon as the drop-down closes, rather than waiting for the user to
            ' leave the cell.
            _grid.EndEdit()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The handler gets the flags and the working region list, and reports any vial mapping
    ''' problems back through the ByRef list.
    ''' </summary>
    Public Event ApplyAutoPositioning(ByVal flags As VialMappingFlags, ByVal updatedRegions As Solrato.S200.Control.ApplicationManagement.Mdl.MDLMethodPositionRegionList, ByRef vialMappingIssues As VialMappingIssueList)

    ''' <summary>
    ''' Releases the references to the method and the wizard service once the dialog has closed.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        _mdlMethod = Nothing
        _wizardService = Nothing
        MyBase.OnClosed(e)
    End Sub

End Class
