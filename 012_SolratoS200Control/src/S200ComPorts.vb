''' <summary>
''' The instrument ports the command line selects with COM0: to COM4:. Port 0 is no instrument
''' (offline); the value is the port number S200Settings.ComPort holds.
''' </summary>
Public Enum S200ComPorts
    Com0
    Com1
    Com2
    Com3
    Com4
End Enum
