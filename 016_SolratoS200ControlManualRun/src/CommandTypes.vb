''' <summary>
''' Command kinds; None is -1, and the values jump from 6 to 12.
''' </summary>
Public Enum CommandTypes
   Flow = 0
   Flowpath = 1
   Inject = 2
   Regeneration = 3
   Wait = 4
   EjectRack = 5
   NewCycle = 6
   EndRun = 12
   Pause = 13
   None = -1
End Enum
