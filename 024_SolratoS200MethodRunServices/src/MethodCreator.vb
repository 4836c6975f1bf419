' Builds a method inside the shared MethodManager singleton from wizard-file XML sections, and
' keeps maps from the wizard's section names to the ids that the manager assigns. Cycles have to
' be loaded before the blocks that connect to them and before the commands added to them, because
' LoadBlock, AddCommand and AddReportPoint all find a cycle's id through these maps. Each inserted
' command is then moved so that the cycle matches the element order of the wizard's commands
' section, and report points are parsed per command afterwards. The three maps, the method and the
' run setup are stored as single-line XML strings in a WizardService's property bags and can be
' reloaded from them. Reset clears the manager and the maps together.
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports System.Xml
Imports System.Collections
Imports System.Text
Imports System.IO
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' Every instance works against MethodManager.Instance, so two creators would edit the same method
''' while each kept its own section maps; the maps are only meaningful for the method that this
''' creator built or reloaded.
''' </summary>
Public Class MethodCreator

#Region "Member variables"
    ''' <summary>
    ''' Maps a wizard cycle section name to the cycle id returned by InsertCycle. CopyCycle also
    ''' adds entries whose key is the copied id itself, and GetCycleSection searches this map in
    ''' reverse, from id to section.
    ''' </summary>
    Private _cyclesList As New KeyValueList
    ''' <summary>
    ''' Maps a cycle section to a nested KeyValueList that maps command section names to command
    ''' ids. FindCommand and GetCommand search every cycle's nested list in map order and take the
    ''' first match, so a command section name that occurs in two cycles resolves to the earlier
    ''' cycle.
    ''' </summary>
    Private _commandsList As New KeyValueList
    ''' <summary>
    ''' Maps a wizard block section name to the block id returned by InsertBlock. CopyBlock adds
    ''' entries keyed by the copied block id, and GetAllBlocks searches this map in reverse, from id
    ''' to section.
    ''' </summary>
    Private _blocksList As New KeyValueList
    ' Holders for parameters needed to load the bags when to method creator supplier is created
    Private _loadedMethodRunBag As String
    Private _loadedMethodRunRunSettingsBag As String
    Private _loadedWizardSupplierBag As String
#End Region

#Region "Constants"
    ''' <summary>
    ''' Bag name and key under which the three section maps are stored as one XML string, written by
    ''' BagIO and FinalizeInitialization and read back by BagIO.
    ''' </summary>
    Private Const BAG_WIZARD_SUPPLIER As String = "MethodCreator"
    Private Const BAG_KEY_WIZARD_SUPPLIER As String = "WizardSupplier"
    ''' <summary>
    ''' Bag name shared by the serialized method, stored under MethodRunFile, and the serialized run
    ''' setup, stored under RunSettings.
    ''' </summary>
    Private Const BAG_METHOD_RUN As String = "MethodRun"
    Private Const BAG_KEY_METHOD_RUN_FILE As String = "MethodRunFile"
    Private Const BAG_KEY_RUN_SETTINGS As String = "RunSettings"
    ''' <summary>
    ''' Every wizard-file setting element keeps its data in a value attribute. The word name serves
    ''' both as the name of a child element holding a name and as the name attribute of entries
    ''' inside defaultValues and variableValues.
    ''' </summary>
    Private Const ATTRIBUTE_VALUE As String = "value"
    Private Const ATTRIBUTE_NAME As String = "name"
    ''' <summary>
    ''' Written into the XML declaration of the document built by GetMethodCreatorSettingsDocument.
    ''' </summary>
    Private Const XML_VERSION As String = "1.0"
    Private Const XML_CHAR_SET As String = "iso8859-1"
#End Region

#Region "Method run data functions"
    ''' <summary>
    ''' Resets the method editor and the lists held by the method creator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' The manager is reset and the maps are replaced in the same call. Clearing only one side
        ' would leave maps holding ids that the manager no longer knows, or manager objects that
        ' no section name can reach.
        MethodManager.Instance.Reset()
        _cyclesList = New KeyValueList
        _commandsList = New KeyValueList
        _blocksList = New KeyValueList
    End Sub

    ''' <summary>
    ''' Creates a cycle from the information in the cycle node.
    ''' </summary>
    ''' <param name="cycleSection">The section name of the cycle.</param>
    ''' <param name="cycleNode">The node holding the cycle information.</param>
    ''' <returns>Returns a boolean to indicate if the cycle is created.</returns>
    ''' <remarks></remarks>
    Public Function LoadCycleInformation(ByVal cycleSection As String, ByVal cycleNode As XmlNode) As Boolean
        Dim node As XmlNode
        Dim cycleSettings As CycleDefinition
        Dim cycleName As String
        Dim cycleComment As String = ""

        ' The cycle's name is required and is read from its value attribute; the comment is
        ' optional and stays empty when absent. A name element with no value attribute fails on
        ' the .Value access rather than reaching the exception below.
        node = cycleNode.SelectSingleNode(ATTRIBUTE_NAME)
        If node IsNot Nothing Then
            cycleName = node.Attributes(ATTRIBUTE_VALUE).Value
        Else
            Throw New Exception("Name is not set for cycle.")
        End If

        node = cycleNode.SelectSingleNode("comment")
        If node IsNot Nothing Then
            cycleComment = node.Attributes(ATTRIBUTE_VALUE).Value
        End If

        ' The CycleDefinition carries the section, name and comment to CreateNewCycle, which
        ' inserts the cycle, records the section-to-id mapping and then names the cycle.
        cycleSettings = New CycleDefinition(cycleSection, cycleName, cycleComment)
        Dim message As New StringBuilder
        ' CreateNewCycle throws on each failure it detects and otherwise returns an id that has
        ' already been checked for Nothing, so in practice this returns True or raises.
        If CreateNewCycle(cycleSettings, message) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Adds a command to a cycle from the information in the cycle node.
    ''' </summary>
    ''' <param name="cycleSection">The section name of the cycle.</param>
    ''' <param name="commandSection">The section name of the command.</param>
    ''' <param name="cycleNode">The node holding the cycle information.</param>
    ''' <returns>Returns a boolean to indicate if the command is added.</returns>
    ''' <remarks></remarks>
    Public Function AddCommand(ByVal cycleSection As String, ByVal commandSection As String, ByVal cycleNode As XmlNode) As Boolean
        Dim commandsNode As XmlNode
        Dim commandNode As XmlNode
        Dim node As XmlNode
        Dim commandInfo As CommandDefinition
        Dim commandClassName As String
        Dim defaultValues As KeyValueList = Nothing
        Dim variableValues As KeyValueList = Nothing

        ' The commands section is a child of the cycle node and holds one element per command,
        ' named by its command section.
        commandsNode = cycleNode.SelectSingleNode("commands")
        If commandsNode Is Nothing Then
            Throw New Exception("The section commands could not be found in the given cycleNode")
        End If

        Dim name As String
        Dim value As String
        ' Collects the element names of every child of the commands section in document order,
        ' including the command being added, because OrderCommands needs this wizard order.
        ' Example: children inject, wash, regen give the list inject, wash, regen. XML comment
        ' children appear as #comment, which never matches a mapped command and so is dropped when
        ' OrderCommands filters the list.
        Dim orderedCommandList As New ArrayList
        Dim commandItem As XmlNode
        For Each commandItem In commandsNode
            orderedCommandList.Add(commandItem.Name)
        Next

        ' The command section string is used as an XPath child name, so the first child element
        ' with exactly that name is the one read.
        commandNode = commandsNode.SelectSingleNode(commandSection)
        If commandNode Is Nothing Then
            Throw New Exception("Information about the command that should be created does not exist.")
        End If

        ' Every command needs the class name that InsertCommand receives later; without it the
        ' command could not be created, so the method throws before anything is inserted.
        node = commandNode.SelectSingleNode("commandClassName")
        If node Is Nothing Then
            Throw New Exception("Missing information about which class that should be loaded for the command")
        End If
        commandClassName = node.Attributes(ATTRIBUTE_VALUE).Value

        ' Default values are optional; when the element is absent, defaultValues stays Nothing and
        ' is passed that way to SetDefaultValues. Each child must have both a name and a value
        ' attribute.
        node = commandNode.SelectSingleNode("defaultValues")
        If node IsNot Nothing Then
            defaultValues = New KeyValueList
            For Each valueNode As XmlNode In node
                name = valueNode.Attributes(ATTRIBUTE_NAME).Value
                value = valueNode.Attributes(ATTRIBUTE_VALUE).Value
                defaultValues.Add(name, value)
            Next
        End If

        ' Variable values follow the same optional pattern but are collected into a list built
        ' with the constructor argument True, unlike the default values.
        node = commandNode.SelectSingleNode("variableValues")
        If node IsNot Nothing Then
            variableValues = New KeyValueList(True)
            For Each valueNode As XmlNode In node
                name = valueNode.Attributes(ATTRIBUTE_NAME).Value
                value = valueNode.Attributes(ATTRIBUTE_VALUE).Value
                variableValues.Add(name, value)
            Next
        End If

        ' The CommandDefinition constructor takes variableValues before defaultValues, the reverse
        ' of the order in which they were read above.
        commandInfo = New CommandDefinition(commandSection, commandClassName, variableValues, defaultValues)
        ' The private overload returns the new command id or Nothing, and that result is turned
        ' into the Boolean result here.
        If AddCommand(cycleSection, commandInfo, orderedCommandList) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds the report points that relate to a command.
    ''' </summary>
    ''' <param name="cycleSection">The section name of the cycle.</param>
    ''' <param name="commandSection">The section name of the command.</param>
    ''' <param name="cycleNode">The node holding the cycle information.</param>
    ''' <returns>Returns a boolean to indicate if the report points are added.</returns>
    ''' <remarks></remarks>
    Public Function AddReportPoints(ByVal cycleSection As String, ByVal commandSection As String, ByVal cycleNode As XmlNode) As Boolean
        ' Report points are listed once per cycle, not per command. Every child of reportPoints is
        ' scanned and only those whose command value equals commandSection are created, so this is
        ' called once for each command after that command has been added.
        Dim reportPointsNode As XmlNode = cycleNode.SelectSingleNode("reportPoints")
        Dim reportPointNode As XmlNode
        Dim name As String
        Dim sec As Integer
        Dim beforeAfterText As String
        Dim beforeAfter As CycleAdapter.TypeBeforeAfter
        Dim startEndText As String
        Dim startOfEndOf As CycleAdapter.TypeStartEnd
        Dim reportCommandSection As String
        Dim commandPart As String
        Dim window As Integer
        Dim baseline As CycleAdapter.TypeBaseLine
        Dim baselineText As String

        ' A cycle with no reportPoints section has nothing to add, which counts as success.
        If reportPointsNode Is Nothing Then
            Return True
        End If

        ' Each report point must name its command even when it belongs to a different command than
        ' the one being processed, so one report point without a command element makes every call
        ' for the cycle throw.
        For Each reportPointNode In reportPointsNode
            Dim commandNode As XmlNode = reportPointNode.SelectSingleNode("command")
            If commandNode Is Nothing Then
                Throw New Exception("A report point must relate to a command section")
            End If
            reportCommandSection = commandNode.Attributes(ATTRIBUTE_VALUE).Value
            If reportCommandSection Is Nothing Then
                Throw New Exception("There is no value for report point command section.")
            End If

            ' String.Compare here is case sensitive, so a report point whose command value is
            ' Inject does not match the command section inject and is skipped.
            If String.Compare(reportCommandSection, commandSection) = 0 Then
                Dim nameNode As XmlNode = reportPointNode.SelectSingleNode(ATTRIBUTE_NAME)
                If nameNode Is Nothing Then
                    Throw New Exception("Report point must have a name.")
                End If
                name = nameNode.Attributes(ATTRIBUTE_VALUE).Value
                If name Is Nothing Then
                    Throw New Exception("Report point must have a name.")
                End If

                Dim secNode As XmlNode = reportPointNode.SelectSingleNode("sec")
                If secNode Is Nothing Then
                    Throw New Exception("Report point must have a time in seconds.")
                End If
                ' CInt converts the text through a numeric value and rounds halves to even, so 2.5
                ' becomes 2 and 3.5 becomes 4. Non-numeric text throws an InvalidCastException
                ' instead of the messages used elsewhere in this method.
                sec = CInt(secNode.Attributes(ATTRIBUTE_VALUE).Value)

                Dim beforeAfterNode As XmlNode = reportPointNode.SelectSingleNode("beforeAfter")
                If beforeAfterNode Is Nothing Then
                    Throw New Exception("Report point must have value set for before or after.")
                End If
                beforeAfterText = beforeAfterNode.Attributes(ATTRIBUTE_VALUE).Value
                If beforeAfterText Is Nothing Then
                    Throw New Exception("Report point must have value set for before or after.")
                End If
                ' ToUpper makes the test case insensitive, so before, Before and BEFORE all map to
                ' beforeInject; any other text throws.
                If String.Compare(beforeAfterText.ToUpper, "BEFORE") = 0 Then
                    beforeAfter = CycleAdapter.TypeBeforeAfter.beforeInject
                ElseIf String.Compare(beforeAfterText.ToUpper, "AFTER") = 0 Then
                    beforeAfter = CycleAdapter.TypeBeforeAfter.afterInject
                Else
                    Throw New Exception("Report point beforeAfter must be set as either 'Before' or either 'After'.")
                End If

                Dim startEndNode As XmlNode = reportPointNode.SelectSingleNode("startEnd")
                If startEndNode Is Nothing Then
                    Throw New Exception("Report point must have value set for startOf or endOf.")
                End If
                startEndText = startEndNode.Attributes(ATTRIBUTE_VALUE).Value
                If startEndText Is Nothing Then
                    Throw New Exception("Report point must have value set for startOf or endOf.")
                End If
                ' The same case-insensitive matching applies: startof or StartOf becomes
                ' injectStart and endof becomes injectEnd.
                If String.Compare(startEndText.ToUpper, "STARTOF") = 0 Then
                    startOfEndOf = CycleAdapter.TypeStartEnd.injectStart
                ElseIf String.Compare(startEndText.ToUpper, "ENDOF") = 0 Then
                    startOfEndOf = CycleAdapter.TypeStartEnd.injectEnd
                Else
                    Throw New Exception("Report point startOfEndOf must be set as either 'StartOf' or either 'EndOf'.")
                End If

                Dim commandPartNode As XmlNode = reportPointNode.SelectSingleNode("commandPart")
                If commandPartNode Is Nothing Then
                    Throw New Exception("Report point must have value set for commandPart")
                End If
                commandPart = commandPartNode.Attributes(ATTRIBUTE_VALUE).Value
                If commandPart Is Nothing Then
                    Throw New Exception("Report point must have value set for commandPart")
                End If

                Dim windowNode As XmlNode = reportPointNode.SelectSingleNode("window")
                If windowNode Is Nothing Then
                    Throw New Exception("Report point must have value set for window")
                End If
                ' Window is converted with the same CInt rounding as sec and is passed on without
                ' a range check.
                window = CInt(windowNode.Attributes(ATTRIBUTE_VALUE).Value)

                Dim baselineNode As XmlNode = reportPointNode.SelectSingleNode("baseline")
                If baselineNode Is Nothing Then
                    Throw New Exception("Report point must have value set for baseline")
                End If
                baselineText = baselineNode.Attributes(ATTRIBUTE_VALUE).Value
                If baselineText Is Nothing Then
                    Throw New Exception("Report point must have value set for baseline")
                End If
                ' Baseline accepts yes or no in any letter case and maps it to the CycleAdapter
                ' baseline enumeration.
                If String.Compare(baselineText.ToUpper, "YES") = 0 Then
                    baseline = CycleAdapter.TypeBaseLine.Yes
                ElseIf String.Compare(baselineText.ToUpper, "NO") = 0 Then
                    baseline = CycleAdapter.TypeBaseLine.No
                Else
                    Throw New Exception("Report point baseline must either be 'yes' or 'no'.")
                End If

                ' AddReportPoint returns Nothing when the new point fails verification, and that
                ' is turned into an exception here. Points already added for earlier matching
                ' children stay in the cycle, since nothing is undone.
                If AddReportPoint(cycleSection, name, sec, beforeAfter, startOfEndOf, reportCommandSection, commandPart, window, baseline) Is Nothing Then
                    Throw New Exception("Report point could not be created.")
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Creates a block from the information in the block node.
    ''' </summary>
    ''' <param name="blockSection">The section name of the block.</param>
    ''' <param name="blockNode">The node holding the block information.</param>
    ''' <param name="isFirstBlock">True if the block should be placed first.</param>
    ''' <returns>Returns a boolean to indicate if the block is created.</returns>
    ''' <remarks></remarks>
    Public Function LoadBlock(ByVal blockSection As String, ByVal blockNode As XmlNode, Optional ByVal isFirstBlock As Boolean = False) As Boolean
        Dim node As XmlNode
        Dim blockName As String
        Dim purpose As String
        Dim cycleSection As String
        Dim blockSettingsNode As XmlNode
        Dim temperature As Integer
        Dim baselineFlow As Integer
        Dim refresh As Boolean
        Dim normalizeOnTemperatureChange As Boolean
        Dim refreshText As String
        Dim buffer As String = ""
        Dim normalizeText As String
        Dim temperatureSet As Boolean
        Dim normalizeSet As Boolean
        Dim refreshSet As Boolean
        Dim baselineFlowSet As Boolean
        Dim reoccurringIncluded As Boolean
        Dim reoccurringOptionsNode As XmlNode
        Dim repeatOptionsNode As XmlNode
        Dim repeatTimes As Integer
        Dim repeatOrderText As String
        Dim runOrder As BlockAdapter.runOrderDefinition
        Dim reoccurringIncludedText As String
        Dim reoccurringInBlockSection As String = ""

        ' A block needs a name element whose value attribute is present; the error text names the
        ' length range, but no length is checked in this method.
        node = blockNode.SelectSingleNode(ATTRIBUTE_NAME)
        If node Is Nothing Then
            Throw New Exception("The block must have a name section.")
        End If
        blockName = node.Attributes(ATTRIBUTE_VALUE).Value
        If blockName Is Nothing Then
            Throw New Exception("The block must have a name with 1-20 charaters.")
        End If

        node = blockNode.SelectSingleNode("purpose")
        If node Is Nothing Then
            Throw New Exception("The block must have a section for purpose.")
        End If
        purpose = node.Attributes(ATTRIBUTE_VALUE).Value
        If purpose Is Nothing Then
            Throw New Exception("The block must have a valid purpose.")
        End If
        ' The purpose is accepted only when the manager knows it as a block type; it is later
        ' assigned to BlockType unchanged.
        If Not MethodManager.Instance.BlockTypeExists(purpose) Then
            Throw New Exception("The block must have a valid purpose.")
        End If

        node = blockNode.SelectSingleNode("cycle")
        If node Is Nothing Then
            Throw New Exception("The block must have a section for connected cycle.")
        End If
        cycleSection = node.Attributes(ATTRIBUTE_VALUE).Value
        If cycleSection Is Nothing Then
            Throw New Exception("The block must have a connected cycle.")
        End If
        ' The connected cycle is given by its wizard section, so that cycle must already be in
        ' _cyclesList, through LoadCycleInformation or a restored bag, and must still exist in the
        ' manager. Both failures throw with different messages.
        If _cyclesList.IndexOf(cycleSection) > -1 Then
            If MethodManager.Instance.FetchCycleAdapter(CStr(_cyclesList.ItemValue(cycleSection))) Is Nothing Then
                Throw New Exception("The cycle given in connected cycle section does not exist.")
            End If
        Else
            Throw New Exception("The connected cycle section does not exist.")
        End If

        ' Block settings are optional. Each setting sets a flag when found, so settings that are
        ' absent leave the block's own values untouched when they are applied further down.
        blockSettingsNode = blockNode.SelectSingleNode("blockSettings")
        If blockSettingsNode IsNot Nothing Then
            node = blockSettingsNode.SelectSingleNode("temperature")
            If node IsNot Nothing Then
                ' The temperature is converted with CInt, which rounds halves to even and throws
                ' on non-numeric text.
                temperature = CInt(node.Attributes(ATTRIBUTE_VALUE).Value)
                temperatureSet = True
            End If

            node = blockSettingsNode.SelectSingleNode("normalizeAfterTemperatureChange")
            If node IsNot Nothing Then
                normalizeText = node.Attributes(ATTRIBUTE_VALUE).Value
                ' yes and no are matched in any letter case, and any other text throws, so a
                ' present but misspelled value is never silently ignored.
                If normalizeText.ToUpper.Equals("YES") Then
                    normalizeOnTemperatureChange = True
                    normalizeSet = True
                ElseIf normalizeText.ToUpper.Equals("NO") Then
                    normalizeOnTemperatureChange = False
                    normalizeSet = True
                Else
                    Throw New Exception("Value for normalize on temperature change must be 'yes' or 'no'")
                End If
            End If

            node = blockSettingsNode.SelectSingleNode("baselineFlow")
            If node IsNot Nothing Then
                baselineFlow = CInt(node.Attributes(ATTRIBUTE_VALUE).Value)
                baselineFlowSet = True
            End If

            node = blockSettingsNode.SelectSingleNode("refresh")
            If node IsNot Nothing Then
                refreshText = node.Attributes(ATTRIBUTE_VALUE).Value
                If refreshText.ToUpper.Equals("YES") Then
                    refresh = True
                    refreshSet = True
                ElseIf refreshText.ToUpper.Equals("NO") Then
                    refresh = False
                    refreshSet = True
                Else
                    Throw New Exception("Value for refresh must be 'yes' or 'no'")
                End If
            End If

            node = blockSettingsNode.SelectSingleNode("buffer")
            If node IsNot Nothing Then
                buffer = node.Attributes(ATTRIBUTE_VALUE).Value
                ' The buffer letter is matched case sensitively, so a lowercase a throws. When
                ' blockSettings exists without a buffer element, A is used.
                If Not (buffer.Equals("A") Or buffer.Equals("B") Or buffer.Equals("C") Or buffer.Equals("D")) Then
                    Throw New Exception("Buffer value in configuration must be A/B/C/D.")
                End If
            Else
                buffer = "A"
            End If
        End If

        ' repeatOptions and its repeatOrder are required for every block; the order text maps
        ' case-insensitively to step, order or random.
        repeatOptionsNode = blockNode.SelectSingleNode("repeatOptions")
        If repeatOptionsNode Is Nothing Then
            Throw New Exception("There must be a 'repeatOptions' section")
        End If
        node = repeatOptionsNode.SelectSingleNode("repeatOrder")
        If node Is Nothing Then
            Throw New Exception("There must be a 'repeatOrder' section for the repeat options.")
        End If
        repeatOrderText = node.Attributes(ATTRIBUTE_VALUE).Value
        If repeatOrderText.ToUpper.Equals("STEP") Then
            runOrder = BlockAdapter.runOrderDefinition.runOrderStep
        ElseIf repeatOrderText.ToUpper.Equals("ORDER") Then
            runOrder = BlockAdapter.runOrderDefinition.runOrderOrder
        ElseIf repeatOrderText.ToUpper.Equals("RANDOM") Then
            runOrder = BlockAdapter.runOrderDefinition.runOrderRandom
        Else
            Throw New Exception("The repeat order must be set to 'step' or 'order' or 'random'.")
        End If

        node = repeatOptionsNode.SelectSingleNode("repeatNumberOfTimes")
        If node Is Nothing Then
            Throw New Exception("There must be a number of times to repeat.")
        End If
        ' The repeat count must be at least one, so a value of 0 or a negative number throws
        ' before the block is inserted.
        repeatTimes = CInt(node.Attributes(ATTRIBUTE_VALUE).Value)
        If repeatTimes < 1 Then
            Throw New Exception("The number of times to repeat must be at least one time.")
        End If

        ' The reoccurringOptions section is required, but its reoccurringIncluded element is not;
        ' when that element is absent, reoccurringIncluded stays False and no other reoccurring
        ' option is read.
        reoccurringOptionsNode = blockNode.SelectSingleNode("reoccurringOptions")
        If reoccurringOptionsNode Is Nothing Then
            Throw New Exception("There must be a 'reoccurringOptions' section")
        End If
        node = reoccurringOptionsNode.SelectSingleNode("reoccurringIncluded")
        If node IsNot Nothing Then
            reoccurringIncludedText = node.Attributes(ATTRIBUTE_VALUE).Value
            If reoccurringIncludedText.ToUpper.Equals("YES") Then
                reoccurringIncluded = True
            ElseIf reoccurringIncludedText.ToUpper.Equals("NO") Then
                reoccurringIncluded = False
            Else
                Throw New Exception("Value for reoccurringIncluded must be 'yes' or 'no'")
            End If
        End If

        Dim reoccurringFirst As Boolean
        Dim reoccurringFirstText As String
        Dim reoccurringLast As Boolean
        Dim reoccurringLastText As String
        Dim intervalSettings As BlockAdapter.intervalStatus
        Dim intervalText As String
        Dim frequency As Integer
        Dim distribution As Integer
        If reoccurringIncluded Then
            node = reoccurringOptionsNode.SelectSingleNode("reoccurringIn")
            If node Is Nothing Then
                Throw New Exception("There must be a 'reoccurringIn' section among the reoccurring options.")
            End If
            ' The host is named by its block section and is resolved through _blocksList only
            ' after the block is inserted, so the host block must have been loaded before this
            ' block.
            reoccurringInBlockSection = node.Attributes(ATTRIBUTE_VALUE).Value

            node = reoccurringOptionsNode.SelectSingleNode("reoccurringFrequencyOrDistribution")
            If node Is Nothing Then
                Throw New Exception("There must be a 'reoccurringFrequencyOrDistribution' section among the reoccurring options.")
            End If
            intervalText = node.Attributes(ATTRIBUTE_VALUE).Value
            If intervalText.ToUpper.Equals("FREQUENCY") Then
                intervalSettings = BlockAdapter.intervalStatus.statusEvery
            ElseIf intervalText.ToUpper.Equals("DISTRIBUTION") Then
                intervalSettings = BlockAdapter.intervalStatus.statusDistribute
            ElseIf intervalText.ToUpper.Equals("NONE") Then
                intervalSettings = BlockAdapter.intervalStatus.statusNone
            Else
                Throw New Exception("Value for 'reoccurringFrequencyOrDistribution' section must be set to 'frequency' or 'distribution' or 'none'.")
            End If

            ' Only the count matching the chosen interval is read: distribution from the element
            ' named reoccuringDistribution, frequency from reoccurringFrequency. Both must be at
            ' least 1. For none, neither count is read.
            If intervalSettings = BlockAdapter.intervalStatus.statusDistribute Then
                node = reoccurringOptionsNode.SelectSingleNode("reoccuringDistribution")
                distribution = CInt(node.Attributes(ATTRIBUTE_VALUE).Value)
                If distribution < 1 Then
                    Throw New Exception("Number of times for distribution must be greater than 0.")
                End If
            ElseIf intervalSettings = BlockAdapter.intervalStatus.statusEvery Then
                node = reoccurringOptionsNode.SelectSingleNode("reoccurringFrequency")
                frequency = CInt(node.Attributes(ATTRIBUTE_VALUE).Value)
                If frequency < 1 Then
                    Throw New Exception("Number of times for frequency must be greater than 0.")
                End If
            End If

            ' First and last flags are required only for frequency or distribution. With none they
            ' are not read and stay False, and False is still assigned to the block below.
            If intervalSettings = BlockAdapter.intervalStatus.statusDistribute Or intervalSettings = BlockAdapter.intervalStatus.statusEvery Then
                node = reoccurringOptionsNode.SelectSingleNode("reoccurringFirst")
                If node Is Nothing Then
                    Throw New Exception("There must be a 'reoccurringFirst' section among the reoccurring options.")
                End If
                reoccurringFirstText = node.Attributes(ATTRIBUTE_VALUE).Value
                If reoccurringFirstText.ToUpper.Equals("YES") Then
                    reoccurringFirst = True
                ElseIf reoccurringFirstText.ToUpper.Equals("NO") Then
                    reoccurringFirst = False
                Else
                    Throw New Exception("Value for 'reoccurringFirst' must be 'yes' or 'no'.")
                End If

                node = reoccurringOptionsNode.SelectSingleNode("reoccurringLast")
                If node Is Nothing Then
                    Throw New Exception("There must be a 'reoccurringLast' section among the reoccurring options.")
                End If
                reoccurringLastText = node.Attributes(ATTRIBUTE_VALUE).Value
                If reoccurringLastText.ToUpper.Equals("YES") Then
                    reoccurringLast = True
                ElseIf reoccurringLastText.ToUpper.Equals("NO") Then
                    reoccurringLast = False
                Else
                    Throw New Exception("Value for 'reoccurringLast' must be 'yes' or 'no'.")
                End If
            End If
        End If

        Dim blockId As String
        Dim blockItem As BlockAdapter
        Dim message As StringBuilder
        ' Without isFirstBlock, or when the manager has no blocks yet, the block is inserted with
        ' the name alone. Otherwise it is inserted relative to the key of the manager's current
        ' first block with True, the path this method uses to put the block first.
        With MethodManager.Instance
            If Not isFirstBlock Then
                blockId = .InsertBlock(blockName)
            ElseIf .FetchAllBlocks.Count = 0 Then
                blockId = .InsertBlock(blockName)
            Else
                blockId = .InsertBlock(blockName, CStr(.FetchAllBlocks.Item(0).Key), True)
            End If
        End With
        ' A null or empty id throws before any map is changed, so a failed insert leaves
        ' _blocksList as it was.
        If String.IsNullOrEmpty(blockId) Then
            Throw New Exception("Could not create block!")
        End If
        ' The mapping is recorded before the block is configured. If a later step throws, the
        ' block stays both in the manager and in _blocksList with only part of its settings
        ' applied.
        _blocksList.Add(blockSection, blockId)

        blockItem = MethodManager.Instance.FetchBlockAdapter(blockId)
        blockItem.BlockType = purpose
        message = New StringBuilder
        ' ConnectBlockToCycle fills the StringBuilder when it fails, and that text becomes the
        ' exception message.
        If Not MethodManager.Instance.ConnectBlockToCycle(blockId, GetCycleAdapter(cycleSection).CycleId, message) Then
            Throw New Exception(message.ToString)
        End If

        ' Each parsed setting is applied only when the block reports that it uses it, so a setting
        ' given in the wizard for a block type that does not support it is dropped without an
        ' error.
        If temperatureSet AndAlso blockItem.useTemperature Then
            blockItem.TemperatureValue = temperature
        End If
        If normalizeSet AndAlso blockItem.useNormalizeOnTemperatureChange Then
            blockItem.NormalizeOnTemperatureChangeValue = normalizeOnTemperatureChange
        End If
        If baselineFlowSet AndAlso blockItem.useBaselineFlow Then
            blockItem.BaselineFlowValue = baselineFlow
        End If
        If refreshSet AndAlso blockItem.useRefresh Then
            blockItem.RefreshValue = refresh
        End If
        ' Buffer is applied whenever the block uses buffer change, not only when it was read. Its
        ' value is the given letter, A when blockSettings has no buffer element, and its initial
        ' empty value when blockSettings is missing.
        If blockItem.useBufferChange Then
            blockItem.BufferChangeVAlue = buffer
        End If

        ' A block that is not yet reoccurring is made reoccurring through the manager, which can
        ' refuse it. One that already is only has its host id replaced. Either way the host
        ' section must resolve through _blocksList.
        If reoccurringIncluded Then
            If Not blockItem.Reocurring Then
                If Not MethodManager.Instance.SetBlockAsReoccurring(blockId, GetBlockAdapter(reoccurringInBlockSection).BlockId) Then
                    Throw New Exception("It was not possible to set block as reoccurring.")
                End If
            Else
                blockItem.reocurredInBlock = GetBlockAdapter(reoccurringInBlockSection).BlockId
            End If
            blockItem.First = reoccurringFirst
            blockItem.Last = reoccurringLast
            blockItem.IntervalSettings = intervalSettings
            ' Only the count matching the interval is assigned, so a block set to none keeps its
            ' existing Every and Distribute values.
            If intervalSettings = BlockAdapter.intervalStatus.statusEvery Then
                blockItem.Every = frequency
            ElseIf intervalSettings = BlockAdapter.intervalStatus.statusDistribute Then
                blockItem.Distribute = distribution
            End If
        End If

        ' Repeat count and run order are assigned to every block, reoccurring or not, and after
        ' all other settings.
        blockItem.Times = repeatTimes
        blockItem.RunOrder = runOrder
        Return True
    End Function

    ''' <summary>
    ''' Returns the cycle adapter for a cycle section.
    ''' </summary>
    ''' <param name="cycleSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCycleAdapter(ByVal cycleSection As String) As CycleAdapter
        ' When the section has no mapped id, Nothing is returned without calling the manager, so
        ' callers must check the result before using it.
        Dim cycleId As String = GetCycleId(cycleSection)
        If cycleId Is Nothing Then
            Return Nothing
        End If
        Return MethodManager.Instance.FetchCycleAdapter(cycleId)
    End Function

    ''' <summary>
    ''' Returns the block adapter for a block section.
    ''' </summary>
    ''' <param name="blockSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBlockAdapter(ByVal blockSection As String) As BlockAdapter
        Dim blockId As String = GetBlockId(blockSection)
        If blockId Is Nothing Then
            Return Nothing
        End If
        Return MethodManager.Instance.FetchBlockAdapter(blockId)
    End Function

    ''' <summary>
    ''' Returns the block adapter for the block with the given name.
    ''' </summary>
    ''' <param name="blockName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBlockAdapterFromBlockName(ByVal blockName As String) As BlockAdapter
        ' Scans the manager's blocks in manager order rather than _blocksList, so blocks created
        ' outside this creator are found too. The found flag is needed because blockItem still
        ' holds the last block inspected when nothing matches.
        Dim found As Boolean
        Dim blockItem As BlockAdapter = Nothing
        Dim manager As MethodManager = MethodManager.Instance
        For Each entry As DictionaryEntry In manager.FetchAllBlocks
            blockItem = manager.FetchBlockAdapter(CStr(entry.Key))
            If blockItem.BlockName = blockName Then
                found = True
                Exit For
            End If
        Next
        If found Then
            Return blockItem
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Creates a new cycle
    ''' </summary>
    ''' <param name="cycleSettings">Holder for properties describing a cycle.</param>
    ''' <param name="message">Holder for a error message if done.</param>
    ''' <returns>Returns information about the new cycle.</returns>
    ''' <remarks></remarks>
    Private Function CreateNewCycle(ByVal cycleSettings As CycleDefinition, ByVal message As StringBuilder) As String
        ' This creates a cycle in the Method Editor
        Dim cycleId As String = MethodManager.Instance.InsertCycle()
        ' The cycle is created in the manager before any mapping exists; a failed insert throws,
        ' so no map entry is made for it.
        If cycleId Is Nothing Then
            Throw New Exception("It was not possible to insert cycle in Method Builder.")
        End If

        ' Add returns a position, and a negative result is treated as failure. The cycle already
        ' inserted in the manager is not removed in that case.
        Dim number As Integer = _cyclesList.Add(cycleSettings.CycleSection, cycleId)
        If number < 0 Then
            Throw New Exception("It was not possible to insert the cycle.")
        End If

        ' Name and comment are assigned after the mapping is recorded, through the adapter that
        ' the manager returns for the new id.
        Dim cycleItem As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(cycleId)
        cycleItem.Name = cycleSettings.CycleName
        cycleItem.comment = cycleSettings.CycleComment

        Return cycleId
    End Function

    'This routine will find the command section which is in the XML file for a command id
    'The cycle section and command id is returned so when the command info should be removed command
    'disposed it is possible to locate the cycle and command.
    Private Function FindCommand(ByVal commandSection As String, ByRef cycleSection As String, ByRef commandId As String) As Boolean
        Dim cycleIndex As Integer
        Dim commandsList As KeyValueList

        ' Searches each cycle's nested command list in map order, and the first cycle that maps
        ' the section wins. Both outputs are ByRef, so the caller receives the cycle section and
        ' command id.
        For cycleIndex = 0 To _commandsList.Count - 1
            'Find the commands list that commandId exists in
            commandsList = CType(_commandsList.Item(cycleIndex).Value, KeyValueList)
            commandId = CStr(commandsList.ItemValue(commandSection))
            If commandId IsNot Nothing Then
                cycleSection = CStr(_commandsList.Item(cycleIndex).Key)

                Exit For
            End If
        Next

        ' Ensure cycleSection has a legal value
        If commandId IsNot Nothing AndAlso Not commandId.Equals("") Then
            If cycleSection IsNot Nothing AndAlso Not cycleSection.Equals("") Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' This will move and order commands in the method editor as they are in the orderedCommandsList
    ''' </summary>
    ''' <param name="cycleItem">Holder for the cycle information object.</param>
    ''' <param name="orderedCommandsList">Holder for the list of ordered commands.</param>
    ''' <param name="commandIdToMove">Holder of the id for the command to be moved.</param>
    ''' <returns>Returns True when the cycle holds less than two commands.</returns>
    ''' <remarks></remarks>
    Private Function OrderCommands(ByVal cycleItem As CycleAdapter, ByVal orderedCommandsList As ArrayList, ByVal commandIdToMove As String) As Boolean
        ' The new command is placed against one neighbour only, taken from wizard-file order.
        ' Example: wizard order c1, c2, c3. Adding c2 while c1 and c3 exist relates it to c3 with
        ' moveBefore True. Adding c3 relates it to c2 with moveBefore False, because the last
        ' command has no next neighbour. A cycle with fewer than two commands needs no move.
        If cycleItem.GetListOfCommandInformation.Count < 2 Then
            Return True
        End If
        ' Turns the wizard's element names into ids, keeping only commands already inserted in
        ' this cycle. Example: wizard order inject, wash, regen, with inject and regen already
        ' present and wash just inserted, gives the ids of inject, wash and regen in that order.
        Dim orderedCommandIds As New ArrayList
        Dim cycleSection As String = GetCycleSection(cycleItem.CycleId)
        ' The cycle section is recovered from the adapter's id by the reverse lookup, and its
        ' nested list must exist, because the caller has just added the new command to it.
        Dim commands As KeyValueList = CType(_commandsList.ItemValue(cycleSection), KeyValueList)
        Dim index As Integer
        For index = 0 To orderedCommandsList.Count - 1
            Dim num As Integer = commands.IndexOf(CStr(orderedCommandsList(index)))
            If num > -1 Then
                orderedCommandIds.Add(commands.ItemValue(CStr(orderedCommandsList(index))))
            End If
        Next
        ' Every command mapped for the cycle must appear among the wizard's element names; a
        ' mapped command missing from this commands section makes the counts differ and throws.
        If Not orderedCommandIds.Count = commands.Count Then
            Throw New Exception("The cycle " & cycleSection & " contains commands that are not defined in the wizard-file")
        End If
        Dim commandIdToRelateTo As String
        Dim moveBefore As Boolean
        ' Only the new command is moved, against one neighbour, so the result follows the wizard
        ' order only if the commands added earlier were already in that order.
        Dim indexToMove As Integer = orderedCommandIds.IndexOf(commandIdToMove)
        If indexToMove = orderedCommandIds.Count - 1 Then
            commandIdToRelateTo = CStr(orderedCommandIds.Item(indexToMove - 1))
            moveBefore = False
        Else
            commandIdToRelateTo = CStr(orderedCommandIds.Item(indexToMove + 1))
            moveBefore = True
        End If
        cycleItem.MoveCommand(commandIdToMove, commandIdToRelateTo, "", moveBefore)
        ' The return value only tells whether the move was skipped; the caller in this class
        ' ignores it.
        Return False
    End Function

    ''' <summary>
    ''' This is a utility function that fetches the cycleSection from the cycleId for the method creator
    ''' It will be replaced with the direct call to the method editor replaceent api.
    ''' </summary>
    ''' <param name="cycleId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCycleSection(ByVal cycleId As String) As String
        ' loop through the list until you find a match
        Dim index As Integer
        ' Reverse linear lookup from id to section; the first entry whose value equals the id
        ' wins, and Nothing is returned when none does.
        For index = 0 To _cyclesList.Count - 1
            If CStr(_cyclesList.Item(index).Value).Equals(cycleId) Then
                Return CStr(_cyclesList.Item(index).Key)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' This is a utility function that fetches the cycleId from the cycleSection
    ''' It will be replaced with the direct call to the method editor replacement api.
    ''' </summary>
    ''' <param name="cycleSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCycleId(ByVal cycleSection As String) As String
        ' CStr of a missing value gives Nothing, which GetCycleAdapter and AddCommand test for.
        Return CStr(_cyclesList.ItemValue(cycleSection))
    End Function

    ''' <summary>
    ''' This is a utility function that fetches the blockId from the blockSection
    ''' It will be replaced with the direct call to the method editor replacement api.
    ''' </summary>
    ''' <param name="blockSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBlockId(ByVal blockSection As String) As String
        Return CStr(_blocksList.ItemValue(blockSection))
    End Function

    ''' <summary>
    ''' This copies a block in the method editor
    ''' It will be replaced with the direct call to the method editor replacement api for copying a block.
    ''' </summary>
    ''' <param name="blockSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyBlock(ByVal blockSection As String) As String
        ' The copy is registered with its own id as the section name, so later calls that take a
        ' block section can be given the returned id.
        Dim blockId As String = GetBlockId(blockSection)
        Dim copiedBlockId As String = MethodManager.Instance.CopyBlock(blockId)
        _blocksList.Add(copiedBlockId, copiedBlockId)
        Return copiedBlockId
    End Function

    ''' <summary>
    ''' This copies a cycle in the method editor
    ''' It will be replaced with the direct call to the method editor replacement api for copying a cycle.
    ''' </summary>
    ''' <param name="cycleSection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyCycle(ByVal cycleSection As String) As String
        ' The copied cycle is registered under its own id in _cyclesList only; _commandsList gets
        ' no entry for it, so its commands cannot be found by command section.
        Dim cycleId As String = GetCycleId(cycleSection)
        Dim copiedCycleId As String = MethodManager.Instance.CopyCycle(cycleId)
        _cyclesList.Add(copiedCycleId, copiedCycleId)
        Return copiedCycleId
    End Function


    ''' <summary>
    ''' Return the inforamtion about a command.
    ''' </summary>
    ''' <param name="commandSection">The id of the command we want information about.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCommand(ByVal commandSection As String) As Solrato.MethodRun.Model.BaseCommand
        Dim cycleIndex As Integer
        Dim cycleSection As String = ""
        Dim commandId As String = ""
        ' Performs the same first-match search as FindCommand inline and returns Nothing when no
        ' cycle maps the section or when the cycle section has no id.
        For cycleIndex = 0 To _commandsList.Count - 1
            commandId = CStr(CType(_commandsList.Item(cycleIndex).Value, KeyValueList).ItemValue(commandSection))
            If commandId IsNot Nothing Then
                cycleSection = CStr(_commandsList.Item(cycleIndex).Key)
                Exit For
            End If
        Next
        If commandId Is Nothing Then
            Return Nothing
        End If
        If cycleSection IsNot Nothing Then
            Dim cycleId As String = GetCycleId(cycleSection)

            If cycleId Is Nothing Then
                Return Nothing
            End If
            Return MethodManager.Instance.FetchCycleAdapter(cycleId).GetCommand(commandId)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Remove the command from the method information
    ''' </summary>
    ''' <param name="commandSection">The id of the command</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveCommand(ByVal commandSection As String) As Boolean
        Dim commandId As String = ""
        Dim cycleSection As String = ""

        ' fetch the cycle id running and the command id.
        If FindCommand(commandSection, cycleSection, commandId) = False Then
            Return False
        End If

        Dim cycleId As String = GetCycleId(cycleSection)

        ' The command is removed from the manager's cycle first; the map entry is dropped only
        ' after that succeeds, and a failed map removal then throws although the command is
        ' already gone from the cycle.
        If MethodManager.Instance.FetchCycleAdapter(cycleId).RemoveCommand(commandId) Then
            If Not CType(_commandsList.ItemValue(cycleSection), KeyValueList).Remove(commandSection) Then
                Throw New Exception("It is not possible to remove the cycle")
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Public Function RemoveCycle(ByVal cycleSection As String) As Boolean
        ' This removes a cycle from the Method Editor
        Dim cycleId As String = GetCycleId(cycleSection)
        ' Same order as RemoveCommand: the manager removal first, then the map entry. The nested
        ' command list for the section stays in _commandsList.
        If MethodManager.Instance.RemoveCycle(cycleId) Then
            If Not _cyclesList.Remove(cycleSection) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns one entry per manager block, in manager order, holding its wizard section. Blocks
    ''' with no section in the map, such as those added outside this creator, give Nothing, so the
    ''' result count always equals the manager's block count.
    ''' </summary>
    Function GetAllBlocks() As ArrayList
        Dim result As New ArrayList
        Dim blockId As String
        Dim blockSection As String = ""
        Dim methodEditorBlocks As KeyValueList = MethodManager.Instance.FetchAllBlocks

        Dim index As Integer
        For index = 0 To methodEditorBlocks.Count - 1
            blockId = CStr(methodEditorBlocks.Item(index).Key)
            Dim i2 As Integer
            For i2 = 0 To _blocksList.Count - 1
                ' The section is cleared for each block, so a block with no match yields Nothing
                ' rather than the previous block's section.
                blockSection = Nothing
                If CStr(_blocksList.Item(i2).Value).Equals(blockId) Then
                    blockSection = CStr(_blocksList.Item(i2).Key)
                    Exit For
                End If
            Next
            result.Add(blockSection)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the ids of all manager blocks in the manager's current order, whether or not a
    ''' section maps to them.
    ''' </summary>
    Function GetAllBlockIds() As ArrayList
        Dim result As New ArrayList
        Dim blockId As String
        Dim methodEditorBlocks As KeyValueList = MethodManager.Instance.FetchAllBlocks

        Dim index As Integer
        For index = 0 To methodEditorBlocks.Count - 1
            blockId = CStr(methodEditorBlocks.Item(index).Key)
            result.Add(blockId)
        Next
        Return result
    End Function

    Public Function RemoveBlock(ByVal blockSection As String, ByVal message As StringBuilder) As Boolean
        Dim blockId As String = GetBlockId(blockSection)
        ' The manager removal comes first; the map entry is removed only when it succeeds, and
        ' False from either step is returned as is.
        If Not MethodManager.Instance.RemoveBlock(blockId) Then
            Return False
        End If

        If Not _blocksList.Remove(blockSection) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' blockOrder holds block sections, or block ids when realBlockNames is True. Entries that do
    ''' not resolve to a block are dropped without error, and blocks missing from blockOrder are
    ''' never moved on purpose.
    ''' </summary>
    Function OrderBlocks(ByVal blockOrder As ArrayList, Optional ByVal realBlockNames As Boolean = False) As Boolean
        Dim newBlockIndex As Integer
        Dim item As BlockAdapter
        Dim blockId As String
        Dim realBlockOrder As New ArrayList
        'Order list and verify that all blocks exists.
        For orderIndex As Integer = 0 To blockOrder.Count - 1
            If realBlockNames = True Then
                blockId = CStr(blockOrder(orderIndex))
            Else
                blockId = CStr(_blocksList.ItemValue(CStr(blockOrder(orderIndex))))
            End If
            item = MethodManager.Instance.FetchBlockAdapter(blockId)
            If item IsNot Nothing Then
                realBlockOrder.Add(blockId)
            End If
        Next
        ' A single resolved block needs no ordering; an empty list also returns True, since the
        ' loop below runs zero times.
        If realBlockOrder.Count = 1 Then
            Return True
        End If

        Dim index As Integer
        ' Positions are filled from the front. The block list is fetched again at each step
        ' because every MoveBlock changes the order.
        For index = 0 To realBlockOrder.Count - 1
            Dim blocks As KeyValueList = MethodManager.Instance.FetchAllBlocks
            blockId = CStr(realBlockOrder(index))
            item = MethodManager.Instance.FetchBlockAdapter(blockId)
            Dim blockIndex As Integer = blocks.IndexOf(blockId)
            If blockIndex <> index Then
                'Move block
                If index = 0 Then
                    Dim moveBlockssucceded As Boolean = True
                    While moveBlockssucceded
                        moveBlockssucceded = MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunBeforePreviousBlock)
                    End While
                ElseIf index = realBlockOrder.Count - 1 Then
                    Dim moveBlockssucceded As Boolean = True
                    While moveBlockssucceded
                        moveBlockssucceded = MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunAfterNextBlock)
                    End While
                ElseIf index > blockIndex Then 'Move block down.
                    If MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunAfterNextBlock) Then
                        newBlockIndex = MethodManager.Instance.FetchAllBlocks.IndexOf(blockId)
                    End If
                    While Not newBlockIndex = index
                        If MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunAfterNextBlock) Then
                            newBlockIndex = MethodManager.Instance.FetchAllBlocks.IndexOf(blockId)
                        Else
                            Exit While
                        End If
                    End While
                Else 'Move block up.
                    If MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunBeforePreviousBlock) Then
                        newBlockIndex = MethodManager.Instance.FetchAllBlocks.IndexOf(blockId)
                    End If
                    While Not newBlockIndex = index
                        If MethodManager.Instance.MoveBlock(blockId, MoveDirection.RunBeforePreviousBlock) Then
                            newBlockIndex = MethodManager.Instance.FetchAllBlocks.IndexOf(blockId)
                        Else
                            Exit While
                        End If
                    End While
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' This enters the method settings in the method editor.
    ''' </summary>
    ''' <param name="rootNode">Holder for root node</param>
    ''' <returns>Returns a boolean to indicate of the method settings are entered.</returns>
    ''' <remarks></remarks>
    Public Function EnterMethodSettings(ByVal rootNode As XmlNode) As Boolean
        ' A missing root returns False. Otherwise each setting is applied only when the manager
        ' reports that it uses it, and a setting element that is absent leaves the manager's value
        ' unchanged.
        If rootNode Is Nothing Then
            Return False
        End If

        Dim stringValue As String
        Dim node As XmlNode

        ' Validate if it should be loaded
        If MethodManager.Instance.useMethodSettingTemperatureBeforeRun Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("TemperatureBeforeRun")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                'Values been checked when set in method settings.
                MethodManager.Instance.MethodSettingTemperatureBeforeRunValue = CInt(stringValue)
            End If
        End If

        If MethodManager.Instance.useMethodSettingTemperatureAfterRunUsed Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("TemeratureAfterRunUsed")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                If stringValue.ToUpper.Equals("YES") Then
                    MethodManager.Instance.MethodSettingsTemperatureAfterRunUsed = True
                Else
                    MethodManager.Instance.MethodSettingsTemperatureAfterRunUsed = False
                End If
            End If
        End If

        If MethodManager.Instance.useMethodSettingTemperatureAfterRun Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("TemperatureAfterRun")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                ' The temperature after run is converted with CInt, so fractional text is rounded
                ' half to even and non-numeric text throws.
                MethodManager.Instance.MethodSettingTemperatureAfterRunValue = CInt(stringValue)
            End If
        End If

        If MethodManager.Instance.useMethodSettingBaselineFlow Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("BaselineFlow")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                'Values been checked when set in method settings.
                MethodManager.Instance.MethodSettingBaselineFlowValue = CInt(stringValue)
            End If
        End If

        If MethodManager.Instance.useMethodSettingConcentrationUnit Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("ConcentrationUnit")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                'Values been checked when set in method settings.
                MethodManager.Instance.MethodSettingConcentrationUnitValue = stringValue
            End If
        End If

        If MethodManager.Instance.useMethodSettingMoleculeWeightUnit Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("MolecularWeightUnit")
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                'Values been checked when set in method settings.
                MethodManager.Instance.MethodSettingMoleculeWeightUnitValue = stringValue
            End If
        End If

        If MethodManager.Instance.useMethodSettingDataCollectionRate Then
            ' Get the data from xml
            node = rootNode.SelectSingleNode("DataCollectionRate")
            ' The data collection rate must be the exact text 1 or 10; 01 or 10.0 throws, even
            ' though they are numerically equal.
            If node IsNot Nothing Then
                stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
                'Values been checked when set in method settings.
                If stringValue.Equals("1") Or stringValue.Equals("10") Then
                    MethodManager.Instance.MethodSettingDataCollectionRate = stringValue
                Else
                    Throw New Exception("Wrong data collection rate in configuration file.")
                End If
            End If
        End If

        ' prepareRunInformation is applied whenever the element is present, with no use check,
        ' unlike the settings above.
        node = rootNode.SelectSingleNode("prepareRunInformation")
        If node IsNot Nothing Then
            stringValue = node.Attributes(ATTRIBUTE_VALUE).Value
            'Values been checked when set in method settings.
            MethodManager.Instance.PrepareRunInformation = stringValue
        End If
        Return True

    End Function

    ''' <summary>
    ''' Reoccurring blocks are refused and return False. The count is assigned as given, with no
    ''' lower bound, unlike the check on repeatNumberOfTimes in LoadBlock.
    ''' </summary>
    Public Function SetBlockRepetition(ByVal blockSection As String, ByVal numberOfTimesToRepeat As Integer) As Boolean
        Dim blockId As String = GetBlockId(blockSection)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(blockId)
        If blockItem Is Nothing Then
            Return False
        ElseIf blockItem.Reocurring Then
            Return False
        Else
            blockItem.Times = numberOfTimesToRepeat
            Return True
        End If
    End Function

    ''' <summary>
    ''' The block must resolve through the section map before the manager is asked to make it top
    ''' level; the manager's own result is returned.
    ''' </summary>
    Public Function SetBlockAsTopLevelBlock(ByVal blockSection As String) As Boolean
        Dim blockId As String = GetBlockId(blockSection)
        If MethodManager.Instance.FetchBlockAdapter(blockId) Is Nothing Then
            Return False
        End If
        Return MethodManager.Instance.SetBlockAsTopLevel(blockId)
    End Function

    ''' <summary>
    ''' Both the block and its host must resolve through the section map before the manager call,
    ''' and either failure returns False.
    ''' </summary>
    Public Function SetBlockAsReoccurring(ByVal blockSection As String, ByVal reoccurringInBlockSection As String) As Boolean
        Dim blockId As String = GetBlockId(blockSection)
        If MethodManager.Instance.FetchBlockAdapter(blockId) Is Nothing Then
            Return False
        End If
        Dim reoccurringInBlockId As String = GetBlockId(reoccurringInBlockSection)
        If MethodManager.Instance.FetchBlockAdapter(reoccurringInBlockId) Is Nothing Then
            Return False
        End If
        Return MethodManager.Instance.SetBlockAsReoccurring(blockId, reoccurringInBlockId)
    End Function

    ''' <summary>
    ''' Throws for an unknown section and for a reoccurring block, so the count returned always
    ''' belongs to a repeated block.
    ''' </summary>
    Public Function GetBlockRepetition(ByVal blockSection As String) As Integer
        Dim blockId As String = GetBlockId(blockSection)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(blockId)
        If blockItem Is Nothing Then
            Throw New Exception("Not a valid block section.")
        End If
        If blockItem.Reocurring Then
            Throw New Exception("The block is not repeated it is reoccurring.")
        End If
        Return blockItem.Times
    End Function

    ''' <summary>
    ''' Unlike the setters, an unknown section throws here instead of returning False.
    ''' </summary>
    Public Function IsBlockReoccurring(ByVal blockSection As String) As Boolean
        Dim blockId As String = GetBlockId(blockSection)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(blockId)
        If blockItem Is Nothing Then
            Throw New Exception("Not a valid block section.")
        End If
        Return blockItem.Reocurring
    End Function

    ''' <summary>
    ''' Resizes the block's cycle data table to the number of rows given, then writes each row's
    ''' fields by field id. Fields not listed for a row keep their current values, and an empty
    ''' rowsData removes every row.
    ''' </summary>
    Public Function UpdateVariableValues(ByVal blockSection As String, ByVal rowsData As ArrayList) As Boolean
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Return False
        End If
        Dim table As CycleDataTableAdapter = blockItem.GetCycleDataTableAdapter
        If table Is Nothing Then
            Return False
        End If

        Dim rowData As KeyValueList
        ' Surplus rows are removed one at a time from the end. Example: a table of 5 rows with 3
        ' rows of data loops rowIndex 5 and 4, removing rows 4 and then 3.
        If rowsData.Count < table.RowCount Then
            For rowIndex As Integer = table.RowCount To rowsData.Count + 1 Step -1
                table.RemoveRowRange(rowIndex - 1, rowIndex - 1)
            Next
        End If
        ' RowCount is read again after any removals. Example: a table of 2 rows with 4 rows of
        ' data loops rowIndex 2 and 3, adding two rows.
        If rowsData.Count > table.RowCount Then
            For rowIndex As Integer = table.RowCount To rowsData.Count - 1
                table.AddRow()
            Next
        End If
        For rowIndex As Integer = 0 To rowsData.Count - 1
            rowData = CType(rowsData(rowIndex), KeyValueList)
            For fieldIndex As Integer = 0 To rowData.Count - 1
                ' Each row's KeyValueList pairs a field id with its new value, and rows are
                ' matched to table rows by position.
                table.UpdateVariableValue(rowIndex, CStr(rowData.Item(fieldIndex).Key), rowData.Item(fieldIndex).Value)
            Next
        Next
        Return True
    End Function

    Public Function UpdateVariableValueForAllExistingRows(ByVal blockSection As String, ByVal fieldId As String, ByVal value As Object) As Boolean
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Return False
        End If
        Dim table As CycleDataTableAdapter = blockItem.GetCycleDataTableAdapter
        If table Is Nothing Then
            Return False
        End If
        ' With no rows the value is still written once, at row 0, instead of doing nothing;
        ' otherwise every existing row receives the same value.
        If table.RowCount = 0 Then
            table.UpdateVariableValue(0, fieldId, value)
        Else
            For rowIndex As Integer = 0 To table.RowCount - 1
                table.UpdateVariableValue(rowIndex, fieldId, value)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when either the block or its table is missing; otherwise the table supplies
    ''' the values of that field.
    ''' </summary>
    Public Function GetVariableValues(ByVal blockSection As String, ByVal fieldId As String) As ArrayList
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Return Nothing
        End If
        Dim table As CycleDataTableAdapter = blockItem.GetCycleDataTableAdapter
        If table Is Nothing Then
            Return Nothing
        End If
        Return table.GetVariableValues(fieldId)
    End Function

    ''' <summary>
    ''' Same lookups as GetVariableValues, but for one row; a Nothing result can also mean the block
    ''' or the table was missing.
    ''' </summary>
    Public Function GetVariableValue(ByVal blockSection As String, ByVal fieldId As String, ByVal row As Integer) As Object
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Return Nothing
        End If
        Dim table As CycleDataTableAdapter = blockItem.GetCycleDataTableAdapter
        If table Is Nothing Then
            Return Nothing
        End If
        Return table.GetVariableValue(fieldId, row)
    End Function

    ''' <summary>
    ''' The block must resolve through the section map or this throws; the field is then marked on
    ''' the block's cycle data table.
    ''' </summary>
    Public Sub SetFieldUserDefined(ByVal blockSection As String, ByVal fieldId As String)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Throw New Exception("Field does not exist and can't be set as userDefined. WizardService.MethodCreator.SetFieldUserDefined")
        End If
        blockItem.GetCycleDataTableAdapter.SetFieldAsUserDefined(fieldId)
    End Sub

    Public Sub SetFieldDeveloperDefined(ByVal blockSection As String, ByVal fieldId As String)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Throw New Exception("Field does not exist and can't be set as developerDefined. WizardService.MethodCreator.SetFieldDeveloperDefined")
        End If
        blockItem.GetCycleDataTableAdapter.SetFieldAsDeveloperDefined(fieldId)
    End Sub

    Public Sub SetAllFieldDeveloperDefined(ByVal blockSection As String)
        Dim blockItem As BlockAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(_blocksList.ItemValue(blockSection)))
        If blockItem Is Nothing Then
            Throw New Exception("Field does not exist and can't be set as developerDefined. WizardService.MethodCreator.SetFieldDeveloperDefined")
        End If
        Dim table As CycleDataTableAdapter = blockItem.GetCycleDataTableAdapter
        ' Only FieldData entries that are variables are marked; other entries from CreateFields
        ' are skipped.
        Dim fields As KeyValueList = table.CreateFields
        Dim entry As DictionaryEntry
        Dim field As FieldData
        For Each entry In fields
            If TypeOf entry.Value Is FieldData Then
                field = CType(entry.Value, FieldData)
                If field.IsVariable Then
                    table.SetFieldAsDeveloperDefined(field.Id)
                End If
            End If
        Next
    End Sub

    Public Function GetValidConcentrationUnits() As ArrayList
        Dim units As KeyValueList
        Dim result As New ArrayList
        units = MethodManager.Instance.GetMethodSettingAvailiableConcentrationUnits
        ' Keeps only the values of the available units, in the order the manager lists them, and
        ' drops the keys.
        For index As Integer = 0 To units.Count - 1
            result.Add(units.Item(index).Value)
        Next
        Return result
    End Function

    Public Function GetCurrentConcentrationUnit() As String
        Return MethodManager.Instance.MethodSettingConcentrationUnitValue
    End Function

    Public Sub SetConcentrationUnit(ByVal concentrationUnit As String)
        MethodManager.Instance.MethodSettingConcentrationUnitValue = concentrationUnit
    End Sub

    ''' <summary>
    ''' Adds a report point to a command in a cycle.
    ''' </summary>
    ''' <returns>Returns the id of the report point, or Nothing if it could not be verified.</returns>
    ''' <remarks></remarks>
    Public Function AddReportPoint(ByVal cycleSection As String, ByVal name As String, ByVal sec As Integer, ByVal beforeAfter As CycleAdapter.TypeBeforeAfter, ByVal startOfEndOf As CycleAdapter.TypeStartEnd, ByVal commandSection As String, ByVal commandPart As String, ByVal window As Integer, ByVal baseline As CycleAdapter.TypeBaseLine) As String
        ' The command must have been added to this cycle through AddCommand, because its id is
        ' read from the cycle's nested command list; the command's GUI name is passed to the cycle
        ' with it.
        Dim cycleId As String = GetCycleId(cycleSection)
        Dim cycleItem As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(cycleId)
        Dim commandId As String = CStr(CType(_commandsList.ItemValue(cycleSection), KeyValueList).ItemValue(commandSection))
        Dim guiName As String = cycleItem.GetCommand(commandId).GuiName
        Dim reportPointId As String = cycleItem.AddReportPoint(name, sec, beforeAfter, startOfEndOf, commandId, guiName, commandPart, window, baseline, "")
        ' A Nothing id is returned as is. A non-null id that fails verification also becomes
        ' Nothing, and the point is not removed here.
        If reportPointId IsNot Nothing AndAlso Not cycleItem.VerifyReportPoint(reportPointId) Then
            Return Nothing
        Else
            Return reportPointId
        End If
    End Function

    ''' <summary>
    ''' Inserts a command in the cycle and orders it as in the wizard file.
    ''' </summary>
    ''' <returns>Returns the id of the new command.</returns>
    ''' <remarks></remarks>
    Private Function AddCommand(ByVal cycleSection As String, ByVal commandInfo As CommandDefinition, ByVal orderedCommandList As ArrayList) As String
        Dim cycleItem As CycleAdapter
        Dim commandId As String
        Dim commands As KeyValueList
        Dim cycleId As String = GetCycleId(cycleSection)
        cycleItem = MethodManager.Instance.FetchCycleAdapter(cycleId)
        If cycleItem Is Nothing Then
            Return Nothing
        End If

        ' The command is created from its class name first; on failure Nothing is returned before
        ' any map changes.
        commandId = cycleItem.InsertCommand(commandInfo.commandClassName)
        If commandId Is Nothing Then
            Return Nothing
        End If

        ' When the cycle already maps this command section, the old entry is removed and re-added,
        ' so the new id replaces it and moves to the end of the nested list. The earlier command
        ' itself stays in the cycle.
        If _commandsList.IndexOf(cycleSection) > -1 Then
            commands = CType(_commandsList.ItemValue(cycleSection), KeyValueList)
            commands.Remove(commandInfo.commandSection)
            commands.Add(commandInfo.commandSection, commandId)
            _commandsList.ItemValue(cycleSection) = commands
        Else
            commands = New KeyValueList
            commands.Add(commandInfo.commandSection, commandId)
            _commandsList.Add(cycleSection, commands)
        End If

        ' Defaults are applied before variable values. The command is then moved into wizard order
        ' and cleared of report points, which AddReportPoints adds afterwards.
        Dim command As BaseCommand = cycleItem.GetCommand(commandId)
        command.SetDefaultValues(commandInfo.defaultValues)
        command.SetVariableValues(commandInfo.variablesList)
        OrderCommands(cycleItem, orderedCommandList, commandId)
        cycleItem.RemoveAllReportPointsForCommand(commandId)
        Return commandId
    End Function

