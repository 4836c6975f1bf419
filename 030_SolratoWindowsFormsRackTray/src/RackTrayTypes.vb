''' <summary>
''' Rack tray kinds: Unknown, two named models, single-rack layouts and a circular tray.
''' </summary>
Public Enum RackTrayTypes
   Unknown
   SolratoS51RackTray
   SolratoA100RackTray
   NoReagentStation
   SampleRackOnly
   ReagentRackOnly
   CircularRackTray
End Enum
