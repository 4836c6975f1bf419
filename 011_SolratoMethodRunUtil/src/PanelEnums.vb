''' <summary>
''' Option sets for panel state, expansion side and button placement.
''' </summary>
Public Enum PanelState
    Expanded
    Collapsed
End Enum

Public Enum PanelExpansionDirection
    Left
    Right
End Enum

Public Enum ButtonPosition
    AbovePanel
    BesidePanel
End Enum
