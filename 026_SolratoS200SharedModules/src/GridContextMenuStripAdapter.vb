' Adapts a WinForms ContextMenuStrip to IGridContextMenu, the strip-based counterpart of the
' classic-menu adapter. It shows the strip, appends text items or separators, and creates
' CustomMenuStripItem objects. Those items attach themselves through the ContextMenuStrip
' property. Created items are not in the strip until their AddTo is called with this adapter, and
' that AddTo rejects any other menu type.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing


Friend Class GridContextMenuStripAdapter
	Implements IGridContextMenu

	''' <summary>
	''' The field initializer runs before the constructor body. The strip made here is therefore
	''' replaced by the constructor argument.
	''' </summary>
	Private ReadOnly _contextMenuStrip As System.Windows.Forms.ContextMenuStrip = New ContextMenuStrip()
	Public ReadOnly Property ContextMenuStrip() As System.Windows.Forms.ContextMenuStrip
		Get
			Return _contextMenuStrip
		End Get
	End Property

	Public Sub New(ByVal contextMenuStrip As System.Windows.Forms.ContextMenuStrip)
		_contextMenuStrip = contextMenuStrip
	End Sub

	Public Sub Show(ByVal control As Control, ByVal position As Point) Implements IGridContextMenu.Show
		_contextMenuStrip.Show(control, position)
	End Sub

	Public Sub AddItem(ByVal caption As String) Implements IGridContextMenu.AddItem
		_contextMenuStrip.Items.Add(caption)
	End Sub

	Public Sub AddSeparator() Implements IGridContextMenu.AddSeparator
		' Adds an explicit ToolStripSeparator item instead of a "-" caption.
		_contextMenuStrip.Items.Add(New ToolStripSeparator)
	End Sub

	Public Function CreateItem(ByVal text As String, ByVal handler As EventHandler) As IGridContextMenuItem Implements IGridContextMenu.CreateItem
		Return CreateItem(text, handler, Shortcut.None)
	End Function

	Public Function CreateItem(ByVal text As String, ByVal handler As EventHandler, ByVal shortcut As Shortcut) As IGridContextMenuItem Implements IGridContextMenu.CreateItem
		' The returned item's AddTo accepts only a GridContextMenuStripAdapter.
		Return New CustomMenuStripItem(text, handler, shortcut)
	End Function
End Class
