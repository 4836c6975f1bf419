Imports Solrato.Threading
Imports Solrato.IO
Imports Solrato.Environment
Imports System.Windows.Forms
Imports Solrato.LogManagement
Imports System.IO


''' <summary>
''' Hardware defaults in three layers: values in code, then System\State.ini, then
''' AppData\State.ini. Each read passes the current value as its default, so a later file
''' overrides only the keys it contains.
''' </summary>
Class DefaultSettings
    Const _HARDWARE_SECTION As String = "Hardware"
    Const _IFCTYPE_KEY As String = "IFCType"
    Const _RECOVERY_KEY As String = "Recovery"
    Const _INSTRUMENTID_KEY As String = "InstrumentId"
    Const _INSTRUMENTTYPE_KEY As String = "InstrumentType"
    Const _REAGENTSTATIONNAME_KEY As String = "ReagentStationName"
    Const _RACKBASESETTINGS_KEY As String = "RackBaseSettings"
    Const _CHECKSTARTUPERRORS_KEY As String = "CheckStartupErrors"

    Private Shared _ifcType As String = "Type105"
    Private Shared _recovery As Boolean = False
    Private Shared _instrumentId As Integer = -1
    Private Shared _instrumentType As String = "SolratoS200"
    Private Shared _reagentStationName As String = "ReagentStation"
    ''' <summary>
    ''' Built from the initial station name, so the default is ";;ReagentStation". It does not
    ''' follow a ReagentStationName read from a file.
    ''' </summary>
    Private Shared _rackBaseSettings As String = ";;" + _reagentStationName
    Private Shared _checkStartupErrors As Boolean = True

    'this object takes first values from start up directory and the second from AppData directory.
    'The second values overwrites the first.
    Private Shared _stateIni As IniFile
    Shared Sub New()
        'read the Start Up Directory State.ini
        _stateIni = New IniFile(Path.Combine(Application.StartupPath, "System", "State.ini"), False)
        _ifcType = _stateIni.GetString(_HARDWARE_SECTION, _IFCTYPE_KEY, _ifcType)
        _recovery = _stateIni.GetBoolean(_HARDWARE_SECTION, _RECOVERY_KEY, _recovery)
        _instrumentId = _stateIni.GetInteger(_HARDWARE_SECTION, _INSTRUMENTID_KEY, _instrumentId)
        _instrumentType = _stateIni.GetString(_HARDWARE_SECTION, _INSTRUMENTTYPE_KEY, _instrumentType)
        _reagentStationName = _stateIni.GetString(_HARDWARE_SECTION, _REAGENTSTATIONNAME_KEY, _reagentStationName)
        _rackBaseSettings = _stateIni.GetString(_HARDWARE_SECTION, _RACKBASESETTINGS_KEY, _rackBaseSettings)
        _checkStartupErrors = _stateIni.GetBoolean(_HARDWARE_SECTION, _CHECKSTARTUPERRORS_KEY, _checkStartupErrors)
        'read the user state.ini
        _stateIni = New IniFile(Path.Combine(Application.StartupPath, "AppData", "State.ini"), True)
        _ifcType = _stateIni.GetString(_HARDWARE_SECTION, _IFCTYPE_KEY, _ifcType)
        _recovery = _stateIni.GetBoolean(_HARDWARE_SECTION, _RECOVERY_KEY, _recovery)
        _instrumentId = _stateIni.GetInteger(_HARDWARE_SECTION, _INSTRUMENTID_KEY, _instrumentId)
        _instrumentType = _stateIni.GetString(_HARDWARE_SECTION, _INSTRUMENTTYPE_KEY, _instrumentType)
        _reagentStationName = _stateIni.GetString(_HARDWARE_SECTION, _REAGENTSTATIONNAME_KEY, _reagentStationName)
        _rackBaseSettings = _stateIni.GetString(_HARDWARE_SECTION, _RACKBASESETTINGS_KEY, _rackBaseSettings)
        _checkStartupErrors = _stateIni.GetBoolean(_HARDWARE_SECTION, _CHECKSTARTUPERRORS_KEY, _checkStartupErrors)
    End Sub

    Public Shared ReadOnly Property IFCType() As String
        Get
            Return _ifcType
        End Get
    End Property
    Public Shared ReadOnly Property Recovery() As Boolean
        Get
            Return _recovery
        End Get
    End Property
    Public Shared ReadOnly Property InstrumentId() As Integer
        Get
            Return _instrumentId
        End Get
    End Property
    Public Shared ReadOnly Property InstrumentType() As String
        Get
            Return _instrumentType
        End Get
    End Property
    Public Shared ReadOnly Property ReagentStationName() As String
        Get
            Return _reagentStationName
        End Get
    End Property
    Public Shared ReadOnly Property RackBaseSettings() As String
        Get
            Return _rackBaseSettings
        End Get
    End Property
    Public Shared ReadOnly Property CheckStartupErrors() As Boolean
        Get
            Return _checkStartupErrors
        End Get
    End Property

    ''' <summary>
    ''' Copies the current configuration into the fields and writes all seven keys.
    ''' CheckStartupErrors is not taken from the configuration; it is written back with the
    ''' value loaded at start.
    ''' </summary>
    Public Shared Sub UpdateDefaultSettings()
        Dim instrumentConfiguration As InstrumentConfiguration = InstrumentManager.Instance.InstrumentConfiguration
        _ifcType = instrumentConfiguration.IFCType
        _recovery = instrumentConfiguration.IFCRecovery
        _instrumentType = instrumentConfiguration.InstrumentType
        _instrumentId = instrumentConfiguration.InstrumentId
        _reagentStationName = instrumentConfiguration.ReagentStationName
        _rackBaseSettings = InstrumentManager.Instance.InstrumentState.RackBase.GetRackBaseDefinitionString

        _stateIni.SetString(_HARDWARE_SECTION, _IFCTYPE_KEY, _ifcType)
        _stateIni.SetBoolean(_HARDWARE_SECTION, _RECOVERY_KEY, _recovery)
        _stateIni.SetInteger(_HARDWARE_SECTION, _INSTRUMENTID_KEY, _instrumentId)
        _stateIni.SetString(_HARDWARE_SECTION, _INSTRUMENTTYPE_KEY, _instrumentType)
        _stateIni.SetString(_HARDWARE_SECTION, _REAGENTSTATIONNAME_KEY, _reagentStationName)
        _stateIni.SetString(_HARDWARE_SECTION, _RACKBASESETTINGS_KEY, _rackBaseSettings)
        _stateIni.SetBoolean(_HARDWARE_SECTION, _CHECKSTARTUPERRORS_KEY, _checkStartupErrors)
    End Sub

End Class
