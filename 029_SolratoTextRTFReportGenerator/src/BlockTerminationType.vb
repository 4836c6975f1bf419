''' <summary>Enumerates type of block terminations.
'''  </summary>
Friend Enum BlockTerminationType ' Types of block terminations.
    ''' <summary>
    ''' Being 0, EndOfFile is also the default of an unassigned value of this type.
    ''' </summary>
    EndOfFile = 0    ' No termination specified.
    [Next] = 1       ' The For terminator.
    ElseOrEndIf = 2  ' The If terminator and ElseIf terminator (ElseIf statement starts a new If block).
    [ElseIf] = 3       ' The ElseIf terminator.
    [EndIf] = 4        ' The If terminator.
    NewSection = 5 ' The New Section terminator.
End Enum
