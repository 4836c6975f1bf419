''' <summary>
''' Every member except Count is marked Obsolete, so any use of them is flagged; Count is 7, the
''' number of obsolete members before it.
''' </summary>
Public Enum ConfigKeysOld
    <Obsolete("Should not be used.")> Root
    <Obsolete("Should not be used.")> DockChipType
    <Obsolete("Should not be used.")> SetTemperatureDecimals
    <Obsolete("Should not be used.")> Test
    <Obsolete("Should not be used.")> StartupOnline
    <Obsolete("Should not be used.")> ActualTemperatureDecimals
    <Obsolete("Should not be used.")> Timing
    Count
End Enum
