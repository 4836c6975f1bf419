''' <summary>
''' Its sole member, LowerLeftPanel, is the only defined itemId for status-bar calls.
''' </summary>
Public Enum StatusBarItemId
    LowerLeftPanel
End Enum
