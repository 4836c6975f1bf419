''' <summary> Enumerates keys for ValueProviders.</summary>
Public Enum ConfigKeys
	ComPort
	Test
	SetTemperatureDecimals
	ActualTemperatureDecimals
	LastDockedChipType
	LastDockedChipDisplayName
       FullServiceMenu
       RackCompartmentAutoCloseTime
    RackCompartmentAutoCloseTimeOptions
       RackCompartmentAutoCloseAlertTime
	''' <summary>
	''' Count is 10, the number of keys above it. The IFDEF and ENDIF lines are plain comments,
	''' so AutoCrateT1File always exists, with value 11, outside that count.
	''' </summary>
	Count
	' IFDEF DEBUG
       AutoCrateT1File
	' ENDIF
End Enum 'ConfigKeys
