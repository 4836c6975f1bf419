' Provides a grid cell type whose drop-down lists colors and whose cell paints a color swatch
' beside the color's text. ColorListBox owner-draws each Color item as a swatch plus its
' known-color name or its "R; G; B" components, and raises DropDownSave on any click.
' ColorDropDownCellModel holds one list box and passes it to every ColorDropDownCellRenderer it
' creates. The renderer puts that list box in the grid's drop-down container and preselects the
' Color kept in the cell's Tag. When the drop-down closes with Done, the renderer writes the
' chosen Color back to the Tag and its text to the cell.
Option Explicit On
Option Strict On

Imports Syncfusion.Windows.Forms.Grid
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms

Friend Class ColorListBox
	Inherits System.Windows.Forms.ListBox

	Public Event DropDownSave As DropDownSaveEventHandler

	Public Sub New()
		MyBase.DrawMode = DrawMode.OwnerDrawFixed
		' GetDefaultSize runs OnMeasureItem, so the size follows the Font the control has at
		' construction.
		Me.Size = GetDefaultSize()
	End Sub

	Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)

		Dim colorRectangle As Rectangle = e.Bounds
		' The swatch is twice the item height wide, and Inflate(-2, -2) trims 2 px from each side.
		' For a 16 px item, 32x16 becomes 28x12, inset 2 px.
		colorRectangle.Width = e.Bounds.Height * 2
		colorRectangle.Inflate(-2, -2)

		e.DrawBackground()

		Dim currentColor As Color
		' Index is -1 when there is no item to draw, so the window color fills the swatch.
		If e.Index >= 0 Then
			currentColor = CType(MyBase.Items.Item(e.Index), Color)
		Else
			currentColor = SystemColors.Window
		End If
		Dim display As String
		' ToKnownColor gives 0 for colors not built from KnownColor, so those show components,
		' e.g. "255; 128; 0", without alpha.
		If currentColor.ToKnownColor = 0 Then
			display = currentColor.R & "; " & currentColor.G & "; " & currentColor.B
		Else
			display = currentColor.ToKnownColor.ToString
		End If

		Dim textStartPoint As Integer = colorRectangle.Right + 2

		'Draw the color name in the list.
		If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
			e.Graphics.DrawString(display, MyBase.Font, SystemBrushes.HighlightText, textStartPoint, e.Bounds.Y)
		Else
			Dim textBrush As New SolidBrush(e.ForeColor)
			e.Graphics.DrawString(display, MyBase.Font, textBrush, textStartPoint, e.Bounds.Y)
			textBrush.Dispose()
		End If

		Dim colorBrush As New SolidBrush(currentColor)
		e.Graphics.FillRectangle(colorBrush, colorRectangle)
		e.Graphics.DrawRectangle(Pens.Black, colorRectangle)
		colorBrush.Dispose()

		e.DrawFocusRectangle()
	End Sub

	Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)

		' Every item is sized from this one long known-color name. The width adds three item
		' heights: two for the swatch and one for margins.
		Dim stringWidth As SizeF = e.Graphics.MeasureString(KnownColor.LightGoldenrodYellow.ToString, Font)
		e.ItemHeight = CInt(stringWidth.Height)
		e.ItemWidth = CInt(stringWidth.Width + stringWidth.Height * 3)
	End Sub

	Protected Overrides Sub OnClick(ByVal e As System.EventArgs)

		RaiseEvent DropDownSave(Me, New EventArgs)
	End Sub

	Public Sub SetSelectedColor(ByVal color As System.Drawing.Color)

		' Items are matched by Color equality, so an ARGB color with the same components as a
		' named color does not select it.
		Me.SelectedItem = color
	End Sub

	Public Function GetSelectedColor() As Color

		' With nothing selected, Black is returned, so a save then stores Black.
		If Me.SelectedItem Is Nothing Then
			Return Drawing.Color.Black
		Else
			Return CType(Me.SelectedItem, Drawing.Color)
		End If
	End Function


	Public Function GetDefaultSize() As Size

		' Index -1 measures no particular item. The Graphics from CreateGraphics is disposed right
		' after use.
		Dim measureEvent As New MeasureItemEventArgs(CreateGraphics, -1)
		OnMeasureItem(measureEvent)
		measureEvent.Graphics.Dispose()

		' The box is tall enough for ten rows and wide enough for one item plus a vertical scroll
		' bar and both borders.
		GetDefaultSize = New Size(measureEvent.ItemWidth + SystemInformation.VerticalScrollBarWidth + SystemInformation.BorderSize.Width * 2, measureEvent.ItemHeight * 10)
	End Function

	Public Delegate Sub DropDownSaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
End Class

