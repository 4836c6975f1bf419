' Keeps the application's settings in module-wide fields and moves them between three stores. The
' first is a per-user registry key, used for display flags, browsing folders and debug switches.
' The second is a default-configuration INI under the System folder. The third is a preferences
' INI whose values override those defaults. The module's Sub New opens the INI files once, on
' first use of any member, and then calls LoadSettings to fill the fields. The public properties
' only read and write those fields in memory; nothing reaches the registry or the INI files until
' SaveSettings runs. The format, Tools.ini and list helpers read configuration directly when
' called.
Imports Solrato.S200.Control.InstrumentManagement
Imports Microsoft.Win32
Imports System.Drawing
Imports System.IO
Imports System.Collections.Generic
Imports System.Text
Imports Solrato.S200.SharedModules

''' <summary>
''' As a module, every member is shared and its Sub New acts as the shared constructor, so it runs
''' exactly once, before the first property or method here is used.
''' </summary>
Public Module S200Settings

    ''' <summary>
    ''' Preferences INI whose values override the default configuration. Sub New picks its path by
    ''' whether the GxP add-on package is installed.
    ''' </summary>
    Private _softwarePreferences As MyIniFile
    ''' <summary>
    ''' INI under AppData used here only for the last docked chip type. In non-GxP installs it
    ''' points at the same file as _softwarePreferences, through a separate instance.
    ''' </summary>
    Private _persistantSettings As MyIniFile
    ''' <summary>
    ''' Baseline INI under the System folder. LoadSettings reads most values from it first. The
    ''' temperature formats, the rack options list and the full-service flag come from it alone.
    ''' </summary>
    Private _defaultConfiguration As MyIniFile

    ''' <summary>
    ''' -1 marks the port as not yet resolved. The ComPort getter replaces it on first read and
    ''' keeps the result for later reads.
    ''' </summary>
    Private _comPort As Integer = -1

    Private _showEventMarkers As Boolean = True
    Private _showEventLabels As Boolean = True
    Private _showReportPointMarkers As Boolean = True
    Private _showReportPointLabels As Boolean = True
    ''' <summary>
    ''' Seeded from Debugger.IsAttached in Sub New, then overwritten by LoadSettings from the
    ''' registry with the same default.
    ''' </summary>
    Private _debugViewWizardMethods As Boolean
    ''' <summary>
    ''' Defaults to True, so a debug session with no stored registry value runs wizards offline.
    ''' </summary>
    Private _debugOfflineWizardRun As Boolean = True
    Private _debugFullServiceMenu As Boolean = False

    Private _commandLineFileName As String = ""

    ''' <summary>
    ''' Stays Nothing until the first FormatSetTemperature call builds and caches a numeric format
    ''' string. _actualTemperatureFormat follows the same pattern.
    ''' </summary>
    Private _setTemperatureFormat As String
    Private _actualTemperatureFormat As String

    ''' <summary>
    ''' Folder fields filled by LoadSettings. Their setters change only memory until SaveSettings
    ''' writes them back.
    ''' </summary>
    Private _resultFileDirectory As String
    Private _openFileDirectory As String
    Private _mdlDirectory As String
    Private _templateDirectory As String
    Private _publishedProceduresDirectory As String
    Private _toolDirectory As String
    Private _importExportDirectory As String

    Private _forceResultFilesToDirectory As Boolean
    Private _forcedResultFileDirectory As String

    Private _resultFileBackupEnabled As Boolean
    Private _resultFileBackupDirectory As String

    ''' <summary>
    ''' Export and import options are loaded from the defaults and then the preferences file.
    ''' SaveSettings writes them back only inside its access-level gate.
    ''' </summary>
    Private _exportEnabled As Boolean
    Private _startExportProgramOnDataExport As Boolean
    Private _exportProgram As String
    Private _exportFormat As ExportFormats
    Private _importEnabled As Boolean
    Private _automaticallyImportEnabled As Boolean
    Private _importProgram As String
    Private _importRackPositionsEnabled As Boolean
    Private _automaticallyImportRackPositionsEnabled As Boolean
    Private _importRackPositionsProgram As String

    Private _lastDockedChipType As String

    ''' <summary>
    ''' The initial values match the fallbacks LoadSettings passes (60 and 15), so they remain in
    ''' effect if loading stops before reaching these keys.
    ''' </summary>
    Private _rackCompartmentAutoCloseTime As Integer = 60
    Private _rackCompartmentAutoCloseAlertTime As Integer = 15
    ''' <summary>
    ''' Nothing until LoadSettings parses it. After that step succeeds it is never empty, because an
    ''' empty parse falls back to the built-in list.
    ''' </summary>
    Private _rackCompartmentAutoCloseTimeOptions As List(Of Integer)

    ''' <summary>
    ''' Becomes True only when DebugViewWizardMethods is assigned, so SaveSettings writes that flag
    ''' only if something set it during the session.
    ''' </summary>
    Private _saveDebugValues As Boolean

    Private _internalAutoSaveDumpFiles As Boolean = True
    Private _internalAutoSaveReportPointFiles As Boolean

#Region "(ini)Keys"

    ''' <summary>
    ''' The same names serve as registry value names and as INI keys. Which store holds each setting
    ''' is decided in LoadSettings and SaveSettings.
    ''' </summary>
    Private Const _OPENFILE_DIRECTORY As String = "OpenFileDirectory"
    Private Const _RESULTFILE_DIRECTORY As String = "ResultFileDirectory"
    Private Const _FORCERESULTFILETODIRECTORY As String = "ForceResultFileToDirectory"
    Private Const _FORCEDRESULTFILE_DIRECTORY As String = "ForcedResultFileDirectory"
    Private Const _RESULTFILEBACKUP_ENABLED As String = "ResultFileBackupEnabled"
    Private Const _RESULTFILEBACKUP_DIRECTORY As String = "ResultFileBackupDirectory"
    Private Const _IMPORTEXPORT_DIRECTORY As String = "ImportExportDirectory"
    Private Const _MDL_DIRECTORY As String = "MdlDirectory"
    Private Const _TEMPLATE_DIRECTORY As String = "TemplateDirectory"
    Private Const _PUBLISHEDPROCEDURES_DIRECTORY As String = "PublishedProceduresDirectory"
    Private Const _TOOL_DIRECTORY As String = "ToolDirectory"
    Private Const _SHOW_EVENTMARKERS As String = "ShowEventMarkers"
    Private Const _SHOW_EVENTLABELS As String = "ShowEventLabels"
    Private Const _SHOW_REPORTPOINTMARKERS As String = "ShowReportPointMarkers"
    Private Const _SHOW_REPORTPOINTLABELS As String = "ShowReportPointLabels"
    Private Const _USE_HHMM_XSCALE As String = "UseMMSSXScale"
    Private Const _DEBUG_OFFLINEWIZARDRUN As String = "DebugOfflineWizardRun"
    Private Const _DEBUG_VIEWWIZARDMETHODS As String = "DebugViewWizardGeneratedMethods"
    Private Const _EXPORT_ENABLED As String = "ExportEnabled"
    Private Const _EXPORT_STARTPROGRAM As String = "ExportStartsProgram"
    Private Const _EXPORT_EXPORTPROGRAMPATH As String = "ExportProgramPath"
    Private Const _EXPORT_FORMAT As String = "ExportFormat"
    Private Const _IMPORT_ENABLED As String = "ImportEnabled"
    Private Const _AUTOMATIC_IMPORT_ENABLED As String = "AutomaticImportEnabled"
    Private Const _IMPORT_PROGRAM As String = "ImportProgram"
    Private Const _IMPORTPOSITIONS_ENABLED As String = "ImportPositionsEnabled"
    Private Const _AUTOMATIC_IMPORTPOSITIONS_ENABLED As String = "AutomaticImportPositionsEnabled"
    Private Const _IMPORTPOSITIONS_PROGRAM As String = "ImportPositionsProgram"

    Private Const _INTERNALAUTOSAVEDUMPFILES_ENABLED As String = "InternalAutoSaveDumpFiles"
    Private Const _INTERNALAUTOSAVEREPORTPOINTFILES_ENABLED As String = "InternalAutoSaveReportPointFiles"

    ''' <summary>
    ''' ReadIntList turns this into 30, 60 and 90 whenever the configured list yields no valid
    ''' integer.
    ''' </summary>
    Private Const _DEFAULT_RACKCOMPARTMENT_AUTOCLOSETIME_OPTIONS As String = "30,60,90"

    ''' <summary>
    ''' Suffixes appended to a caller-supplied name to build a separate registry value per list.
    ''' </summary>
    Private Const _COLLAPSED_GROUPS As String = "CollapsedGroups"
    Private Const _SELECTED_ITEM As String = "SelectedItem"

