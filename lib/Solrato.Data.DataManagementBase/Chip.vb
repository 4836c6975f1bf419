' Holds a chip's description and its spots, and turns them into the key=value text of the chip
' file. ChipInformationBase owns the chip-level fields and a SpotInformationItemCollectionBase
' keyed by spot name, and each spot keeps a reference back to its chip. Saving writes the chip
' lines first, then asks each spot for its own lines, whose keys end in "flowcell,spot". Dates are
' stored as OLE Automation numbers, and an unset date is written as an empty value. Apart from
' Clear and the spot constructors, nothing in these base classes sets the protected fields;
' derived classes fill them.
Imports System.Text.RegularExpressions

''' <summary>
''' The sensor chip: identity, dates, immobilization and one spot information per flow cell and
''' spot. GetSaveStream gives the "key=value" lines of the instrument chip file's [Chip] section.
''' </summary>
Public Class ChipInformationBase
    ''' <summary>
    ''' Protected fields behind read-only properties: here only Clear resets them.
    ''' </summary>
    Protected _chipId As String = ""
    Protected _chipLotNumber As String = ""
    Protected _chipName As String = ""
    Protected _internalChipName As String = ""
    Protected _immobilizedWithIfc As String = ""
    Protected _immobilizedWithIfcDescription As String = ""
    ''' <summary>
    ''' An unset date is New DateTime, its default value, which FormatDate writes as an empty value.
    ''' </summary>
    Protected _firstDockDate As DateTime
    Protected _lastModificationDate As DateTime
    Protected _lastUseDate As DateTime
    Protected _numberOfFlowCells As Integer
    Protected _numberOfSpotsPerFlowCell As Integer
    ''' <summary>
    ''' May be Nothing; both Clear and GetSaveStream check for that before using it.
    ''' </summary>
    Protected _spotInformations As SpotInformationItemCollectionBase

    Public ReadOnly Property ChipId() As String
        Get
            Return _chipId
        End Get
    End Property

    Public ReadOnly Property ChipLotNumber() As String
        Get
            Return _chipLotNumber
        End Get
    End Property

    Public ReadOnly Property ChipName() As String
        Get
            Return _chipName
        End Get
    End Property

    Public ReadOnly Property InternalChipName() As String
        Get
            Return _internalChipName
        End Get
    End Property

    Public ReadOnly Property ImmobilizedWithIfc() As String
        Get
            Return _immobilizedWithIfc
        End Get
    End Property

    Public ReadOnly Property ImmobilizedWithIfcDescription() As String
        Get
            Return _immobilizedWithIfcDescription
        End Get
    End Property

    Public ReadOnly Property FirstDockDate() As DateTime
        Get
            Return _firstDockDate
        End Get
    End Property

    Public ReadOnly Property LastModificationDate() As DateTime
        Get
            Return _lastModificationDate
        End Get
    End Property

    Public ReadOnly Property LastUseDate() As DateTime
        Get
            Return _lastUseDate
        End Get
    End Property

    Public ReadOnly Property NumberOfFlowCells() As Integer
        Get
            Return _numberOfFlowCells
        End Get
    End Property

    Public ReadOnly Property NumberOfSpotsPerFlowCell() As Integer
        Get
            Return _numberOfSpotsPerFlowCell
        End Get
    End Property

    Public ReadOnly Property SpotInformations() As SpotInformationItemCollectionBase
        Get
            Return _spotInformations
        End Get
    End Property

    ''' <summary>Empties the chip information.</summary>
    Public Sub Clear()
        _chipId = ""
        _chipLotNumber = ""
        _chipName = ""
        _internalChipName = ""
        _immobilizedWithIfc = ""
        _immobilizedWithIfcDescription = ""
        _firstDockDate = New DateTime
        _lastModificationDate = New DateTime
        _lastUseDate = New DateTime
        _numberOfFlowCells = 0
        _numberOfSpotsPerFlowCell = 0
        ' The collection object is kept and only emptied, so existing references to it stay valid.
        If _spotInformations IsNot Nothing Then _spotInformations.Clear()
    End Sub

    ''' <summary>A date as an OLE Automation number in invariant format; "" for an unset date.</summary>
    Friend Shared Function FormatDate(ByVal value As DateTime) As String
        ' Compared with the default DateTime so that unset dates are saved empty rather than as a
        ' number. The "R" format keeps the day count exact for reading back; a time at midday
        ' gives a fraction of .5.
        If value = New DateTime Then Return ""
        Return value.ToOADate().ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The chip as "key=value" lines (LF separated): Id, Name, DisplayName, LotNo, IFC, IFCDesc,
    ''' NoFcs, NoSpots, the dates, then each spot's lines.
    ''' </summary>
    Public Function GetSaveStream(ByVal preserveOS9Compatiblity As Boolean) As String
        Dim sb As New StringBuilder
        sb.Append("Id=").Append(_chipId).Append(vbLf)
        ' Name holds the internal chip name and DisplayName holds the shown one, so the keys do
        ' not match the property names.
        sb.Append("Name=").Append(_internalChipName).Append(vbLf)
        sb.Append("DisplayName=").Append(_chipName).Append(vbLf)
        sb.Append("LotNo=").Append(_chipLotNumber).Append(vbLf)
        sb.Append("IFC=").Append(_immobilizedWithIfc).Append(vbLf)
        sb.Append("IFCDesc=").Append(_immobilizedWithIfcDescription).Append(vbLf)
        sb.Append("NoFcs=").Append(_numberOfFlowCells).Append(vbLf)
        sb.Append("NoSpots=").Append(_numberOfSpotsPerFlowCell).Append(vbLf)
        sb.Append("FirstDockDate=").Append(FormatDate(_firstDockDate)).Append(vbLf)
        sb.Append("LastUseTime=").Append(FormatDate(_lastUseDate)).Append(vbLf)
        sb.Append("LastModTime=").Append(FormatDate(_lastModificationDate)).Append(vbLf)
        ' Spots are written in the collection's order, after all the chip lines.
        If _spotInformations IsNot Nothing Then
            For Each spot As SpotInformationItemBase In _spotInformations
                sb.Append(spot.GetSaveStream(preserveOS9Compatiblity))
            Next
        End If
        Return sb.ToString()
    End Function
End Class

''' <summary>Ligand and immobilization details of one spot of one flow cell.</summary>
Public Class SpotInformationItemBase
    ''' <summary>
    ''' Shared across all spots. The name is built once in the constructor, so changing a tag
    ''' affects only spots made afterwards.
    ''' </summary>
    Private Shared _flowCellTag As String = "Fc"
    Private Shared _spotTag As String = "Spot"

    Protected _chipInformation As ChipInformationBase
    Protected _flowCellNumber As Integer
    Protected _spotNumber As Integer
    Protected _spotName As String = ""
    Protected _ligandName As String = ""
    Protected _ligandLevel As Double
    ''' <summary>
    ''' -1 marks an unknown weight, and GetSaveStream then leaves out the LigandMW line.
    ''' </summary>
    Protected _ligandMolecularWeight As Integer = -1
    Protected _immobilizationDate As DateTime
    Protected _immobilizationComment As String = ""
    Protected _immobilizationResultFile As String = ""

    ''' <summary>Text before the flow cell number in spot names (set from the program's string table).</summary>
    Public Shared Property FlowCellTagResourceString() As String
        Get
            Return _flowCellTag
        End Get
        Set(ByVal value As String)
            _flowCellTag = value
        End Set
    End Property

    ''' <summary>Text before the spot number in spot names.</summary>
    Public Shared Property SpotTagResourceString() As String
        Get
            Return _spotTag
        End Get
        Set(ByVal value As String)
            _spotTag = value
        End Set
    End Property

    ''' <summary>
    ''' This constructor leaves the flow cell and spot numbers at 0 and the name empty.
    ''' </summary>
    Public Sub New(ByVal usedInChipInformation As ChipInformationBase)
        _chipInformation = usedInChipInformation
    End Sub

    Public Sub New(ByVal usedInChipInformation As ChipInformationBase, ByVal flowCellNumber As Integer, ByVal spotNumber As Integer)
        Me.New(usedInChipInformation)
        _flowCellNumber = flowCellNumber
        _spotNumber = spotNumber
        ' Example: flow cell 2 and spot 1 with the default tags give "Fc2 Spot1". There is no
        ' padding, so flow cell 12 gives "Fc12 Spot1".
        _spotName = String.Format("{0}{1} {2}{3}", _flowCellTag, flowCellNumber, _spotTag, spotNumber)
    End Sub

    ''' <summary>The spot's name, e.g. "Fc2 Spot1"; the key of the spot in its chip.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return _spotName
        End Get
    End Property

    Public ReadOnly Property FlowCellNumber() As Integer
        Get
            Return _flowCellNumber
        End Get
    End Property

    Public ReadOnly Property SpotNumber() As Integer
        Get
            Return _spotNumber
        End Get
    End Property

    Public ReadOnly Property LigandName() As String
        Get
            Return _ligandName
        End Get
    End Property

    Public ReadOnly Property LigandLevel() As Double
        Get
            Return _ligandLevel
        End Get
    End Property

    Public ReadOnly Property LigandMolecularWeight() As Integer
        Get
            Return _ligandMolecularWeight
        End Get
    End Property

    ''' <summary>False while no molecular weight is stored (-1).</summary>
    Public ReadOnly Property LigandMolecularWeightIsDefined() As Boolean
        Get
            Return _ligandMolecularWeight >= 0
        End Get
    End Property

    Public ReadOnly Property ImmobilizationDate() As DateTime
        Get
            Return _immobilizationDate
        End Get
    End Property

    Public ReadOnly Property ImmobilizationComment() As String
        Get
            Return _immobilizationComment
        End Get
    End Property

    Public ReadOnly Property ImmobilizationResultFile() As String
        Get
            Return _immobilizationResultFile
        End Get
    End Property

    ''' <summary>
    ''' Finds a molecular weight written into a comment as "MW=12345" (or "MW: 12345", any case).
    ''' True and the weight when one is there; weight unchanged otherwise.
    ''' </summary>
    Protected Shared Function ExtractLigandMolecularWeight(ByVal comment As String, ByRef molecularWeight As Integer) As Boolean
        ' \b stops matches inside a longer word such as "AMW=5". Only digits are taken, so "MW=
        ' 150.5" gives 150, and a Nothing comment is treated as empty. A digit run too large for
        ' Integer makes Integer.Parse throw OverflowException.
        Dim m As Match = Regex.Match(If(comment, ""), "\bMW\s*[=:]\s*(\d+)", RegexOptions.IgnoreCase)
        If Not m.Success Then Return False
        molecularWeight = Integer.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
        Return True
    End Function

    ''' <summary>The spot's lines of the chip stream, keys ending in "flowcell,spot".</summary>
    Public Function GetSaveStream(ByVal preserveOS9Compatiblity As Boolean) As String
        ' Example: flow cell 2 and spot 1 give the suffix "2,1=", so lines read "Ligand2,1=...".
        ' Invariant culture fixes the number format regardless of locale.
        Dim k As String = String.Format(CultureInfo.InvariantCulture, "{0},{1}=", _flowCellNumber, _spotNumber)
        Dim sb As New StringBuilder
        sb.Append("Ligand").Append(k).Append(_ligandName).Append(vbLf)
        ' Written only for a known weight, so a reader must allow this line to be missing.
        If _ligandMolecularWeight >= 0 Then sb.Append("LigandMW").Append(k).Append(_ligandMolecularWeight).Append(vbLf)
        sb.Append("Level").Append(k).Append(_ligandLevel.ToString("R", CultureInfo.InvariantCulture)).Append(vbLf)
        sb.Append("ImmobDate").Append(k).Append(ChipInformationBase.FormatDate(_immobilizationDate)).Append(vbLf)
        sb.Append("ImmobFile").Append(k).Append(_immobilizationResultFile).Append(vbLf)
        sb.Append("Comment").Append(k).Append(_immobilizationComment).Append(vbLf)
        Return sb.ToString()
    End Function
End Class

Public Class SpotInformationItemCollectionBase
    Inherits ItemCollectionBase

    Protected _chipInformation As ChipInformationBase

    Public Sub New(ByVal usedInChipProperties As ChipInformationBase)
        _chipInformation = usedInChipProperties
    End Sub

    ''' <summary>
    ''' Exposes the base collection's ordered dictionary under a spot-specific name; the spots keep
    ''' the order in which they were added.
    ''' </summary>
    Protected ReadOnly Property _spotInformations() As OrderedDictionary
        Get
            Return _items
        End Get
    End Property

    Protected Overloads Sub Add(ByVal spot As SpotInformationItemBase)
        ' The spot's name is the key, so spots in one chip need different names.
        MyBase.Add(spot.Name, spot)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal flowCellNumber As Integer, ByVal spotNumber As Integer) As SpotInformationItemBase
        Get
            ' A linear search by flow cell and spot number, not a key lookup. It returns Nothing
            ' when no spot matches.
            For Each spot As SpotInformationItemBase In Me
                If spot.FlowCellNumber = flowCellNumber AndAlso spot.SpotNumber = spotNumber Then Return spot
            Next
            Return Nothing
        End Get
    End Property

    Friend Sub Clear()
        ' Friend, so only code in this assembly, such as ChipInformationBase.Clear, can empty the
        ' collection.
        _items.Clear()
    End Sub
End Class
