''' <summary>
''' Cursor choices for dragging, forbidden drops, swapping, merging and locked vials.
''' </summary>
Public Enum RackTrayCursors
   DragVial
   DropVialForbidden
   SwapVials
   MergeVials
   LockedVial
End Enum