#End Region

    ''' <summary>
    ''' LoadSettings reads this from the Test section of the preferences file with True as fallback.
    ''' SaveSettings never writes it.
    ''' </summary>
    Private _autoCreateT1File As Boolean = True

    ''' <summary>
    ''' Exposes the AppData INI so other code can keep its own state there. It is Nothing if opening
    ''' the file failed in Sub New.
    ''' </summary>
    Public ReadOnly Property PersistantSettings() As MyIniFile
        Get
            Return _persistantSettings
        End Get
    End Property

    ''' <summary>
    ''' Exposes the System default configuration for lookups by other code. It is opened in Sub New
    ''' without a protecting Try.
    ''' </summary>
    Public ReadOnly Property DefaultConfiguration() As MyIniFile
        Get
            Return _defaultConfiguration
        End Get
    End Property

    ''' <summary>
    ''' On first read the port is resolved in order. The machine-wide registry value comes first,
    ''' with 1 if the key has the key but no value. Next the preferences Config section is read,
    ''' using that number as fallback. Finally a remaining -1 is turned into 1. Example: with no
    ''' registry key, GetValue on Nothing throws, the empty Catch leaves -1, the INI lookup gets -1
    ''' as fallback, and the last check yields 1.
    ''' </summary>
    Public Property ComPort() As Integer
        Get
            If _comPort = -1 Then
                Try
                    ' Opened read-only. A missing key makes regkey Nothing, and the resulting
                    ' exception is swallowed so the INI lookup below still runs.
                    Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Solrato")
                    _comPort = CInt(regkey.GetValue("ComPort", 1))
                    regkey.Close()
                Catch
                End Try
                _comPort = _softwarePreferences.GetInteger(ConfigSections.Config, ConfigKeys.ComPort, _comPort)
                If _comPort = -1 Then _comPort = 1
            End If
            Return _comPort
        End Get
        Set(ByVal value As Integer)
            _comPort = value
        End Set
    End Property

    Public Property CommandLineFileName() As String
        Get
            Return _commandLineFileName
        End Get
        Set(ByVal value As String)
            _commandLineFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the per-user registry key, falling back to My Documents when empty, and written
    ''' back on every SaveSettings.
    ''' </summary>
    Public Property OpenFileDirectory() As String
        Get
            Return _openFileDirectory
        End Get
        Set(ByVal value As String)
            _openFileDirectory = value
        End Set
    End Property

    Public Property ForceResultFilesToDirectory() As Boolean
        Get
            Return _forceResultFilesToDirectory
        End Get
        Set(ByVal value As Boolean)
            _forceResultFilesToDirectory = value
        End Set
    End Property

    Public Property ForcedResultFileDirectory() As String
        Get
            Return _forcedResultFileDirectory
        End Get
        Set(ByVal value As String)
            _forcedResultFileDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed like OpenFileDirectory. A missing value yields a fixed default path, while a
    ''' stored empty string yields My Documents.
    ''' </summary>
    Public Property ResultFileDirectory() As String
        Get
            Return _resultFileDirectory
        End Get
        Set(ByVal value As String)
            _resultFileDirectory = value
        End Set
    End Property

    Public Property ResultFileBackupEnabled() As Boolean
        Get
            Return _resultFileBackupEnabled
        End Get
        Set(ByVal value As Boolean)
            _resultFileBackupEnabled = value
        End Set
    End Property

    Public Property ResultFileBackupDirectory() As String
        Get
            Return _resultFileBackupDirectory
        End Get
        Set(ByVal value As String)
            _resultFileBackupDirectory = value
        End Set
    End Property

    Public Property MDLDirectory() As String
        Get
            Return _mdlDirectory
        End Get
        Set(ByVal value As String)
            _mdlDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' LoadSettings and SaveSettings use the preferences file for this folder under GxP, and the
    ''' per-user registry key otherwise.
    ''' </summary>
    Public Property TemplateDirectory() As String
        Get
            Return _templateDirectory
        End Get
        Set(ByVal value As String)
            _templateDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the preferences file in every install, but SaveSettings writes it only when the
    ''' GxP package is installed.
    ''' </summary>
    Public Property PublishedProceduresDirectory() As String
        Get
            Return _publishedProceduresDirectory
        End Get
        Set(ByVal value As String)
            _publishedProceduresDirectory = value
        End Set
    End Property

    Public Property ToolDirectory() As String
        Get
            Return _toolDirectory
        End Get
        Set(ByVal value As String)
            _toolDirectory = value
        End Set
    End Property

    Public Property ImportExportDirectory() As String
        Get
            Return _importExportDirectory
        End Get
        Set(ByVal Value As String)
            _importExportDirectory = Value
        End Set
    End Property


    ''' <summary>
    ''' The four display flags are stored in the registry as 1 or 0 and are written on every
    ''' SaveSettings, regardless of access level.
    ''' </summary>
    Public Property ShowEventMarkers() As Boolean
        Get
            Return _showEventMarkers
        End Get
        Set(ByVal value As Boolean)
            _showEventMarkers = value
        End Set
    End Property

    Public Property ShowEventLabels() As Boolean
        Get
            Return _showEventLabels
        End Get
        Set(ByVal value As Boolean)
            _showEventLabels = value
        End Set
    End Property

    Public Property ShowReportPointMarkers() As Boolean
        Get
            Return _showReportPointMarkers
        End Get
        Set(ByVal value As Boolean)
            _showReportPointMarkers = value
        End Set
    End Property

    Public Property ShowReportPointLabels() As Boolean
        Get
            Return _showReportPointLabels
        End Get
        Set(ByVal value As Boolean)
            _showReportPointLabels = value
        End Set
    End Property


    ''' <summary>
    ''' Persisted to the AppData INI on every SaveSettings, before the access-level check, so any
    ''' user's save updates it.
    ''' </summary>
    Public Property LastDockedChipType() As String
        Get
            Return _lastDockedChipType
        End Get
        Set(ByVal value As String)
            _lastDockedChipType = value
        End Set
    End Property


    ''' <summary>
    ''' The setter also marks the value for saving. A value that was only loaded is never written
    ''' back.
    ''' </summary>
    Public Property DebugViewWizardMethods() As Boolean
        Get
            Return _debugViewWizardMethods
        End Get
        Set(ByVal value As Boolean)
            _saveDebugValues = True
            _debugViewWizardMethods = value
        End Set
    End Property

    ''' <summary>
    ''' The stored flag only matters in debug sessions. Without a debugger the getter reports False
    ''' and the setter ignores assignments.
    ''' </summary>
    Public Property DebugOfflineWizardRun() As Boolean
        Get
            ' don't debug in a installed version
            If System.Diagnostics.Debugger.IsAttached Then
                Return _debugOfflineWizardRun
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If System.Diagnostics.Debugger.IsAttached Then
                _debugOfflineWizardRun = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True if the default configuration sets the flag, a debugger is attached, or the lowercased
    ''' version string contains "alpha" or "beta" past its start. Example: "3.0 Beta" becomes "3.0
    ''' beta", where IndexOf returns 4, which is above 0, so the full menu is shown.
    ''' </summary>
    Public ReadOnly Property DebugFullServiceMenu() As Boolean
        Get
            Dim testVersion As String = Product.applicationVersion_gb.ToLower
            Return _debugFullServiceMenu OrElse Debugger.IsAttached _
            OrElse testVersion.IndexOf("alpha") > 0 _
            OrElse testVersion.IndexOf("beta") > 0
        End Get
    End Property

    ''' <summary>
    ''' Each name gets its own value under the per-user key: name "Tools" reads and writes
    ''' "ToolsCollapsedGroups". Reads return "" when the key or value is missing or any error
    ''' occurs. Writes do nothing when the key does not exist and swallow errors, so this property
    ''' never creates the key.
    ''' </summary>
    Public Property CollapsedToolOrWizardGroups(ByVal name As String) As String
        Get
            Try
                Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, False)
                    If Not regkey Is Nothing Then
                        ' A stored non-string value makes the CType throw, and the Catch turns
                        ' that into "".
                        Return CType(regkey.GetValue(name + _COLLAPSED_GROUPS, ""), String)
                    Else
                        Return ""
                    End If
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, True)
                    If Not regkey Is Nothing Then
                        regkey.SetValue(name + _COLLAPSED_GROUPS, value)
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same scheme as CollapsedToolOrWizardGroups with the "SelectedItem" suffix: name "Wizards"
    ''' maps to "WizardsSelectedItem", and errors or a missing key give "".
    ''' </summary>
    Public Property SelectedToolOrWizardId(ByVal name As String) As String
        Get
            Try
                Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, False)
                    If Not regkey Is Nothing Then
                        Return CType(regkey.GetValue(name + _SELECTED_ITEM, ""), String)
                    Else
                        Return ""
                    End If
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, True)
                    If Not regkey Is Nothing Then
                        regkey.SetValue(name + _SELECTED_ITEM, value)
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Set
    End Property


    Public Property ExportEnabled() As Boolean
        Get
            Return (_exportEnabled)
        End Get
        Set(ByVal value As Boolean)
            _exportEnabled = value
        End Set
    End Property

    Public Property StartExportProgramOnDataExport() As Boolean
        Get
            Return _startExportProgramOnDataExport
        End Get
        Set(ByVal value As Boolean)
            _startExportProgramOnDataExport = value
        End Set
    End Property

    Public Property ExportProgram() As String
        Get
            Return _exportProgram
        End Get
        Set(ByVal value As String)
            _exportProgram = value
        End Set
    End Property

    ''' <summary>
    ''' Saved by enum name and parsed back with Enum.Parse in LoadSettings. A stored text that
    ''' cannot be parsed aborts the rest of that load.
    ''' </summary>
    Public Property ExportFormat() As ExportFormats
        Get
            Return _exportFormat
        End Get
        Set(ByVal value As ExportFormats)
            _exportFormat = value
        End Set
    End Property

    Public Property ImportEnabled() As Boolean
        Get
            Return _importEnabled
        End Get
        Set(ByVal value As Boolean)
            _importEnabled = value
        End Set
    End Property

    Public Property AutomaticImportEnabled() As Boolean
        Get
            Return _automaticallyImportEnabled
        End Get
        Set(ByVal value As Boolean)
            _automaticallyImportEnabled = value
        End Set
    End Property

    Public Property ImportProgram() As String
        Get
            Return _importProgram
        End Get
        Set(ByVal value As String)
            _importProgram = value
        End Set
    End Property

    Public Property ImportRackPositionsEnabled() As Boolean
        Get
            Return _importRackPositionsEnabled
        End Get
        Set(ByVal value As Boolean)
            _importRackPositionsEnabled = value
        End Set
    End Property

    Public Property AutomaticImportRackPositionsEnabled() As Boolean
        Get
            Return _automaticallyImportRackPositionsEnabled
        End Get
        Set(ByVal value As Boolean)
            _automaticallyImportRackPositionsEnabled = value
        End Set
    End Property


    Public Property ImportRackPositionsProgram() As String
        Get
            Return _importRackPositionsProgram
        End Get
        Set(ByVal value As String)
            _importRackPositionsProgram = value
        End Set
    End Property

    Public Property InternalAutoSaveDumpFiles() As Boolean
        Get
            Return _internalAutoSaveDumpFiles
        End Get
        Set(ByVal value As Boolean)
            _internalAutoSaveDumpFiles = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _autoCreateT1File, which LoadSettings reads from the Test section of the
    ''' preferences file.
    ''' </summary>
    Public Property AutomaticallyCrateT1File() As Boolean
        Get
            Return _autoCreateT1File
        End Get
        Set(ByVal value As Boolean)
            _autoCreateT1File = value
        End Set
    End Property


    Public Property InternalAutoSaveReportPointFiles() As Boolean
        Get
            Return _internalAutoSaveReportPointFiles
        End Get
        Set(ByVal value As Boolean)
            _internalAutoSaveReportPointFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the defaults and then the preferences file, and saved inside the access gate.
    ''' The options list below comes only from the defaults and is not saved.
    ''' </summary>
    Public Property RackCompartmentAutoCloseTime() As Integer
        Get
            Return _rackCompartmentAutoCloseTime
        End Get
        Set(ByVal value As Integer)
            _rackCompartmentAutoCloseTime = value
        End Set
    End Property

    Public Property RackCompartmentAutoCloseAlertTime() As Integer
        Get
            Return _rackCompartmentAutoCloseAlertTime
        End Get
        Set(ByVal value As Integer)
            _rackCompartmentAutoCloseAlertTime = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the module's own list object, so a caller that modifies it changes what every later
    ''' caller sees.
    ''' </summary>
    Public ReadOnly Property RackCompartmentAutoCloseTimeOptions() As List(Of Integer)
        Get
            Return _rackCompartmentAutoCloseTimeOptions
        End Get
    End Property

    ''' <summary>
    ''' Module fields with initializers are assigned before Sub New's body runs, so this key name is
    ''' ready when the constructor calls LoadSettings, even though it is declared lower down.
    ''' </summary>
    Private ReadOnly _userRegistryKeyName As String = "Software\Solrato\Solrato S200 Control Software"


