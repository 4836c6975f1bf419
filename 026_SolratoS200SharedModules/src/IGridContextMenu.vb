' Describes a grid context menu that callers fill with items, click handlers, optional keyboard
' shortcuts and separators, and then show at a point relative to a control.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Friend Interface IGridContextMenu
    Sub Show(ByVal control As Control, ByVal point As System.Drawing.Point)
    Sub AddItem(ByVal caption As String)
    Sub AddSeparator()
    Function CreateItem(ByVal text As String, _
        ByVal handler As EventHandler) As IGridContextMenuItem
    Function CreateItem(ByVal text As String, _
                        ByVal handler As EventHandler, _
                        ByVal shortcut As Shortcut) As IGridContextMenuItem

End Interface
