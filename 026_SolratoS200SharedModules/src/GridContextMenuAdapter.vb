' Wraps a classic WinForms ContextMenu behind IGridContextMenu, so grid code can show the menu,
' append plain captions or separators, and create items without touching the menu type. Items from
' CreateItem are CustomMenuItem objects that are not yet in the menu. Their AddTo accepts only
' this adapter and reads its ContextMenu property to insert them.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Friend Class GridContextMenuAdapter
	Implements IGridContextMenu

	Private ReadOnly _contextMenu As System.Windows.Forms.ContextMenu
	Public ReadOnly Property ContextMenu() As System.Windows.Forms.ContextMenu
		Get
			Return _contextMenu
		End Get
	End Property

	Public Sub New(ByVal contextMenu As System.Windows.Forms.ContextMenu)
		_contextMenu = contextMenu
	End Sub

	Public Sub Show(ByVal control As Control, ByVal position As Point) Implements IGridContextMenu.Show
		_contextMenu.Show(control, position)
	End Sub

	Public Sub AddItem(ByVal caption As String) Implements IGridContextMenu.AddItem
		_contextMenu.MenuItems.Add(caption)
	End Sub

	Public Sub AddSeparator() Implements IGridContextMenu.AddSeparator
		' The classic menu draws a "-" caption as a separator line.
		_contextMenu.MenuItems.Add("-")
	End Sub

	Public Function CreateItem(ByVal text As String, ByVal handler As EventHandler) As IGridContextMenuItem Implements IGridContextMenu.CreateItem
		' Passes Shortcut.None, so both overloads build their items the same way.
		Return CreateItem(text, handler, Shortcut.None)
	End Function

	Public Function CreateItem(ByVal text As String, ByVal handler As EventHandler, ByVal shortcut As Shortcut) As IGridContextMenuItem Implements IGridContextMenu.CreateItem
		' The caller must still call AddTo on the returned item with this adapter to place it in
		' the menu.
		Return New CustomMenuItem(text, handler, shortcut)
	End Function
End Class
