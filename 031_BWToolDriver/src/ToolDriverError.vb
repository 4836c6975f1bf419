Option Strict Off
Option Explicit On

''' <summary>
''' Module id and error code with which a custom command of the tool driver ends in error.
''' </summary>
Friend Enum Errortype As Byte
    ToolDriverError = ToolDriverModuleId
End Enum

Friend Enum ToolDriverError As Byte
    ProgramFlowError = 1
End Enum
