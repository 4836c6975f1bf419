' Holds the instrument settings fixed at start-up: instrument type and id, door lock and
' prototype-rack flags, the reagent station name, and the racks found as rack files in the system
' folder. The constructor resets the defaults with Clear, loads and sorts the racks, and indexes
' them by short name for GetRack and IsRackSupported. The Friend setters are the manager's
' interface: most of them update a field, record the value in a name/value table and mark the
' object dirty. The IFC-related properties delegate to the cartridge held by
' InstrumentManager.Instance rather than reading this object's state.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Windows.Forms.RackTray
Imports log4net
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Represents the part of the instrument configuration set at instrument contstruction. 
''' The information is permamently stored in the control.ini file and racks are 
''' retreived from the file system by searching for files of the rack extension.
''' Use the GetRack(shortname) to get a rack object. Use the SupportedRacks() to 
''' list the known racks.
''' </summary>
Public Class InstrumentConfiguration

#Region "Attributes"
#Region "Static"
    Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod.DeclaringType)
#End Region

#Region "Instance Attributes"

    Private _validConfiguration As Boolean
    Private _instrumentType As String = ""
    Private _multipleDetection As Boolean = False
    Private _doorLock As Boolean = True
    Private _prototypeRack As Boolean = False
    Private _instrumentId As Integer
    Private _reagentStationName As String
    ''' <summary>
    ''' Racks in name order, returned directly by SupportedRacks.
    ''' </summary>
    Private _rackList As ArrayList
    ''' <summary>
    ''' The same racks keyed by short name, with case ignored on lookup.
    ''' </summary>
    Private _rackHashtable As Hashtable
    Private _rackTrayType As RackTrayTypes
    Private _degasserType As String = DEGASSER_OLD
    Private _vacuumUnitExists As Boolean
    Private _detectionLedLastCurrent As Short
    Private _detectionLedLastCurrentExists As Boolean

    Private _bioconf As Bioconf
    ''' <summary>
    ''' Name/value pairs recorded by the Friend setters. It is initialized here because field
    ''' initializers run before the constructor body, so Clear can empty it from the constructor.
    ''' </summary>
    Private _configuration As Hashtable = New Hashtable
    ''' <summary>
    ''' Set to True by most Friend setters; Clear does not reset it.
    ''' </summary>
    Private _dirty As Boolean = False

#End Region
#End Region