#Region "Local Methods"

    'Path loading
    Sub New()

        ' The first two INI files are each opened in their own Try, so a failure leaves that field
        ' Nothing without stopping the constructor. The default configuration has no Try, so a
        ' failure there escapes the shared constructor as a type initialization error.
        Dim persistentSettingsFile As String
        Dim softwarePreferencesFile As String
        Dim defaultConfigurationFile As String

        Try
            persistentSettingsFile = Path.Combine(Application.StartupPath, "AppData", "State.ini")
            _persistantSettings = New MyIniFile(persistentSettingsFile, True)
        Catch ex As Exception
        End Try

        Try
            ' GxP installs keep preferences in System\GxPPreferences.ini. Other installs share
            ' AppData\State.ini with the persistent settings.
            If InstalledAddonPackages.GxpPackagedInstalled Then
                softwarePreferencesFile = Path.Combine(Application.StartupPath, "System", "GxPPreferences.ini")
            Else
                softwarePreferencesFile = Path.Combine(Application.StartupPath, "AppData", "State.ini")
            End If
            _softwarePreferences = New MyIniFile(softwarePreferencesFile, True)
        Catch ex As Exception
        End Try

        ' Provisional value only. LoadSettings overwrites it from the registry with the same
        ' debugger-based default.
        _debugViewWizardMethods = System.Diagnostics.Debugger.IsAttached

        defaultConfigurationFile = Path.Combine(Application.StartupPath, "System", "State.ini")
        _defaultConfiguration = New MyIniFile(defaultConfigurationFile, False)

        ' Runs once automatically. Calling LoadSettings again rereads everything except the cached
        ' temperature format strings.
        LoadSettings()

    End Sub

    ''' <summary>
    ''' Most settings are resolved in two steps. The System default configuration supplies a value
    ''' with a hard-coded fallback, then the preferences file is read with that value as its
    ''' fallback. Display flags, several folders and the debug switches come from the per-user
    ''' registry key instead. All steps share one Try, so one exception skips every later setting
    ''' and leaves those fields at their earlier values.
    ''' </summary>
    Public Sub LoadSettings()

        Dim regkey As RegistryKey = Nothing
        Try

            ' Determine where the import and export templates are.
            Dim importExportTemplateLocation As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Sample And Position Import\Solrato S200 Sample and Position Import.exe")

            ' Opened read-only. If the key is absent it is created, so a first run gets an empty
            ' key and each GetValue returns its supplied default.
            regkey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, False)
            If regkey Is Nothing Then
                regkey = Registry.CurrentUser.CreateSubKey(_userRegistryKeyName)
            End If

            ' The current field value becomes the 1/0 default, so a missing value keeps the
            ' initializer True. CBool turns a stored 0 into False and any other number into True.
            _showEventMarkers = CBool(regkey.GetValue(_SHOW_EVENTMARKERS, IIf(_showEventMarkers, 1, 0)))
            _showEventLabels = CBool(regkey.GetValue(_SHOW_EVENTLABELS, IIf(_showEventLabels, 1, 0)))
            _showReportPointMarkers = CBool(regkey.GetValue(_SHOW_REPORTPOINTMARKERS, IIf(_showReportPointMarkers, 1, 0)))
            _showReportPointLabels = CBool(regkey.GetValue(_SHOW_REPORTPOINTLABELS, IIf(_showReportPointLabels, 1, 0)))

            ' Both a missing value and a stored empty string fall back to My Documents.
            _openFileDirectory = regkey.GetValue(_OPENFILE_DIRECTORY, "").ToString
            If _openFileDirectory = "" Then _openFileDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            ' Missing and empty are treated differently here. With no value the fixed default path
            ' is used, while a stored empty string becomes My Documents. The MDL folder below
            ' behaves the same way.
            _resultFileDirectory = regkey.GetValue(_RESULTFILE_DIRECTORY, "C:\Bia Users").ToString
            If _resultFileDirectory = "" Then _resultFileDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            _mdlDirectory = regkey.GetValue(_MDL_DIRECTORY, "C:\Bia Users").ToString
            If _mdlDirectory = "" Then _mdlDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            ' This pattern is used from here on: the default configuration is read first with a
            ' hard-coded fallback, then the preferences file with that result as fallback. An
            ' entry in the preferences file therefore takes precedence.
            _forceResultFilesToDirectory = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _FORCERESULTFILETODIRECTORY, False)
            _forceResultFilesToDirectory = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _FORCERESULTFILETODIRECTORY, _forceResultFilesToDirectory)
            _forcedResultFileDirectory = _defaultConfiguration.GetString(ConfigSections.Preferences, _FORCEDRESULTFILE_DIRECTORY, "C:\Bia Users")
            _forcedResultFileDirectory = _softwarePreferences.GetString(ConfigSections.Preferences, _FORCEDRESULTFILE_DIRECTORY, _forcedResultFileDirectory)
            _resultFileBackupEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _RESULTFILEBACKUP_ENABLED, False)
            _resultFileBackupEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _RESULTFILEBACKUP_ENABLED, _resultFileBackupEnabled)
            _resultFileBackupDirectory = _defaultConfiguration.GetString(ConfigSections.Preferences, _RESULTFILEBACKUP_DIRECTORY, "")
            _resultFileBackupDirectory = _softwarePreferences.GetString(ConfigSections.Preferences, _RESULTFILEBACKUP_DIRECTORY, _resultFileBackupDirectory)
            _templateDirectory = _defaultConfiguration.GetString(ConfigSections.Preferences, _TEMPLATE_DIRECTORY, "C:\Bia Users\Templates")
            ' The store used for the template folder differs by install, matching where
            ' SaveSettings writes it.
            If InstalledAddonPackages.GxpPackagedInstalled Then
                _templateDirectory = _softwarePreferences.GetString(ConfigSections.Preferences, _TEMPLATE_DIRECTORY, _templateDirectory)
            Else
                _templateDirectory = regkey.GetValue(_TEMPLATE_DIRECTORY, _templateDirectory).ToString
            End If

            ' Always read from the preferences file, but written back there only under GxP.
            _publishedProceduresDirectory = _defaultConfiguration.GetString(ConfigSections.Preferences, _PUBLISHEDPROCEDURES_DIRECTORY, "C:\Bia Users\Published Procedures")
            _publishedProceduresDirectory = _softwarePreferences.GetString(ConfigSections.Preferences, _PUBLISHEDPROCEDURES_DIRECTORY, _publishedProceduresDirectory)

            ' Tool and import/export folders are registry-only. Both missing and empty values
            ' become My Documents.
            _toolDirectory = regkey.GetValue(_TOOL_DIRECTORY, "").ToString
            If _toolDirectory = "" Then _toolDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            _importExportDirectory = regkey.GetValue(_IMPORTEXPORT_DIRECTORY, "").ToString
            If _importExportDirectory = "" Then _importExportDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            _exportEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _EXPORT_ENABLED, False)
            _exportEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _EXPORT_ENABLED, _exportEnabled)

            _startExportProgramOnDataExport = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _EXPORT_STARTPROGRAM, False)
            _startExportProgramOnDataExport = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _EXPORT_STARTPROGRAM, _startExportProgramOnDataExport)

            _exportProgram = _defaultConfiguration.GetString(ConfigSections.Preferences, _EXPORT_EXPORTPROGRAMPATH, "")
            _exportProgram = _softwarePreferences.GetString(ConfigSections.Preferences, _EXPORT_EXPORTPROGRAMPATH, _exportProgram)

            ' Enum.Parse converts the stored text; _exportFormat.GetType only supplies the enum
            ' type. Text that Enum.Parse cannot convert throws here and ends the load, leaving the
            ' import settings and everything after them unread.
            _exportFormat = CType([Enum].Parse(_exportFormat.GetType, _defaultConfiguration.GetString(ConfigSections.Preferences, _EXPORT_FORMAT, ExportFormats.XML.ToString)), ExportFormats)
            _exportFormat = CType([Enum].Parse(_exportFormat.GetType, _softwarePreferences.GetString(ConfigSections.Preferences, _EXPORT_FORMAT, _exportFormat.ToString)), ExportFormats)

            _importEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _IMPORT_ENABLED, False)
            _importEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _IMPORT_ENABLED, _importEnabled)

            _automaticallyImportEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORT_ENABLED, False)
            _automaticallyImportEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORT_ENABLED, _automaticallyImportEnabled)

            ' Both import programs default to the sample and position import executable in a
            ' subfolder beside the running application. That path is built from
            ' Application.ExecutablePath at the start of this method.
            _importProgram = _defaultConfiguration.GetString(ConfigSections.Preferences, _IMPORT_PROGRAM, importExportTemplateLocation)
            _importProgram = _softwarePreferences.GetString(ConfigSections.Preferences, _IMPORT_PROGRAM, _importProgram)

            _importRackPositionsEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _IMPORTPOSITIONS_ENABLED, False)
            _importRackPositionsEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _IMPORTPOSITIONS_ENABLED, _importRackPositionsEnabled)

            _automaticallyImportRackPositionsEnabled = _defaultConfiguration.GetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORTPOSITIONS_ENABLED, False)
            _automaticallyImportRackPositionsEnabled = _softwarePreferences.GetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORTPOSITIONS_ENABLED, _automaticallyImportRackPositionsEnabled)

            _importRackPositionsProgram = _defaultConfiguration.GetString(ConfigSections.Preferences, _IMPORTPOSITIONS_PROGRAM, importExportTemplateLocation)
            _importRackPositionsProgram = _softwarePreferences.GetString(ConfigSections.Preferences, _IMPORTPOSITIONS_PROGRAM, _importRackPositionsProgram)

            ' Registry-only debug switches. The fallback for wizard methods is whether a debugger
            ' is attached, and for offline runs it is the field's current value.
            _debugViewWizardMethods = CBool(regkey.GetValue(_DEBUG_VIEWWIZARDMETHODS, System.Diagnostics.Debugger.IsAttached))
            _debugOfflineWizardRun = CBool(regkey.GetValue(_DEBUG_OFFLINEWIZARDRUN, _debugOfflineWizardRun))
            ' These two flags use the Config section, and the field initializers act as the final
            ' fallback.
            _internalAutoSaveDumpFiles = _defaultConfiguration.GetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEDUMPFILES_ENABLED, _internalAutoSaveDumpFiles)
            _internalAutoSaveDumpFiles = _softwarePreferences.GetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEDUMPFILES_ENABLED, _internalAutoSaveDumpFiles)
            _internalAutoSaveReportPointFiles = _defaultConfiguration.GetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEREPORTPOINTFILES_ENABLED, _internalAutoSaveReportPointFiles)
            _internalAutoSaveReportPointFiles = _softwarePreferences.GetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEREPORTPOINTFILES_ENABLED, _internalAutoSaveReportPointFiles)

            ' The chip type comes from the persistent AppData INI rather than the preferences
            ' file. "CM5" is the fallback when neither file has it.
            _lastDockedChipType = _defaultConfiguration.GetString(ConfigSections.Config, ConfigKeys.LastDockedChipType, "CM5")
            _lastDockedChipType = _persistantSettings.GetString(ConfigSections.Config, ConfigKeys.LastDockedChipType, _lastDockedChipType)

            ' Only the default configuration controls this flag, and this module never writes it.
            _debugFullServiceMenu = _defaultConfiguration.GetBoolean(ConfigSections.Config, ConfigKeys.FullServiceMenu, False)

            ' Pushes the decimal counts into the formatter's shared settings. FormatSetTemperature
            ' and FormatActualTemperature read the same keys separately, with the same defaults of
            ' 0 and 2.
            CycleEventFormatter.Settings.NumberOfSetTemperatureDecimals = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.SetTemperatureDecimals, 0)
            CycleEventFormatter.Settings.NumberOfActualTemperatureDecimals = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.ActualTemperatureDecimals, 2)

            ' Worked case: if the defaults file holds 90 and the preferences file has no entry,
            ' the result is 90. If the preferences file holds 120, the result is 120.
            _rackCompartmentAutoCloseTime = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseTime, 60)
            _rackCompartmentAutoCloseTime = _softwarePreferences.GetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseTime, _rackCompartmentAutoCloseTime)

            _rackCompartmentAutoCloseAlertTime = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseAlertTime, 15)
            _rackCompartmentAutoCloseAlertTime = _softwarePreferences.GetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseAlertTime, _rackCompartmentAutoCloseAlertTime)

            ' The options list comes only from the default configuration. Text such as "45, x,
            ' 120" yields 45 and 120, and text with no valid integer falls back to 30, 60 and 90.
            _rackCompartmentAutoCloseTimeOptions = ReadIntList(_defaultConfiguration.GetString(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseTimeOptions, _DEFAULT_RACKCOMPARTMENT_AUTOCLOSETIME_OPTIONS))
            If _rackCompartmentAutoCloseTimeOptions.Count = 0 Then
                _rackCompartmentAutoCloseTimeOptions = ReadIntList(_DEFAULT_RACKCOMPARTMENT_AUTOCLOSETIME_OPTIONS)
            End If

            ' The key name constant is declared after this method. Constants are visible
            ' throughout the module, so the order does not matter.
            _autoCreateT1File = _softwarePreferences.GetBoolean(ConfigSections.Test, AUTOMATICALLY_CREATE_T1_FILE, True)


        Catch ex As Exception
            ' Errors are reported to the user through the main form instead of being rethrown, so
            ' the method returns normally even after a partial load.
            ExceptionDialogBox.ShowDialog(mainForm_gb, ex)
        Finally
            ' The key is closed on both the success and the error path. It can still be Nothing if
            ' opening or creating it threw.
            If Not regkey Is Nothing Then
                regkey.Close()
            End If
        End Try

    End Sub

    Private Const AUTOMATICALLY_CREATE_T1_FILE As String = "AutoCreateT1File"

    ''' <summary>
    ''' Writes the display flags, browsing folders, debug switches and chip type on every call. The
    ''' policy-type preferences are written only when the access gate allows. ComPort, the
    ''' full-service flag, the T1 flag and the rack options list are not written by this method.
    ''' Errors are shown through the same dialog as in LoadSettings.
    ''' </summary>
    Public Sub SaveSettings()

        Dim regkey As RegistryKey = Nothing
        Try
            ' Opened writable this time, and created if missing, so the SetValue calls below have
            ' a key to write to.
            regkey = Registry.CurrentUser.OpenSubKey(_userRegistryKeyName, True)
            If regkey Is Nothing Then
                regkey = Registry.CurrentUser.CreateSubKey(_userRegistryKeyName)
            End If

            regkey.SetValue(_SHOW_EVENTMARKERS, IIf(_showEventMarkers, 1, 0))
            regkey.SetValue(_SHOW_EVENTLABELS, IIf(_showEventLabels, 1, 0))
            regkey.SetValue(_SHOW_REPORTPOINTMARKERS, IIf(_showReportPointMarkers, 1, 0))
            regkey.SetValue(_SHOW_REPORTPOINTLABELS, IIf(_showReportPointLabels, 1, 0))
            regkey.SetValue(_OPENFILE_DIRECTORY, _openFileDirectory)
            regkey.SetValue(_RESULTFILE_DIRECTORY, _resultFileDirectory)
            regkey.SetValue(_MDL_DIRECTORY, _mdlDirectory)
            regkey.SetValue(_TOOL_DIRECTORY, _toolDirectory)
            regkey.SetValue(_IMPORTEXPORT_DIRECTORY, _importExportDirectory)
            ' Matches the property, which ignores the flag without a debugger, so it is only
            ' persisted in debug sessions.
            If Debugger.IsAttached Then
                regkey.SetValue(_DEBUG_OFFLINEWIZARDRUN, IIf(_debugOfflineWizardRun, 1, 0))
            End If
            ' Written only after the property setter has run, so a value that merely came from the
            ' debugger default is not stored.
            If _saveDebugValues Then
                regkey.SetValue(_DEBUG_VIEWWIZARDMETHODS, IIf(_debugViewWizardMethods, 1, 0))
            End If

            ' Placed before the access check so every user's save records the chip type.
            _persistantSettings.SetString(ConfigSections.Config, ConfigKeys.LastDockedChipType, _lastDockedChipType)

            Dim user_have_required_access_level As Boolean = CurrentUserAccessLevel.HaveExacltyRequiredAccessLevel(SolratoUserAccessLevels.Administrator)
            ' When we are running GxP only store these settings if the user has system administrator access level. If running in Research we always store the data (because the unlikely user account switching). 
            If Not InstalledAddonPackages.GxpPackagedInstalled OrElse user_have_required_access_level Then
                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _FORCERESULTFILETODIRECTORY, _forceResultFilesToDirectory)
                _softwarePreferences.SetString(ConfigSections.Preferences, _FORCEDRESULTFILE_DIRECTORY, _forcedResultFileDirectory)
                ' Inside the gate the template folder goes to the same store LoadSettings reads it
                ' from: the preferences file under GxP, the registry otherwise.
                If InstalledAddonPackages.GxpPackagedInstalled Then
                    _softwarePreferences.SetString(ConfigSections.Preferences, _TEMPLATE_DIRECTORY, _templateDirectory)
                Else
                    regkey.SetValue(_TEMPLATE_DIRECTORY, _templateDirectory)
                End If
                ' Only GxP installs persist the published procedures folder. In other installs
                ' this method leaves the stored value unchanged.
                If InstalledAddonPackages.GxpPackagedInstalled Then
                    _softwarePreferences.SetString(ConfigSections.Preferences, _PUBLISHEDPROCEDURES_DIRECTORY, _publishedProceduresDirectory)
                End If

                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _RESULTFILEBACKUP_ENABLED, _resultFileBackupEnabled)
                _softwarePreferences.SetString(ConfigSections.Preferences, _RESULTFILEBACKUP_DIRECTORY, _resultFileBackupDirectory)

                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _EXPORT_ENABLED, _exportEnabled)
                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _EXPORT_STARTPROGRAM, _startExportProgramOnDataExport)
                _softwarePreferences.SetString(ConfigSections.Preferences, _EXPORT_EXPORTPROGRAMPATH, _exportProgram)
                _softwarePreferences.SetString(ConfigSections.Preferences, _EXPORT_FORMAT, _exportFormat.ToString)

                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _IMPORT_ENABLED, _importEnabled)
                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORT_ENABLED, _automaticallyImportEnabled)
                _softwarePreferences.SetString(ConfigSections.Preferences, _IMPORT_PROGRAM, _importProgram)

                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _IMPORTPOSITIONS_ENABLED, _importRackPositionsEnabled)
                _softwarePreferences.SetBoolean(ConfigSections.Preferences, _AUTOMATIC_IMPORTPOSITIONS_ENABLED, _automaticallyImportRackPositionsEnabled)
                _softwarePreferences.SetString(ConfigSections.Preferences, _IMPORTPOSITIONS_PROGRAM, _importRackPositionsProgram)

                ' Written to the Config section, the same section LoadSettings reads these from.
                _softwarePreferences.SetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEDUMPFILES_ENABLED, _internalAutoSaveDumpFiles)
                _softwarePreferences.SetBoolean(ConfigSections.Config, _INTERNALAUTOSAVEREPORTPOINTFILES_ENABLED, _internalAutoSaveReportPointFiles)

                _softwarePreferences.SetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseTime, _rackCompartmentAutoCloseTime)
                _softwarePreferences.SetInteger(ConfigSections.Config, ConfigKeys.RackCompartmentAutoCloseAlertTime, _rackCompartmentAutoCloseAlertTime)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(mainForm_gb, ex)
        Finally
            If Not regkey Is Nothing Then
                regkey.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds "0." followed by one zero per configured decimal and caches it on first use. Zero or
    ''' a negative count gives "0". Example: the default of 0 formats 36.96 as "37", while a
    ''' configured 1 gives "37.0". The current culture may print a comma instead, and the invariant
    ''' flag forces a period.
    ''' </summary>
    Public Function FormatSetTemperature(ByVal temperature As Single, Optional ByVal useInvariantFormat As Boolean = False) As String
        If _setTemperatureFormat Is Nothing Then
            Dim decimals As Integer = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.SetTemperatureDecimals, 0)
            If decimals > 0 Then
                ' 16 is only the initial capacity. Append grows the builder for larger decimal
                ' counts.
                Dim formatSb As New System.Text.StringBuilder(16)
                formatSb.Append("0.")
                formatSb.Append("0"c, decimals)

                _setTemperatureFormat = formatSb.ToString
            Else
                _setTemperatureFormat = "0"
            End If
        End If

        If useInvariantFormat Then
            Return temperature.ToString(_setTemperatureFormat, Globalization.NumberFormatInfo.InvariantInfo)
        Else
            Return temperature.ToString(_setTemperatureFormat)
        End If
    End Function

    ''' <summary>
    ''' Same scheme with a default of 2 decimals: 36.96 gives "36.96", and a configured 3 gives
    ''' "36.960". The format is built once, so configuration changes after the first call are not
    ''' picked up.
    ''' </summary>
    Public Function FormatActualTemperature(ByVal temperature As Single, Optional ByVal useInvariantFormat As Boolean = False) As String
        If _actualTemperatureFormat Is Nothing Then
            Dim decimals As Integer = _defaultConfiguration.GetInteger(ConfigSections.Config, ConfigKeys.ActualTemperatureDecimals, 2)
            If decimals > 0 Then
                Dim formatSb As New System.Text.StringBuilder(16)
                formatSb.Append("0.")
                formatSb.Append("0"c, decimals)

                _actualTemperatureFormat = formatSb.ToString
            Else
                _actualTemperatureFormat = "0"
            End If
        End If

        If useInvariantFormat Then
            Return temperature.ToString(_actualTemperatureFormat, Globalization.NumberFormatInfo.InvariantInfo)
        Else
            Return temperature.ToString(_actualTemperatureFormat)
        End If
    End Function

    ''' <summary>
    ''' Looks for Tools.ini in the instrument manager's IFC options folder first, then its system
    ''' folder. Failures return text instead of throwing. A missing file gives a fixed error
    ''' message. A missing key gives a message built from the section and key names and the file
    ''' path; for example, section Foo and key Bar produce "Missing key [Foo]Bar in" followed by the
    ''' path. The file is reopened on every call.
    ''' </summary>
    Public Function GetToolsIniSetting(ByVal section As ToolsIniSections, ByVal key As ToolsIniKeys) As String

        Dim _instrumentManger As InstrumentManager = InstrumentManager.Instance
        Dim toolsInifiles As String = System.IO.Path.Combine(_instrumentManger.PathToIFCOptions, "Tools.ini")
        If Not File.Exists(toolsInifiles) Then
            toolsInifiles = System.IO.Path.Combine(_instrumentManger.PathToSystem, "Tools.ini")
            If Not File.Exists(toolsInifiles) Then
                Return "Error!! Missing file: " & "Tools.ini"
            End If
        End If

        Dim toolsIni As New Solrato.IO.IniFile(toolsInifiles, False)
        ' Enum member names are used directly as the INI section and key names.
        Return toolsIni.GetString(section.ToString(), key.ToString(), String.Format("Missing key [{0}]{1} in {2}", section.ToString(), key.ToString(), toolsInifiles))

    End Function


    ''' <summary>
    ''' The recursion walks up to the first existing ancestor, then creates each missing level on
    ''' the way back down. Example: if only C:\A exists, asking for C:\A\B\C creates C:\A\B and then
    ''' C:\A\B\C. If no ancestor exists, GetParent eventually returns Nothing and reading FullName
    ''' throws.
    ''' </summary>
    Private Sub CreatePathIfItDoesNotExist(ByVal path As String)
        If Directory.Exists(path) = False Then
            CreatePathIfItDoesNotExist(Directory.GetParent(path).FullName)
            Directory.CreateDirectory(path)
        End If
    End Sub

    ''' <summary>
    ''' Nothing or "" gives an empty list. Otherwise each comma-separated piece is kept if
    ''' Integer.TryParse accepts it, with surrounding spaces allowed, and skipped if not. Order and
    ''' duplicates are preserved. Example: "30,60,,90" gives 30, 60, 90, and "a,b" gives an empty
    ''' list, which LoadSettings replaces with the built-in default.
    ''' </summary>
    Private Function ReadIntList(ByVal commaSeparatedString As String) As List(Of Integer)
        Dim result As New List(Of Integer)
        If commaSeparatedString Is Nothing OrElse commaSeparatedString = "" Then Return result
        Dim testValue As Integer
        For Each s As String In commaSeparatedString.Split(","c)
            If Integer.TryParse(s, testValue) Then
                result.Add(testValue)
            End If
        Next
        Return result

    End Function

#End Region

End Module
