''' <summary>Sets the access level for different toolbar buttons.</summary>
Public Enum ServiceModeLevels
    ''' <summary>
    ''' Explicit numbers fix each level's value regardless of declaration order.
    ''' </summary>
    None = 0
    User = 1
    Advanced = 2
    Service = 3
    [Internal] = 4
End Enum