#Region "Constants"

    Friend Const INSTRUMENTTYPE_SOLRATO3D As String = "Solrato3D"
    Friend Const INSTRUMENTTYPE_SOLRATOS200 As String = "SolratoS200"
    Friend Const RACK_FILE_EXTENSION As String = ".rack"
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the bioconf for the instrument
    ''' </summary>
    Public ReadOnly Property Bioconf() As Bioconf
        Get
            Return _bioconf
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the CommandConfiguration is valid
    ''' </summary>
    Public Property ValidConfiguration() As Boolean
        Get
            Return _validConfiguration
        End Get
        Set(ByVal Value As Boolean)
            _validConfiguration = Value
        End Set
    End Property

    Public ReadOnly Property InstrumentType() As String
        Get
            ' An empty type falls back to DefaultSettings, which is also the value Clear assigns.
            If _instrumentType = "" Then
                Return DefaultSettings.InstrumentType
            Else
                Return _instrumentType
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read through InstrumentManager.Instance, so this and the next three properties follow the
    ''' manager's current cartridge; the three after this one throw if IFCItem is Nothing.
    ''' </summary>
    Public ReadOnly Property IFC() As IFC
        Get
            Return _
                InstrumentManager.Instance.IFCItem
        End Get
    End Property
    Public ReadOnly Property IFCType() As String
        Get
            Return _
                InstrumentManager.Instance.IFCItem.IFCType
        End Get
    End Property

    Public ReadOnly Property IFCRecovery() As Boolean
        Get
            Return _
                InstrumentManager.Instance.IFCItem.Recovery
        End Get
    End Property

    Public ReadOnly Property MultipleDetection() As Boolean
        Get
            Return _
                InstrumentManager.Instance.IFCItem.MultiDetection
        End Get
    End Property
    Public ReadOnly Property InstrumentId() As Integer
        Get
            Return _instrumentId
        End Get
    End Property

    ''' <summary>
    ''' A prototype rack forces False, whatever door lock value is stored.
    ''' </summary>
    Public ReadOnly Property DoorLock() As Boolean
        Get
            If _prototypeRack Then
                Return False
            End If
            Return _doorLock
        End Get
    End Property

    Public ReadOnly Property PrototypeRack() As Boolean
        Get
            Return _prototypeRack
        End Get
    End Property

    Public ReadOnly Property ReagentStationName() As String
        Get
            Return _reagentStationName
        End Get
    End Property

    Public ReadOnly Property RackTrayType() As RackTrayTypes
        Get
            Return _rackTrayType
        End Get
    End Property

    ''' <summary>
    ''' Returns the sorted list itself, not a copy.
    ''' </summary>
    Public ReadOnly Property SupportedRacks() As ICollection
        Get
            Return _rackList
        End Get
    End Property

    Public Property VacuumUnitExists() As Boolean
        Get
            Return _vacuumUnitExists
        End Get
        Set(ByVal Value As Boolean)
            _vacuumUnitExists = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the last used detection led current
    ''' </summary>
    Public Property DetectionLedLastUsedCurrent() As Short
        Get
            Return _detectionLedLastCurrent
        End Get
        Set(ByVal Value As Short)
            _detectionLedLastCurrent = Value
        End Set
    End Property

    ''' <summary>
    ''' States whether the last used detection led current is known for this instrument or not.
    ''' </summary>
    Public Property DetectionLedLastUsedCurrentExists() As Boolean
        Get
            Return _detectionLedLastCurrentExists
        End Get
        Set(ByVal Value As Boolean)
            _detectionLedLastCurrentExists = Value
        End Set
    End Property

    Public Property DegasserType() As String
        Get
            Return _degasserType
        End Get
        Set(ByVal value As String)
            _degasserType = value
        End Set
    End Property


