''' <summary>
''' Identifiers for three racks, two rack titles and three position kinds.
''' </summary>
Public Enum RackObjectIds
   ReagentStationRack
   ReagentRack
   SampleRack
   ReagentRackTitle
   SampleRackTitle
End Enum

Public Enum RackPositionIds
   ReagentStation
   Reagent
   Sample
End Enum
