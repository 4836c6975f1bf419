' Holds one chip's identity, dates, flow-cell and spot counts, and its spot items, and moves them
' between INI-style chip files, XML nodes and result-file blocks read and written through Bdata2
' handles. Each loader records its source in _origin and replaces the spot collection with a new
' one bound to this instance. The INI and result-file loaders clear the dirty flag when they
' succeed. The public setters change a value only through MakeDirty, which sets the flag and
' stamps the modification time, so Dirty reports edits made since the last such load. Clone and
' the default-spot builder both tie every spot item to the chip instance that owns it.
Imports System.Globalization
Imports System.Text
Imports System.IO
Imports System.Xml

Imports Solrato.Data.DataManagementBase
Imports Solrato.IO
Imports Solrato.XmlManagement

Public Class ChipInformation
	Inherits ChipInformationBase


	''' <summary>
	''' flag to indicate cange since last save
	''' </summary>
	Private _dirty As Boolean

	'''<summary>
	''' Keep track where chip information are coming from 
	'''</summary>
	Protected _origin As ChipOrigin = ChipOrigin.NewlyCreated

	Private Const CHIPINFO_INTERNAL_CHIP_NAME As String = "InternalChipName="
	Private Const CHIPINFO_CHIP_NAME As String = "ChipName="
	Private Const CHIPINFO_CHIP_ID As String = "ChipID="
	Private Const CHIPINFO_CHIP_LOT_NUMBER As String = "ChipLotNo="
	Private Const CHIPINFO_FIRST_USE_DATE As String = "FirstUseDate="
	Private Const CHIPINFO_LAST_MOD_DATE As String = "LastModDate="
	Private Const CHIPINFO_LAST_USE_DATE As String = "LastUseDate="
	Private Const CHIPINFO_IMM_IFC_ID As String = "ImmobWithIFC="
	Private Const CHIPINFO_IMM_IFC_DESCRIPTION As String = "ImmobWithIFCDesc="
	Private Const CHIPINFO_SPOTINFO As String = "SpotInfo="

	''' <summary>
	''' Section and key read from a chip-type definition file to get the display name; DisplayName
	''' is also looked up as a key in the section passed to LoadFromIniFile.
	''' </summary>
	Private Const CHIPTYPE_SECTION_CONFIG As String = "Config"
	Private Const CHIPTYPE_KEY_DISPLAYNAME As String = "DisplayName"
	''' <summary>
	''' Section header of instrument chip files, used by LoadInstrumentChipFile and
	''' SaveInstrumentChipFile, and also the stream name passed to dStmSave in SaveResultFile.
	''' </summary>
	Private Const INSTRUMENT_CHIPFILE_SECTION As String = "Chip"

	Public Sub New()
		MyBase.New()
		Me._origin = ChipOrigin.NewlyCreated
	End Sub

	'--------------------------------------------------------------------------------------------
	'
	' Function:	Ini file constructor
	'
	' Comments:	Instantiate object from chip info ini file entries. Calculate real number of 
	'			spot informations from FlowCellData information stored in file.
	'--------------------------------------------------------------------------------------------
	Public Sub New(ByVal iniFileName As String, ByVal section As String)
		MyBase.New()
		' The Boolean result is not checked here; when the section lacks Id or Name,
		' LoadFromIniFile returns early with only the origin and the trimmed id and internal name
		' set.
		Me.LoadFromIniFile(iniFileName, section)
	End Sub

	Public Sub New(ByVal node As XmlNode)
		MyBase.New()
		Me.LoadFromXmlNode(node)
	End Sub

	'--------------------------------------------------------------------------------------------
	'
	' Function:	Instanciate from chip file
	'
	' Comments:	Instantiate object from information in a chip file. Initializes spot 
	'           information m_nNrOfSpotsPerCell x m_nNrOfCells.
	'
	'--------------------------------------------------------------------------------------------
	Public Sub New( _
	  ByVal chipFile As String, _
	  ByVal chipId As String, _
	  ByVal lotNumber As String, _
	  ByVal ifcName As String, _
	  ByVal ifcDescription As String, _
	  ByVal numberOfFlowCells As Integer, _
	  ByVal numberOfSpots As Integer)

		MyBase.New()
		' The chip file is opened only to read the display name from its Config section.
		Dim chipConfig = New IniFile(chipFile, False)


		' Builds numberOfFlowCells × numberOfSpots default items, e.g. 2 cells × 3 spots gives 6
		' items (1,1),(1,2),(1,3),(2,1)…(2,3), before the counts themselves are stored below.
		MyBase._spotInformations = ChipInformation.GetDefaultSpotInformationItems(Me, numberOfFlowCells, numberOfSpots)

		' The internal name is the file's base name in upper case, e.g. a path ending in abc.ini
		' gives ABC.
		MyBase._internalChipName = Path.GetFileNameWithoutExtension(chipFile).ToUpper()
		' When the file has no DisplayName, the chip name stays whatever the base constructor left
		' in _chipName.
		MyBase._chipName = chipConfig.GetString(ChipInformation.CHIPTYPE_SECTION_CONFIG, ChipInformation.CHIPTYPE_KEY_DISPLAYNAME, MyBase._chipName)

		MyBase._chipId = chipId
		MyBase._chipLotNumber = lotNumber
		MyBase._immobilizedWithIfc = ifcName
		MyBase._immobilizedWithIfcDescription = ifcDescription
		MyBase._numberOfFlowCells = numberOfFlowCells
		MyBase._numberOfSpotsPerFlowCell = numberOfSpots

		' All three dates share one DateTime.Now reading, so a new chip starts with identical
		' first-dock, modification and last-use times.
		MyBase._firstDockDate = DateTime.Now
		MyBase._lastModificationDate = MyBase._firstDockDate
		MyBase._lastUseDate = MyBase._firstDockDate
	End Sub


	''' <summary>
	''' Shadows the base property to return the concrete collection type; DirectCast throws
	''' InvalidCastException if the base holds a different collection type.
	''' </summary>
	Public Shadows ReadOnly Property SpotInformations() As SpotInformationItemCollection
		Get
			Return DirectCast(MyBase.SpotInformations, SpotInformationItemCollection)
		End Get
	End Property

	Public Overloads Sub Clear()
		' Base state is reset first, then the origin goes back to NewlyCreated; the dirty flag is
		' left unchanged.
		MyBase.Clear()
		Me._origin = ChipOrigin.NewlyCreated
	End Sub

	''' <summary>
	''' Numbering is 1-based in both dimensions with flow cells in the outer loop; a zero or
	''' negative count gives an empty collection.
	''' </summary>
	Private Shared Function GetDefaultSpotInformationItems( _
	 ByVal chipInfo As ChipInformation, _
	 ByVal numberOfFlowCells As Integer, _
	 ByVal numberOfSpotsPerFlowCell As Integer) _
   As SpotInformationItemCollection

		Dim spotInformationItems As New SpotInformationItemCollection(chipInfo)

		For cellIndex = 1 To numberOfFlowCells
			For spotIndex = 1 To numberOfSpotsPerFlowCell
				Dim spotInformation As New SpotInformationItem(chipInfo, cellIndex, spotIndex)
				spotInformationItems.Add(spotInformation)
			Next
		Next

		Return spotInformationItems
	End Function

	Public Shared Function LoadInstrumentChipFile( _
		ByVal fileName As String) _
	  As ChipInformation

		Dim chipInfo As New ChipInformation
		' Returns Nothing when the Chip section lacks Id or Name; on success the FromRecentList
		' origin set by the loader is replaced by UsedInSystem.
		If chipInfo.LoadFromIniFile(fileName, INSTRUMENT_CHIPFILE_SECTION) Then
			chipInfo._origin = ChipOrigin.UsedInSystem
			Return chipInfo
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Copies the scalar fields, then clones each spot item and points it at the clone, so no spot
	''' in the copy refers back to this instance; _dirty is not copied, so the clone starts clean.
	''' </summary>
	Public Function Clone() As ChipInformation

		Dim clonedChipInformation As New ChipInformation()
		clonedChipInformation._chipId = Me._chipId
		clonedChipInformation._chipLotNumber = Me._chipLotNumber
		clonedChipInformation._chipName = Me._chipName
		clonedChipInformation._firstDockDate = Me._firstDockDate
		clonedChipInformation._immobilizedWithIfc = Me._immobilizedWithIfc
		clonedChipInformation._immobilizedWithIfcDescription = Me._immobilizedWithIfcDescription
		clonedChipInformation._internalChipName = Me._internalChipName
		clonedChipInformation._lastModificationDate = Me._lastModificationDate
		clonedChipInformation._lastUseDate = Me._lastUseDate
		clonedChipInformation._numberOfFlowCells = Me._numberOfFlowCells
		clonedChipInformation._numberOfSpotsPerFlowCell = Me._numberOfSpotsPerFlowCell
		clonedChipInformation._origin = Me._origin

		clonedChipInformation._spotInformations = New SpotInformationItemCollection(clonedChipInformation)
		Dim spotInformation As SpotInformationItem
		For Each originalSpotInformation As SpotInformationItem In Me._spotInformations
			spotInformation = DirectCast(originalSpotInformation.Clone(), SpotInformationItem)
			spotInformation.SetChipInformation(clonedChipInformation)
			DirectCast(clonedChipInformation._spotInformations, SpotInformationItemCollection).Add(spotInformation)
		Next

		Return clonedChipInformation

	End Function

	''' <summary>
	''' Returns 0 both when the block reports version 0 (nothing read beyond the origin) and on full
	''' success. Otherwise it returns the first negative field code, or the spot collection's
	''' non-zero code, at once, and the fields read before that point are already overwritten.
	''' </summary>
	Friend Function OpenResultFile(ByVal resultBlockHandle As Integer) As Integer
		Dim version As Integer
		Dim res As Integer
		Dim tmp As String = ""

		Me._origin = ChipOrigin.FromResFile

		'1. read version number (to know structure of chip info block (add changes at the end of this function !))
		res = Bdata2.dRFGetInfo(resultBlockHandle, 10, version)
		If version = 0 Then  'Chip is not used
			Return 0
		End If

		' 2. read pre-defined chip properties
		' internal chip name 
		res = GetResultFileChipInformation(resultBlockHandle, 1, Me._internalChipName)
		If res < 0 Then
			Return res
		End If

		' chip name
		res = GetResultFileChipInformation(resultBlockHandle, 2, Me._chipName)
		If res < 0 Then
			Return res
		End If

		' chip id 
		res = GetResultFileChipInformation(resultBlockHandle, 3, Me._chipId)
		If res < 0 Then
			Return res
		End If

		' chip lot number
		res = GetResultFileChipInformation(resultBlockHandle, 4, Me._chipLotNumber)
		If res < 0 Then
			Return res
		End If

		' chip name (string resource id)
		res = GetResultFileChipInformation(resultBlockHandle, 2, Me._chipName)
		If res < 0 Then
			Return res
		End If

		' first use date
		res = GetResultFileChipInformation(resultBlockHandle, 5, tmp)
		If res < 0 Then
			Return res
		End If
		' Dates are stored as OLE Automation day numbers in invariant format, e.g. "45000.5" is
		' noon 45000 days after 30 December 1899; text that is not numeric throws FormatException
		' instead of returning a code.
		Me._firstDockDate = DateTime.FromOADate(Double.Parse(tmp, NumberStyles.Float, NumberFormatInfo.InvariantInfo))

		' last use date
		res = GetResultFileChipInformation(resultBlockHandle, 11, tmp)
		If res < 0 Then
			Return res
		End If
		Me._lastUseDate = DateTime.FromOADate(Double.Parse(tmp, NumberStyles.Float, NumberFormatInfo.InvariantInfo))

		' last modify date
		res = GetResultFileChipInformation(resultBlockHandle, 10, tmp)
		If res < 0 Then
			Return res
		End If
		Me._lastModificationDate = DateTime.FromOADate(Double.Parse(tmp, NumberStyles.Float, NumberFormatInfo.InvariantInfo))

		' ifc id
		res = GetResultFileChipInformation(resultBlockHandle, 6, Me._immobilizedWithIfc)
		If res < 0 Then
			Return res
		End If

		' ifc description
		res = GetResultFileChipInformation(resultBlockHandle, 7, Me._immobilizedWithIfcDescription)
		If res < 0 Then
			Return res
		End If

		' nr of flow cells
		res = GetResultFileChipInformation(resultBlockHandle, 8, tmp)
		If res < 0 Then
			Return res
		End If
		' CInt throws on text that is not numeric rather than producing an error code.
		Me._numberOfFlowCells = CInt(tmp)

		' nr of ligand levels
		res = GetResultFileChipInformation(resultBlockHandle, 9, tmp)
		If res < 0 Then
			Return res
		End If
		Me._numberOfSpotsPerFlowCell = CInt(tmp)

		' 3. read/update content of SpotInformation items
		Me._spotInformations = New SpotInformationItemCollection(Me)
		res = DirectCast(Me._spotInformations, SpotInformationItemCollection).ResultFileOpen(resultBlockHandle)

		If res <> 0 Then
			Return res
		End If

		Me._dirty = False

		Return 0

	End Function

	Friend Function SaveResultFile(ByVal storageHandle As Integer) As Integer
		' A chip without an id writes no stream and still reports success.
		If _chipId Is Nothing OrElse _chipId.Length = 0 Then
			Return 0
		End If

		Dim data = GetSaveStream()
		' The length passed is the character count of the serialised text.
		Return Bdata2.dStmSave(storageHandle, INSTRUMENT_CHIPFILE_SECTION, data, data.Length)

	End Function

	''' <summary>
	''' Uses two calls: the first, with a buffer length of 0, returns the size needed; the second
	''' fills a buffer one character larger. informationItem is reset to empty first, so callers see
	''' "" on any failure.
	''' </summary>
	Private Function GetResultFileChipInformation( _
	  ByVal resultBlockHandle As Integer, _
	  ByVal informationKey As Integer, _
	  ByRef informationItem As String) _
	As Integer

		Dim chipInfo = ""
		Dim dRFGetChipDataResult As Integer

		informationItem = ""

		dRFGetChipDataResult = Bdata2.dRFGetChipData(resultBlockHandle, 1, informationKey, chipInfo, 0)

		If dRFGetChipDataResult < 0 Then
			Return dRFGetChipDataResult
		End If

		' E.g. a reported size of 6 gives a 7-space buffer, and Substring(0, 6) keeps exactly the
		' returned characters without the extra slot.
		chipInfo = Space(dRFGetChipDataResult + 1)
		dRFGetChipDataResult = Bdata2.dRFGetChipData(resultBlockHandle, 1, informationKey, chipInfo, Len(chipInfo))

		If dRFGetChipDataResult < 0 Then
			Return dRFGetChipDataResult
		End If
		informationItem = chipInfo.Substring(0, dRFGetChipDataResult)

		Return dRFGetChipDataResult
	End Function

	''' <summary>
	''' get stream representation of chip information to save.
	''' </summary>
	Friend Overloads Function GetSaveStream(Optional ByVal preserveOS9Compatiblity As Boolean = False) As String
		' Serialisation is done entirely by the base class; SaveInstrumentChipFile is the caller
		' here that passes True.
		Return MyBase.GetSaveStream(preserveOS9Compatiblity)
	End Function

	''' <summary>
	''' Load chip information from a previously used chip file
	''' </summary>
	Friend Function LoadFromIniFile(ByVal fileName As String, ByVal section As String) As Boolean
		' The origin is set before validation, so a rejected section still leaves origin
		' FromRecentList and the trimmed id and name in the fields.
		Dim ini = New IniFile(fileName, False)
		'chip info
		Me._origin = ChipOrigin.FromRecentList
		Me._chipId = ini.GetString(section, "Id", "").Trim()
		Me._internalChipName = ini.GetString(section, "Name", "").Trim()

		'don't create a chip information item without id or name
		If _chipId.Length = 0 OrElse _internalChipName.Length = 0 Then

			Return False
		End If

		' Fallbacks: the display name defaults to the internal name, the IFC to "?", its
		' description to the IFC value, and both counts to 1.
		Me._chipName = ini.GetString(section, ChipInformation.CHIPTYPE_KEY_DISPLAYNAME, _internalChipName)

		Me._chipLotNumber = ini.GetString(section, "LotNo", "")
		Me._immobilizedWithIfc = ini.GetString(section, "IFC", "?")
		Me._immobilizedWithIfcDescription = ini.GetString(section, "IFCDesc", Me._immobilizedWithIfc)
		Me._numberOfFlowCells = ini.GetInteger(section, "NoFcs", 1)
		Me._numberOfSpotsPerFlowCell = ini.GetInteger(section, "NoSpots", 1)

		' One buffer is reused for all three dates; each must be a non-empty OA day number in
		' invariant format, e.g. "45000" parses while an ISO date string falls to the else branch.
		Dim dateNumber As New Double()

		Dim dateString = ini.GetString(section, "FirstDockDate", "") 'previously known as CHIPINFO_FIRST_USE_DATE
		If dateString.Length > 0 AndAlso Double.TryParse(dateString, NumberStyles.Float, NumberFormatInfo.InvariantInfo, dateNumber) Then
			Me._firstDockDate = DateTime.FromOADate(dateNumber)
		Else
			' A missing or unparsable first-dock or last-use date becomes DateTime.MinValue, while
			' a missing modification time becomes the current time (see the LastModTime branch).
			Me._firstDockDate = New DateTime()
		End If

		dateString = ini.GetString(section, "LastUseTime", "")
		If dateString.Length > 0 AndAlso Double.TryParse(dateString, NumberStyles.Float, NumberFormatInfo.InvariantInfo, dateNumber) Then
			Me._lastUseDate = DateTime.FromOADate(dateNumber)
		Else
			Me._lastUseDate = New DateTime()
		End If

		dateString = ini.GetString(section, "LastModTime", "")
		If dateString.Length > 0 AndAlso Double.TryParse(dateString, NumberStyles.Float, NumberFormatInfo.InvariantInfo, dateNumber) Then
			Me._lastModificationDate = DateTime.FromOADate(dateNumber)
		Else
			Me._lastModificationDate = DateTime.Now
		End If

		' Spot items are read from the same section of the same file.
		Me._spotInformations = New SpotInformationItemCollection(Me)
		DirectCast(Me._spotInformations, SpotInformationItemCollection).LoadFromIniFile(ini, section)

		_dirty = False
		Return True
	End Function


	''' <summary>
	''' Reads the layout written by SaveInXmlSection: names, id, lot number and IFC fields as
	''' attributes, dates and counts as child elements, and one Spots child per spot. Unlike the INI
	''' loader it neither checks id or name nor resets the dirty flag.
	''' </summary>
	Public Sub LoadFromXmlNode(ByVal xmlNode As XmlNode)
		Me._origin = ChipOrigin.FromRecentList

		' SelectSingleNode returns Nothing for an absent attribute or element, so any missing item
		' throws NullReferenceException and leaves the object partly filled.
		Me._internalChipName = xmlNode.SelectSingleNode("@InternalName").InnerText
		Me._chipName = xmlNode.SelectSingleNode("@ChipName").InnerText
		Me._chipId = xmlNode.SelectSingleNode("@ChipId").InnerText
		Me._chipLotNumber = xmlNode.SelectSingleNode("@ChipLotNumber").InnerText

		' Dates are parsed with invariant culture rules, whatever the machine's culture.
		Me._firstDockDate = DateTime.Parse(xmlNode.SelectSingleNode("FirstDockDate").InnerText, DateTimeFormatInfo.InvariantInfo)
		Me._lastModificationDate = DateTime.Parse(xmlNode.SelectSingleNode("LastModificationDate").InnerText, DateTimeFormatInfo.InvariantInfo)
		Me._lastUseDate = DateTime.Parse(xmlNode.SelectSingleNode("LastUseDate").InnerText, DateTimeFormatInfo.InvariantInfo)
		Me._immobilizedWithIfc = xmlNode.SelectSingleNode("@ImmobilizedWithIfc").InnerText
		Me._immobilizedWithIfcDescription = xmlNode.SelectSingleNode("@ImmobilizedWithIfcDescription").InnerText

		Me._numberOfFlowCells = CInt(xmlNode.SelectSingleNode("NumberOfFlowCells").InnerText)
		Me._numberOfSpotsPerFlowCell = CInt(xmlNode.SelectSingleNode("NumberOfSpotsPerFlowCell").InnerText)

		Me._spotInformations = New SpotInformationItemCollection(Me)

		Dim spotInfo As SpotInformationItem
		For Each spotInfoNode As XmlNode In xmlNode.SelectNodes("Spots")
			spotInfo = New SpotInformationItem(Me, spotInfoNode)
			DirectCast(Me._spotInformations, SpotInformationItemCollection).Add(spotInfo)
		Next
	End Sub

	''' <summary>
	''' The attribute-versus-element split must stay in step with LoadFromXmlNode. Each spot writes
	''' itself into its own Spots section, appended in collection order.
	''' </summary>
	Public Sub SaveInXmlSection(ByVal section As XmlSection)
		section.AddChildNode("InternalName", _internalChipName, XmlSectionValueNodeType.Attribute)
		section.AddChildNode("ChipName", _chipName, XmlSectionValueNodeType.Attribute)
		section.AddChildNode("ChipId", _chipId, XmlSectionValueNodeType.Attribute)
		section.AddChildNode("ChipLotNumber", _chipLotNumber, XmlSectionValueNodeType.Attribute)

		section.AddChildNode("FirstDockDate", _firstDockDate)
		section.AddChildNode("LastModificationDate", _lastModificationDate)
		section.AddChildNode("LastUseDate", _lastUseDate)

		section.AddChildNode("ImmobilizedWithIfc", _immobilizedWithIfc, XmlSectionValueNodeType.Attribute)
		section.AddChildNode("ImmobilizedWithIfcDescription", _immobilizedWithIfcDescription, XmlSectionValueNodeType.Attribute)

		section.AddChildNode("NumberOfFlowCells", _numberOfFlowCells)
		section.AddChildNode("NumberOfSpotsPerFlowCell", _numberOfSpotsPerFlowCell)

		Dim spotInfoSection As XmlSection
		For Each spotInfo As SpotInformationItem In _spotInformations
			spotInfoSection = New XmlSection("<Spots></Spots>")
			spotInfo.SaveInXmlSection(spotInfoSection)
			section.AddChildSection(spotInfoSection)
		Next
	End Sub

	Public Overloads Sub SaveInstrumentChipFile(ByVal fileName As String)
		' The last-use date is stamped without MakeDirty, so saving this file neither sets the
		' dirty flag nor moves the modification time.
		_lastUseDate = DateTime.Now

		Dim data = GetSaveStream(True)
		' Written in code page 1252 as a [Chip] header followed by the base stream, with each LF
		' turned into CRLF.
		Dim chipFileWriter As New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding(1252))
		chipFileWriter.WriteLine(String.Format("[{0}]", INSTRUMENT_CHIPFILE_SECTION))
		chipFileWriter.Write(data.Replace(ControlChars.Lf, ControlChars.CrLf))
		chipFileWriter.Close()
	End Sub


	Public Shadows Sub SetChipLotNumber(ByVal newChipLotNumber As String)
		' The comparison ignores case, so changing only the letter case neither dirties the object
		' nor stores the new text.
		If Not Me.ChipLotNumber.Equals(newChipLotNumber, StringComparison.InvariantCultureIgnoreCase) Then
			MakeDirty()
			Me._chipLotNumber = newChipLotNumber
		End If
	End Sub

	Public Sub [SetLastUseDate](ByVal useDate As DateTime)
		' Exact DateTime equality; any difference marks the object dirty and stamps the
		' modification time.
		If Not Me.LastUseDate.[Equals](useDate) Then
			MakeDirty()
			Me._lastUseDate = useDate
		End If
	End Sub
	Public Sub [SetFirstDockDate](ByVal dockDate As DateTime)
		' A new first-dock date also moves the last-use date to the same value.
		If DateTime.Compare(_firstDockDate, dockDate) <> 0 Then
			MakeDirty()
			Me._firstDockDate = dockDate
			Me._lastUseDate = dockDate
		End If
	End Sub

	''' <summary>
	''' Mark this object dirty and update modification date
	''' </summary>
	Friend Sub MakeDirty()
		' The modification time is the wall-clock time of the latest change made through the
		' setters.
		_dirty = True
		_lastModificationDate = DateTime.Now
	End Sub

	''' <summary>
	''' True after any setter changed a value since the last successful INI or result-file load.
	''' </summary>
	Public ReadOnly Property Dirty() As Boolean
		Get
			Return _dirty
		End Get
	End Property

End Class
