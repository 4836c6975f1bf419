''' <summary>
''' Cycle event ids that callers name (026's CycleEventFormatter holds their texts).
''' </summary>
Public Enum EventType
    ''' <summary>A line the method writes to the event log, e.g. a condition's result ("l" and "x" fields).</summary>
    MDLLine = 95
End Enum
