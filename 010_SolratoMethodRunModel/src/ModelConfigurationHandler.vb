' Turns the custom configuration section handed over by the .NET configuration system into a
' ModelConfiguration object. Create sets up the logger and calls ReadConfiguration, which builds
' one ModelConfiguration and passes it, with the same section node, through a fixed series of
' shared reader methods. Each reader finds its own child element with SelectSingleNode and writes
' the result through a setter or property. Required elements raise ConfigurationErrorsException
' when absent: the command factory path, blockTypes, reportPointModel, the two dll paths, the
' method, block and run settings, and genericSettings. Optional ones fall back to defaults, most
' of them to a KeyValueList holding Include=No, and a YES in included pulls a valueType
' description into that list through ReadValueTypeSection. The readers that log use the shared
' _log field, so it must be assigned before reading starts.
Imports System
Imports System.Collections
Imports System.Configuration
Imports System.Text
Imports System.Xml
Imports System.Windows.Forms
Imports System.Reflection
Imports System.IO

Imports Solrato.LogManagement
Imports Solrato.MethodRun.Util

''' <summary>
''' Implementing IConfigurationSectionHandler lets the configuration system create this class
''' through its public parameterless constructor and call Create with the section's XML. The
''' instance holds no data of its own, so every value read ends up only in the returned
''' ModelConfiguration.
''' </summary>
Public Class ModelConfigurationHandler

    Implements IConfigurationSectionHandler

    ''' <summary>
    ''' Public constant for the section name. ConfigurationManager.GetSection with this string
    ''' returns the object built by Create only if the configuration file registers this handler
    ''' under exactly the same name.
    ''' </summary>
    Public Const METHOD_RUN_MODEL_CONFIG_SECTION As String = "Solrato.MethodRun.Model.Config"

    ' The Log object.
    Private Shared _log As log4net.ILog

    ' Constructor
    Public Sub New()
        ' Create the Log object - ModelConfigurationHandler is the Class which will write to the log. 
        _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ' IConfigurationSectionHandler.Create
    '
    ' Parses the Config.xml file and hands the data back to ConfigurationManager
    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object _
            Implements IConfigurationSectionHandler.Create

        ' Create the Log object - ModelConfigurationHandler is the Class which will write to the log. 
        _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

        ' Reads the configuration
        ' This object is returned and cached by ConfigurationManager
        Return ReadConfiguration(section)

    End Function

    ' ReadConfiguration
    '
    ' Reads the configuration XML.
    Private Function ReadConfiguration(ByVal section As XmlNode) As ModelConfiguration

        ' The shared _log field is assigned both in the constructor and at the top of Create, so
        ' it is set by the time this first log call and the shared readers below use it.
        _log.Debug("Start reading MethodRun.Model configuration.")
        ' Create the configuration object
        Dim modelConfig As New ModelConfiguration()

        ' Load the configuration
        ReadCommandInformation(section, modelConfig)
        ' The readers run strictly in this sequence, and the first one that finds a required
        ' element missing throws. Later sections are then not examined and the half-filled
        ' modelConfig is dropped, so the sequence decides which configuration error is reported
        ' first.
        ReadBlockTypes(section, modelConfig)
        ReadReportPointModel(section, modelConfig)
        ReadBlockNamePrefix(section, modelConfig)
        ReadRuleDll(section, modelConfig)
        ReadMethodMainDll(section, modelConfig)
        ReadVariableSettings(section, modelConfig)
        ' Method, block and run settings are required container elements. Each container reader
        ' passes its own node to its sub-readers, so their XPath queries are relative to that
        ' container and not to the section root.
        ReadMethodSettings(section, modelConfig)
        ReadBlockSettings(section, modelConfig)
        ReadRunSettings(section, modelConfig)
        ReadPrepareRunSettings(section, modelConfig)


        _log.Debug("End reading MethodRun.Model configuration.")
        Return modelConfig
    End Function

    ''' <summary>
    ''' Needs the commandFactory/methodRunCommandDllPath element. Its value attribute is expanded by
    ''' ProcessPath and stored with SetCommandPath before the optional command list is read, so a
    ''' missing path stops loading even when commands are listed.
    ''' </summary>
    Private Shared Sub ReadCommandInformation(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' SelectSingleNode with a relative path looks only below the section node, so the element
        ' has to sit at commandFactory/methodRunCommandDllPath directly inside the section.
        Dim commandFactory As XmlNode = section.SelectSingleNode("commandFactory/methodRunCommandDllPath")

        ' Is there no commandFactory? 
        If commandFactory Is Nothing Then
            ' The StringBuilder only assembles a sample of the expected markup for the exception
            ' text; nothing built here is parsed or stored.
            Dim sb As New StringBuilder

            sb.Append("<commandFactory>" & System.Environment.NewLine)
            sb.Append("<methodRunCommandDllPath value=""""${APPLICATION_DIRECTORY}\..\..\Commands"""" />" & System.Environment.NewLine)
            sb.Append("<listOfCommands>")
            sb.Append("<command name=""""Solrato.InstrumentName.MethodRun.CommandCapture.dll"""" />" & System.Environment.NewLine)
            sb.Append("<command name=""""Solrato.InstrumentName.MethodRun.CommandSample.dll"""" />" & System.Environment.NewLine)
            sb.Append("</listOfCommands>" & System.Environment.NewLine)
            sb.Append("/<commandFactory>")

            ' The ConfigurationErrorsException propagates out of Create to the configuration
            ' system, so no ModelConfiguration is produced for this section.
            Throw New ConfigurationErrorsException("Command factory path does not exist. Should be on the format:" & System.Environment.NewLine & sb.ToString)
        End If

        ' Load the command configuration
        Dim commandPath As String = commandFactory.Attributes("value").Value
        ' If the value attribute is absent, the previous line already fails with a
        ' NullReferenceException rather than a ConfigurationErrorsException. Expansion happens
        ' before storing, so a value of ${APPLICATION_DIRECTORY}\..\..\Commands is stored as the
        ' startup folder followed by \..\..\Commands.
        commandPath = ProcessPath(commandPath)

        modelConfig.SetCommandPath(commandPath)

        _log.Debug("CommandPath read and set to '" & commandPath & "'")

        ' Load all the commands
        commandFactory = section.SelectSingleNode("commandFactory/listOfCommands")

        ' if there is any commands to load
        If Not commandFactory Is Nothing Then

            'load all the commands
            Dim commands As New ArrayList
            ' Enumerating an XmlNode visits only its direct children. The case-sensitive name test
            ' skips comment nodes and any element not named exactly command, so nested or
            ' misspelled entries are silently ignored.
            For Each child As XmlNode In commandFactory
                If child.Name.Equals("command") Then
                    ' Every command element must have a name attribute. Duplicate names are kept,
                    ' because ArrayList.Add does no checking, and the list follows document order.
                    Dim commandName As String = child.Attributes("name").Value()
                    commands.Add(commandName)
                    _log.Debug("Command read and added: '" & commandName & "'")
                End If
            Next
            ' An empty listOfCommands element yields an empty ArrayList, which is distinct from
            ' the Nothing stored below when the element is missing altogether.
            modelConfig.ListOfCommands = commands

        Else '  no commands and orphaned commands
            ' Code that reads ListOfCommands therefore has to handle Nothing as well as an empty
            ' list.
            modelConfig.ListOfCommands = Nothing
            _log.Debug("There are no entered commands.")
        End If
    End Sub

    ''' <summary>
    ''' Replaces at most the first occurrence of each of two tokens. ${ASSEMBLY_DIRECTORY} becomes
    ''' the folder of the calling assembly's file and ${APPLICATION_DIRECTORY} becomes the
    ''' application's startup folder. A path without tokens comes back unchanged, and Nothing comes
    ''' back as Nothing.
    ''' </summary>
    Private Shared Function ProcessPath(ByVal path As String) As String
        ' Find out the application path
        Dim tmp As String = path
        ' Application.StartupPath is the folder of the executable that started the process, not
        ' the current working directory, so an expanded path is anchored to that folder whatever
        ' the working directory is.
        Dim appDir As String = Application.StartupPath
        ' Both folders are computed before the Nothing check, so they are looked up even when
        ' there is nothing to replace.
        Dim assemblyDir As String = System.IO.Path.GetDirectoryName(Assembly.GetCallingAssembly().Location)

        If Not tmp Is Nothing Then
            ' Do we have the text "${ASSEMBLY_DIRECTORY}"? 
            Dim index As Integer = tmp.IndexOf("${ASSEMBLY_DIRECTORY}")
            ' 21 is the length of ${ASSEMBLY_DIRECTORY}, so the second Substring resumes right
            ' after the token. For example, ${ASSEMBLY_DIRECTORY}\Rules.dll with index 0 becomes
            ' the assembly folder followed by \Rules.dll, and any text before the token stays in
            ' front.
            If index > -1 Then
                tmp = tmp.Substring(0, index) & assemblyDir & tmp.Substring(index + 21)
            End If

            ' Do we have the text "${APPLICATION_DIRECTORY}"? 
            index = tmp.IndexOf("${APPLICATION_DIRECTORY}")
            ' 24 is the length of ${APPLICATION_DIRECTORY}. The assembly token is handled first,
            ' and IndexOf finds only the first match, so a path containing the same token twice
            ' keeps the second copy as literal text.
            If index > -1 Then
                tmp = tmp.Substring(0, index) & appDir & tmp.Substring(index + 24)
            End If
        End If
        Return tmp
    End Function

    ''' <summary>
    ''' Needs rules/methodRunRulesDllPath. The expanded path is stored with setRuleDll, and nothing
    ''' here checks that the file exists.
    ''' </summary>
    Private Shared Sub ReadRuleDll(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim Dll As XmlNode = section.SelectSingleNode("rules/methodRunRulesDllPath")

        ' Is there no dllPath 
        If Dll Is Nothing Then
            Dim sb As New StringBuilder

            sb.Append("<rules>" & System.Environment.NewLine)
            sb.Append("<methodRunRulesDllPath value=""""${APPLICATION_DIRECTORY}\..\..\Rules\Solrato.InstrumentName.MethodRun.Rules.dll"""" /> " & System.Environment.NewLine)
            sb.Append("</rules>")

            Throw New ConfigurationErrorsException("Rule dll path does not exist. Should be on the format:" & System.Environment.NewLine & sb.ToString)
        End If

        ' The value goes through the same expansion as the command path; for example,
        ' ${ASSEMBLY_DIRECTORY}\Rules.dll becomes the calling assembly's folder plus \Rules.dll.
        Dim dllPath As String = Dll.Attributes("value").Value
        dllPath = ProcessPath(dllPath)

        modelConfig.setRuleDll(dllPath)
        _log.Debug("Rule dll read and set to '" & dllPath & "'")
    End Sub

    ''' <summary>
    ''' Follows the same required-path pattern as ReadRuleDll, for
    ''' generateMethodMain/generateMethodMainDllPath, and stores the result with setMethodMainDll.
    ''' </summary>
    Private Shared Sub ReadMethodMainDll(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim Dll As XmlNode = section.SelectSingleNode("generateMethodMain/generateMethodMainDllPath")
        ' Is there no dllPath 
        If Dll Is Nothing Then
            Dim sb As New StringBuilder

            sb.Append("<generateMethodMain>" & System.Environment.NewLine)
            sb.Append("<generateMethodMainDllPath value=""""${APPLICATION_DIRECTORY}\..\..\MainMethod\Solrato.S51.MethodRun.InstrumentSpecificCodeGenerator.dll"""" />" & System.Environment.NewLine)
            sb.Append("</generateMethodMain>")

            Throw New ConfigurationErrorsException("GenerateMethodMain dll path does not exist. Should be on format:" & System.Environment.NewLine & sb.ToString)
        End If
        ' A missing value attribute fails here with a NullReferenceException. The formatted
        ' ConfigurationErrorsException above covers only a missing element.
        Dim dllPath As String = Dll.Attributes("value").Value
        dllPath = ProcessPath(dllPath)

        modelConfig.setMethodMainDll(dllPath)
        _log.Debug("GenerateMethodMain rule dll is set to '" & dllPath & "'")
    End Sub

    ''' <summary>
    ''' An optional flag: without variableDefinition/defaultMethodMode the mode defaults to True.
    ''' </summary>
    Private Shared Sub ReadVariableSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim setting As XmlNode = section.SelectSingleNode("variableDefinition/defaultMethodMode")
        ' Is there no VariableDefinition/defaultMethodMode
        If setting Is Nothing Then
            modelConfig.SetDefaultVariableMethodMode = True ' Default value
        Else
            Dim defaultVariableMethodMode As String = setting.Attributes("value").Value()
            ' Compare with ignoreCase True matches TRUE, true or True. Any other text, including
            ' yes or 1, sets False rather than raising an error.
            If String.Compare(defaultVariableMethodMode, "TRUE", True) = 0 Then
                modelConfig.SetDefaultVariableMethodMode = True
            Else
                modelConfig.SetDefaultVariableMethodMode = False
            End If
            _log.Debug("DefaultVariableMethodMode is set to '" & defaultVariableMethodMode & "'")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rules as ReadVariableSettings, for prepareRunProtocol/usePrepareRunProtocol:
    ''' absent means True, only TRUE in any letter case means True, and anything else means False.
    ''' </summary>
    Private Shared Sub ReadPrepareRunSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim setting As XmlNode = section.SelectSingleNode("prepareRunProtocol/usePrepareRunProtocol")
        ' Is there no prepareRunProtocol/usePrepareRunProtocol
        If setting Is Nothing Then
            modelConfig.UsePrepareRunProtocol = True ' Default value
        Else
            Dim usePrepareRunProtocol As String = setting.Attributes("value").Value()
            If String.Compare(usePrepareRunProtocol, "TRUE", True) = 0 Then
                modelConfig.UsePrepareRunProtocol = True
            Else
                modelConfig.UsePrepareRunProtocol = False
            End If
            _log.Debug("DefaultVariableMethodMode is set to '" & usePrepareRunProtocol & "'")
        End If
    End Sub

    ''' <summary>
    ''' Requires a blockTypes element, where each blockType child supplies a name and an integer
    ''' pos. An empty blockTypes element passes and adds no types, and children with other names are
    ''' skipped.
    ''' </summary>
    Private Shared Sub ReadBlockTypes(ByVal section As XmlNode, ByVal modelconfig As ModelConfiguration)
        Dim blockTypeList As XmlNode = section.SelectSingleNode("blockTypes")

        ' Is there no blockTypes? 
        If blockTypeList Is Nothing Then
            Dim sb As New StringBuilder

            sb.Append("<blockTypes>" & System.Environment.NewLine)
            sb.Append("<blockType name=""""Sample"""" pos=""""1"""" />" & System.Environment.NewLine)
            sb.Append("<blockType name=""""Control Sample"""" pos=""""2"""" /> " & System.Environment.NewLine)
            sb.Append("</blockTypes>")

            Throw New ConfigurationErrorsException("blockTypes section does not exist. Should be on the format:" & System.Environment.NewLine & sb.ToString)

        End If

        'load all the blockTypes
        For Each child As XmlNode In blockTypeList
            ' check the 'pos' to fail more cleanly if the 'pos' is not unique
            If child.Name.Equals("blockType") Then
                ' Both attributes are required. A missing one throws NullReferenceException, and a
                ' non-numeric pos makes CInt throw InvalidCastException; neither is wrapped in
                ' ConfigurationErrorsException.
                Dim name As String = child.Attributes("name").Value()
                Dim pos As Integer = CInt(child.Attributes("pos").Value())

                ' Duplicates are detected by name only, by searching the values already in
                ' blockTypes, so a second blockType named Sample stops loading. Pos values are not
                ' compared at this point.
                If modelconfig.blockTypes.ContainsValue(name) Then
                    Throw New ConfigurationErrorsException("The block type " & name & " already exists in section blockTypes.")
                End If

                ' Types are added in document order. When a later duplicate throws, the exception
                ' leaves ReadConfiguration uncaught, so the partly filled object is never
                ' returned.
                modelconfig.AddBlockType(name, pos)
                _log.Debug("BlockType read and added: '" & name & "' at position " & pos.ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires a reportPointModel element whose value is an integer. The sample in the error text
    ''' names 0 and 1, but nothing here checks the range, so any integer such as 5 is passed to
    ''' SetReportPointModel.
    ''' </summary>
    Private Shared Sub ReadReportPointModel(ByVal section As XmlNode, ByVal modelconfig As ModelConfiguration)
        Dim reportPointModel As XmlNode = section.SelectSingleNode("reportPointModel")

        ' Is there no reportPoints
        If reportPointModel Is Nothing Then

            Dim sb As New StringBuilder

            sb.Append("<!-- Report point model can be set to 0 for noReportPoints -->" & System.Environment.NewLine)
            sb.Append("<!-- and set to 1 for reportPoints that relates to previous baseline -->" & System.Environment.NewLine)
            sb.Append("<reportPointModel value=""""1"""" />")

            Throw New ConfigurationErrorsException("Report point model does not exist. Should be on the format:" & System.Environment.NewLine & sb.ToString)
        End If

        ' CInt parses the string as a number and rounds it, so 1 gives 1 and 1.6 gives 2. Text
        ' that is not numeric throws InvalidCastException.
        Dim reportPointMode As Integer = CInt(reportPointModel.Attributes("value").Value())

        modelconfig.SetReportPointModel(reportPointMode)
        _log.Debug("ReportPointModel read and set to '" & reportPointMode.ToString & "'")

    End Sub

    ''' <summary>
    ''' Optional: without prefixForDefaultBlockNames the prefix is Block. Otherwise the value
    ''' attribute is stored verbatim, with no trimming.
    ''' </summary>
    Private Shared Sub ReadBlockNamePrefix(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)

        ' Is there no Prefix?
        Dim config As XmlNode = section.SelectSingleNode("prefixForDefaultBlockNames")

        If config Is Nothing Then
            modelConfig.SetPrefixForDefaultBlockNames("Block")
            _log.Debug("No section for block name prefix was found. Using default string: 'Block'")
        Else
            Dim Prefix As String = config.Attributes("value").Value
            modelConfig.SetPrefixForDefaultBlockNames(Prefix)
            _log.Debug("Block name prefix read and set to '" & config.Attributes("value").Value & "'")
        End If

    End Sub

    ''' <summary>
    ''' Requires methodSettings, and each sub-reader below handles one child. Most of them default
    ''' to Include=No when their child is absent, but the generic settings reader at the end throws
    ''' if genericSettings is missing.
    ''' </summary>
    Private Shared Sub ReadMethodSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim settings As XmlNode = section.SelectSingleNode("methodSettings")
        If settings Is Nothing Then
            Throw New ConfigurationErrorsException("Method Settings does not exist.")
        End If

        ' Load temperatureBeforeRun
        ReadTemperatureBeforeRun(settings, modelConfig)

        ' Load temperatureAfterRun
        ReadTemperatureAfterRun(settings, modelConfig)

        ' Load rackTemperature
        ReadRackTemperature(settings, modelConfig)

        ' Load baselineFlow
        ReadBaselineFlow(settings, modelConfig)

        ' Load dataCollectionRate
        ReadDataCollectionRate(settings, modelConfig)

        ' Load changeBuffer
        ReadChangeBuffer(settings, modelConfig)

        ' Load concentrationUnit
        ReadConcentrationUnit(settings, modelConfig)

        ' Load sampleRackName
        ReadSampleRackName(settings, modelConfig)

        ' Load evaluationPurpose
        ReadEvaluationPurpose(settings, modelConfig)

        ' Load moleculeWeightUnit
        ReadMoleculeWeightUnit(settings, modelConfig)

        'Load detection
        ReadMethodSettingsDetection(settings, modelConfig)

        ' Load Generic settings
        ReadGenericMethodSettings(settings, modelConfig)

    End Sub

    ''' <summary>
    ''' Requires runSettings. Its four children, refresh, normalize, changeAllSolutions and
    ''' detection, are all optional and default to Include=No.
    ''' </summary>
    Private Shared Sub ReadRunSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim settings As XmlNode = section.SelectSingleNode("runSettings")
        If settings Is Nothing Then
            Throw New ConfigurationErrorsException("Run Settings does not exist.")
        End If

        'Load refresh
        ReadRunSettingsRefresh(settings, modelConfig)

        'Load Normalize
        ReadRunSettingsNormalize(settings, modelConfig)

        'Load ChangeAllSolutions
        ReadRunSettingsChangeAllSolutions(settings, modelConfig)

        'Load detection
        ReadRunSettingsDetection(settings, modelConfig)

    End Sub

    ''' <summary>
    ''' Requires blockSettings. All six children are optional, and bufferKeyword is stored as a
    ''' Boolean rather than a KeyValueList.
    ''' </summary>
    Private Shared Sub ReadBlockSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim settings As XmlNode = section.SelectSingleNode("blockSettings")
        If settings Is Nothing Then
            Throw New ConfigurationErrorsException("Block Settings does not exist.")
        End If
        ' Load refresh
        ReadBlockRefresh(settings, modelConfig)
        ' Load temperature
        ReadBlockTemperature(settings, modelConfig)
        ' Load baselineFlow
        ReadBlockBaselineFlow(settings, modelConfig)
        ' Load bufferChange
        ReadBlockBufferChange(settings, modelConfig)
        ' Load normalizeAfterTemperatureChange
        ReadBlockNormalizeTemperatureChange(settings, modelConfig)
        'Load BufferKeyword
        ReadBufferKeyword(settings, modelConfig)
    End Sub

    ' Reads the section temperatureBeforeRun in methodSettings/temperatureBeforeRun
    Private Shared Sub ReadTemperatureBeforeRun(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' This is the shared pattern of the Include-style readers. A missing element stores a list
        ' holding only Include=No. A present element must contain included, whose value is copied
        ' verbatim as Include, and only YES in any letter case triggers ReadValueTypeSection. For
        ' example, included value yes plus a stringValue valueType with defaultValue 25 yields
        ' Include=yes, ValueType=stringValue and defaultValue=25.
        Dim config As XmlNode = section.SelectSingleNode("temperatureBeforeRun")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetTemperatureBeforeRun(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                ' A present element without included is an error rather than Include=No, so an
                ' empty temperatureBeforeRun element stops loading.
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/temperatureBeforeRun")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            ' Upper-casing before the comparison makes Yes, YES and yes equivalent. Values such as
            ' No or true store Include only and skip any valueType child, even a malformed one.
            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetTemperatureBeforeRun(settings)
        End If
    End Sub

    ' Reads the section temperatureAfterRunUsed and temperatureAfterRun in methodSettings
    Private Shared Sub ReadTemperatureAfterRun(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' Read temperatureAfterRunUsed
        Dim config As XmlNode = section.SelectSingleNode("temperatureAfterRunUsed")

        ' Is there no section
        If config Is Nothing Then
            ' temperatureAfterRunUsed and temperatureAfterRun are separate elements, read one
            ' after the other into separate setters, so the absence of one has no effect on the
            ' other.
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetTemperatureAfterRunUsed(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/temperatureAfterRunUsed")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetTemperatureAfterRunUsed(settings)
        End If

        ' Read temperatureAfterRun
        config = section.SelectSingleNode("temperatureAfterRun")

        ' Is there no section
        If config Is Nothing Then
            ' The second element follows the same rules: when it is missing, Include=No is stored
            ' through SetTemperatureAfterRun.
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetTemperatureAfterRun(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in temperatureAfterRun")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetTemperatureAfterRun(settings)
        End If
    End Sub

    ' Reads the section rackTemperature/rackTemperatureVaries in methodSettings
    Private Shared Sub ReadRackTemperature(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' Read Simple rackTemperature
        Dim config As XmlNode = section.SelectSingleNode("rackTemperature")

        ' Is there no section
        If config Is Nothing Then
            ' rackTemperature and rackTemperatureVaries are likewise independent. Each gets its
            ' own list and setter, so one may be included while the other is absent.
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRackTemperature(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/rackTemperature")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetRackTemperature(settings)
        End If

        ' Read Step rackTemperatureVaries
        config = section.SelectSingleNode("rackTemperatureVaries")

        ' Is there no section
        If config Is Nothing Then
            ' A missing rackTemperatureVaries stores Include=No through SetRackTemperatureVaries,
            ' whatever the rackTemperature result above was.
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRackTemperatureVaries(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in rackTemperatureVaries")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetRackTemperatureVaries(settings)
        End If
    End Sub

    ' Reads the section baselineFlow in methodSettings
    Private Shared Sub ReadBaselineFlow(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' This is methodSettings/baselineFlow. blockSettings has its own baselineFlow, which
        ' ReadBlockBaselineFlow reads into a different setter, because each query is relative to
        ' the container node passed in.
        Dim config As XmlNode = section.SelectSingleNode("baselineFlow")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBaseLineFlow(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/baselineFlow")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If


            ' Set
            modelConfig.SetBaseLineFlow(settings)
        End If

    End Sub

    ' Reads the section dataCollectionRate in methodSettings
    Private Shared Sub ReadDataCollectionRate(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' dataCollectionRate follows the Include pattern. With YES and an integerValue type, max,
        ' min and defaultValue children must all be present, otherwise loading stops.
        Dim config As XmlNode = section.SelectSingleNode("dataCollectionRate")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetDataCollectionRate(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/dataCollectionRate")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetDataCollectionRate(settings)
        End If


    End Sub

    ' Reads the section changeBuffer in methodSettings
    Private Shared Sub ReadChangeBuffer(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' This is changeBuffer under methodSettings. blockSettings uses the differently named
        ' bufferChange, which ReadBlockBufferChange reads.
        Dim config As XmlNode = section.SelectSingleNode("changeBuffer")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetChangeBuffer(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/changeBuffer")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If


            ' Set
            modelConfig.SetChangeBuffer(settings)
        End If

    End Sub

    ' Reads the section concentrationUnit in methodSettings
    Private Shared Sub ReadConcentrationUnit(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' concentrationUnit follows the Include pattern. With a selectionValues type, each listed
        ' value is stored as SelectionValue1, SelectionValue2 and so on.
        Dim config As XmlNode = section.SelectSingleNode("concentrationUnit")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetConcentrationUnit(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/concentrationUnit")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            modelConfig.SetConcentrationUnit(settings)
        End If

    End Sub

    ' Reads the section sampleRackName in methodSettings
    Private Shared Sub ReadSampleRackName(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' sampleRackName follows the same pattern, and the resulting list goes to
        ' SetSampleRackName.
        Dim config As XmlNode = section.SelectSingleNode("sampleRackName")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetSampleRackName(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/sampleRackName")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If


            ' Set
            modelConfig.SetSampleRackName(settings)
        End If

    End Sub

    ' Reads the section evaluationPurpose in methodSettings
    Private Shared Sub ReadEvaluationPurpose(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' evaluationPurpose follows the same pattern; SetEvaluationPurpose receives Include=No
        ' when the element is missing.
        Dim config As XmlNode = section.SelectSingleNode("evaluationPurpose")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetEvaluationPurpose(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/evaluationPurpose")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetEvaluationPurpose(settings)
        End If

    End Sub

    ' Reads the section moleculeWeightUnit in methodSettings
    Private Shared Sub ReadMoleculeWeightUnit(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' moleculeWeightUnit follows the same pattern and is stored with SetMoleculeWeightUnit. It
        ' is the last valueType-capable reader called by ReadMethodSettings.
        Dim config As XmlNode = section.SelectSingleNode("moleculeWeightUnit")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetMoleculeWeightUnit(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/moleculeWeightUnit")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            ' Set
            modelConfig.SetMoleculeWeightUnit(settings)
        End If

    End Sub

    ' Reads the valueType section of a setting
    Private Shared Sub ReadValueTypeSection(ByVal section As XmlNode, ByRef settings As KeyValueList)

        ' Flattens a valueType element into extra keys of settings. The value attribute is stored
        ' as ValueType first. integerValue then adds max, min and defaultValue; stringValue,
        ' realValue and booleanValue add only defaultValue; selectionValues adds numbered
        ' SelectionValue entries, NrOfSelectionValues and defaultValue. Type names match in any
        ' letter case, and any other name throws.
        Dim ValueType As XmlNode = section.SelectSingleNode("valueType")

        'Is there no section
        If ValueType Is Nothing Then
            ' The OuterXml of the whole setting element goes into the message so the faulty entry
            ' can be located. The missing-child errors below do the same.
            Throw New ConfigurationErrorsException("ValueType section does not exist in " & section.OuterXml & ".")
        Else
            Dim valueTypeValue As String = ValueType.Attributes("value").Value
            settings.Add("ValueType", valueTypeValue)

            ' Integer limits and the default stay raw strings. Nothing parses them or checks that
            ' min <= defaultValue <= max, so max 10, min 20 and default 99 load unchanged. The
            ' children are checked in the order max, min, defaultValue, so the first missing one
            ' determines the error.
            If String.Compare(valueTypeValue.ToUpper, "INTEGERVALUE") = 0 Then
                Dim max As XmlNode = ValueType.SelectSingleNode("max")
                If max Is Nothing Then
                    Throw New ConfigurationErrorsException("Max section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = max.Attributes("value").Value
                settings.Add("max", valueTypeValue)

                Dim min As XmlNode = ValueType.SelectSingleNode("min")
                If min Is Nothing Then
                    Throw New ConfigurationErrorsException("Min section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = min.Attributes("value").Value
                settings.Add("min", valueTypeValue)

                Dim defaultValue As XmlNode = ValueType.SelectSingleNode("defaultValue")
                If defaultValue Is Nothing Then
                    Throw New ConfigurationErrorsException("Default section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = defaultValue.Attributes("value").Value
                settings.Add("defaultValue", valueTypeValue)
            ElseIf String.Compare(valueTypeValue, "STRINGVALUE", True) = 0 Then
                ' "stringValue"
                Dim defaultValue As XmlNode = ValueType.SelectSingleNode("defaultValue")
                ' stringValue needs only a defaultValue child; any max or min children are
                ' ignored.
                If defaultValue Is Nothing Then
                    Throw New ConfigurationErrorsException("Default section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = defaultValue.Attributes("value").Value
                settings.Add("defaultValue", valueTypeValue)
            ElseIf String.Compare(valueTypeValue, "REALVALUE", True) = 0 Then
                ' "REALValueType"
                Dim defaultValue As XmlNode = ValueType.SelectSingleNode("defaultValue")
                ' For realValue, the default is stored as text and is not parsed as a number here.
                If defaultValue Is Nothing Then
                    Throw New ConfigurationErrorsException("Default section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = defaultValue.Attributes("value").Value
                settings.Add("defaultValue", valueTypeValue)
            ElseIf String.Compare(valueTypeValue, "BOOLEANVALUE", True) = 0 Then
                ' "BOOLEANValueType"
                Dim defaultValue As XmlNode = ValueType.SelectSingleNode("defaultValue")
                ' For booleanValue, the default text is stored as given, with no check that it is
                ' a Boolean literal.
                If defaultValue Is Nothing Then
                    Throw New ConfigurationErrorsException("Default section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = defaultValue.Attributes("value").Value
                settings.Add("defaultValue", valueTypeValue)
            ElseIf String.Compare(valueTypeValue, "SELECTIONVALUES", True) = 0 Then
                ' "SELECTIONValueType"
                Dim nr As Integer = 0
                ' Only direct children named exactly SelectionValue, with that capitalisation, are
                ' counted. Each value attribute is stored under a key numbered from 1 in document
                ' order, so three children give SelectionValue1 to SelectionValue3.
                For Each child As XmlNode In ValueType
                    If child.Name.Equals("SelectionValue") Then
                        valueTypeValue = child.Attributes("value").Value
                        nr = nr + 1
                        settings.Add("SelectionValue" & nr, valueTypeValue)
                    End If
                Next
                ' The count is added as an Integer rather than a string, unlike every other value
                ' in the list. With no SelectionValue children it is 0 and no numbered keys exist.
                settings.Add("NrOfSelectionValues", nr)
                Dim defaultValue As XmlNode = ValueType.SelectSingleNode("defaultValue")
                ' defaultValue is still required for selectionValues, but it is not checked
                ' against the listed selection values.
                If defaultValue Is Nothing Then
                    Throw New ConfigurationErrorsException("Default section does not exist in " & section.OuterXml & ".")
                End If

                valueTypeValue = defaultValue.Attributes("value").Value
                settings.Add("defaultValue", valueTypeValue)

            Else
                ' The message upper-cases the unknown type, so stringvalu appears as STRINGVALU.
                Throw New ConfigurationErrorsException("ValueType '" & valueTypeValue.ToUpper & "' is not known by the system")
            End If

        End If

    End Sub

    ' Reads the section Refresh in blockSettings
    Private Shared Sub ReadBlockRefresh(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' blockSettings/refresh follows the Include pattern and is stored with SetBlockRefresh.
        ' runSettings/refresh is read separately by ReadRunSettingsRefresh.
        Dim config As XmlNode = section.SelectSingleNode("refresh")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBlockRefresh(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/refresh")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetBlockRefresh(settings)
        End If

    End Sub

    ' Reads the section temperature in blockSettings
    Private Shared Sub ReadBlockTemperature(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' blockSettings/temperature follows the Include pattern and is stored with
        ' SetBlockTemperature.
        Dim config As XmlNode = section.SelectSingleNode("temperature")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBlockTemperature(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/temperature")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetBlockTemperature(settings)
        End If
    End Sub



    ' Reads the section baselineFlow in blockSettings
    Private Shared Sub ReadBlockBaselineFlow(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' blockSettings/baselineFlow is independent of the methodSettings element of the same name
        ' and is stored with SetBlockBaseLineFlow.
        Dim config As XmlNode = section.SelectSingleNode("baselineFlow")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBlockBaseLineFlow(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/baselineFlow")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetBlockBaseLineFlow(settings)
        End If
    End Sub

    ' Reads the section bufferChange in blockSettings
    Private Shared Sub ReadBlockBufferChange(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' bufferChange under blockSettings follows the Include pattern and is stored with
        ' SetBlockBufferChange.
        Dim config As XmlNode = section.SelectSingleNode("bufferChange")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBlockBufferChange(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/bufferChange")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetBlockBufferChange(settings)
        End If

    End Sub

    ' Reads the section bufferKeyword in blockSettings
    Private Shared Sub ReadBufferKeyword(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' Unlike its neighbours, this reader stores a Boolean in UseBufferKeyword. A missing
        ' element gives False, a present element needs included, and only YES in any letter case
        ' gives True. Any valueType child is ignored.
        Dim config As XmlNode = section.SelectSingleNode("bufferKeyword")
        ' Is there no section
        If config Is Nothing Then
            modelConfig.UseBufferKeyword = False
        Else
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/bufferKeyword")
            Else
                Dim includedValue As String = included.Attributes("value").Value
                If String.Compare(includedValue.ToUpper, "YES") = 0 Then
                    modelConfig.UseBufferKeyword = True
                Else
                    modelConfig.UseBufferKeyword = False
                End If
            End If
        End If
    End Sub

    ' Reads the section normalizeAfterTemperatureChange in blockSettings
    Private Shared Sub ReadBlockNormalizeTemperatureChange(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' normalizeAfterTemperatureChange follows the Include pattern and is stored with
        ' SetBlockNormalizeOnTemperatureChange.
        Dim config As XmlNode = section.SelectSingleNode("normalizeAfterTemperatureChange")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetBlockNormalizeOnTemperatureChange(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in blockSettings/normalizeAfterTemperatureChange")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetBlockNormalizeOnTemperatureChange(settings)
        End If

    End Sub

    ' Reads the section refresh in runSettings 
    Private Shared Sub ReadRunSettingsRefresh(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' runSettings/refresh follows the Include pattern and is stored with
        ' SetRunSettingsRefresh.
        Dim config As XmlNode = section.SelectSingleNode("refresh")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRunSettingsRefresh(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in runSettings/temperature")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetRunSettingsRefresh(settings)
        End If
    End Sub


    ' Reads the section detection in runSettings method
    Private Shared Sub ReadRunSettingsDetection(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' Detection stores only the Include value. Even with YES no valueType is read, so a
        ' valueType child here is neither required nor parsed.
        Dim config As XmlNode = section.SelectSingleNode("detection")
        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRunSettingsDetection(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in runSettings/detection")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            'Set
            modelConfig.SetRunSettingsDetection(settings)
        End If
    End Sub

    ' Reads the section detection in methodSetting method
    Private Shared Sub ReadMethodSettingsDetection(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        ' methodSettings/detection is handled like runSettings/detection: only Include is stored,
        ' through SetMethodSettingDetection.
        Dim config As XmlNode = section.SelectSingleNode("detection")
        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetMethodSettingDetection(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/detection")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            'Set
            modelConfig.SetMethodSettingDetection(settings)
        End If
    End Sub

    ''' <summary>
    ''' runSettings/normalize follows the Include pattern and is stored with
    ''' SetRunSettingsNormalize.
    ''' </summary>
    Private Shared Sub ReadRunSettingsNormalize(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim config As XmlNode = section.SelectSingleNode("normalize")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRunSettingsNormalize(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in runSettings/normalize")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetRunSettingsNormalize(settings)
        End If
    End Sub


    ''' <summary>
    ''' runSettings/changeAllSolutions follows the Include pattern and is stored with
    ''' SetRunSettingsChangeAllSolution.
    ''' </summary>
    Private Shared Sub ReadRunSettingsChangeAllSolutions(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim config As XmlNode = section.SelectSingleNode("changeAllSolutions")

        ' Is there no section
        If config Is Nothing Then
            Dim settings As New KeyValueList
            settings.Add("Include", "No")
            modelConfig.SetRunSettingsChangeAllSolution(settings)
            settings = Nothing
        Else
            Dim settings As New KeyValueList
            Dim included As XmlNode = config.SelectSingleNode("included")
            If included Is Nothing Then
                Throw New ConfigurationErrorsException("Included section does not exist in runSettings/changeAllSolutions")
            End If

            Dim includeValue As String = included.Attributes("value").Value
            settings.Add("Include", includeValue)

            If String.Compare(includeValue.ToUpper, "YES") = 0 Then
                ReadValueTypeSection(config, settings)
            End If

            'Set
            modelConfig.SetRunSettingsChangeAllSolution(settings)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other method settings, genericSettings and its included child are both required.
    ''' With YES, each setting child of the required settings element becomes an entry under its key
    ''' attribute, holding a GenericSetting built from guiName, guiDescription and defaultValue in
    ''' that order. Otherwise Nothing is stored instead of a list.
    ''' </summary>
    Private Shared Sub ReadGenericMethodSettings(ByVal section As XmlNode, ByVal modelConfig As ModelConfiguration)
        Dim keyValues As New KeyValueList
        Dim genericSettings As XmlNode = section.SelectSingleNode("genericSettings")
        If genericSettings Is Nothing Then
            Throw New ConfigurationErrorsException("Generic settings section does not exist in methodSettings.")
        End If

        Dim incl As XmlNode = genericSettings.SelectSingleNode("included")
        If incl Is Nothing Then
            Throw New ConfigurationErrorsException("Included section does not exist in methodSettings/genericSettings.")
        End If

        ' YES is matched in any letter case, and a missing value attribute on included throws
        ' NullReferenceException.
        If String.Compare(incl.Attributes("value").Value.ToUpper, "YES") = 0 Then
            ' Get the settings
            Dim settings As XmlNode = genericSettings.SelectSingleNode("settings")
            If settings Is Nothing Then
                Throw New ConfigurationErrorsException("Settings section does not exist in methodSettings/genericSettings.")
            End If

            ' Only children named exactly setting are used. All four attributes are required, so a
            ' missing one throws NullReferenceException. An empty settings element stores an empty
            ' list, not Nothing.
            For Each child As XmlNode In settings
                If child.Name.Equals("setting") Then
                    ' Get the key
                    Dim key As String = child.Attributes("key").Value
                    ' Get the default value
                    Dim value As String = child.Attributes("defaultValue").Value
                    ' Get the gui name
                    Dim guiName As String = child.Attributes("guiName").Value
                    ' Get the gui description
                    Dim guiDescription As String = child.Attributes("guiDescription").Value
                    ' Store everything in a generic setting
                    keyValues.Add(key, New GenericSetting(guiName, guiDescription, value))
                End If
            Next

            ' Update the configuration
            modelConfig.SetGenericMethodSettings(keyValues)
        Else
            ' Update the configuration
            modelConfig.SetGenericMethodSettings(Nothing)
        End If
    End Sub
End Class
