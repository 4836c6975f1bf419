''' <summary>
''' Defines what part of a sensorgram data set that is selected.
''' </summary>
Friend Enum SensorgramSelection
    ''' <summary>
    ''' None is zero, so an unset selection means nothing is selected.
    ''' </summary>
    None
    Current
    Range
    All
End Enum