Friend Class ColorDropDownCellModel
	Inherits GridStaticCellModel

	''' <summary>
	''' This one instance is shared by every renderer this model creates.
	''' </summary>
	Friend _dropDownColorListBox As ColorListBox

	Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

		MyBase.New(info, context)
		MyBase.ButtonBarSize = New System.Drawing.Size(14, 14)
	End Sub

	Public Sub New(ByVal grid As GridModel, ByVal colorListBox As ColorListBox)
		MyBase.New(grid)
		_dropDownColorListBox = colorListBox
		MyBase.ButtonBarSize = New System.Drawing.Size(14, 14)
	End Sub

	Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase

		Return New ColorDropDownCellRenderer(control, Me)
	End Function
End Class

Friend Class ColorDropDownCellRenderer
	Inherits GridStaticCellRenderer

	Private _dropDownColorListBox As ColorListBox

	Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)

		MyBase.New(grid, cellModel)

		' Every renderer made by this model uses the model's list box.
		_dropDownColorListBox = CType(MyBase.Model, ColorDropDownCellModel)._dropDownColorListBox
		' The list box stays hidden until DropDownContainerShowingDropDown shows it.
		_dropDownColorListBox.Visible = False
		MyBase.DropDownPart = New GridDropDownCellImp(Me)
		MyBase.DropDownButton = New Syncfusion.Windows.Forms.Grid.GridCellComboBoxButton(Me)
		' Each new renderer adds its own handler to the same shared list box.
		AddHandler _dropDownColorListBox.DropDownSave, AddressOf DropDownSaveHandler
	End Sub

	Protected Overrides Sub InitializeDropDownContainer()

		MyBase.InitializeDropDownContainer()
		If Not MyBase.DropDownContainer Is Nothing Then
			' The list box can only be added once the base has built the container.
			MyBase.DropDownContainer.Controls.Add(_dropDownColorListBox)
		End If
	End Sub

	Public Overrides Sub DropDownContainerShowingDropDown(ByVal sender As Object, ByVal e As CancelEventArgs)

		Dim currentCell As GridCurrentCell = MyBase.Grid.CurrentCell

		MyBase.DropDownContainer.Size = _dropDownColorListBox.Size

		Try
			' A Tag that is not a Color makes the cast throw. The error is ignored, so the list
			' keeps its earlier selection.
			_dropDownColorListBox.SetSelectedColor(CType(MyBase.Grid.Model.Item(MyBase.RowIndex, MyBase.ColIndex).Tag, Drawing.Color))
		Catch ex As Exception
			'-dont worry if there is no tag stored in the cellmodel...the user likely entered CORRECT text directly
		End Try

		_dropDownColorListBox.Visible = True
	End Sub

	Public Overrides Sub DropDownContainerShowedDropDown(ByVal sender As Object, ByVal e As EventArgs)

		_dropDownColorListBox.Focus()
	End Sub

	Public Overrides Sub DropDownContainerCloseDropDown(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.PopupClosedEventArgs)

		' Nothing is saved unless the popup closed with Done and the grid allows the current cell
		' to change.
		If e.PopupCloseType = Syncfusion.Windows.Forms.PopupCloseType.Done AndAlso Me.NotifyCurrentCellChanging() Then
			Dim newColor As Color = _dropDownColorListBox.GetSelectedColor()
			MyBase.Grid.Model.Item(MyBase.RowIndex, MyBase.ColIndex).Tag = newColor
			' The Tag keeps the Color itself, while the cell value gets only its text.
			Me.ControlValue = GetColorDescription(newColor)
			Me.NotifyCurrentCellChanged()
		End If
		' The cell is repainted on every close, including a cancelled one.
		MyBase.Grid.InvalidateRange(GridRangeInfo.Cell(MyBase.RowIndex, MyBase.ColIndex), GridRangeOptions.MergeCoveredCells)
		MyBase.DropDownContainerCloseDropDown(sender, e)
	End Sub


	Protected Overrides Function OnSaveChanges() As Boolean

		' This writes straight to the model, setting both the Tag and the CellValue from the list
		' selection.
		Dim newColor As Color = _dropDownColorListBox.GetSelectedColor()
		MyBase.Grid.Model.Item(MyBase.RowIndex, MyBase.ColIndex).Tag = newColor
		MyBase.Grid.Model.Item(MyBase.RowIndex, MyBase.ColIndex).CellValue = GetColorDescription(newColor)
		Return True
	End Function

	Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal cellRectangle As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)

		Dim currentColor As Color = CType(MyBase.Grid.Model.Item(rowIndex, colIndex).Tag, Color)

		Dim colorBrush As New SolidBrush(currentColor)
		Dim colorRect As Rectangle
		colorRect = cellRectangle
		' A fixed 27 px column holds the swatch, and the base text drawing is moved right of it.
		colorRect.Width = 27
		cellRectangle = New Rectangle(colorRect.Right, cellRectangle.Top, cellRectangle.Width - colorRect.Width, cellRectangle.Height)
		' This is the rectangle where  the color will appear
		colorRect.Inflate(-2, -2)
		colorRect.Height = colorRect.Height - 2
		g.FillRectangle(colorBrush, colorRect)
		g.DrawRectangle(Pens.Black, colorRect)
		colorBrush.Dispose()

		' The color's text is filled in only when the cell has none, so typed text stays.
		If style.CellValue Is Nothing OrElse CType(style.CellValue, System.String) = "" Then
			style.CellValue = GetColorDescription(currentColor)
		End If

		MyBase.Draw(g, cellRectangle, rowIndex, colIndex, style)
	End Sub

	Private Sub DropDownSaveHandler(ByVal sender As Object, ByVal e As System.EventArgs)

		' Closing with Done leads to DropDownContainerCloseDropDown, which saves the selection.
		MyBase.Grid.CurrentCell.CloseDropDown(Syncfusion.Windows.Forms.PopupCloseType.Done)
	End Sub

	Private Function GetColorDescription(ByVal color As System.Drawing.Color) As String

		Dim display As String
		' This uses the same text rule as ColorListBox.OnDrawItem, so the cell and the list show a
		' color alike.
		If color.ToKnownColor = 0 Then
			display = color.R & "; " & color.G & "; " & color.B
		Else
			display = color.ToKnownColor.ToString
		End If

		Return display
	End Function

End Class
