' Wizard dialog step in which the user assigns each method position to a vial in the rack tray. A
' position can get its vial from a name typed in the grid, a clicked or dragged vial, an imported
' position file, or automatic or default vial mapping. _gridMDLPositions holds the positions in
' grid row order, and each booked vial's Tag points back to its position, so grid, tray and method
' stay linked both ways. DoModal calls InitializeControls, which mounts racks and restores saved
' positions before the grid is built. Next, Back, the save commands and closing write the step
' back through BagIO before the dialog result is set.
Option Explicit On 

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Windows.Forms
Imports Solrato.ApplicationManagement
Imports Solrato.Data
Imports Solrato.ExceptionManagement
Imports Solrato.MessageManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports Solrato.S200.SharedModules.Grid
Imports Solrato.UnitOperations
Imports Solrato.Windows.Forms
Imports Solrato.Windows.Forms.RackTray
Imports Syncfusion.Windows.Forms.Grid

' Notes about the grid:
' -----------------------------------------------------------------------------------
' - The following reasons are currently handled usning command stacks:
'   GridResizeCellsReason.Properties.
'   Only used when the grid is resized through user interaction.

Friend Class RackPositionsWizardStep
    Implements IWizardDialog

#Region "Constants"

    ''' <summary>
    ''' Fixed grid column layout: column 0 is the hidden row-header column, columns 1 to 4 show
    ''' position, volume, content and type, and every column from 5 on shows one custom position
    ''' property in _customColumns order.
    ''' </summary>
    Private Const _POSITIONS_COLUMN As Integer = 1
    Private Const _VOLUME_COLUMN As Integer = 2
    Private Const _CONTENT_COLUMN As Integer = 3
    Private Const _REGION_COLUMN As Integer = 4
    ''' <summary>
    ''' First grid column for custom properties; column c shows property _customColumns(c - 5), so
    ''' column 6 shows the second property name.
    ''' </summary>
    Private Const _FIRST_CUSTOM_COLUMN As Integer = 5


    ''' <summary>
    ''' Row 0 holds the column headers; data row r shows _gridMDLPositions(r - _ROW_OFFSET), so the
    ''' first position sits on row 1.
    ''' </summary>
    Private Const _HEADLINE_ROW As Integer = 0
    Private Const _ROW_OFFSET As Integer = 1

    ''' <summary>
    ''' Cell type names for header cells: the sort header draws a direction arrow and is kept only
    ''' on the sorted column; the other headers get the default type back.
    ''' </summary>
    Private Const _SORT_COLUMNHEADERNAME As String = "ColumnHeaderCell"
    Private Const _DEFAULT_COLUMNHEADERNAME As String = "Header"

    ''' <summary>
    ''' Name of the base style that InitiateGrid registers with a red background and white text.
    ''' </summary>
    Private Const _BAD_VALUE_BASESTYLE As String = "BadValue"
    Private Const _DEFAULT_BASESTYLE As String = ""

    ''' <summary>
    ''' Used both as the header length from which LimitHeaderLength starts wrapping and as the
    ''' maximum number of characters that can be typed in a position cell.
    ''' </summary>
    Private Const _TOO_LONG_HEADER As Integer = 10
#End Region

#Region "Class variables"

    Private _wizardService As WizardService
    Private _runSettings As RunSettings
    Private _mdlMethod As MDLMethod
    ''' <summary>
    ''' Issues reported by the automatic vial mapping during InitializeControls;
    ''' _displayMappingIssues asks OnPaint to show them once, after the form is first painted.
    ''' </summary>
    Private _vialMappingIssues As New VialMappingIssueList
    Private _displayMappingIssues As Boolean = False

    ''' <summary>
    ''' Position of the row most recently activated in the grid; a click on the header row sends
    ''' activation back to this position's row. OnClosed clears it.
    ''' </summary>
    Private _lastActiveMethodPosition As MDLMethodPosition
    ''' <summary>
    ''' Set by _grid_CurrentCellEditingComplete when a typed vial name is refused;
    ''' EndEditAndVerifyNewCurrentCellValue reads it right after ending the edit.
    ''' </summary>
    Private _badCurrentCellValue As Boolean = False

    ''' <summary>
    ''' Method positions in grid row order; the grid is always refilled from this list, and sorting
    ''' rearranges this list rather than the method's own position list.
    ''' </summary>
    Private _gridMDLPositions As ArrayList

    ''' <summary>
    ''' Grid column currently marked as sorted, or -1 when the rows follow no column; reset whenever
    ''' the rows are refilled or a changed position cell may break the order.
    ''' </summary>
    Private _sortedColumn As Integer = -1
    Private _sortDirection As System.ComponentModel.ListSortDirection = System.ComponentModel.ListSortDirection.Ascending
    ''' <summary>
    ''' _initializing makes the rack combo box handlers and OnResize do nothing while
    ''' InitializeControls builds the form; _updating makes the edit-complete handler ignore cell
    ''' writes done by UpdateAllMethodPositionsInGrid.
    ''' </summary>
    Private _initializing As Boolean = False
    Private _updating As Boolean = False

    ''' <summary>
    ''' Names of the custom position properties, one per grid column from _FIRST_CUSTOM_COLUMN on.
    ''' </summary>
    Private _customColumns As New ArrayList

    ''' <summary>
    ''' Localized texts shown in the volume column for full positions and for mix positions of
    ''' unknown volume.
    ''' </summary>
    Private _fullText As String = StringTable.GetString(StringResourceId.FullVial)
    Private _emptyText As String = StringTable.GetString(StringResourceId.EmptyVial)

    ''' <summary>
    ''' Declared WithEvents so that instrument connection events refresh the buttons; assigned in
    ''' InitializeControls.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager

    ''' <summary>
    ''' Outcome of loading saved positions in InitializeControls; the Shown handler uses it to
    ''' report unusable saved positions and to decide whether to start the automatic import.
    ''' </summary>
    Private _result As MDLMethod.ReadBagIOPositionsResult


    Private _includePositionsInSave As Boolean = True

#End Region


#Region "IWizardDialog-members:"

    ''' <summary>
    ''' Entry point used by the wizard: creates the dialog, hands it the wizard service, run
    ''' settings and method before the instance DoModal reads them, and disposes it afterwards. If
    ''' an exception escapes, it is shown and the function returns the default WizardReturnValue.
    ''' </summary>
    Public Shared Function DoModal(ByVal wizardService As WizardService, ByVal runSettings As RunSettings, ByVal mdlMethod As MDLMethod) As WizardReturnValue
        Try
            Using dialog As New RackPositionsWizardStep
                dialog._mdlMethod = mdlMethod
                dialog._wizardService = wizardService
                dialog._runSettings = runSettings
                Return dialog.DoModal
            End Using
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function 'DoModal

#End Region


    ''' <summary>
    ''' Lays out the controls from the current client size: the rack tray fills the area above the
    ''' button panel, the grid takes the width the tray does not use, and the rack combo boxes are
    ''' placed over the tray's rack title areas. Called from InitializeControls and again from
    ''' OnResize.
    ''' </summary>
    Private Sub InitiateSize()
        WizardService.SetupWizardButtonPositions(_buttonsPanel)

        'The menu is larger than 75pixels (emulates the default button size). Therefore place the button after the menu button.
        _ejectRackButton.Top = _menuButton.Top
        ' Puts the eject button 7 pixels right of the menu button, on the same top edge.
        _ejectRackButton.Left = _menuButton.Left + _menuButton.Width + 7

        _rackTray.RackTrayType = RackTrayTypes.NoReagentStation
        ' Reserves title height equal to the combo box heights, so the boxes fit exactly in the
        ' rack title rectangles fetched further down.
        _rackTray.ReservedReagentRackTitleHeight = _reagentRackComboBox.Height
        _rackTray.ReservedSampleRackTitleHeight = _sampleRackComboBox.Height
        _rackTray.Location = New Point(0, 0)
        _rackTray.Size = New Size(ClientSize.Width, ClientSize.Height - _buttonsPanel.Height)

        ' Example: a 1000-pixel-wide client whose tray uses 400 pixels gives a grid at x = 400
        ' that is 596 pixels wide, keeping a 4-pixel margin on the right; the height leaves 4
        ' pixels above and below.
        Dim rackTraySize As Size = _rackTray.GetUsedSize
        _grid.Location = New Point(rackTraySize.Width, 4)
        _grid.Size = New Size(ClientSize.Width - rackTraySize.Width - 4, ClientSize.Height - _buttonsPanel.Height - 8)
        _buttonsPanel.Top = ClientSize.Height - _buttonsPanel.Height

        ' Save As shares the Next button's spot; UpdateUserInterface makes only one of the two
        ' visible.
        _saveAsButton.Location = _nextButton.Location

        Dim rackRectangle As Rectangle
        rackRectangle = _rackTray.GetObjectRectangle(RackObjectIds.ReagentRackTitle)
        _reagentRackComboBox.Location = rackRectangle.Location
        _reagentRackComboBox.Size = rackRectangle.Size

        rackRectangle = _rackTray.GetObjectRectangle(RackObjectIds.SampleRackTitle)
        _sampleRackComboBox.Location = rackRectangle.Location
        _sampleRackComboBox.Size = rackRectangle.Size

        ' Shrinks the button panel so it ends at the close button's right and bottom edges.
        _buttonsPanel.Size = New Size(_closeButton.Left + _closeButton.Width, _closeButton.Top + _closeButton.Height)
    End Sub 'InitiateSize

