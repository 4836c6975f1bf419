''' <summary>
''' Stop-command kinds numbered 16 to 18, so they overlap no CommandTypes value.
''' </summary>
Public Enum StopCommandTypes
   StopInject = 16
   StopRegeneration = 17
   StopWait = 18
End Enum