#End Region

#Region "Bag documents"
    ''' <summary>
    ''' Saving serializes the three maps into the creator bag as a single line; loading parses that
    ''' line back into the maps. Loading adds to the current maps, so entries already present
    ''' remain. Both paths return False.
    ''' </summary>
    Public Function BagIO(ByVal saveData As Boolean, ByVal wizardService As WizardService) As Boolean
        Dim bag As XmlBag
        Dim builder As New StringBuilder
        Dim writer As New StringWriter(builder)
        Dim xmlWriter As New XmlTextWriter(writer)
        bag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_WIZARD_SUPPLIER)
        If saveData Then
            GetMethodCreatorSettingsDocument().WriteTo(xmlWriter)
            ' Every Environment.NewLine sequence in the serialized text is removed, so the stored
            ' value is one line.
            builder.Replace(System.Environment.NewLine, "")
            bag.SetString(BAG_KEY_WIZARD_SUPPLIER, builder.ToString)
        Else
            Dim settings As String = bag.GetString(BAG_KEY_WIZARD_SUPPLIER, "")
            LoadMethodCreatorSettings(settings)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes snapshots of the manager's method and run setup and of this creator's maps, and writes
    ''' them to both bags while keeping each bag's Dirty flag as it was. Returns False.
    ''' </summary>
    Public Function FinalizeInitialization(ByVal wizardService As WizardService) As Boolean
        Dim methodDocument As XmlDocument = MethodManager.Instance.SaveMethod
        Dim runSetupDocument As XmlDocument = MethodManager.Instance.SaveRunSetup
        Dim creatorDocument As XmlDocument = GetMethodCreatorSettingsDocument()
        Dim creatorBag As String
        Dim methodBag As String = GetStringWithoutReturnFromXMLDocument(methodDocument)
        Dim runSettingsBag As String = GetStringWithoutReturnFromXMLDocument(runSetupDocument)
        creatorBag = GetStringWithoutReturnFromXMLDocument(creatorDocument)
        ResetMethodCreatorBag(wizardService, creatorBag)
        ResetMethodRunBag(wizardService, methodBag, runSettingsBag)
        Return False
    End Function

    Public Sub BagMethodRunData(ByVal saveData As Boolean, ByVal wizardService As WizardService)
        ' The method is handled before the run settings in both directions, so on load LoadMethod
        ' runs before LoadRunSetup.
        BagMethodBuilderMethodData(saveData, wizardService)
        BagMethodBuilderRunSettingsData(saveData, wizardService)
    End Sub

    Public Sub BagMethodBuilderRunSettingsData(ByVal saveData As Boolean, ByVal wizardService As WizardService)
        Dim bag As XmlBag
        Dim builder As New StringBuilder
        Dim writer As New StringWriter(builder)
        Dim xmlWriter As New XmlTextWriter(writer)
        Dim document As New XmlDocument
        bag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)
        If Not saveData Then
            Dim runSettings As String = bag.GetString(BAG_KEY_RUN_SETTINGS, "")
            document = New XmlDocument
            ' With no resolver, LoadXml does not fetch external resources such as DTDs or external
            ' entities.
            document.XmlResolver = Nothing
            document.LoadXml(runSettings)
            MethodManager.Instance.LoadRunSetup(document)
            Return
        End If
        builder = New StringBuilder
        writer = New StringWriter(builder)
        xmlWriter = New XmlTextWriter(writer)
        ' The manager's current run setup is serialized and stored as one line under the run
        ' settings key.
        MethodManager.Instance.SaveRunSetup.WriteTo(xmlWriter)
        builder.Replace(System.Environment.NewLine, "")
        bag.SetString(BAG_KEY_RUN_SETTINGS, builder.ToString)
    End Sub

    Public Sub BagMethodBuilderMethodData(ByVal saveData As Boolean, ByVal wizardService As WizardService)
        Dim bag As XmlBag
        Dim builder As New StringBuilder
        Dim writer As New StringWriter(builder)
        Dim xmlWriter As New XmlTextWriter(writer)
        Dim document As New XmlDocument
        bag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)
        If Not saveData Then
            Dim methodRun As String = bag.GetString(BAG_KEY_METHOD_RUN_FILE, "")
            ' Every occurrence of the first command namespace prefix is rewritten to the second
            ' before parsing, so command class names stored under the first prefix are loaded
            ' under the second.
            methodRun = methodRun.Replace("Solrato.T100.MethodRun.Command", "Solrato.S200.MethodRun.Command")
            document.XmlResolver = Nothing
            document.LoadXml(methodRun)
            MethodManager.Instance.LoadMethod(document)
            Return
        End If
        MethodManager.Instance.SaveMethod.WriteTo(xmlWriter)
        builder.Replace(System.Environment.NewLine, "")
        bag.SetString(BAG_KEY_METHOD_RUN_FILE, builder.ToString)
    End Sub

    ''' <summary>
    ''' Creates a XmlDocument to DOX in the Bag fpor the metod creator with status info
    ''' </summary>
    ''' <returns>A XmlDocument containing the settings for the method creator</returns>
    ''' <remarks></remarks>
    Private Function GetMethodCreatorSettingsDocument() As XmlDocument
        Dim result As New XmlDocument
        Dim xmlnode As XmlNode


        ' The document has the declaration, a methodRunWizardSupplier root and three lists, each
        ' entry keeping the map key in key and the id in value. LoadMethodCreatorSettings expects
        ' this exact shape.
        Dim newXmlDec As XmlNode = result.CreateXmlDeclaration(XML_VERSION, XML_CHAR_SET, String.Empty)
        result.AppendChild(newXmlDec)
        Dim msgRoot As XmlNode
        msgRoot = result.CreateElement("methodRunWizardSupplier")
        result.AppendChild(msgRoot)
        Dim xmlelem As XmlElement
        Dim attribute As XmlAttribute

        ' Process the cycle list
        xmlelem = result.CreateElement("cyclesList")
        msgRoot.AppendChild(xmlelem)
        xmlnode = xmlelem

        Dim index As Integer
        For index = 0 To _cyclesList.Count - 1
            xmlelem = result.CreateElement("cycle")
            attribute = result.CreateAttribute("key")
            attribute.Value = CStr(_cyclesList.Item(index).Key)
            xmlelem.Attributes.Append(attribute)
            attribute = result.CreateAttribute(ATTRIBUTE_VALUE)
            attribute.Value = CStr(_cyclesList.Item(index).Value)
            xmlelem.Attributes.Append(attribute)
            xmlnode.AppendChild(xmlelem)
        Next

        ' Process the commands list
        xmlelem = result.CreateElement("commandsList")
        msgRoot.AppendChild(xmlelem)
        xmlnode = xmlelem

        Dim index1 As Integer
        Dim index2 As Integer
        Dim commands As KeyValueList
        ' The nested command map is flattened to one command element per pair of cycle and
        ' command, each repeating its cycle section. Example: cycle c1 with commands inject and
        ' wash gives two command elements whose cycleSection is c1.
        For index1 = 0 To _commandsList.Count - 1
            commands = CType(_commandsList.Item(index1).Value, KeyValueList)
            For index2 = 0 To commands.Count - 1
                xmlelem = result.CreateElement("command")
                attribute = result.CreateAttribute("cycleSection")
                attribute.Value = CStr(_commandsList.Item(index1).Key)
                xmlelem.Attributes.Append(attribute)
                attribute = result.CreateAttribute("key")
                attribute.Value = CStr(commands.Item(index2).Key)
                xmlelem.Attributes.Append(attribute)
                attribute = result.CreateAttribute(ATTRIBUTE_VALUE)
                attribute.Value = CStr(commands.Item(index2).Value)
                xmlelem.Attributes.Append(attribute)
                xmlnode.AppendChild(xmlelem)
            Next
        Next

        ' Process the blocks list
        xmlelem = result.CreateElement("blocksList")
        msgRoot.AppendChild(xmlelem)
        xmlnode = xmlelem

        For index1 = 0 To _blocksList.Count - 1
            xmlelem = result.CreateElement("blocks")
            attribute = result.CreateAttribute("key")
            attribute.Value = CStr(_blocksList.Item(index1).Key)
            xmlelem.Attributes.Append(attribute)
            attribute = result.CreateAttribute(ATTRIBUTE_VALUE)
            attribute.Value = CStr(_blocksList.Item(index1).Value)
            xmlelem.Attributes.Append(attribute)
            xmlnode.AppendChild(xmlelem)
        Next

        Return result
    End Function

    Private Function LoadMethodCreatorSettings(ByVal xmlDocumentString As String) As Boolean
        Dim result As New XmlDocument
        result.XmlResolver = Nothing
        result.LoadXml(xmlDocumentString)
        Dim xmlnode As XmlNode
        ' The three lists are read under the root, and each child must carry key and value
        ' attributes, plus cycleSection for commands.
        Dim root As XmlNode = result.SelectSingleNode("methodRunWizardSupplier")
        Dim commandList As KeyValueList
        Dim cycleSection As String
        Dim key As String
        Dim valueText As String

        xmlnode = root.SelectSingleNode("cyclesList")
        For Each node As XmlNode In xmlnode
            key = node.Attributes("key").Value
            valueText = node.Attributes(ATTRIBUTE_VALUE).Value
            _cyclesList.Add(key, valueText)
        Next

        xmlnode = root.SelectSingleNode("commandsList")
        For Each node As XmlNode In xmlnode
            cycleSection = node.Attributes("cycleSection").Value
            key = node.Attributes("key").Value
            valueText = node.Attributes(ATTRIBUTE_VALUE).Value
            ' Commands are grouped again by cycleSection, creating a nested list the first time a
            ' cycle appears, so document order is kept within each cycle.
            Dim index As Integer = _commandsList.IndexOf(cycleSection)
            If index > -1 Then
                CType(_commandsList.ItemValue(cycleSection), KeyValueList).Add(key, valueText)
            Else
                commandList = New KeyValueList
                commandList.Add(key, valueText)
                _commandsList.Add(cycleSection, commandList)
            End If
        Next

        xmlnode = root.SelectSingleNode("blocksList")
        For Each node As XmlNode In xmlnode
            key = node.Attributes("key").Value
            valueText = node.Attributes(ATTRIBUTE_VALUE).Value
            ' It is possible to add non valid items to list
            ' but it will fail when used.
            _blocksList.Add(key, valueText)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Utility function to get string without line breaks from a XmlDocument
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStringWithoutReturnFromXMLDocument(ByVal xmlDoc As XmlDocument) As String
        Dim builder As New StringBuilder
        Dim writer As New StringWriter(builder)
        Dim xmlWriter As New XmlTextWriter(writer)
        ' Serializes through an XmlTextWriter into the StringBuilder, then strips every
        ' Environment.NewLine sequence, the same single-line form the bags store elsewhere.
        xmlDoc.WriteTo(xmlWriter)
        builder.Replace(System.Environment.NewLine, "")
        Return builder.ToString
    End Function

    ''' <summary>
    ''' Added to get the bag that is used to reset the status of the methoduild to what it was before
    ''' the current stage saved.
    ''' </summary>
    ''' <param name="wizardService">Reference to the wizardservice</param>
    ''' <param name="loadedMethodRunBag">string for the method run</param>
    ''' <remarks></remarks>
    Private Sub ResetMethodRunBag(ByVal wizardService As WizardService, ByVal loadedMethodRunBag As String, ByVal loadedMethodRunRunSettingsBag As String)
        ' Both keys of the method run bag are overwritten with the supplied strings.
        Dim running As XmlBag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)
        ' Save dirty status of the bag 
        Dim dirty As Boolean = running.Dirty
        ' Because Dirty is restored afterwards, the bag's Dirty flag after this call equals its
        ' value before it, whatever SetString did to it.
        running.SetString(BAG_KEY_METHOD_RUN_FILE, loadedMethodRunBag)
        running.SetString(BAG_KEY_RUN_SETTINGS, loadedMethodRunRunSettingsBag)
        ' Set dirty status for the bag as it was before.
        running.Dirty = dirty
    End Sub

    ''' <summary>
    ''' Added to get the bag that is used to reset the status of the metodbuilder to what it was before
    ''' the current stage saved.
    ''' </summary>
    ''' <param name="wizardService">A refenece to the wizardservice</param>
    ''' <param name="loadedWizardSupplierBag">The string for the Method creator</param>
    ''' <remarks></remarks>
    Private Sub ResetMethodCreatorBag(ByVal wizardService As WizardService, ByVal loadedWizardSupplierBag As String)
        Dim creator As XmlBag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_WIZARD_SUPPLIER)
        ' Save dirty status of the bag 
        Dim dirty As Boolean = creator.Dirty
        ' The creator bag's single key is overwritten, and its Dirty flag is kept as it was, in
        ' the same way.
        creator.SetString(BAG_KEY_WIZARD_SUPPLIER, loadedWizardSupplierBag)
        ' Set dirty status for the bag as it was before.
        creator.Dirty = dirty
    End Sub

#End Region


#Region "new MethodCreator()"
    ''' <summary>
    ''' All state comes from the field initializers, so a new instance starts with empty maps but
    ''' shares the manager's current method.
    ''' </summary>
    Sub New()
        ' Nothing to do
    End Sub
#End Region

End Class
