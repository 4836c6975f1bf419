' Defines two menu item wrappers, one for the classic ContextMenu and one for ContextMenuStrip.
' Each pairs with a matching adapter. An item keeps its WinForms item and a click handler. AddTo
' casts the given IGridContextMenu to its own adapter type and throws ArgumentException for any
' other type. It wires the handler and inserts the item only when the item is enabled and not
' already present. CreateMenu returns a fresh adapter over a new empty menu of the matching type.
' The privately named interface members only delegate to the Friend methods.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class CustomMenuItem
	Implements IGridContextMenuItem

	''' <summary>
	''' Reads and writes the wrapped item's Enabled flag directly. AddTo checks it, so an item
	''' disabled before AddTo never enters the menu.
	''' </summary>
	Public Property IsEnabled() As Boolean Implements IGridContextMenuItem.IsEnabled
		Get
			Return Item.Enabled
		End Get
		Set(ByVal value As Boolean)
			Item.Enabled = value
		End Set
	End Property

	Private Property Item() As MenuItem
		Get
			Return m_Item
		End Get
		Set(ByVal value As MenuItem)
			m_Item = value
		End Set
	End Property
	Private m_Item As MenuItem

	Private Property Handler() As EventHandler
		Get
			Return m_Handler
		End Get
		Set(ByVal value As EventHandler)
			m_Handler = value
		End Set
	End Property
	Private m_Handler As EventHandler

	''' <summary>
	''' The handler is only stored here. It is subscribed to Click later, in AddTo.
	''' </summary>
	Public Sub New(ByVal text As String, ByVal handler As EventHandler, Optional ByVal shortCut As Shortcut = Shortcut.None)
		Item = New MenuItem()
		Item.Text = text
		Me.Handler = handler
		Item.Shortcut = shortCut
	End Sub

	Friend Sub AddTo(ByVal contextMenu As IGridContextMenu)

		Dim grid As GridContextMenuAdapter
		grid = TryCast(contextMenu, GridContextMenuAdapter)
		' Tests the original argument, so Nothing or another IGridContextMenu implementation
		' throws here before grid is dereferenced.
		If Not TypeOf contextMenu Is GridContextMenuAdapter Then
			Throw New ArgumentException("Only type GridContextMenuAdapter is supported.", "contextMenu")
		End If

		Dim menu As ContextMenu = grid.ContextMenu
		' The Contains test stops a repeated AddTo on the same menu from adding the item twice or
		' subscribing the handler a second time.
		If IsEnabled AndAlso Not menu.MenuItems.Contains(Item) Then
			AddHandler Item.Click, Handler
			menu.MenuItems.Add(Item)
		End If
	End Sub

	Private Sub IGridContextMenuItem_AddTo(ByVal contextMenu As IGridContextMenu) Implements IGridContextMenuItem.AddTo
		AddTo(contextMenu)
	End Sub

	''' <summary>
	''' Builds a new adapter around a new empty ContextMenu, which is the menu type this class's
	''' AddTo accepts.
	''' </summary>
	Friend Function CreateMenu() As IGridContextMenu
		Return New GridContextMenuAdapter(New ContextMenu())
	End Function

	Private Function IGridContextMenuItem_CreateMenu() As IGridContextMenu Implements IGridContextMenuItem.CreateMenu
		Return CreateMenu()
	End Function
End Class

''' <summary>
''' Represent the item to be put in a menu inside the Grid.
''' </summary>
Public Class CustomMenuStripItem
	Implements IGridContextMenuItem

	''' <summary>
	''' Mirrors CustomMenuItem.IsEnabled on the ToolStripMenuItem. A disabled item is skipped by
	''' AddTo.
	''' </summary>
	Public Property IsEnabled() As Boolean Implements IGridContextMenuItem.IsEnabled
		Get
			Return Item.Enabled
		End Get
		Set(ByVal value As Boolean)
			Item.Enabled = value
		End Set
	End Property

	Private Property Item() As ToolStripMenuItem
		Get
			Return m_Item
		End Get
		Set(ByVal value As ToolStripMenuItem)
			m_Item = value
		End Set
	End Property
	Private m_Item As ToolStripMenuItem

	Private Property Handler() As EventHandler
		Get
			Return m_Handler
		End Get
		Set(ByVal value As EventHandler)
			m_Handler = value
		End Set
	End Property
	Private m_Handler As EventHandler

	''' <summary>
	''' Chains to the Friend constructor with Shortcut.None.
	''' </summary>
	Public Sub New(ByVal text As String, ByVal handler As EventHandler)
		Me.New(text, handler, Shortcut.None)
	End Sub

	''' <summary>
	''' Sets the image shown beside the text. The handler waits for AddTo.
	''' </summary>
	Public Sub New(ByVal text As String, ByVal image As Image, ByVal handler As EventHandler)
		Item = New ToolStripMenuItem()
		Item.Text = text
		Item.Image = image
		Me.Handler = handler
	End Sub

	''' <summary>
	''' GridContextMenuStripAdapter.CreateItem uses this overload. It sets the text and stores the
	''' handler for AddTo.
	''' </summary>
	Friend Sub New(ByVal text As String, ByVal handler As EventHandler, ByVal shortcut As Shortcut)
		Item = New ToolStripMenuItem()
		Item.Text = text
		Me.Handler = handler
	End Sub

	Friend Sub AddTo(ByVal contextMenu As IGridContextMenu)

		Dim grid As GridContextMenuStripAdapter
		grid = TryCast(contextMenu, GridContextMenuStripAdapter)
		' Nothing or an adapter for the classic menu fails this check and raises
		' ArgumentException.
		If Not TypeOf contextMenu Is GridContextMenuStripAdapter Then
			Throw New ArgumentException("Only type GridContextMenuStripAdapter is supported.", "contextMenu")
		End If

		Dim menu As ContextMenuStrip = grid.ContextMenuStrip
		' Stops duplicates in the strip and a second Click subscription when AddTo is repeated on
		' the same menu.
		If IsEnabled AndAlso Not menu.Items.Contains(Item) Then
			AddHandler Item.Click, Handler
			menu.Items.Add(Item)
		End If
	End Sub

	Private Sub IGridContextMenuItem_AddTo(ByVal contextMenu As IGridContextMenu) Implements IGridContextMenuItem.AddTo
		AddTo(contextMenu)
	End Sub

	''' <summary>
	''' Returns an adapter over a new empty ContextMenuStrip, the only menu type this class's AddTo
	''' accepts.
	''' </summary>
	Friend Function CreateMenu() As IGridContextMenu
		Return New GridContextMenuStripAdapter(New ContextMenuStrip())
	End Function

	Private Function IGridContextMenuItem_CreateMenu() As IGridContextMenu Implements IGridContextMenuItem.CreateMenu
		Return CreateMenu()
	End Function
End Class
