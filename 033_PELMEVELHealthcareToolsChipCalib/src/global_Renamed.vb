''' <summary>
''' Module containing the global constants and declarations
''' </summary>
Friend Module global_Renamed
	' Settings file
	Public Const szIniFile As String = "ChipCalibration.ini"

	' For Help file
	Public Const szHelpFrmRtf As String = "ChipCalibrationHelp.rtf"
	Public Const szInstFrmRtfCalib As String = "DockPositionCalibrationInstruction.rtf"
	Public Const szInstFrmRtfSensor As String = "ChipSensorCalibrationInstruction.rtf"

	Public nComPort_gb As Short

	' Parameters for calculate Flow rate
	Public lCurrentPosition As Integer
	Public lPlayCorrection As Integer
	Public lDeliverPosition As Integer
	Public lMaxPosition As Integer
	Public lInterval As Integer
	Public lMinPosition As Integer

	''' <summary>
	''' This array stays Nothing until it is assigned or ReDim'd, so code must allocate it before it
	''' reads any element.
	''' </summary>
	Public szVerifyPositionCalib() As String
	Public szVerifyPositionOffset As String

	''' <summary>
	''' These module-level flags start as False and are shared by every form, so a flag set in one
	''' form is seen by the others.
	''' </summary>
	Public bConnection_gb As Boolean
	Public bConfigFlag As Boolean
	Public bPressedHomeButton As Boolean
	Public bPressedUp As Boolean
	Public bPressedDockButton As Boolean
	Public bPressedOutBtn As Boolean
	Public bPressedOpenBtn As Boolean
	Public bPressedTestBtn As Boolean
	Public bPressedVerifyBtn As Boolean
	Public bPressedUpdateBtn As Boolean
	Public bPressedChipSensorBtn As Boolean
	Public bOpticalUnitCheck As Boolean
	Public bcassetteCheck As Boolean
	Public bStatusCheck As Boolean
	Public bOpticalUnit As Boolean
	Public bSensorOffset As Boolean

	Public Const APPLICATION_NAME As String = "Chip Insertion Band Calibration"
	Public Const APPLICATION_VERSION As String = "1.1.1"

	' Status strings
	Public Const CONNECTED_gb As String = "Connected"
	Public Const CONNECTING As String = "Connecting..."
	Public Const NOT_CONNECTED As String = "Not Connected"
	Public Const STATUS_LOADED_TEXT As String = "LOADED"
	Public Const STATUS_NOT_LOADED_TEXT As String = "NOT LOADED"
	Public Const STATUS_DOWN_TEXT As String = "LOWERED"
	Public Const STATUS_UP_TEXT As String = "RAISED"
	''' <summary>
	''' These are the device replies to the devstate queries below. Each reply starts with the
	''' device letter of its query (l, y or d) and ends with a semicolon.
	''' </summary>
	Public Const STATUS_LOADED As String = "lC;"
	Public Const STATUS_NOT_LOADED As String = "lO;"
	Public Const STATUS_CHIP_LOADED As String = "yI;"
	Public Const STATUS_CHIP_NOT_LOADED As String = "yO;"
	Public Const STATUS_OPTICAL_UNIT_UP As String = "dU;"
	Public Const STATUS_OPTICAL_UNIT_DOWN As String = "dD;"
	Public Const STATUS_OPTICAL_UNIT_ERROR As String = "dE;"

	' Commands
	Public Const szWR_CHIPA As String = "wr chipa"
	Public Const szWR_DOCK As String = "wr dock"

	' Parameters
	Public Const szMOVE_BAND_OUT As String = " 0x0003 1"
	Public Const szMOVE_BAND_IN As String = "0x0003 0"
	Public Const szMOVE_BAND_HOME As String = "0x0002 0"
	Public Const szVELOCITY As String = "65000"
	Public Const lHOME_POSITION As Integer = 0
	Public Const szACTIVATE_CH_INS_UNIT As String = "wr chipa 0x0008"
	Public Const szDEACTIVATE_CH_INS_UNIT As String = "wr chipa 0x0009"
	''' <summary>
	''' Raise and lower write the same register, 0x0010, and differ only in the value: 0x0200 for up
	''' and 0x0100 for down.
	''' </summary>
	Public Const szOPTICAL_UNIT_UP As String = "wr dock 0x0010 0x0200"
	Public Const szOPTICAL_UNIT_DOWN As String = "wr dock 0x0010 0x0100"
	Public Const szUpdateInstumentChipload_data As String = "config chipload_data"
	Public Const szUpdateInstumentChipload_offset As String = "config chipload_offset"
	Public Const szTURN_ON_LED As String = ""
	Public Const szTURN_OFF_LED As String = ""
	Public Const szCHECK_CHIP_SENSOR As String = "devstate y"
	Public Const szCHECK_FOR_CASSETTE As String = "devstate l"
	Public Const szCHECK_OPTICAL_UNIT As String = "devstate d"

	''' <summary>
	''' Pass a preallocated buffer such as Space(255) with nSize 255.
	''' The return value is the number of characters copied, so trim the buffer to that length.
	''' </summary>
	Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
		' The ini file is read through Solrato.IO.IniFile: the value is copied into the buffer,
		' at most nSize - 1 characters, as the Windows call does.
		Dim value As String = New Solrato.IO.IniFile(lpFileName, False).GetString(lpApplicationName, lpKeyName, lpDefault)
		' Keeps at most nSize - 1 characters. With nSize 255, a 300-character value becomes 254
		' characters and a 200-character value is unchanged. nSize must be at least 1, because 0
		' would give Substring a negative length.
		If value.Length >= nSize Then value = value.Substring(0, nSize - 1)
		' Because the parameter is ByRef, the caller's padded buffer is replaced by a string of
		' exactly the returned length, so trimming it afterwards changes nothing.
		lpReturnedString = value
		' The count always equals the length of lpReturnedString.
		Return value.Length
	End Function
End Module
