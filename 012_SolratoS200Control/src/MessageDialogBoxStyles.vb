''' --------------------------------------------------------------------
''' <summary>
'''Defines settings for appearance of the dialogboxes.
'''</summary>
''' --------------------------------------------------------------------
<Flags()> _
Public Enum MessageDialogBoxStyles
	''' <summary>
	''' Values are powers of two so styles combine with Or. None (0) means no style, and a test
	''' with And against None is always zero.
	''' </summary>
	None = 0
	LeftAligned = 1
	OnlineOnly = 2
End Enum
