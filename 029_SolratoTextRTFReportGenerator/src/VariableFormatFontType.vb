''' <summary>
''' Three font choices, valued 0 for Fixed, 1 for Variable and 2 for Best.
''' </summary>
Friend Enum VariableFormatFontType
    Fixed = 0
    Variable = 1
    Best = 2
End Enum
