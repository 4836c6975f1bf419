' Menu entry paired with IGridContextMenu: adds itself to a menu, can produce a menu, and exposes
' an enabled flag.
Option Strict On
Option Explicit On

Friend Interface IGridContextMenuItem
    Sub AddTo(ByVal contextMenu As IGridContextMenu)
    Function CreateMenu() As IGridContextMenu
    Property IsEnabled() As Boolean
End Interface