#End Region
#Region "Constructor"
    ''' <summary>
    ''' Clear runs first so that every setting starts from its default before the racks are loaded.
    ''' </summary>
    Public Sub New(ByVal pathToSystem As String)
        Clear()

        ' Find supported racks in system folder
        _rackList = New ArrayList
        FindAndAddRacks(_rackList, pathToSystem, "*" & RACK_FILE_EXTENSION)
        ' Sort rack list by name before building hashtable, like in OS9 code
        _rackList.Sort(New Rack.RackSorter(RackSortByOptions.ByName, SortOrder.Ascending))
        ' Create rack hashtable
        _rackHashtable = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        For Each rackItem As Rack In _rackList
            ' Hashtable.Add throws on a short name that is already present, case ignored, so two
            ' such rack files make the constructor fail.
            _rackHashtable.Add(rackItem.ShortName, rackItem)
        Next

        'create bioconf variable
        _bioconf = New Bioconf()
    End Sub
#End Region
#Region "Public methods"
    Public Function GetRack(ByVal shortName As String) As Rack
        ' The Hashtable indexer returns Nothing for an unknown name, so this returns Nothing
        ' rather than throwing; the lookup ignores case.
        Return CType(_rackHashtable(shortName), Rack)
    End Function

    Public Function IsRackSupported(ByVal shortName As String) As Boolean
        Return (_rackHashtable.ContainsKey(shortName))
    End Function

#End Region
#Region "Friend methods"
    '-------------------
    'Interface towards manager

    Friend Sub AddConfigurationItem(ByVal name As String, ByVal value As String)
        ' In all three overloads Hashtable.Add throws ArgumentException on a name already present,
        ' so each name can be added only once between calls to Clear.
        _configuration.Add(name, value)
    End Sub
    Friend Sub AddConfigurationItem(ByVal name As String, ByVal value As Integer)
        _configuration.Add(name, value)
    End Sub
    Friend Sub AddConfigurationItem(ByVal name As String, ByVal value As Boolean)
        _configuration.Add(name, value)
    End Sub

    Friend Sub SetProcessingUnit(ByVal internalTypeId As String)
        ' A case-insensitive match is stored with the constant's exact casing, e.g.
        ' "solratos200" becomes "SolratoS200". Any other value is stored as given.
        If (String.Compare(internalTypeId, INSTRUMENTTYPE_SOLRATO3D, True) = 0) Then
            internalTypeId = INSTRUMENTTYPE_SOLRATO3D
        ElseIf (String.Compare(internalTypeId, INSTRUMENTTYPE_SOLRATOS200, True) = 0) Then
            internalTypeId = INSTRUMENTTYPE_SOLRATOS200
        End If
        _instrumentType = internalTypeId
        ' Because the value is also added to the table, a second call without Clear throws on the
        ' duplicate key.
        _configuration.Add(PROCESSING_UNIT, internalTypeId)
        _dirty = True
    End Sub

    Friend Sub SetInstrumentId(ByVal instrumentId As Integer)
        _instrumentId = instrumentId
        ' As with the processing unit, a second call without Clear throws on the duplicate key.
        _configuration.Add(INSTRUMENT_ID, instrumentId)
        _dirty = True
    End Sub

    ''' <summary>
    ''' Only the field changes; no table entry is recorded.
    ''' </summary>
    Friend Sub SetDoorLock(ByVal enabled As Boolean)
        _doorLock = enabled
        _dirty = True
    End Sub

    ''' <summary>
    ''' True adds the PrototypeRack entry, which throws if it is already present; False removes the
    ''' entry when present, so calling with False twice does not throw.
    ''' </summary>
    Friend Sub SetPrototypeRack(ByVal prototype As Boolean)
        _prototypeRack = prototype
        If prototype Then
            AddConfigurationItem(PROTOTYPE_RACK, True)
        Else
            If _configuration.ContainsKey(PROTOTYPE_RACK) Then
                _configuration.Remove(PROTOTYPE_RACK)
            End If
        End If
        _dirty = True
    End Sub


    ''' <summary>
    ''' Updates the field only; neither the table nor the dirty flag changes.
    ''' </summary>
    Friend Sub SetReagentStationName(ByVal name As String)
        _reagentStationName = name
    End Sub


    ''' <summary>
    ''' Restores the defaults and empties the table; the rack list, the bioconf, the degasser type
    ''' and the vacuum and LED fields are left as they are.
    ''' </summary>
    Friend Sub Clear()
        _validConfiguration = True
        _instrumentType = DefaultSettings.InstrumentType
        _doorLock = True
        _prototypeRack = False
        _instrumentId = DefaultSettings.InstrumentId
        _reagentStationName = DefaultSettings.ReagentStationName
        _rackTrayType = RackTrayTypes.SolratoS51RackTray

        _configuration.Clear()
    End Sub

#End Region
#Region "Utility"
    ''' <summary>
    ''' Load  and add racks to an ArrayList object
    ''' </summary>
    ''' <param name="list">ArrayList object to add Rack objects into</param>
    ''' <param name="searchFolder">Search folder to look for files</param>
    ''' <param name="searchWildcard">Wildcard to use</param>
    Private Sub FindAndAddRacks(ByVal list As ArrayList, ByVal searchFolder As String, ByVal searchWildcard As String)

        Dim loadedRack As Rack

        ' Directory.GetFiles throws if the folder does not exist, which fails the constructor; a
        ' file that cannot be read as a Rack is logged and skipped, so one bad file does not hide
        ' the others.
        For Each rackFile As String In Directory.GetFiles(searchFolder, searchWildcard)
            Try
                loadedRack = New Rack(rackFile)
                list.Add(loadedRack)
            Catch exc As Exception
                _log.Error("Failed to load rack file: " & rackFile, exc)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Keys under which the setters record values in the configuration table.
    ''' </summary>
    Private Const PROCESSING_UNIT As String = "ProcessingUnit"
    Private Const INSTRUMENT_ID As String = "InstrumentId"
    Private Const PROTOTYPE_RACK As String = "PrototypeRack"

    ''' <summary>
    ''' DEGASSER_OLD is the initial DegasserType value.
    ''' </summary>
    Public Const DEGASSER_OLD As String = "Sanwa"
    Public Const DEGASSER_SYSTECH As String = "systech"

#End Region
End Class
