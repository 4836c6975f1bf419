''' <summary>
''' States a command can take, each with an explicit, non-sequential integer value.
''' </summary>
Public Enum CommandStates
   Queued = -1
   Ready = 10
   Running = 9
   Freeze = 7
   Bomb = 8
   Stopped = 11
   VerificationFailed = 15
End Enum