#Region "Grid:"

    ''' <summary>
    ''' Collects the distinct property names over all method positions: a name found on several
    ''' positions gives one column, and the first property object found for each name is the one
    ''' kept. Positions lacking a property later show an empty cell in its column.
    ''' </summary>
    Public Sub InitiateCustomColumns()
        Dim properties As New IndexedHashtable
        Dim methodPosition As MDLMethodPosition

        For Each methodPosition In _mdlMethod.MethodPositions
            Dim property_ As MDLMethodPositionProperty
            For Each property_ In methodPosition.Properties
                If Not properties.ContainsKey(property_.Name) Then
                    properties.Add(property_.Name, property_)
                End If
            Next property_
        Next methodPosition

        ' The list is replaced rather than appended to, so calling this again adds no duplicate
        ' columns.
        _customColumns = New ArrayList
        Dim prop As MDLMethodPositionProperty
        For Each prop In properties
            _customColumns.Add(prop.Name)
        Next
    End Sub 'InitiateCustomColumns

    ''' <summary>
    ''' Builds the grid's columns, styles and headers once per dialog; the rows are filled later by
    ''' TransferPositionsToGrid. It must run after the method positions are final, since the custom
    ''' columns and row count come from them. The header row is made 2.5 font heights tall so
    ''' two-line headers fit.
    ''' </summary>
    Public Sub InitiateGrid()
        InitiateCustomColumns()
        _gridMDLPositions = New ArrayList

        With _grid
            ' Disable any repainting operations (intended to boost performance)
            .BeginUpdate()

            ' Four fixed columns plus one per custom property, so two custom properties give
            ' ColCount 6.
            .ColCount = _FIRST_CUSTOM_COLUMN - 1 + _customColumns.Count
            ' At least one row is kept even when the method has no positions; the grid is hidden
            ' in that case further down.
            .RowCount = System.Math.Max(1, _mdlMethod.MethodPositions.Count)
            _lastActiveMethodPosition = Nothing

            .VScrollBehavior = GridScrollbarMode.Automatic
            .HScrollBehavior = GridScrollbarMode.Automatic

            .MinResizeColSize = 1
            .MinResizeRowSize = 1

            .WantTabKey = False
            ' Hides column 0, the row-header column; _grid_ColsHiding keeps it hidden.
            .Cols.Hidden(_HEADLINE_ROW) = True
            .CurrentCell.ActivateOnGotFocus = True
            .ResizeColsBehavior = CType(18, GridResizeCellsBehavior)
            ' Only copy visible content to clipboard
            .Model.CutPaste.ClipboardFlags = CType(520, GridDragDropFlags)

            ' Only allow row selection
            .ListBoxSelectionMode = SelectionMode.One
            ' Only whole rows can be selected, matching SelectGridRow, which selects the row of a
            ' vial.
            .Model.Options.AllowSelection = GridSelectionFlags.Row

            ' Registers the sort header cell model under _SORT_COLUMNHEADERNAME, so a header cell
            ' switches to it by setting its CellType to that name.
            .CellModels.Add(_SORT_COLUMNHEADERNAME, New GridSortColumnHeaderCellModel(.Model))

            .ControllerOptions = .ControllerOptions And Not CType(4, GridControllerOptions)

            .BorderStyle = BorderStyle.Fixed3D

            ' Must set ActivateCurrentCellBehavior to 10 in order to get red coloured bad values to
            ' work. (RedColoredCellValue1.GetCutPasteText does NOT work).
            .ActivateCurrentCellBehavior = CType(10, GridCellActivateAction)

            ' Must do this to avoid a painting problem.
            .VScrollBar.SendScrollMessage(ScrollEventType.SmallIncrement)
            .VScrollBar.SendScrollMessage(ScrollEventType.SmallDecrement)

            ' Used for red background
            Dim badValue As New GridBaseStyle(_BAD_VALUE_BASESTYLE, False)
            ' The BadValue base style gets a red background and white text.
            _grid.BaseStylesMap(_BAD_VALUE_BASESTYLE).StyleInfo.BackColor = Color.Red
            _grid.BaseStylesMap(_BAD_VALUE_BASESTYLE).StyleInfo.TextColor = Color.White

            ' Every cell defaults to a read-only static string cell; only the positions column is
            ' made editable below.
            With .TableStyle
                .AllowEnter = False
                .AutoSize = False
                .CellValueType = GetType(String)
                .FloatCell = False
                .FloodCell = False
                .ReadOnly = True
                .HorizontalAlignment = GridHorizontalAlignment.Left
                .WrapText = False
                .CellType = "Static"
            End With

            ' Position
            With .ColStyles(_POSITIONS_COLUMN)
                ' The positions column is the only editable column; input is limited to
                ' _TOO_LONG_HEADER characters.
                .ReadOnly = False
                .CellType = "TextBox"
                .MaxLength = _TOO_LONG_HEADER
            End With

            ' Force the top left corner cell to be empty and frozen
            .Cols.FrozenCount = 1

            .ColStyles(_VOLUME_COLUMN).HorizontalAlignment = GridHorizontalAlignment.Right

            .Item(_HEADLINE_ROW, _POSITIONS_COLUMN).Text = "Position"
            With .Item(_HEADLINE_ROW, _VOLUME_COLUMN)
                .Text = "Volume" & vbLf & "(" & BioChar.Micro & "l" & ")" ' With a line feed the header cell will be higher on the screen.
                .HorizontalAlignment = GridHorizontalAlignment.Center
            End With
            .Item(_HEADLINE_ROW, _CONTENT_COLUMN).Text = "Content"
            .Item(_HEADLINE_ROW, _REGION_COLUMN).Text = "Type"

            ' Custom headers follow _customColumns order from column 5; names of ten or more
            ' characters are split over two lines by LimitHeaderLength.
            Dim gridColumn As Integer = _FIRST_CUSTOM_COLUMN
            Dim customColumnName As String
            For Each customColumnName In _customColumns
                .Item(_HEADLINE_ROW, gridColumn).Text = LimitHeaderLength(customColumnName)
                gridColumn += 1
            Next

            Dim cols As Integer = .ColCount

            Dim i As Integer
            ' Each header starts with Ascending in its Tag; _grid_CellClick reads this Tag to
            ' choose the next sort direction for that column.
            For i = 1 To cols
                .Item(_HEADLINE_ROW, i).Tag = System.ComponentModel.ListSortDirection.Ascending
            Next

            ' The autosize property appears not to work.
            .RowStyles(_HEADLINE_ROW).AutoSize = True

            ' This is a work-around for the problem with autosizing of the header.
            .Model.RowHeights(_HEADLINE_ROW) = CInt(_grid.RowStyles(_HEADLINE_ROW).Font.GdipFont.GetHeight * 2.5)

            ' End Updating
            .EndUpdate()

            ' No positions -> make grid invisible
            If _mdlMethod.MethodPositions.Count <= 0 Then
                ' With no positions the grid is hidden, though its single empty row still exists.
                _grid.Visible = False
            End If

            ' Column widths kept by the wizard service are reused only if their count matches the
            ' current column count; a mismatch, such as a method with a different number of custom
            ' properties, discards them so ResizeGrid fits widths afresh.
            If _wizardService.RackPositionsWizardStepGridColumnWidths IsNot Nothing Then
                If _wizardService.RackPositionsWizardStepGridColumnWidths.Count = _grid.ColCount Then
                    SetGridColumnWidths(_wizardService.RackPositionsWizardStepGridColumnWidths)
                Else
                    _wizardService.RackPositionsWizardStepGridColumnWidths = Nothing
                End If
            End If

        End With
    End Sub 'InitiateGrid

#End Region 'Grid

#Region "Racks:"

    ''' <summary>
    ''' Fills the two rack combo boxes from the supported racks of the instrument configuration and
    ''' mounts the racks named by rackR1Name and rackR2Name, matched case-insensitively against each
    ''' rack's ShortName. A name matching no rack leaves Nothing, which SetRacks replaces with an
    ''' empty rack, so that combo box stays on its none entry. Called while _initializing is set, so
    ''' the combo boxes' change handlers ignore the selections made here.
    ''' </summary>
    Private Sub InitiateRack(ByVal rackR1Name As String, ByVal rackR2Name As String)
        Dim configuration As InstrumentConfiguration = _
                InstrumentManager.Instance.InstrumentConfiguration

        _rackTray.EnableVialVolumeOveruseProtection = False

        If _rackTray.RackTrayType <> RackTrayTypes.NoReagentStation Then
            _rackTray.ReagentStationRack = configuration.GetRack(configuration.ReagentStationName)
        End If

        Dim dirInfo As New System.IO.DirectoryInfo(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "System"))

        Dim selectedReagentRack As Rack = Nothing
        Dim selectedSampleRack As Rack = Nothing

        ' A placeholder rack labelled with the localized none text is added first to each combo
        ' box and selected, so each box has a selection even when no rack matches.
        Dim nonRack As New Rack(RackType.Unknown)
        nonRack.ToStringValue = StringTable.GetString(StringResourceId.NoneRackName)

        _reagentRackComboBox.Items.Add(nonRack)
        _reagentRackComboBox.SelectedItem = nonRack

        nonRack = New Rack(RackType.Sample)
        nonRack.ToStringValue = StringTable.GetString(StringResourceId.NoneRackName)

        _sampleRackComboBox.Items.Add(nonRack)
        _sampleRackComboBox.SelectedItem = nonRack

        Dim rack1 As Rack
        For Each rack1 In configuration.SupportedRacks
            Select Case rack1.RackType
                ' Unknown, Reagent and SampleAndReagent racks go to the reagent box and Sample
                ' racks to the sample box; racks of any other type are listed in neither box but
                ' can still be matched by name.
                Case RackType.Unknown, RackType.Reagent, RackType.SampleAndReagent
                    _reagentRackComboBox.Items.Add(rack1)

                Case RackType.Sample
                    _sampleRackComboBox.Items.Add(rack1)

            End Select

            ' rackR1Name picks the rack passed to the tray as its first rack and rackR2Name the
            ' second, whichever combo box lists them; if several racks share a short name, the
            ' last one in the list wins.
            If String.Compare(rackR1Name, rack1.ShortName, True) = 0 Then
                selectedSampleRack = rack1
            End If
            If String.Compare(rackR2Name, rack1.ShortName, True) = 0 Then
                selectedReagentRack = rack1
            End If
        Next rack1

        SetRacks(selectedSampleRack, selectedReagentRack)
        _rackTray.AutomaticDragAndDrop = True

    End Sub 'InitiateRack

    ''' <summary>
    ''' Maps a full rack name to its short name by a case-insensitive search of the supported racks;
    ''' returns an empty string when no rack has that name, which InitializeControls treats as
    ''' unusable.
    ''' </summary>
    Private Function GetRackShortName(ByVal rackName As String) As String

        Dim configuration As InstrumentConfiguration = _
                InstrumentManager.Instance.InstrumentConfiguration

        Dim supportedRack As Rack
        For Each supportedRack In configuration.SupportedRacks

            If String.Compare(rackName, supportedRack.Name, True) = 0 Then
                Return supportedRack.ShortName
            End If

        Next supportedRack

        Return String.Empty

    End Function 'GetRackShortName

    ''' <summary>
    ''' Mounts the two racks in the tray, then points each combo box at the entry with the same
    ''' short name. A Nothing argument is replaced by a new empty rack, of Unknown type for the
    ''' first and Sample type for the second. A combo box changes only when its tray rack is
    ''' available and not empty; otherwise it keeps its current selection.
    ''' </summary>
    Public Sub SetRacks(ByVal rackR1 As Rack, ByVal rackR2 As Rack)

        If rackR1 Is Nothing Then
            rackR1 = New Rack(RackType.Unknown)
        End If
        If rackR2 Is Nothing Then
            rackR2 = New Rack(RackType.Sample)
        End If

        _rackTray.SetRacks(rackR1, rackR2)

        ' Entries are compared by short name, case-insensitively, and the first match is selected.
        If _rackTray.ReagentRack.IsAvailable AndAlso Not _rackTray.ReagentRack.IsEmpty Then
            Dim comboRack As Rack
            For Each comboRack In _reagentRackComboBox.Items
                If String.Compare(comboRack.ShortName, _rackTray.ReagentRack.ShortName, True) = 0 Then
                    _reagentRackComboBox.SelectedItem = comboRack
                    Exit For
                End If
            Next comboRack
        End If

        If _rackTray.SampleRack.IsAvailable AndAlso Not _rackTray.SampleRack.IsEmpty Then
            Dim comboRack As Rack
            For Each comboRack In _sampleRackComboBox.Items
                If String.Compare(comboRack.ShortName, _rackTray.SampleRack.ShortName, True) = 0 Then
                    _sampleRackComboBox.SelectedItem = comboRack
                    Exit For
                End If
            Next
        End If

    End Sub 'SetRacks

#End Region 'Racks

#Region "Transfer data between gird and rack:"

    ''' <summary>
    ''' Writes one method position into a grid row: vial name, volume text, content, region and
    ''' custom property values. If the position text changes while the grid is sorted by the
    ''' position column, the sort marker is removed because the order may no longer hold. The rack
    ''' tray is not touched; callers pair this with UpdateRackTrayWithMethodPosition when the vial
    ''' changed.
    ''' </summary>
    Private Sub TransferSinglePositionToGrid(ByVal pos As MDLMethodPosition, ByVal row As Integer)

        ' Keeps the old position text to detect whether this call changes it.
        Dim cellValue As String = _grid.Item(row, _POSITIONS_COLUMN).CellValue

        Dim formattedVolume As String

        Dim propertyName As String
        Dim propertyValue As String


        If pos.Vial Is Nothing Then
            ' A position without vial.
            _grid.Item(row, _POSITIONS_COLUMN).CellValue = ""
            ' A row without a vial always gets an enabled position cell.
            _grid.Item(row, _POSITIONS_COLUMN).Enabled = True
            formattedVolume = pos.Volume.ToString
        Else
            ' A position with vial.
            _grid.Item(row, _POSITIONS_COLUMN).CellValue = _
                                                          Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(pos.Vial.FullName, True)
            ' With a vial, the cell is disabled for locked positions, and
            ' _grid_CurrentCellActivating then moves activation to column 0.
            _grid.Item(row, _POSITIONS_COLUMN).Enabled = Not pos.Locked
            ' The displayed volume includes the vial's minimum volume: Volume 200 with MinVolume
            ' 50 displays as 250.
            formattedVolume = CStr(pos.Volume + pos.Vial.MinVolume)
        End If

        ' If the cell content has changed, update the sorting indicator.
        If cellValue <> CStr(_grid.Item(row, _POSITIONS_COLUMN).CellValue) Then
            If _sortedColumn = _POSITIONS_COLUMN Then
                _grid.Item(_HEADLINE_ROW, _sortedColumn).CellType = _DEFAULT_COLUMNHEADERNAME
                _sortedColumn = -1
            End If
        End If


        ' The volume cell
        If pos.Full Then
            ' The first matching case wins: Full shows the full-vial text, Exact adds the Exactly
            ' prefix, a mix position shows the empty-vial text, and a position with both a volume
            ' and a mix volume is also shown with Exactly. Any other position shows the plain
            ' number.
            formattedVolume = _fullText
        ElseIf pos.Exact Then
            formattedVolume = "Exactly " & formattedVolume
        ElseIf pos.MixPosition Then
            ' Unknown volume
            formattedVolume = _emptyText
        ElseIf pos.Volume > 0 AndAlso pos.MixVolume > 0 Then
            ' Exactly pos.MixVolume is a valid position.
            formattedVolume = "Exactly " & formattedVolume
        End If

        _grid.Item(row, _VOLUME_COLUMN).CellValue = formattedVolume


        ' The content cell
        Dim positionContents As String
        ' Content is cut at the first tilde when the tilde is not the first character: Buffer~x
        ' shows Buffer, while ~x stays unchanged.
        If pos.Content.IndexOf("~") > 0 Then
            positionContents = pos.Content.Split("~".ToCharArray, 2)(0)
        Else
            positionContents = pos.Content
        End If

        ' Mix positions and positions with a mix volume get a localized suffix carrying the mix
        ' volume.
        If pos.MixPosition OrElse pos.MixVolume > 0 Then
            ' Append Mix to the description of the vial position.
            Dim mixText As String = StringTable.GetString(OneParameterStringResourceId.MixVialContentSuffix, pos.MixVolume)
            positionContents = positionContents & mixText
        End If

        _grid.Item(row, _CONTENT_COLUMN).CellValue = positionContents


        ' The region cell
        _grid.Item(row, _REGION_COLUMN).CellValue = pos.Region.Name

        ' The user defined cells
        Dim gridColumn As Integer = _FIRST_CUSTOM_COLUMN
        ' Each custom column shows the position's value for that property name, or an empty string
        ' when the position lacks it.
        For Each propertyName In _customColumns
            propertyValue = pos.Properties.GetProperty(propertyName, "")
            _grid.Item(row, gridColumn).CellValue = propertyValue
            gridColumn += 1
        Next

    End Sub 'TransferSinglePositionToGrid

    ''' <summary>
    ''' Refills every grid row from _gridMDLPositions in one update batch, then ensures a current
    ''' cell and refits the columns. _updating is set throughout so the edit-complete handler
    ''' ignores these writes, and the Finally block resets it even when a transfer throws.
    ''' </summary>
    Private Sub UpdateAllMethodPositionsInGrid()
        Dim row As Integer
        row = _HEADLINE_ROW + _ROW_OFFSET

        Dim methodPosition As MDLMethodPosition
        With _grid
            Try
                .BeginUpdate()
                _updating = True
                ' The row count follows the list but never drops below one.
                .RowCount = System.Math.Max(1, _gridMDLPositions.Count)
                For Each methodPosition In _gridMDLPositions
                    TransferSinglePositionToGrid(methodPosition, row)
                    ' Increment the relevant variables
                    row += 1
                Next methodPosition

                ' No CurrentCell, get it a cell to stand on if there are any cells to stand on
                If Not .CurrentCell.HasCurrentCell Then
                    ' Without a current cell, the first data row's position cell becomes current.
                    .CurrentCell.MoveTo(_HEADLINE_ROW + _ROW_OFFSET, _POSITIONS_COLUMN)
                End If

                ResizeGrid()
            Finally
                .EndUpdate()
                _updating = False
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Copies methodPositions into _gridMDLPositions and redraws the grid. Any sort marker is
    ''' cleared first because the new list order is tied to no column. With sort True the list is
    ''' ordered by position ascending and the position header gets the arrow and an Ascending Tag,
    ''' so the next click on that header flips to descending.
    ''' </summary>
    Private Sub TransferPositionsToGrid(ByVal methodPositions As MDLMethodPositionList, ByVal sort As Boolean)
        If _sortedColumn >= 0 Then
            _grid.Item(_HEADLINE_ROW, _sortedColumn).CellType = _DEFAULT_COLUMNHEADERNAME
            _sortedColumn = -1
        End If

        _gridMDLPositions.Clear()

        Dim methodPosition As MDLMethodPosition
        For Each methodPosition In methodPositions
            _gridMDLPositions.Add(methodPosition)
        Next


        If sort Then
            _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(MDLMethodPositionSortBy.Position, SortOrder.Ascending))

            _grid.Item(_HEADLINE_ROW, _POSITIONS_COLUMN).CellType = _SORT_COLUMNHEADERNAME
            _sortedColumn = _POSITIONS_COLUMN
            _grid.Item(_HEADLINE_ROW, _POSITIONS_COLUMN).Tag = System.ComponentModel.ListSortDirection.Ascending
        End If


        UpdateAllMethodPositionsInGrid()
    End Sub 'TransferPositionsToGrid


    ''' <summary>
    ''' Rebuilds the rack tray's bookings from _gridMDLPositions: every vial is cleared, then each
    ''' position that has a vial books it again. The update batch ends in Finally, so the tray
    ''' repaints even if a booking fails.
    ''' </summary>
    Private Sub TransferMethodPositionDataToRack()
        Try
            ' Start updating... (smooth graphic)
            _rackTray.BeginUpdate()

            ' Clear old selection...
            Dim rackVial As Vial
            For Each rackVial In _rackTray.Vials
                rackVial.Clear()
            Next rackVial

            ' Set selection...
            Dim methodPosition As MDLMethodPosition
            For Each methodPosition In _gridMDLPositions
                If Not methodPosition.Vial Is Nothing Then
                    UpdateRackTrayWithMethodPosition(methodPosition)
                End If
            Next methodPosition

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        Finally
            _rackTray.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Books the position's vial in the tray. The vial that currently carries this position in its
    ''' Tag is cleared first, so moving a position to another vial frees the old one. The new vial
    ''' receives volume, colour, lock state and, for mix positions, the mix volume, and its Tag is
    ''' set to the position; vial clicks, drops and tooltips use this Tag to find a vial's position.
    ''' </summary>
    Private Sub UpdateRackTrayWithMethodPosition(ByVal methodPosition As MDLMethodPosition)

        Dim oldVialElement As Vial = Nothing
        If _rackTray.IsVialWithTagPresent(methodPosition, oldVialElement) Then
            oldVialElement.Clear()
        End If

        Dim vialElement As Vial = methodPosition.Vial
        If Not vialElement Is Nothing Then
            ' MixVolume is copied only for mix positions or positions that have a mix volume.
            If methodPosition.MixPosition OrElse (methodPosition.MixVolume > 0) Then
                vialElement.MixVolume = methodPosition.MixVolume
            End If

            vialElement.Volume = methodPosition.Volume
            vialElement.Color = methodPosition.Color
            vialElement.Booked = True
            vialElement.Locked = methodPosition.Locked
            vialElement.Tag = methodPosition
        End If

    End Sub 'UpdateRackTrayWithMethodPosition

    ''' <summary>
    ''' Steps through the grid rows, reads the vial name in each position cell and links it to the
    ''' row's method position when the vial exists, is free or already this position's, and supports
    ''' mix positions where needed; otherwise the position loses its vial. Locked positions keep
    ''' their own vial, and their grid text is rewritten from it. Every vial is cleared before the
    ''' loop, so only the links made here stay booked.
    ''' </summary>
    Private Sub TransferPositionsFromGridToRackWithoutErrorMessages()
        ' Moves the settings from _grid to _rack without displaying error messages. 
        ' Is used after positions have been imported.

        ' The rackTray is updated from the grid. The MDLMDethodPositions are updated from the grid-settings and 
        ' the MDLMDethodPositions are updated from the rackTray. This is not an optimal way to perforn this task.
        ' This method was written instead of changing the method that performs this task because the layout 
        ' in the release is "close" and this change seems to be the less dangerous...

        Dim row As Integer
        Dim positionName As String
        Dim vialElement As Vial


        Dim methodPosition As MDLMethodPosition

        Try
            ' Move interface positions to rack
            _rackTray.BeginUpdate()
            _rackTray.EnableVialVolumeOveruseProtection = False ' this clear disnt clear mix volumes

            _grid.BeginUpdate()

            ' Don't check for errors... Just handle the legal cases
            ' First clear everything...
            For Each vialElement In _rackTray.Vials
                vialElement.Clear()
            Next

            ' Set content...
            For row = _HEADLINE_ROW + _ROW_OFFSET To _grid.RowCount
                ' FormatVialName with False gives the form used for tray lookups, the same form
                ' the edit handler and VerifyAndBuild look up.
                positionName = Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(_grid.Item(row, _POSITIONS_COLUMN).Text, False)

                ' The first row past the list ends the method; Exit Sub still runs the Finally
                ' block, so both controls end their update batches and refresh.
                If (row - _ROW_OFFSET) >= _gridMDLPositions.Count Then
                    ' When the row is pointing on the insert-row: quit
                    Exit Sub
                End If

                methodPosition = CType(_gridMDLPositions.Item(row - _ROW_OFFSET), MDLMethodPosition)

                If methodPosition.Locked Then
                    ' Handle locked object
                    If Not methodPosition.Vial Is Nothing Then
                        _grid.Item(row, _POSITIONS_COLUMN).Text = Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(methodPosition.Vial.FullName, True)
                        UpdateRackTrayWithMethodPosition(methodPosition)
                    End If
                Else
                    ' Positions handle non-locked vials
                    If _rackTray.IsVialPresent(positionName) Then
                        vialElement = _rackTray.GetVial(positionName)

                        ' A vial booked by a different position is refused here without a message.
                        If vialElement.IsUsed AndAlso vialElement.Tag IsNot methodPosition Then
                            ' Vial is not free for use. Consider it as not indicated..
                            methodPosition.Vial = Nothing
                        Else

                            If methodPosition.MixPosition OrElse methodPosition.MixVolume > 0 Then
                                If Not vialElement.Rack.SupportsMixVials Then
                                    ' Mix vial is not allowed in this rack. 
                                    methodPosition.Vial = Nothing
                                    ' This could not occur in DataManagementTools
                                    ' Skip these settings. The position will be considered without explicit vial.
                                    Continue For
                                End If
                            End If

                            ' The link is written to the grid row and booked in the tray, which
                            ' also frees any vial this position held before.
                            methodPosition.Vial = vialElement
                            TransferSinglePositionToGrid(methodPosition, row)
                            UpdateRackTrayWithMethodPosition(methodPosition)
                        End If
                    Else
                        ' position name not found 
                        methodPosition.Vial = Nothing
                        ' This could not occur in DataManagementTools
                    End If
                End If
            Next
        Finally
            _grid.EndUpdate()
            _grid.Refresh()
            _rackTray.EndUpdate()
            _rackTray.Refresh()
        End Try
    End Sub 'TransferPositionsFromGridToRackWithoutErrorMessages


#End Region 'Transfer data between gird and rack

#Region "Import / Export"

    ''' <summary>
    ''' Imports a position file: loads it, frees the unlocked positions on both current racks,
    ''' mounts the racks the file names, writes the file's positions into the grid and links them to
    ''' vials. A rack name matching no listed rack raises a reportable exception whose message is
    ''' shown; unauthorized file access shows a localized message. Other exceptions pass to the
    ''' caller.
    ''' </summary>
    Private Sub ImportPositionsFromFile(ByVal fileName As String)

        Dim importer As New PositionImporter
        Try
            Dim rack1Name As String = Nothing
            Dim rack2Name As String = Nothing
            ' The file's rack names come back through the two ByRef arguments, which start as
            ' Nothing.
            importer.LoadImportFile(fileName, rack1Name, rack2Name)

            ' Positions are freed before the racks change, so no position keeps a vial of a rack
            ' that is about to be replaced.
            ClearAllPositionsRelatedToRack(_rackTray.RackR1)
            ClearAllPositionsRelatedToRack(_rackTray.RackR2)

            Dim allAvailableRacks As New ArrayList
            ' Candidates come from both combo boxes, including the none placeholders; the type
            ' filters below decide which racks can serve as each rack.
            allAvailableRacks.AddRange(_reagentRackComboBox.Items)
            allAvailableRacks.AddRange(_sampleRackComboBox.Items)

            Dim rack1 As Rack = Nothing
            ' Nothing and an empty name both mean no rack, since Visual Basic compares Nothing
            ' equal to an empty string.
            If rack1Name <> "" Then
                Dim candidateRack As Rack
                For Each candidateRack In allAvailableRacks
                    ' The first rack must be a Sample or SampleAndReagent rack, matched
                    ' case-insensitively against its display text, full name or short name; the
                    ' first match is used, and its content is cleared because mapping into the
                    ' grid refills it.
                    If candidateRack.RackType = RackType.Sample OrElse candidateRack.RackType = RackType.SampleAndReagent Then
                        ' Comparing all vials would be a better solution, but it takes time...
                        If String.Compare(candidateRack.ToString, rack1Name, True) = 0 _
                        OrElse String.Compare(candidateRack.Name, rack1Name, True) = 0 _
                        OrElse String.Compare(candidateRack.ShortName, rack1Name, True) = 0 Then
                            rack1 = candidateRack
                            rack1.ClearContent() 'The rack is updated during Map to grid.
                            Exit For
                        End If
                    End If
                Next candidateRack
                If rack1 Is Nothing Then
                    'Could not find the selected rack in the supported rack list.
                    Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.InvalidRackSpecifiedInPositionImport, rack1Name, "Rack1")
                End If
            End If

            Dim rack2 As Rack = Nothing
            If rack2Name <> "" Then
                Dim candidateRack As Rack
                For Each candidateRack In allAvailableRacks
                    ' The second rack must be a Reagent rack, matched in the same three ways.
                    If candidateRack.RackType = RackType.Reagent Then
                        ' Comparing all vials would be a better solution, but it takes time...
                        If String.Compare(candidateRack.ToString, rack2Name, True) = 0 _
                        OrElse String.Compare(candidateRack.Name, rack2Name, True) = 0 _
                        OrElse String.Compare(candidateRack.ShortName, rack2Name, True) = 0 Then
                            rack2 = candidateRack
                            rack2.ClearContent() 'The rack is updated during Map to grid.
                            Exit For
                        End If
                    End If
                Next candidateRack
                If rack2 Is Nothing Then
                    'Could not find the selected rack in the supported rack list.
                    Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.InvalidRackSpecifiedInPositionImport, rack2Name, "Rack2")
                End If
            End If

            ' Racks are remounted only when the file named at least one; SetRacks replaces an
            ' unnamed one with an empty rack.
            If (rack1Name <> "") OrElse (rack2Name <> "") Then
                SetRacks(rack1, rack2)
            End If

            ' The importer writes names and volumes into the grid's position and volume columns;
            ' the next call reads those names back and links the vials.
            importer.MapPositionsToGrid(_grid, _POSITIONS_COLUMN, _VOLUME_COLUMN)

            TransferPositionsFromGridToRackWithoutErrorMessages()

            ' Each warning gets its own message box; only an import without warnings shows the
            ' success message.
            If importer.WarningMessages.Count > 0 Then
                Dim warning As String
                For Each warning In importer.WarningMessages
                    ControlSoftware.MessageBox(Me, warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Next
            Else
                ' Pop up a message to the user stating that everything that has to be imported is imported.
                ControlSoftware.MessageBox(Me, _
                                           StringTable.GetString(StringResourceId.AllPositionsHaveBeenSuccessfullyImported), _
                                           MessageBoxButtons.OK, _
                                           MessageBoxIcon.Information)


            End If
        Catch ex As UnauthorizedAccessException
            ControlSoftware.MessageBox(Me, _
                                       StringTable.GetString(StringResourceId.UnauthorizedFileAccess), _
                                       MessageBoxButtons.OK, _
                                       MessageBoxIcon.Stop)
        Catch ex As ReportableApplicationManagementException
            ControlSoftware.MessageBox(Me, ex.ErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

    End Sub

#End Region 'Import / Export

#Region "User interface update"

    ''' <summary>
    ''' Disables a rack combo box whenever its rack may not be swapped: the reagent box when the run
    ''' settings lock R2, when the reagent rack holds locked vials, or when it is a SampleAndReagent
    ''' rack and R1 is locked; the sample box when R1 is locked or the sample rack holds locked
    ''' vials.
    ''' </summary>
    Private Sub UpdateLockStateOfRacks()
        If _runSettings.IsRackLocked(RackPosition.R2) OrElse _rackTray.ReagentRack.ContainsLockedVials Then
            _reagentRackComboBox.Enabled = False
        ElseIf _rackTray.ReagentRack.RackType = RackType.SampleAndReagent AndAlso _runSettings.IsRackLocked(RackPosition.R1) Then
            _reagentRackComboBox.Enabled = False
        Else
            _reagentRackComboBox.Enabled = True
        End If

        If _runSettings.IsRackLocked(RackPosition.R1) OrElse _rackTray.SampleRack.ContainsLockedVials Then
            _sampleRackComboBox.Enabled = False
        Else
            _sampleRackComboBox.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets menu and button visibility from the wizard mode and the instrument state; called at the
    ''' end of InitializeControls and on each instrument connection event.
    ''' </summary>
    Private Sub UpdateUserInterface()

        'menuitem should not exist in wizzard mode because it sould not be saved from run option.
        Dim showSaveMenuItems As Boolean = (_wizardService.WizardDefinition.TemplateFileType <> TemplateFileTypes.None) _
            AndAlso (_wizardService.WizardMode <> WizardMode.RunPublished)

        ' The save entries need a template file type and are hidden in RunPublished mode; printing
        ' the template needs only the file type.
        _saveSeparatorMenuItem.Visible = showSaveMenuItems
        _saveMenuItem.Visible = showSaveMenuItems
        _saveAsMenuItem.Visible = showSaveMenuItems

        _printWizardTemplateMenuItem.Visible = _wizardService.WizardDefinition.TemplateFileType <> TemplateFileTypes.None

        _automaticPositionImportMenuItem.Enabled = ControlSoftware.ImportRackPositionsEnabled

        Dim currentState As InstrumentState = InstrumentManager.Instance.InstrumentState

        ' Ejecting needs an online instrument with a docked chip.
        _ejectRackButton.Enabled = (currentState.InstrumentOnline AndAlso _
                                    currentState.ChipState = ChipState.Docked)


        ' With a prepare-run step after this one, Next always just advances.
        If _runSettings.ShowPrepareRunWizardStep Then
            _nextButton.Visible = True
            _saveAsButton.Visible = False
            _nextButton.Enabled = True
            _nextButton.Text = StringTable.GetString(StringResourceId.NextButtonText)
        Else
            ' Otherwise Next starts the run: it is visible when the system is available and run
            ' start is not disabled, or in RunPublished mode, and enabled only when the instrument
            ' is online or the offline debug run is allowed. In every other case Save As takes its
            ' place on the same spot.
            Dim isSystemAvailable As Boolean = (currentState.InstrumentOnline OrElse ControlSoftware.DebugOfflineWizardRun)
            ' make it possible to run a method not connectable to an instrument i.e. with file based system browser.
            If (isSystemAvailable AndAlso Not _runSettings.DisableRunStart) OrElse _wizardService.WizardMode = WizardMode.RunPublished Then
                _nextButton.Visible = True
                _saveAsButton.Visible = False
                'Hide save as button

                _nextButton.Enabled = isSystemAvailable
            Else
                'if run button is disbaled
                ' show save as button instead
                _nextButton.Visible = False
                _saveAsButton.Visible = True
                _saveAsButton.Location = _nextButton.Location
            End If
        End If
    End Sub

#End Region ' User interface update

#Region "Helper methods"

    ''' <summary>
    ''' Makes the given row the only selected row and the current cell's row, then scrolls it into
    ''' view.
    ''' </summary>
    Private Sub SelectGridRow(ByVal row As Integer)
        'Makes sure that the row corresponding to the selected vials is selected.
        _grid.Selections.Clear()
        _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
        _grid.Selections.SelectRange(GridRangeInfo.Row(row), True)
        _grid.CurrentCell.ScrollInView()
    End Sub 'SelectGridRow

    ''' <summary>
    ''' Frees every unlocked position whose vial belongs to targetRack, compared by reference, and
    ''' redraws those rows. rowIndex advances on every position, matched or not, so it stays equal
    ''' to list index + _ROW_OFFSET. Locked positions keep their vials.
    ''' </summary>
    Private Sub ClearAllPositionsRelatedToRack(ByVal targetRack As Rack)
        Try
            _grid.BeginUpdate()
            _rackTray.BeginUpdate()

            Dim rowIndex As Integer
            Dim methodPosition As MDLMethodPosition
            rowIndex = _HEADLINE_ROW + _ROW_OFFSET

            For Each methodPosition In _gridMDLPositions
                If Not methodPosition.Vial Is Nothing AndAlso methodPosition.Vial.Rack Is targetRack AndAlso _
                    Not methodPosition.Locked Then
                    methodPosition.Vial.Clear()
                    methodPosition.Vial = Nothing
                    TransferSinglePositionToGrid(methodPosition, rowIndex)
                End If
                rowIndex += 1
            Next methodPosition
        Finally
            _rackTray.EndUpdate()
            _grid.EndUpdate()
            _grid.Refresh()
        End Try
    End Sub

    Private Function GetCurrentCellStyleInfo() As GridStyleInfo
        Return _grid.Item(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex)
    End Function

    ''' <summary>
    ''' Selects the grid row of the position booked in selectedVial; a vial without a position Tag,
    ''' or whose position is not in the list, changes nothing.
    ''' </summary>
    Private Sub SelectGridRowFromVial(ByVal selectedVial As Vial)
        If selectedVial.IsUsed AndAlso TypeOf selectedVial.Tag Is MDLMethodPosition Then
            Dim selectedRow As Integer = _gridMDLPositions.IndexOf(selectedVial.Tag)
            If selectedRow >= 0 Then
                SelectGridRow(selectedRow + _ROW_OFFSET)
            End If
        End If
    End Sub 'SelectGridRowFromVial

    ''' <summary>
    ''' Refits grid columns and rows. Without user-set widths, columns are fitted to content and
    ''' headers without shrinking, the first fitted content width is kept in the wizard service as a
    ''' lower bound, and the content column takes leftover width. With user-set widths, only the
    ''' leftover widening applies, and only above that bound. While fitting, every header
    ''' temporarily uses the sort header cell type; afterwards only the sorted column keeps it.
    ''' </summary>
    Private Sub ResizeGrid()
        ' l. 20080225 fix print columnsize problems
        With _grid
            ' Undo recording is turned off for these width and height changes.
            .CommandStack.Enabled = False
            ' Disable any repainting operations (intended to boost performance)
            .BeginUpdate()

            Dim col As Integer
            Dim cols As Integer = .ColCount
            For col = 1 To cols
                _grid.Item(_HEADLINE_ROW, col).CellType = _SORT_COLUMNHEADERNAME
            Next col

            Dim w As Integer

            If _wizardService.RackPositionsWizardStepGridColumnWidths Is Nothing Then
                ' Adjust column and row size. The autosize property has no real effect...
                'l. 20080225
                ' Do not set columnwidths when there are positions imported. 
                ' An exception will be thrown in acolumn with spaces
                .ColWidths.ResizeToFit(GridRangeInfo.Cols(_POSITIONS_COLUMN, .ColCount), GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.IncludeHeaders)

                ' First time, default width - remember this
                If _wizardService.RackPositionsWizardStepGridcontentColumnMinwidth = 0 Then
                    ' The first fitted width of the content column is kept in the wizard
                    ' service, also for later openings, and is the lower limit once user-set
                    ' widths exist.
                    _wizardService.RackPositionsWizardStepGridcontentColumnMinwidth = _grid.ColWidths(_CONTENT_COLUMN)
                End If

                ' Width of grid minus column width when width is smallest
                w = .GridBounds.Width - .ColWidths.GetTotal(_POSITIONS_COLUMN, .ColCount) + .ColWidths.GetSize(_CONTENT_COLUMN)
                ' w is the width the content column would need to fill the grid: bounds 800, all
                ' columns 650 and content 200 give w = 350, so the content column grows to 350.
                ' When the columns already overflow, w is smaller and nothing shrinks, which
                ' leaves room for a horizontal scrollbar.
                If w > .ColWidths.Item(_CONTENT_COLUMN) Then
                    ' Enlarge if we have constraint space. The reason we don't set column width to actual remaining width 
                    ' in every resize is that if we do this we never get any horizontal scrollbar and thats not good...
                    .ColWidths.Item(_CONTENT_COLUMN) = w
                End If

                ' Get height of each cell in col 4
                ' Then set the row height of the entire row to the tallest cell
                .RowHeights.ResizeToFit(GridRangeInfo.Cells(_POSITIONS_COLUMN, .ColCount, .RowCount, .ColCount), _
                                                                                GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.IncludeHeaders)
            Else
                ' With stored widths, the same leftover width is applied only when it exceeds the
                ' content column's first fitted width.
                w = .GridBounds.Width - .ColWidths.GetTotal(_POSITIONS_COLUMN, .ColCount) + .ColWidths.GetSize(_CONTENT_COLUMN)
                If w > _wizardService.RackPositionsWizardStepGridcontentColumnMinwidth Then
                    .ColWidths.Item(_CONTENT_COLUMN) = w
                End If
            End If

            Dim i As Integer
            For i = 1 To .ColCount
                _grid.Item(_HEADLINE_ROW, i).CellType = _DEFAULT_COLUMNHEADERNAME
            Next i

            ' The sorted column gets its arrow header back.
            If _sortedColumn >= 0 Then
                _grid.Item(_HEADLINE_ROW, _sortedColumn).CellType = _SORT_COLUMNHEADERNAME
            End If

            ' Keeps the current row visible after resizing; nothing is scrolled while the header
            ' row is current.
            If .CurrentCell.RowIndex > 0 Then
                .ScrollCellInView(.CurrentCell.RowIndex, _VOLUME_COLUMN)
            End If

            ' End Updating
            .EndUpdate()
            .Refresh()
        End With
    End Sub 'ResizeGrid

    ''' <summary>
    ''' Row 1 maps to list index 0, so row 3 returns _gridMDLPositions(2); the header row or a row
    ''' past the list gives Nothing.
    ''' </summary>
    Private Function GetCurrentMethodPosition() As MDLMethodPosition
        ' Returns the MDLMethodPosition on the row that is current.
        ' If the method returns Nothing there is either a problem, or there is no current position.
        If _grid.CurrentCell.HasCurrentCell Then
            Dim rowIndex As Integer = _grid.CurrentCell.RowIndex - _ROW_OFFSET ' = _HEADLINE_ROW - _ROW_OFFSET
            If rowIndex >= 0 AndAlso rowIndex < _gridMDLPositions.Count Then
                Return CType(_gridMDLPositions(rowIndex), MDLMethodPosition)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sorts _gridMDLPositions by the clicked column in the given direction, redraws every row,
    ''' moves the sort arrow to that header and stores the direction in its Tag. The current row's
    ''' position is remembered first and made current again afterwards, so the cursor follows the
    ''' position rather than staying on the row number.
    ''' </summary>
    Private Sub SortCol(ByVal sortColumn As Integer, ByVal listSortDirection As System.ComponentModel.ListSortDirection)
        _grid.Focus()
        _grid.BeginUpdate()
        Dim selectedPosition As MDLMethodPosition = GetCurrentMethodPosition()

        Dim gridSortOrder As SortOrder = SortOrder.Ascending
        If listSortDirection = System.ComponentModel.ListSortDirection.Descending Then
            gridSortOrder = SortOrder.Descending
        End If

        ' Each position's SortIndex is first set to its current list index, the same field BagIO
        ' fills when it stores the order.
        Dim num As Integer = 0
        Dim methodPosition As MDLMethodPosition
        For Each methodPosition In _gridMDLPositions
            methodPosition.SortIndex = num
            num += 1
        Next


        ' Note that I may not use 'Case _POSITIONS_COLUMN TO _REGION_COLUMN'
        ' Because the code is used for language localization.
        Select Case sortColumn
            Case _POSITIONS_COLUMN
                _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(MDLMethodPositionSortBy.Position, gridSortOrder))

            Case _VOLUME_COLUMN
                _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(MDLMethodPositionSortBy.Volume, gridSortOrder))

            Case _CONTENT_COLUMN
                _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(MDLMethodPositionSortBy.Content, gridSortOrder))

            Case _REGION_COLUMN
                _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(MDLMethodPositionSortBy.Region, gridSortOrder))

            ' Custom columns sort by property name: column 6 sorts by _customColumns(1).
            Case Else
                _gridMDLPositions.Sort(New MDLMethodPosition.MDLMethodPositionComparer(CType(_customColumns(sortColumn - _FIRST_CUSTOM_COLUMN), String), gridSortOrder))
        End Select

        UpdateAllMethodPositionsInGrid()

        ' Decorate the column header with the appropiate arrow.
        If _sortedColumn >= 0 Then
            _grid.Item(_HEADLINE_ROW, _sortedColumn).CellType = _DEFAULT_COLUMNHEADERNAME
        End If

        _grid.Item(_HEADLINE_ROW, sortColumn).CellType = _SORT_COLUMNHEADERNAME
        _sortedColumn = sortColumn

        _grid.Item(_HEADLINE_ROW, sortColumn).Tag = listSortDirection

        _grid.EndUpdate()
        _grid.Refresh()

        If Not selectedPosition Is Nothing Then
            num = _gridMDLPositions.IndexOf(selectedPosition)
            If num >= 0 AndAlso num < _gridMDLPositions.Count Then
                _grid.CurrentCell.MoveTo(num + _ROW_OFFSET, _POSITIONS_COLUMN)
            End If
        End If

    End Sub 'SortCol

    ''' <summary>
    ''' Ends an edit in progress, which raises _grid_CurrentCellEditingComplete, and returns False
    ''' only if that handler refused the value; with no edit in progress the flag stays False and
    ''' the result is True. Callers use it to block header sorting and rack actions while a refused
    ''' position name is pending.
    ''' </summary>
    Private Function EndEditAndVerifyNewCurrentCellValue() As Boolean
        _badCurrentCellValue = False
        If _grid.CurrentCell.IsEditing Then
            _grid.EndEdit()
        End If
        Return _badCurrentCellValue = False
    End Function

    ''' <summary>
    ''' Exports the current grid to a temporary file, starts the configured import program on it
    ''' from the program's own directory and waits in a dialog; when the dialog returns True, the
    ''' file is imported back through ImportPositionsFromFile. Does nothing when position import is
    ''' not enabled.
    ''' </summary>
    Private Sub RunAutomaticPositionImport()
        If ControlSoftware.ImportRackPositionsEnabled Then
            Dim tmpFile As New Solrato.IO.TempFile("~pos")

            PositionImporter.ExportPositionsToFile(tmpFile.TempFileName, _grid, _rackTray.RackR1.Name, _rackTray.RackR2.Name, False)


            Dim importProcess As New Process

            Dim startInfo As ProcessStartInfo = importProcess.StartInfo

            startInfo.UseShellExecute = True
            startInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(ControlSoftware.ImportRackPositionsProgram))
            startInfo.FileName = ControlSoftware.ImportRackPositionsProgram
            ' The path is wrapped in double quotes when it contains a space after its first
            ' character, so the program receives it as one argument.
            If tmpFile.TempFileName.IndexOf(" "c) > 0 Then
                Dim arguments As New StringBuilder
                arguments.Append(""""c)
                arguments.Append(tmpFile.TempFileName)
                arguments.Append(""""c)
                startInfo.Arguments = arguments.ToString
            Else
                startInfo.Arguments = tmpFile.TempFileName
            End If

            startInfo.WindowStyle = ProcessWindowStyle.Normal

            importProcess.Start()

            If WaitingForImportDialogBox.DoModal(Me, importProcess, WaitingForImportDialogBox.ImportType.rackPositions) Then
                ImportPositionsFromFile(tmpFile.TempFileName)
            End If
        End If
    End Sub 'RunAutomaticPositionImport

#Region "Grid colwidhts storage"
    ''' <summary>
    ''' Returns the widths of columns 1 to ColCount, so the list length equals ColCount, which
    ''' InitiateGrid checks before reusing the list.
    ''' </summary>
    Private Function GetGridColumnWidths() As List(Of Integer)
        Dim ret As New List(Of Integer)
        For col As Integer = 1 To _grid.ColCount
            ret.Add(_grid.ColWidths(col))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Applies widths to columns from 1 on; entries past ColCount are ignored, and columns without
    ''' an entry keep their width.
    ''' </summary>
    Private Sub SetGridColumnWidths(ByVal widths As List(Of Integer))
        Dim col As Integer = 1
        For Each columnWidth As Integer In widths
            If col <= _grid.ColCount Then
                _grid.ColWidths(col) = columnWidth
            End If
            col += 1
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Headers shorter than _TOO_LONG_HEADER stay as they are: Dilution, with 8 characters, is
    ''' kept, while Sample name, with 11, becomes Sample and name on two lines.
    ''' </summary>
    Private Function LimitHeaderLength(ByVal headerText As String) As String
        If headerText.Length < _TOO_LONG_HEADER Then
            Return headerText
        End If

        Return LinebreakInMiddle(headerText)
    End Function

    ''' <summary>
    ''' Replaces the space nearest the middle of the text with a line break. Only spaces at index 1
    ''' to Length - 2 count, so leading and trailing spaces are ignored, and on equal distance the
    ''' earlier space wins because the test is strict. Example: Sample Volume Ratio has length 19
    ''' and middle 9.5; the spaces at 6 and 13 are both 3.5 away, so the break goes after Sample.
    ''' Text without such a space is returned unchanged.
    ''' </summary>
    Public Function LinebreakInMiddle(ByVal text As String) As String
        Dim bestFoundIndex As Integer = -1
        Dim smallesDistanceFromTheMiddle As Double = Double.MaxValue
        For index As Integer = 1 To text.Length - 2
            If text(index) = " " AndAlso System.Math.Abs(index - text.Length / 2) < smallesDistanceFromTheMiddle Then
                smallesDistanceFromTheMiddle = System.Math.Abs(index - text.Length / 2)
                bestFoundIndex = index
            End If
        Next

        If bestFoundIndex <> -1 Then
            Return text.Substring(0, bestFoundIndex) & System.Environment.NewLine & text.Substring(bestFoundIndex + 1)
        Else
            Return text
        End If
    End Function

    ''' <summary>
    ''' Undoes AddLocked: returns the text before the character that precedes the first occurrence
    ''' of locked, so the opening parenthesis and the word are removed. Null or empty text is
    ''' returned as it is.
    ''' </summary>
    Private Function RemoveLocked(ByVal menuText As String) As String
        If String.IsNullOrEmpty(menuText) Then
            Return menuText
        End If
        Dim lockedIndex As Integer = menuText.IndexOf("locked")
        If lockedIndex > -1 Then
            Return menuText.Substring(0, lockedIndex - 1)
        Else
            Return menuText
        End If
    End Function
    ''' <summary>
    ''' Appends the locked mark in parentheses unless the text is Nothing.
    ''' </summary>
    Private Function AddLocked(ByVal menuText As String) As String
        If IsNothing(menuText) Then
            Return menuText
        Else
            Return menuText & " (locked)"
        End If
    End Function

    ''' <summary>
    ''' Enables or disables the menu entries that change positions and adds the locked mark to their
    ''' texts or removes it. When unlocked, the automatic import entry is enabled only if position
    ''' import is enabled. Called from InitializeControls with the run settings' lock flag.
    ''' </summary>
    Private Sub UpdatePositioningAndImportMenuItems(ByVal locked As Boolean)
        If locked Then
            _defaultPositionsMenuItem.Enabled = False
            _autoPositioningMenuItem.Enabled = False
            _automaticPositionImportMenuItem.Enabled = False
            _importPositionFileMenuItem.Enabled = False
            _clearPositionsMenuItem.Enabled = False
            _defaultPositionsMenuItem.Text = AddLocked(_defaultPositionsMenuItem.Text)
            _autoPositioningMenuItem.Text = AddLocked(_autoPositioningMenuItem.Text)
            _automaticPositionImportMenuItem.Text = AddLocked(_automaticPositionImportMenuItem.Text)
            _importPositionFileMenuItem.Text = AddLocked(_importPositionFileMenuItem.Text)
            _clearPositionsMenuItem.Text = AddLocked(_clearPositionsMenuItem.Text)
        Else
            _defaultPositionsMenuItem.Enabled = True
            _autoPositioningMenuItem.Enabled = True
            _automaticPositionImportMenuItem.Enabled = ControlSoftware.ImportRackPositionsEnabled
            _importPositionFileMenuItem.Enabled = True
            _clearPositionsMenuItem.Enabled = True
            _defaultPositionsMenuItem.Text = RemoveLocked(_defaultPositionsMenuItem.Text)
            _autoPositioningMenuItem.Text = RemoveLocked(_autoPositioningMenuItem.Text)
            _automaticPositionImportMenuItem.Text = RemoveLocked(_automaticPositionImportMenuItem.Text)
            _importPositionFileMenuItem.Text = RemoveLocked(_importPositionFileMenuItem.Text)
            _clearPositionsMenuItem.Text = RemoveLocked(_clearPositionsMenuItem.Text)
        End If
    End Sub

#End Region ' Helper methods

#Region "Boilerplate code"
    ''' <summary>
    ''' Builds the designer controls; the check after InitializeComponent reports a missing
    ''' _menuButton in a message box, since InitiateSize positions the eject button from it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


        ' d. 20080310
        ' The _menuButton got cleaned away by the generated InitializeComponent code.
        ' Check for existence of the class variable _menuButton.
        If _menuButton Is Nothing Then
            MsgBox("ERROR! _menuButton got cleaned away again!!! This must be fixed immediately.")
        End If
    End Sub

#End Region

#Region "Events:"

    ''' <summary>
    ''' Runs once the form is shown, after InitializeControls has set _result. Saved positions that
    ''' could not be reused are reported first. Automatic import then needs either no saved
    ''' positions or unusable ones; the rack-requirements failure shows its message but does not
    ''' start the import.
    ''' </summary>
    Private Sub RackPositionsWizardStep_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            If _result = MDLMethod.ReadBagIOPositionsResult.NotPossibleToUseSavedPositions Then
                MessageManager.Instance.ShowDialog(Me, My.Resources.Resources.FailedToUseSavedPositions, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
            ElseIf _result = MDLMethod.ReadBagIOPositionsResult.NotPossibleToUseSavedPositionsRackDoesNotMeetRequirements Then
                MessageManager.Instance.ShowDialog(Me, My.Resources.Resources.FailedToUseSavedPositionsRackDoesNotMeetRequirements, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
            End If

            ' Automatic import runs only when it is enabled, positions are not locked, no sample
            ' data was imported, and there were no saved positions or they could not be used.
            If ControlSoftware.AutomaticImportRackPositionsEnabled AndAlso Not _runSettings.LockPositions AndAlso _wizardService.ImportedSampleData Is Nothing Then
                If _result = MDLMethod.ReadBagIOPositionsResult.NoBagIOPositions OrElse _result = MDLMethod.ReadBagIOPositionsResult.NotPossibleToUseSavedPositions Then
                    RunAutomaticPositionImport()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps activation on the position column: any other column is redirected there, a click on
    ''' the header row returns to the last active position's row or is cancelled, and a disabled
    ''' position cell sends activation to column 0, the hidden row-header column. The activated
    ''' row's position is remembered for the next header click.
    ''' </summary>
    Private Sub _grid_CurrentCellActivating(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs) Handles _grid.CurrentCellActivating
        Try
            ' First column may contain bad data...
            If e.ColIndex <> _POSITIONS_COLUMN Then
                e.ColIndex = _POSITIONS_COLUMN
            End If

            Dim rowIndex As Integer
            ' With the last active position now at list index 4 after a sort, a header click
            ' activates row 5.
            If e.RowIndex = _HEADLINE_ROW Then
                ' Return to last active position
                If Not _lastActiveMethodPosition Is Nothing Then
                    rowIndex = _gridMDLPositions.IndexOf(_lastActiveMethodPosition)
                    If rowIndex >= 0 Then
                        e.RowIndex = rowIndex + _ROW_OFFSET
                    Else
                        e.Cancel = True
                        Exit Sub
                    End If
                Else
                    ' Updated...
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            If Not _grid.Item(e.RowIndex, e.ColIndex).Enabled Then
                ' Not an active cell
                e.ColIndex = _POSITIONS_COLUMN - 1
            End If

            ' Store last active row
            rowIndex = e.RowIndex - _ROW_OFFSET ' = _HEADLINE_ROW - _ROW_OFFSET
            If rowIndex >= 0 AndAlso rowIndex < _gridMDLPositions.Count Then
                _lastActiveMethodPosition = CType(_gridMDLPositions.Item(rowIndex), MDLMethodPosition)
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_CurrentCellActivating

    ''' <summary>
    ''' Sorts when a header cell right of column 0 is clicked; a pending refused edit blocks the
    ''' sort with a beep. The header's Tag, the direction last used on that column, picks the
    ''' starting direction: no Tag or Ascending, whose value is 0, gives ascending, anything else
    ''' descending. Clicking the column that is already sorted flips that direction.
    ''' </summary>
    Private Sub _grid_CellClick(ByVal sender As Object, ByVal e As GridCellClickEventArgs) Handles _grid.CellClick
        Try
            Dim row As Integer
            Dim col As Integer
            ' The click position is taken from the mouse cursor and converted to a grid row and
            ' column.
            If _grid.PointToRowCol(_grid.PointToClient(System.Windows.Forms.Cursor.Position), row, col, 0) Then
                If row = _HEADLINE_ROW AndAlso col > 0 Then
                    If Not EndEditAndVerifyNewCurrentCellValue() Then
                        Beep()
                        Exit Sub
                    End If

                    If _grid.Item(_HEADLINE_ROW, col).Tag Is Nothing OrElse _
                        CInt(_grid.Item(_HEADLINE_ROW, col).Tag) = 0 Then
                        _sortDirection = System.ComponentModel.ListSortDirection.Ascending
                    Else
                        _sortDirection = System.ComponentModel.ListSortDirection.Descending
                    End If

                    'To improve user interaction, the grid is sorted by first column every other time the user 
                    'clicks the column headers. As a consequence will the sorting direction not track the 
                    'previos sorting direction in the same column.
                    If col <> _sortedColumn Then
                        'Sort first time the column is pushed.
                        SortCol(col, _sortDirection)
                    Else
                        'Sort by the opposite direction compared to last time.
                        If _sortDirection = System.ComponentModel.ListSortDirection.Ascending Then
                            _sortDirection = System.ComponentModel.ListSortDirection.Descending
                        Else
                            _sortDirection = System.ComponentModel.ListSortDirection.Ascending
                        End If
                        ' Trace: a first click on Volume sorts ascending; a second click reads
                        ' Ascending from the Tag and flips to descending; a third reads Descending
                        ' and flips to ascending. Clicking another column and then returning
                        ' reuses the stored direction without flipping.
                        SortCol(col, _sortDirection)
                    End If
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_CellClick

    ''' <summary>
    ''' Validates a vial name typed in the position column. An empty name frees the position's vial.
    ''' Otherwise the name must exist in the tray and the vial must be free or already this
    ''' position's; mix positions need a rack that supports mix vials, MaxVolume reaching the mix
    ''' volume and MinVolume not above MixVolume - Volume, and other positions need UsableVolume of
    ''' at least Volume. The first failing check shows its message; success links and books the
    ''' vial, failure resets the cell.
    ''' </summary>
    Private Sub _grid_CurrentCellEditingComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles _grid.CurrentCellEditingComplete
        ' Called when the current cell is edited...
        Dim positionName As String
        Dim verifiedPositionName As String
        Dim rowIndex As Integer
        Dim methodPosition As MDLMethodPosition

        Try
            ' Ignores cell writes made while UpdateAllMethodPositionsInGrid refills the grid.
            If _updating Then Exit Sub

            If _grid.CurrentCell.ColIndex <> _POSITIONS_COLUMN Then
                ' Only position column may be edited.
                _badCurrentCellValue = False
                Exit Sub
            End If
            positionName = CStr(_grid.Item(_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex).CellValue).Trim
            ' verifiedPositionName is the normalized form used for the tray lookup, while the
            ' message for an unknown name shows the text as typed.
            verifiedPositionName = Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(positionName, False)

            rowIndex = _grid.CurrentCell.RowIndex
            ' The header row and rows past the list are ignored without touching
            ' _badCurrentCellValue.
            If rowIndex < _HEADLINE_ROW + _ROW_OFFSET OrElse rowIndex - _ROW_OFFSET >= _gridMDLPositions.Count Then
                ' Non-existing row.
                Exit Sub
            End If

            methodPosition = CType(_gridMDLPositions.Item(rowIndex - _ROW_OFFSET), MDLMethodPosition)

            If positionName.Equals("") Then
                If Not methodPosition.Vial Is Nothing Then
                    methodPosition.Vial.Clear()
                End If
                methodPosition.Vial = Nothing
                TransferSinglePositionToGrid(methodPosition, rowIndex)
                _badCurrentCellValue = False
                Exit Sub
            End If

            ' Treated as bad until a check passes, so every message branch below leaves the flag
            ' True.
            _badCurrentCellValue = True

            ' Find the vial and return it
            If _rackTray.IsVialPresent(verifiedPositionName) Then
                Dim vialElement As Vial = _rackTray.GetVial(verifiedPositionName)

                If vialElement.IsUsed AndAlso vialElement.Tag IsNot methodPosition Then
                    ' Vial is not free for use. Consider it as not indicated..
                    ControlSoftware.MessageBox(Me, _
                                               StringTable.GetString(OneParameterStringResourceId.RackVerificationPositionAlreadyUsed, verifiedPositionName), _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Exclamation)

                ElseIf (methodPosition.MixPosition OrElse methodPosition.MixVolume > 0) AndAlso Not vialElement.Rack.SupportsMixVials Then
                    ' Mix vial is not allowed in this rack. 
                    ControlSoftware.MessageBox(Me, StringTable.GetString(OneParameterStringResourceId.RackDoesNotSupportMixVials, vialElement.Rack.ToString), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Skip these settings. The position will be considered invalid.

                ElseIf (methodPosition.MixPosition OrElse methodPosition.MixVolume > 0) AndAlso vialElement.MaxVolume < methodPosition.MixVolume Then
                    'Do not indicate miss fitting Mix vial
                    ControlSoftware.MessageBox(Me, StringTable.GetString(TwoParameterStringResourceId.RackVerificationMixCapacityTooSmall, verifiedPositionName, methodPosition.MixVolume), _
                                                MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)

                ElseIf (methodPosition.MixPosition OrElse methodPosition.MixVolume > 0) AndAlso vialElement.MinVolume > methodPosition.MixVolume - methodPosition.Volume Then
                    ' Example: MixVolume 500 and Volume 300 leave 200 for the vial's dead volume,
                    ' so a vial with MinVolume 250 is refused.
                    ControlSoftware.MessageBox(Me, StringTable.GetString(TwoParameterStringResourceId.RackVerificationMixDeadVolumeTooBig, verifiedPositionName, methodPosition.MixVolume - methodPosition.Volume), _
                                                MessageBoxButtons.OK, _
                                                MessageBoxIcon.Exclamation)

                ElseIf methodPosition.MixPosition = False AndAlso methodPosition.MixVolume = 0 AndAlso vialElement.UsableVolume < methodPosition.Volume Then
                    ' nonmix positions: just check if the vial can handle volume 
                    ControlSoftware.MessageBox(Me, StringTable.GetString(TwoParameterStringResourceId.RackVerificationVialCapacityIsTooLow, verifiedPositionName, methodPosition.Volume), _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)

                Else
                    ' It is OK. Store it.
                    _badCurrentCellValue = False
                    ' The accepted vial becomes the tray's selection, then the link is shown in
                    ' the grid and booked in the tray.
                    _rackTray.SelectedVial = vialElement
                    methodPosition.Vial = vialElement

                    TransferSinglePositionToGrid(methodPosition, rowIndex)

                    UpdateRackTrayWithMethodPosition(methodPosition)
                End If

            Else
                ControlSoftware.MessageBox(Me, _
                                           StringTable.GetString(OneParameterStringResourceId.RackVerificationInvalidPositionName, positionName), _
                                           MessageBoxButtons.OK, _
                                           MessageBoxIcon.Exclamation)

            End If

            ' A refused name is replaced by the position's previous vial name, or by an empty cell
            ' if it had none.
            If _badCurrentCellValue Then
                If methodPosition.Vial Is Nothing Then
                    _grid.Item(rowIndex, _POSITIONS_COLUMN).CellValue = ""
                Else
                    _grid.Item(rowIndex, _POSITIONS_COLUMN).CellValue = _
                                                        Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(methodPosition.Vial.FullName, True)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_CurrentCellEditingComplete

    ''' <summary>
    ''' Before editing starts, the tray selection mirrors the row: locked positions cancel the edit
    ''' and clear the selection, rows with a vial select that vial, and others clear it.
    ''' </summary>
    Private Sub _grid_CurrentCellStartEditing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _grid.CurrentCellStartEditing
        Try
            Dim methodPosition As MDLMethodPosition = GetCurrentMethodPosition()
            If methodPosition Is Nothing Then
                _rackTray.SelectedVials.Clear()
                Exit Sub
            End If

            If methodPosition.Locked Then
                e.Cancel = True
                _rackTray.SelectedVials.Clear()
            Else

                If methodPosition.Vial Is Nothing Then
                    _rackTray.SelectedVials.Clear()
                Else
                    _rackTray.SelectedVial = methodPosition.Vial
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_CurrentCellStartEditing


    ''' <summary>
    ''' Any key on a cell not yet in edit mode starts an edit, so typing goes straight into the
    ''' position cell.
    ''' </summary>
    Private Sub _grid_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _grid.CurrentCellKeyDown
        Try
            If Not _grid.CurrentCell.IsEditing Then
                _grid.CurrentCell.BeginEdit()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_CurrentCellKeyDown

    ''' <summary>
    ''' A request whose first value is False is cancelled, so the column hidden in InitiateGrid
    ''' cannot be shown again.
    ''' </summary>
    Private Sub _grid_ColsHiding(ByVal sender As Object, ByVal e As GridRowColHidingEventArgs) Handles _grid.ColsHiding
        Try
            If CBool(e.Values(0)) = False Then ' Values can be read-only
                ' Only show headers
                e.Cancel = True
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_ColsHiding

    ''' <summary>
    ''' A double click on a column border fits the columns to content and header without shrinking,
    ''' replacing the default resize. A user drag, reported with reason Properties, stores all
    ''' current widths in the wizard service; from then on ResizeGrid keeps user widths and
    ''' InitiateGrid restores them on later openings.
    ''' </summary>
    Private Sub _grid_ResizingColumns(ByVal sender As Object, ByVal e As GridResizingColumnsEventArgs) Handles _grid.ResizingColumns
        Try
            If e.Reason = GridResizeCellsReason.DoubleClick Then
                ' Resize the selected columns to fit the column contents.
                ' This is default behaviour when the reason is DoubleClick.
                _grid.ColWidths.ResizeToFit(e.Columns, GridResizeToFitOptions.NoShrinkSize Or GridResizeToFitOptions.IncludeHeaders)
                ' Cancel the actual resize of the columns.
                e.Cancel = True
            ElseIf e.Reason = GridResizeCellsReason.Properties Then
                ' This is the default behaviour. Store the new columns width for use
                ' during the next two-way data update.
                _wizardService.RackPositionsWizardStepGridColumnWidths = GetGridColumnWidths()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'grid_ResizingColumns

    ''' <summary>
    ''' Swaps the reagent rack: positions on the old reagent rack are freed, and when the new rack's
    ''' type differs, such as Reagent to SampleAndReagent, the sample rack's positions are freed
    ''' too. The new rack's content is cleared before mounting. Ignored while InitializeControls
    ''' fills the boxes.
    ''' </summary>
    Private Sub _reagentRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reagentRackComboBox.SelectedIndexChanged
        Try
            If _initializing Then
                Exit Sub
            End If

            Dim rackReagent1 As Rack
            rackReagent1 = CType(_reagentRackComboBox.SelectedItem, Rack)

            ClearAllPositionsRelatedToRack(_rackTray.ReagentRack)

            ' With no reagent rack in the tray, ?. yields Nothing, the comparison gives Nothing,
            ' and the If treats that as False.
            If rackReagent1.RackType <> _rackTray.ReagentRack?.RackType Then
                ClearAllPositionsRelatedToRack(_rackTray.SampleRack)
            End If

            rackReagent1.ClearContent()
            _rackTray.ReagentRack = rackReagent1
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Frees the sample rack's positions and, if the tray's current sample rack is available,
    ''' mounts the newly selected rack with cleared content. Ignored during initialization.
    ''' </summary>
    Private Sub _sampleRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sampleRackComboBox.SelectedIndexChanged
        Try
            If _initializing Then
                Exit Sub
            End If

            ClearAllPositionsRelatedToRack(_rackTray.SampleRack)

            If _rackTray.SampleRack.IsAvailable Then
                _rackTray.SampleRack = CType(_sampleRackComboBox.SelectedItem, Rack)
                _rackTray.SampleRack.ClearContent()
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles a vial click in the tray. A used vial selects the row of its position. A free vial
    ''' is first entered into the current row when that row has no vial, going through the normal
    ''' edit validation; the cursor then moves to the next row without a vial, searching from the
    ''' row after the current one and wrapping to the start, so positions can be filled by clicking
    ''' vials in sequence.
    ''' </summary>
    Private Sub _rackTray_VialClick(ByVal sender As Object, ByVal e As VialClickEventArgs) Handles _rackTray.VialClick
        Dim methodPosition As MDLMethodPosition
        Dim nextMethodPosition As MDLMethodPosition
        Dim i As Integer
        Dim rowIndex As Integer

        Try
            ' A pending refused edit blocks the click.
            If Not EndEditAndVerifyNewCurrentCellValue() Then
                Exit Sub
            End If

            rowIndex = _grid.CurrentCell.RowIndex

            methodPosition = GetCurrentMethodPosition()

            If e.Vial.IsUsed Then
                'Selected a used vial
                rowIndex = _gridMDLPositions.IndexOf(e.Vial.Tag)
                If rowIndex >= 0 Then
                    SelectGridRow(rowIndex + _ROW_OFFSET)
                End If

            Else
                ' Selected not used vial
                If Not methodPosition Is Nothing AndAlso methodPosition.Vial Is Nothing Then

                    ' The current position has no vial attached
                    'Set the vial name to the selected vial.
                    _grid.Item(rowIndex, _POSITIONS_COLUMN).Text = e.Vial.FullName
                    'Activate and deactivate it immideatlely to handle the very special fact that the selected value might be free but
                    'disallowed (according to the restrictions belonging to the assay step.
                    _grid.CurrentCell.BeginEdit()
                    ' Beginning and ending the edit runs the name through
                    ' _grid_CurrentCellEditingComplete, so a free but disallowed vial is refused
                    ' there with its message and the search stops.
                    If Not EndEditAndVerifyNewCurrentCellValue() Then
                        Exit Sub
                    End If
                End If

                ' The search starts at list index rowIndex, which is the row after the current one
                ' because row = index + 1: with row 3 current, index 3 (row 4) is tried first. If
                ' that reaches the end without a free position, a second pass scans from the
                ' start.
                nextMethodPosition = Nothing

                ' Locate the next method position that has no vial attached
                For i = System.Math.Max(0, rowIndex - _ROW_OFFSET + _ROW_OFFSET) To _gridMDLPositions.Count - 1
                    nextMethodPosition = CType(_gridMDLPositions.Item(i), MDLMethodPosition)

                    If nextMethodPosition.Vial Is Nothing Then
                        Exit For
                    End If
                Next

                If nextMethodPosition Is Nothing OrElse Not nextMethodPosition.Vial Is Nothing Then
                    ' All positions has been covered -> restart from the beginning.
                    Dim methodPositionElement As MDLMethodPosition
                    For Each methodPositionElement In _gridMDLPositions

                        If methodPositionElement.Vial Is Nothing Then
                            nextMethodPosition = methodPositionElement
                            Exit For
                        End If
                    Next
                End If

                ' When every position already has a vial, the cursor stays where it is.
                If Not nextMethodPosition Is Nothing AndAlso nextMethodPosition.Vial Is Nothing Then
                    ' Selected another line. Check it
                    rowIndex = _gridMDLPositions.IndexOf(nextMethodPosition)
                    If rowIndex >= 0 Then
                        _grid.CurrentCell.MoveTo(rowIndex + _ROW_OFFSET, _POSITIONS_COLUMN)
                    End If
                End If

            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels any mouse action on the tray while the position cell holds a refused value.
    ''' </summary>
    Private Sub _rackTray_BeforeMouseAction(ByVal sender As Object, ByVal e As BeforeMouseActionEventArgs) Handles _rackTray.BeforeMouseAction
        Try
            If Not EndEditAndVerifyNewCurrentCellValue() Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'rackTray_BeforeMouseAction

    ''' <summary>
    ''' After the tray accepts a drop, the dropped vial's Tag names the position that moved; the
    ''' position takes the vial and is booked again, which frees its former vial, and its row is
    ''' redrawn. A vial without a position Tag is ignored.
    ''' </summary>
    Private Sub _rackTray_VialDropCompleted(ByVal sender As Object, ByVal e As VialDropCompletedEventArgs) Handles _rackTray.VialDropCompleted
        Try

            Dim methodPosition As MDLMethodPosition

            methodPosition = CType(e.Vial.Tag, MDLMethodPosition)
            If methodPosition Is Nothing Then
                Exit Sub
            End If

            Dim row As Integer
            row = _gridMDLPositions.IndexOf(methodPosition)
            If row >= 0 Then
                methodPosition.Vial = e.Vial

                UpdateRackTrayWithMethodPosition(methodPosition)
                TransferSinglePositionToGrid(methodPosition, row + _ROW_OFFSET)
                _grid.Refresh()
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Explains a refused drop with a localized message for each known reason; any other reason
    ''' shows its enum name as an error.
    ''' </summary>
    Private Sub _rackTray_VialDropRejected(ByVal sender As Object, ByVal e As VialDropRejectedEventArgs) Handles _rackTray.VialDropRejected
        Try
            Select Case e.Reason
                Case DropRejectReason.LockedVial
                    ControlSoftware.MessageBox( _
                    Me, _
                    StringTable.GetString(StringResourceId.DropRejectLockedVial), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)

                Case DropRejectReason.VialAlreadyInUse
                    ControlSoftware.MessageBox( _
                    Me, _
                    StringTable.GetString(StringResourceId.DropRejectVialAlreadyInUse), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)

                Case DropRejectReason.VialCapacityToSmall
                    ControlSoftware.MessageBox( _
                    Me, _
                    StringTable.GetString(StringResourceId.DropRejectVialCapacityTooSmall), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)

                Case DropRejectReason.MixVialCapacityTooSmall
                    ControlSoftware.MessageBox( _
                   Me, _
                   StringTable.GetString(StringResourceId.DropRejectMixVialCapacityTooSmall), _
                   MessageBoxButtons.OK, _
                   MessageBoxIcon.Exclamation)
                Case DropRejectReason.MixVialDeadVolumeTooBig
                    ControlSoftware.MessageBox( _
                    Me, _
                    StringTable.GetString(StringResourceId.DropRejectMixVialDeadVolumeTooBig), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)
                Case DropRejectReason.RackDoesNotSupportMixVials
                    ControlSoftware.MessageBox( _
                    Me, _
                    StringTable.GetString(StringResourceId.DropRejectMixNotSupportedInThisRack), _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)

                Case Else
                    ControlSoftware.MessageBox(Me, _
                                               "Unhandled drop reject reason: " & e.Reason.ToString, _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Error)
            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the sample combo box together with the sample rack. When shown, the combo's
    ''' change handler is called to mount the selected rack; outside initialization, positions on
    ''' the current sample rack are then freed, whether the rack was shown or hidden.
    ''' </summary>
    Private Sub _rackTray_SampleRackVisibleChanged(ByVal sender As System.Object, ByVal e As RackVisibleChangedEventArgs) Handles _rackTray.SampleRackVisibleChanged
        Try
            _sampleRackComboBox.Visible = e.Visible

            If e.Visible Then
                _sampleRackComboBox_SelectedIndexChanged(Me, Nothing)
            End If

            If _initializing Then
                Exit Sub
            End If

            ClearAllPositionsRelatedToRack(_rackTray.SampleRack)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus back to the grid after a mouse-up on the tray; pending messages are processed
    ''' first, and any exception is ignored.
    ''' </summary>
    Private Sub _rackTray_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _rackTray.MouseUp
        Try
            If _grid.Visible Then
                ' Release focus from Rackflick...
                System.Windows.Forms.Application.DoEvents()
                _grid.Focus()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tooltip for the vial under the mouse while no button is pressed. Used vials show
    ''' their position's content plus up to six non-empty properties, the loop leaving after the
    ''' sixth; mix vials add mix volume, volume and minimum volume, other vials volume, minimum and
    ''' maximum. Free vials show name and volume limits, and empty space clears the tooltip.
    ''' </summary>
    Private Sub _rackTray_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _rackTray.MouseMove
        Try
            Dim toolTipText As String
            Dim hitVial As Vial

            If e.Button = 0 Then
                ' Only show tool tips if no actions are currently in progress.
                hitVial = Nothing
                If _rackTray.HitTest(e.X, e.Y, hitVial) Then
                    If hitVial.IsUsed Then
                        Dim description As New System.Text.StringBuilder
                        Dim count As Integer = 0
                        ' A used vial carries its MDLMethodPosition in Tag, as
                        ' UpdateRackTrayWithMethodPosition sets it.
                        Dim methodPosition As MDLMethodPosition = CType(hitVial.Tag, MDLMethodPosition)
                        Dim property_ As MDLMethodPositionProperty
                        For Each property_ In methodPosition.Properties
                            If Not property_.TextValue Is Nothing AndAlso property_.TextValue.Length > 0 Then
                                description.Append(vbCrLf)
                                description.Append(property_.Name)
                                description.Append(": ")
                                description.Append(property_.TextValue)
                                count += 1
                                If count > 5 Then Exit For
                            End If
                        Next property_
                        If hitVial.MixVolume > 0 Then
                            toolTipText = StringTable.GetString(FiveParameterStringResourceId.MixVialToolTip, hitVial.FullName, methodPosition.Content & description.ToString, hitVial.MixVolume, hitVial.Volume, hitVial.MinVolume)
                        Else
                            toolTipText = StringTable.GetString(FiveParameterStringResourceId.UsedVialToolTip, hitVial.FullName, methodPosition.Content & description.ToString, hitVial.Volume, hitVial.MinVolume, hitVial.MaxVolume)
                        End If
                    Else
                        toolTipText = StringTable.GetString(ThreeParameterStringResourceId.EmptyVialToolTip, hitVial.FullName, hitVial.MinVolume, hitVial.MaxVolume)
                    End If
                Else
                    toolTipText = ""
                End If
                ' The tooltip is set only when its text changes, not on every mouse move.
                If _toolTip.GetToolTip(_rackTray) <> toolTipText Then
                    _toolTip.SetToolTip(_rackTray, toolTipText)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'rackTray_MouseMove

    ''' <summary>
    ''' Connection events can change whether the instrument is online and the chip state, which
    ''' decide the Next and Eject buttons.
    ''' </summary>
    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles _instrumentManager.Connection
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'InstrumentManagerConnection

    ''' <summary>
    ''' Back stores this step into the property bags and closes with Retry, which DoModal turns into
    ''' WizardReturnValue.Back.
    ''' </summary>
    Private Sub _backButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _backButton.Click
        Try
            BagIO(BagIODirection.ToBag)
            DialogResult = System.Windows.Forms.DialogResult.Retry
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'backButton_Click

    ''' <summary>
    ''' Next validates every position, checks run preconditions when this is the last step before
    ''' the run, prepares the rack base when the instrument can use it, stores the step and closes
    ''' with OK. Any refusal leaves the dialog open.
    ''' </summary>
    Private Sub _nextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _nextButton.Click
        Dim errorMessage As String = Nothing
        Dim offendingControl As System.Windows.Forms.Control = Nothing
        Dim currentState As InstrumentState = InstrumentManager.Instance.InstrumentState
        ' True only when the offline debug run is enabled and the instrument is actually offline.
        Dim debugOfflineWizardRun As Boolean = (ControlSoftware.DebugOfflineWizardRun AndAlso Not currentState.InstrumentOnline)

        Try
            If Not VerifyAndBuild(errorMessage, offendingControl) Then
                ' Validation failed...
                ControlSoftware.MessageBox(Me, _
                                           errorMessage, _
                                           MessageBoxButtons.OK, _
                                           MessageBoxIcon.Warning)

                ' Set focus to incorrect control...
                offendingControl.Focus()
                Exit Sub
            End If

            ' Without a prepare-run step this click starts the run: an offline debug run needs
            ' confirmation, and otherwise an undocked chip stops it unless the wizard allows
            ' undocked runs.
            If Not _runSettings.ShowPrepareRunWizardStep Then
                If debugOfflineWizardRun Then
                    ' The tester can not disable the possibility to start the system wo an instrument. Increase security
                    ' by asking if the tester is sure before 
                    If ControlSoftware.MessageBox(Me, StringTable.GetString(StringResourceId.DebugOfflineWizardRunWarning), _
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> System.Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    End If
                ElseIf currentState.ChipState <> ChipState.Docked AndAlso Not _wizardService.WizardDefinition.AllowUndocked Then
                    ControlSoftware.MessageBox(Me, StringTable.GetString(StringResourceId.CannotStartRunNoChipInserted), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            ' The rack base is set up for the run only with an online instrument and either a
            ' docked chip or an allowed undocked run; a refused setup keeps the dialog open. In
            ' every other case RackBaseIsPreparedForRun is reset to False.
            If currentState.InstrumentOnline AndAlso (currentState.ChipState = ChipState.Docked OrElse _
            _wizardService.WizardDefinition.AllowUndocked) Then

                Dim runRackBase As New Solrato.S200.Control.InstrumentManagement.RackBase(_rackTray.SampleRack, _rackTray.ReagentRack)
                'This might be a non-latest version rack ie with no locations on siofs.

                If Not ControlSoftware.SetupRackBaseForRun(Me, runRackBase) Then
                    Exit Sub
                End If

                _runSettings.RackBaseIsPreparedForRun = True
            Else
                ' Just clear it
                _runSettings.RackBaseIsPreparedForRun = False
            End If

            BagIO(BagIODirection.ToBag)


            ' As the last step before the run, the user is asked about saving template changes; a
            ' declined close keeps the dialog open.
            If Not _runSettings.ShowPrepareRunWizardStep Then
                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then Exit Sub
            End If

            DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'nextButton_Click

    ''' <summary>
    ''' Validates, stores the step and saves the template under a new name; an Abort result from
    ''' saving closes the dialog, which DoModal reports as Close.
    ''' </summary>
    Private Sub _saveAsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _saveAsButton.Click
        Dim errorMessage As String = Nothing
        Dim offendingControl As System.Windows.Forms.Control = Nothing

        Try
            If Not VerifyAndBuild(errorMessage, offendingControl) Then
                ' Validation failed...
                ControlSoftware.MessageBox(Me, _
                                           errorMessage, _
                                           MessageBoxButtons.OK, _
                                           MessageBoxIcon.Warning)

                ' Set focus to incorrect control...
                offendingControl.Focus()
                Exit Sub
            End If

            BagIO(BagIODirection.ToBag)

            If _wizardService.SaveTemplateAs(Me) = System.Windows.Forms.DialogResult.Abort Then
                DialogResult = System.Windows.Forms.DialogResult.Abort
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'saveAsButton_Click

    Private Sub _ejectRackButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ejectRackButton.Click
        Try
            ControlSoftware.EjectRack(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'ejectRackButton_Click

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.RackPositions)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#Region "Menu Item Events"

    ''' <summary>
    ''' Asks which racks to clear and frees the unlocked positions on the chosen racks.
    ''' </summary>
    Private Sub _clearPositionsMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _clearPositionsMenuItem.Click
        Dim clearReagentRack As Boolean
        Dim clearSampleRack As Boolean
        Try
            If ClearPositionsDialogBox.DoModal(Me, _rackTray, clearReagentRack, clearSampleRack) Then
                If clearReagentRack Then
                    ClearAllPositionsRelatedToRack(_rackTray.ReagentRack)
                End If
                If clearSampleRack Then
                    ClearAllPositionsRelatedToRack(_rackTray.SampleRack)
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, maps all positions again from the method's client default regions with
    ''' no mapping flags, then lists any mapping issues.
    ''' </summary>
    Private Sub _defaultPositionsMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _defaultPositionsMenuItem.Click
        Try
            If ControlSoftware.MessageBox(Me, StringTable.GetString(StringResourceId.DefaultPositionsConfirmation), _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Dim vialMappingIssues As VialMappingIssueList = Nothing

            ApplyAutoPositioningHandler(VialMappingFlags.None, Me._mdlMethod.ClientDefaultRegions, vialMappingIssues)

            If Not vialMappingIssues Is Nothing AndAlso Not vialMappingIssues.IsEmpty Then
                VialMappingIssuesDialogBox.DoModal(Me, vialMappingIssues)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the auto-positioning dialog; its RegionSelected event highlights a region's vials and
    ''' its ApplyAutoPositioning event runs ApplyAutoPositioningHandler while the dialog is open.
    ''' The tray selection is cleared when it closes.
    ''' </summary>
    Private Sub _autoPositioningMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _autoPositioningMenuItem.Click
        Try
            Dim positioningDialogBox As New AutoPositioningDialogBox(_mdlMethod, _wizardService)

            AddHandler positioningDialogBox.RegionSelected, AddressOf RegionSelectedHandler
            AddHandler positioningDialogBox.ApplyAutoPositioning, AddressOf ApplyAutoPositioningHandler

            positioningDialogBox.ShowDialog(Me)

            _rackTray.SelectedVials.Clear()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores this step into the property bags before saving, so the template contains the current
    ''' racks and positions.
    ''' </summary>
    Private Sub _saveMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _saveMenuItem.Click
        Try
            BagIO(BagIODirection.ToBag)
            _wizardService.SaveTemplate(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _saveWizardTemplateAsMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _saveAsMenuItem.Click
        Try
            BagIO(BagIODirection.ToBag)
            _wizardService.SaveTemplateAs(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints a report with one Rack Positions section, whose variables
    ''' DefinePrintRackPositionsSectionData fills.
    ''' </summary>
    Private Sub _printRackPositionsMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _printRackPositionsMenuItem.Click
        Try
            Dim reportConfig As New Solrato.Windows.Forms.ReportControl.ReportConfiguration
            reportConfig.AddReportSection("RackEditor", "Rack Positions", Nothing, True)
            ControlSoftware.PrintReport(reportConfig, AddressOf DefinePrintRackPositionsSectionData, False, True)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _printWizardTemplateMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles _printWizardTemplateMenuItem.Click
        Try
            _wizardService.PrintTemplateOrMethod()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a position file and imports it. The folder stored for the next import or
    ''' export is read from the process's current directory right after the dialog closes, whatever
    ''' the dialog result.
    ''' </summary>
    Private Sub _importPositionFileMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _importPositionFileMenuItem.Click
        Dim importPositionFileDialog As New OpenFileDialog

        Try
            importPositionFileDialog.Title = StringTable.GetString(StringResourceId.ImportPositionsTitle)
            importPositionFileDialog.CheckFileExists = True
            importPositionFileDialog.Filter = StringTable.GetString(StringResourceId.ImportPositionsFileFilter)
            importPositionFileDialog.InitialDirectory = ControlSoftware.ImportExportDirectory
            importPositionFileDialog.ValidateNames = True

            Dim fileDialogResult As System.Windows.Forms.DialogResult = CloseableCommonDialog.ShowCommonDialog(Me, importPositionFileDialog)
            ' Store the directory...
            ControlSoftware.ImportExportDirectory = System.Environment.CurrentDirectory

            If fileDialogResult = System.Windows.Forms.DialogResult.OK Then
                ImportPositionsFromFile(importPositionFileDialog.FileName)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Exports the grid and both rack names to the chosen file; whether the first file type filter
    ''' was chosen is passed on to the exporter.
    ''' </summary>
    Private Sub _exportPositionsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _exportPositionsMenuItem.Click
        ' Exports the position list.
        Dim exportPositionsFileDialog As New SaveFileDialog

        Try
            exportPositionsFileDialog.Title = StringTable.GetString(StringResourceId.ExportPositionsTitle)
            exportPositionsFileDialog.CheckPathExists = True
            exportPositionsFileDialog.Filter = StringTable.GetString(StringResourceId.ExportPositionsFileTypesFilter)
            exportPositionsFileDialog.InitialDirectory = ControlSoftware.ImportExportDirectory
            exportPositionsFileDialog.ValidateNames = True
            exportPositionsFileDialog.DefaultExt = "txt"

            Dim fileDialogResult As System.Windows.Forms.DialogResult = CloseableCommonDialog.ShowCommonDialog(Me, exportPositionsFileDialog)
            ' Store the directory...
            ControlSoftware.ImportExportDirectory = System.Environment.CurrentDirectory

            If fileDialogResult = System.Windows.Forms.DialogResult.OK Then
                PositionImporter.ExportPositionsToFile(exportPositionsFileDialog.FileName, _grid, _rackTray.RackR1.ToString, _rackTray.RackR2.ToString, exportPositionsFileDialog.FilterIndex = 1)
            End If
        Catch ex As UnauthorizedAccessException
            ControlSoftware.MessageBox(Me, _
                                       StringTable.GetString(StringResourceId.UnauthorizedFileAccess), _
                                       MessageBoxButtons.OK, _
                                        MessageBoxIcon.Warning)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'exportPositionsMenuItem_Click

    ''' <summary>
    ''' Runs the same automatic import as the Shown handler, here on request.
    ''' </summary>
    Private Sub _automaticPositionImportMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _automaticPositionImportMenuItem.Click
        Try
            RunAutomaticPositionImport()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'automaticPositionImportMenuItem_Click


#End Region 'Menu Item Events


#End Region 'Events:

#Region "Bag input/output:"

    ''' <summary>
    ''' Returns whether the _RackPositions bag already existed, then creates it if missing. For any
    ''' direction but FromBag it stores the rack short names, all method positions and their order;
    ''' the order comes from the grid, so a user sort is kept by setting each SortIndex to its grid
    ''' index before writing. Positions are read back in InitializeControls, not here. If an
    ''' exception is shown, the return value stays as set so far, False before the first line.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean Implements IWizardDialog.BagIO
        Try

            BagIO = _wizardService.PropertyBags.ContainsBag("_RackPositions")
            _wizardService.PropertyBags.GetOrCreateXmlBag("_RackPositions")

            If direction <> BagIODirection.FromBag Then
                _runSettings.SaveRacks(_wizardService.PropertyBags, _rackTray.RackR1.ShortName, _rackTray.RackR2.ShortName)
                _mdlMethod.BagIOPositions(_wizardService.PropertyBags, BagIODirection.ToBag, False, False)

                'To store the sort order.
                If Not _gridMDLPositions Is Nothing Then
                    Dim index As Integer = 0
                    Dim methodPosition As MDLMethodPosition
                    For Each methodPosition In _gridMDLPositions
                        methodPosition.SortIndex = index
                        index += 1
                    Next
                End If
                _mdlMethod.BagIOPositionOrder(_wizardService.PropertyBags, BagIODirection.ToBag, False)
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Function

    ''' <summary>
    ''' Like the writing part of BagIO, but stores the racks and removes any saved positions and
    ''' position order from the bags instead of writing them.
    ''' </summary>
    Public Function BagIOWithoutPositions(ByVal direction As BagIODirection) As Boolean
        Try
            If direction <> BagIODirection.FromBag Then
                _runSettings.SaveRacks(_wizardService.PropertyBags, _rackTray.RackR1.ShortName, _rackTray.RackR2.ShortName)
                _mdlMethod.ClearBagIOPositions(_wizardService.PropertyBags)
                _mdlMethod.ClearBagIOPositionOrder(_wizardService.PropertyBags)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Function 'BagIOWithoutPositions


#End Region 'Bag input/output

#Region "IWizardDialog - Methods:"

    ''' <summary>
    ''' Checks every grid row before the step may finish and returns False with a message at the
    ''' first problem, moving the current cell to that row; offendingControl is always the grid.
    ''' Each row needs a position name that exists in the tray, a vial not held by another position,
    ''' and the same volume rules as the edit handler. Rows that pass get their vial linked to the
    ''' position.
    ''' </summary>
    Public Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean Implements IWizardDialog.VerifyAndBuild
        offendingControl = _grid

        Dim methodPosition As MDLMethodPosition
        Dim verifiedPositionName As String
        Dim foundVial As Vial
        Dim row As Integer

        row = _HEADLINE_ROW + _ROW_OFFSET

        For Each methodPosition In _gridMDLPositions
            If CStr(_grid.Item(row, _POSITIONS_COLUMN).CellValue) = "" Then
                returnedErrorMessage = StringTable.GetString(StringResourceId.RackVerificationUndefinedPosition)
                _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                Return False
            End If

            verifiedPositionName = Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(CStr(_grid.Item(row, _POSITIONS_COLUMN).CellValue), False)

            If Not _rackTray.IsVialPresent(verifiedPositionName) Then
                returnedErrorMessage = StringTable.GetString(OneParameterStringResourceId.RackVerificationInvalidPositionName, verifiedPositionName)
                _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                Return False
            End If

            foundVial = _rackTray.GetVial(verifiedPositionName)
            ' Any Tag other than this position counts as already used here, whether or not the
            ' vial is marked used.
            If Not foundVial.Tag Is Nothing AndAlso foundVial.Tag IsNot methodPosition Then
                returnedErrorMessage = StringTable.GetString(OneParameterStringResourceId.RackVerificationPositionAlreadyUsed, verifiedPositionName)
                _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                Return False
            End If

            If (methodPosition.MixPosition OrElse methodPosition.MixVolume > 0) Then
                If foundVial.Rack.SupportsMixVials = False Then
                    returnedErrorMessage = StringTable.GetString(OneParameterStringResourceId.RackVerificationMixPositionInRackWithoutMixSupport, verifiedPositionName)
                    _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                    Return False
                End If
                If foundVial.MaxVolume < methodPosition.MixVolume Then
                    returnedErrorMessage = StringTable.GetString(TwoParameterStringResourceId.RackVerificationMixCapacityTooSmall, verifiedPositionName, methodPosition.MixVolume)
                    _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                    Return False
                End If
                If foundVial.MinVolume > (methodPosition.MixVolume - methodPosition.Volume) Then
                    returnedErrorMessage = StringTable.GetString(TwoParameterStringResourceId.RackVerificationMixDeadVolumeTooBig, verifiedPositionName, methodPosition.MixVolume - methodPosition.Volume)
                    _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                    Return False
                End If
            Else
                If foundVial.UsableVolume < methodPosition.Volume Then
                    returnedErrorMessage = StringTable.GetString(TwoParameterStringResourceId.RackVerificationVialCapacityIsTooLow, verifiedPositionName, methodPosition.Volume)
                    _grid.CurrentCell.MoveTo(row, _POSITIONS_COLUMN)
                    Return False
                End If
            End If


            methodPosition.Vial = foundVial

            ' Advances one row, since _ROW_OFFSET is 1, keeping row equal to list index + 1.
            row = row + _ROW_OFFSET
        Next methodPosition

        Return True
    End Function 'VerifyAndBuild

    ''' <summary>
    ''' Initializes the controls, sets the caption and ensures the bag exists, then shows the dialog
    ''' modally over the main window and maps the result: OK to Next, Retry to Back, and anything
    ''' else, Cancel and Abort included, to Close.
    ''' </summary>
    Private Function DoModal() As WizardReturnValue Implements IWizardDialog.DoModal
        Me.Icon = ControlSoftware.MainForm.Icon
        InitializeControls()
        _wizardService.SetWizardCaption(Me)
        BagIO(BagIODirection.FromBag)

        Select Case ShowDialog(ControlSoftware.MainForm)
            Case System.Windows.Forms.DialogResult.OK
                Return WizardReturnValue.Next
            Case System.Windows.Forms.DialogResult.Retry
                Return WizardReturnValue.Back
            Case Else
                Return WizardReturnValue.Close
        End Select
    End Function

    ''' <summary>
    ''' Builds the step in a fixed order: size and position, control layout, racks, regions and
    ''' saved positions, automatic vial mapping when needed, grid, grid and tray contents, then lock
    ''' states and buttons. Racks must be mounted first, since loading and mapping positions work on
    ''' _rackTray. _initializing stays set until the grid is built, so the rack combo handlers and
    ''' OnResize do nothing meanwhile.
    ''' </summary>
    Private Sub InitializeControls() Implements IWizardDialog.InitializeControls

        _initializing = True

        If Not _wizardService.RackPositionsWizardStepSize.IsEmpty Then
            Dim wizardStepSize As Size = _wizardService.RackPositionsWizardStepSize
            ' A stored size is clamped between MinimumSize and the screen's working area: 2000 x
            ' 1200 on a 1920 x 1040 area with minimum 800 x 600 becomes 1920 x 1040.
            wizardStepSize.Width = System.Math.Max(MinimumSize.Width, System.Math.Min(wizardStepSize.Width, Screen.GetWorkingArea(Me).Width))
            wizardStepSize.Height = System.Math.Max(MinimumSize.Height, System.Math.Min(wizardStepSize.Height, Screen.GetWorkingArea(Me).Height))
            Size = wizardStepSize
        End If

        _wizardService.SetWizardPosition(Me)

        _instrumentManager = InstrumentManager.Instance()

        InitiateSize()

        ' The result tells whether the run settings came from a stored bag; racks named in
        ' imported sample data are used only when none was stored.
        Dim bagExists As Boolean = _runSettings.BagIO(_wizardService.PropertyBags, BagIODirection.FromBag, _runSettings.LoadedFromTemplate)

        If Not bagExists AndAlso _wizardService.ImportedSampleData IsNot Nothing Then
            Try
                Dim sampleRackShortName As String = GetRackShortName(_wizardService.ImportedSampleData.SampleRackName)
                Dim reagentRackShortName As String = GetRackShortName(_wizardService.ImportedSampleData.ReagentRackName)

                'Initiate rack will handle non supportd racks.
                If sampleRackShortName.Length > 0 AndAlso reagentRackShortName.Length > 0 Then
                    ' Both names must map to supported racks; otherwise, or when reading the
                    ' imported names throws, the racks from the run settings are used.
                    InitiateRack(sampleRackShortName, reagentRackShortName)

                Else
                    InitiateRack(_runSettings(RackPosition.R1), _runSettings(RackPosition.R2))
                End If
            Catch ex As Exception
                'If the import row is non valid.
                InitiateRack(_runSettings(RackPosition.R1), _runSettings(RackPosition.R2))
            End Try
        Else
            InitiateRack(_runSettings(RackPosition.R1), _runSettings(RackPosition.R2))
        End If

        _runSettings.BagIO(_wizardService.PropertyBags, BagIODirection.FromBag, _runSettings.LoadedFromTemplate)

        UpdatePositioningAndImportMenuItems(_runSettings.LockPositions)
        ' User-defined regions are backed up before the regions are reloaded from the bags and
        ' positions are mapped to them.
        _mdlMethod.BackupUserDefinedRegions()
        _mdlMethod.Regions.BagIO(_wizardService.PropertyBags, BagIODirection.FromBag, False)
        _mdlMethod.MapPositionsToRegions()

        ' Loads saved positions against the mounted racks; the result is kept for the Shown
        ' handler.
        _result = _mdlMethod.LoadAndMapSavedPositions(_wizardService.PropertyBags, False, _rackTray)

        ' Automatic vial mapping runs when there are no saved positions, when they could not be
        ' used, or when positions were added after saving; only the last case passes True as the
        ' final argument. Issues found are shown by OnPaint after the first paint. Positions and
        ' their order are then read from the bags.
        If _result = MDLMethod.ReadBagIOPositionsResult.NoBagIOPositions OrElse _result = MDLMethod.ReadBagIOPositionsResult.NotPossibleToUseSavedPositions OrElse _result = MDLMethod.ReadBagIOPositionsResult.NotPossibleToUseSavedPositionsRackDoesNotMeetRequirements OrElse _result = MDLMethod.ReadBagIOPositionsResult.PositionsAddedAfterSave Then

            If _result = MDLMethod.ReadBagIOPositionsResult.PositionsAddedAfterSave Then
                _mdlMethod.AutoVialMapping(VialMappingFlags.None, _rackTray, _mdlMethod.VialMapper, _vialMappingIssues, False, True)
            Else
                _mdlMethod.AutoVialMapping(VialMappingFlags.None, _rackTray, _mdlMethod.VialMapper, _vialMappingIssues, False, False)
            End If

            If Not _vialMappingIssues.IsEmpty Then
                _displayMappingIssues = True
            End If

            _mdlMethod.BagIOPositions(_wizardService.PropertyBags, BagIODirection.FromBag, False, True)
            _mdlMethod.BagIOPositionOrder(_wizardService.PropertyBags, BagIODirection.FromBag, True)

        End If


        ' The grid is built after the positions are final, since its custom columns and row count
        ' come from them.
        InitiateGrid()

        ' From here on the rack combo handlers react again; the grid is filled sorted by position
        ' before the tray bookings are rebuilt from it.
        _initializing = False

        ' a. 20080131
        TransferPositionsToGrid(_mdlMethod.MethodPositions, True)

        TransferMethodPositionDataToRack()

        ' Lock states depend on the tray's locked vials, so they are computed after the bookings.
        UpdateLockStateOfRacks()

        UpdateUserInterface()

    End Sub 'InitializeControls

#End Region

#Region "Auto and default positioning"
    ''' <summary>
    ''' Applies region settings from the positioning dialog: copies them into the method, remaps all
    ''' vials with the given flags, stores the regions in the bags, then refills the grid in the
    ''' method's order without sorting and rebooks the tray. Issues found come back through
    ''' vialMappingIssues for the caller to show.
    ''' </summary>
    Private Sub ApplyAutoPositioningHandler(ByVal flags As VialMappingFlags, ByVal updatedRegions As MDLMethodPositionRegionList, ByRef vialMappingIssues As VialMappingIssueList)
        Try
            ' Clear the selected positions.
            _rackTray.SelectedVials.Clear()

            _mdlMethod.Regions.CopySettingsFrom(updatedRegions)
            _mdlMethod.AutoVialMapping(flags, _rackTray, _mdlMethod.VialMapper, vialMappingIssues, False, False)
            _mdlMethod.Regions.BagIO(Me._wizardService.PropertyBags, BagIODirection.ToBag, False)
            TransferPositionsToGrid(_mdlMethod.MethodPositions, False)

            TransferMethodPositionDataToRack()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'applyAutoPositioning

    ''' <summary>
    ''' Selects in the tray the vials of all positions mapped by the region's variables, each once
    ''' since the Hashtable is keyed by position; locked vials and positions without a vial are
    ''' skipped.
    ''' </summary>
    Private Sub RegionSelectedHandler(ByVal positionRegion As MDLMethodPositionRegion)

        Try
            ' Clear the selected positions.
            _rackTray.SelectedVials.Clear()

            Dim vials As New Hashtable
            Dim variable As MDLMethodPositionVariable

            For Each variable In positionRegion.PositionVariables
                If Not variable.MappedToMethodPosition.Vial Is Nothing Then
                    vials.Item(variable.MappedToMethodPosition) = variable.MappedToMethodPosition.Vial
                End If
            Next variable

            Dim selectedVial As Vial
            For Each selectedVial In vials.Values
                If Not selectedVial.Locked Then
                    _rackTray.SelectedVials.Add(selectedVial)
                End If
            Next selectedVial
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'regionSelected

#End Region

#Region "Helper methods - Form related"

    ''' <summary>
    ''' Resets the cursor on every paint and shows pending mapping issues once; the flag is cleared
    ''' before the modal dialog opens, so a repaint while it is open does not open it again.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        If _displayMappingIssues Then
            _displayMappingIssues = False
            VialMappingIssuesDialogBox.DoModal(Me, _vialMappingIssues)
        End If
    End Sub

    ''' <summary>
    ''' Lays the form out again on every resize after initialization. The static flag blocks a
    ''' nested call while one is running and is reset in Finally. Before the form is created nothing
    ''' is laid out.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        'Enable the reposioning of controls when the form is drawn or resized.

        Static performPostInitiations As Boolean = False

        If Not performPostInitiations AndAlso Not _initializing Then
            Try
                performPostInitiations = True
                If Me.Created Then
                    InitiateSize()
                    ResizeGrid()
                End If
            Catch ex As Exception
                ControlSoftware.ShowExceptionMessage(Me, ex)
            Finally
                performPostInitiations = False
            End Try
        End If

    End Sub 'OnResize

    ''' <summary>
    ''' Closing by the window's close button leaves DialogResult at Cancel; that case stores the
    ''' step and asks about saving changes, and a declined close is cancelled. Every close then
    ''' stores the window position and size, and the column widths if the user ever resized columns.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                'When using x to close the form the back button is not part of the OnClosing method so, 
                'force it to be part of Onclosing...
                BagIO(BagIODirection.ToBag)
                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            _wizardService.SaveWizardPosition(Me)

            _wizardService.RackPositionsWizardStepSize = Size

            If Not _wizardService.RackPositionsWizardStepGridColumnWidths Is Nothing Then
                _wizardService.RackPositionsWizardStepGridColumnWidths = GetGridColumnWidths()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub 'OnClosing

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' Close all postion editing shortcuts
        _lastActiveMethodPosition = Nothing

        MyBase.OnClosed(e)
    End Sub 'OnClosed

#End Region ' Helper methods

#Region "Prepare Report"

    ''' <summary>
    ''' Converts a report variable's size to device pixels, treating the stored size as hundredths
    ''' of a centimetre, since DPI / 2.54 gives pixels per centimetre. Example: width 1000 at 96 DPI
    ''' gives floor(37.8 * 10) = 377 pixels.
    ''' </summary>
    Public Function GetPrintVariablePixelSize(ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs, ByVal variableName As String, ByVal g As Graphics) As Size
        Dim variableWidth As Integer = e.GetVariableProperty(variableName, Solrato.Windows.Forms.ReportControl.VariableProperties.VariableWidth)
        Dim variableHeight As Integer = e.GetVariableProperty(variableName, Solrato.Windows.Forms.ReportControl.VariableProperties.VariableHeight)
        Return New Size(CInt(System.Math.Floor(g.DpiX / 2.54 * (variableWidth / 100))), _
                        CInt(System.Math.Floor(g.DpiY / 2.54 * (variableHeight / 100))))
    End Function

    ''' <summary>
    ''' Fills the print section with template variables, a metafile picture and name for each rack,
    ''' and the grid split into metafiles. A SampleAndReagent first rack is printed as one combined
    ''' rack, otherwise reagent and sample racks separately. Frozen columns are turned off while the
    ''' grid is captured and restored in Finally, where the graphics object is also disposed.
    ''' </summary>
    Public Sub DefinePrintRackPositionsSectionData(ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs)
        Dim backupFrozenColumns As Integer = _grid.Cols.FrozenCount
        Dim g As Graphics = Nothing

        Try
            _wizardService.DefineTemplateAssociatedPrintVariables(e)

            Dim reagentRack As Rack = _rackTray.ReagentRack
            Dim sampleRack As Rack = _rackTray.SampleRack

            g = Me.CreateGraphics

            Dim printMetaFile As Imaging.Metafile
            Dim metaFileSize As Size
            If _rackTray.RackR1.RackType = RackType.SampleAndReagent Then
                printMetaFile = reagentRack.CreateMetaFile(g, GetPrintVariablePixelSize(e, "Rack.SampleAndReagent", g), metaFileSize)
                e.Variables.SetVariable("Rack.SampleAndReagent", printMetaFile)
                e.Variables.SetVariable("Name.SampleAndReagent", _rackTray.RackR1.ToString)
            Else
                printMetaFile = _rackTray.ReagentRack.CreateMetaFile(g, GetPrintVariablePixelSize(e, "Rack.Reagent", g), metaFileSize)
                e.Variables.SetVariable("Rack.Reagent", printMetaFile)
                e.Variables.SetVariable("Name.Reagent", _rackTray.ReagentRack.ToString)
                printMetaFile = _rackTray.SampleRack.CreateMetaFile(g, GetPrintVariablePixelSize(e, "Rack.Microplate", g), metaFileSize)
                e.Variables.SetVariable("Rack.Microplate", printMetaFile)
                e.Variables.SetVariable("Name.Microplate", _rackTray.SampleRack.ToString)
            End If


            Dim printGridWrapper As GridWrapper = New GridWrapper(_grid, Nothing)

            ' Keep the fact that the cols are frozen
            _grid.Cols.FrozenCount = 0

            ' The grid is split into metafiles sized to the table variable's width and height, and
            ' each becomes one report table row.
            Dim metaFiles As ArrayList = GridWrapper.CreateMetafiles(_grid, _
                e.GetVariableProperty("Table.MetaFile", Solrato.Windows.Forms.ReportControl.VariableProperties.VariableWidth), _
                e.GetVariableProperty("Table.MetaFile", Solrato.Windows.Forms.ReportControl.VariableProperties.VariableHeight))
            For Each printMetaFile In metaFiles
                e.TableRows.AddTableRow().SetColumnVariable("Table.MetaFile", printMetaFile)
            Next

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        Finally
            _grid.Cols.FrozenCount = backupFrozenColumns
            If Not g Is Nothing Then
                g.Dispose()
                g = Nothing
            End If
        End Try
    End Sub 'DefinePrintSectionData
#End Region
End Class
