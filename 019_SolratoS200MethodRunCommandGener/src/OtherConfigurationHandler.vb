' Reads the command's configuration section from XML and fills the OtherConfiguration singleton
' with it. The configuration system calls Create with the section node, and ReadConfiguration then
' runs the readers in a fixed order: command name, rule type, purposes with their default,
' per-purpose constraints and settings, three report point lists, and the predefined column
' headings. The command name, rule type, purposes and default purpose elements are required and
' raise ConfigurationErrorsException when absent, while the list sections accept a missing
' element. Every reader writes into the same singleton, so Create returns that shared instance
' rather than a fresh object.
Imports System.Configuration
Imports System.Xml
Imports Solrato.MethodRun.Util

Public Class OtherConfigurationHandler
    Implements IConfigurationSectionHandler

    'Purposes keys in configuration file
    Private Const _PURPOSE_SPEED_KEY As String = "Speed"
    Private Const _PURPOSE_QUALITY_KEY As String = "Quality"
    Private Const _PURPOSE_COINJECT_KEY As String = "CoInject"

    ''' <summary>
    ''' parent and configContext are not used, so the result depends only on the section node.
    ''' </summary>
    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create

        Return ReadConfiguration(section)

    End Function

    ''' <summary>
    ''' Reads and interprets the configuration data.
    ''' </summary>
    ''' <param name="section">The <seealso cref="XmlNode"/> containing the configuration data.</param>
    ''' <returns>An instance of <see cref="OtherConfiguration"/> containing the read information.</returns>
    ''' <remarks>Helper function which simplifies the create function.</remarks>
    Private Function ReadConfiguration(ByVal section As XmlNode) As OtherConfiguration

        Dim otherConfig As OtherConfiguration
        ' No new configuration object is built. The singleton is filled in place and returned, so
        ' code reading OtherConfiguration.Instance sees the same values as the returned object.
        otherConfig = OtherConfiguration.Instance

        ' ReadCommandName and ReadPurposes receive the instance as a parameter, while the other
        ' readers use OtherConfiguration.Instance directly. Both refer to the same object.
        ReadCommandName(section, otherConfig)
        ReadRuleType(section)
        ReadPurposes(section, otherConfig)
        ReadConstraints(section)
        ReadSettings(section)
        ReadReportPoints(section)
        ReadPredefinedColumns(section)

        Return otherConfig
    End Function

    ''' <exception cref="System.Configuration.ConfigurationErrorsException">Thrown when the command name tag missed from config file</exception>
    Private Sub ReadCommandName(ByVal section As XmlNode, ByVal otherConfig As OtherConfiguration)
        Dim subNode As XmlNode
        Dim name As String

        ' SelectSingleNode with a bare element name looks only at direct children of the section,
        ' and if several commandName elements exist, the first one is used.
        subNode = section.SelectSingleNode("commandName")
        If subNode Is Nothing Then
            Throw New ConfigurationErrorsException("Command name does not exist.")
        Else
            ' The element must carry a value attribute. Without it, Attributes("value") is Nothing
            ' and reading Value throws a NullReferenceException instead of a configuration error.
            name = subNode.Attributes("value").Value
            otherConfig.SetCommandName(name)
        End If
    End Sub

    ''' <exception cref="System.Configuration.ConfigurationErrorsException">Thrown when the rule type tag missed from config file</exception>
    Private Sub ReadRuleType(ByVal section As XmlNode)
        Dim subNode As XmlNode
        Dim ruleType As String

        subNode = section.SelectSingleNode("ruleType")
        If subNode Is Nothing Then
            Throw New ConfigurationErrorsException("Command ruleType does not exist.")
        Else
            ruleType = subNode.Attributes("value").Value
            OtherConfiguration.Instance.SetRuleType(ruleType)
        End If
    End Sub

    ''' <exception cref="System.Configuration.ConfigurationErrorsException">
    ''' Thrown when the purposes tag missed inside the config file
    ''' Thrown when the default purpose tag missed from config file
    ''' </exception>
    Private Sub ReadPurposes(ByVal section As XmlNode, ByVal otherConfig As OtherConfiguration)
        Dim purposesNode As XmlNode
        Dim purposeNode As XmlNode
        Dim defaultPurposeNode As XmlNode
        Dim pos As String
        Dim strValue As String

        purposesNode = section.SelectSingleNode("purposes")
        If purposesNode Is Nothing Then
            Throw New ConfigurationErrorsException("The purposes are missing")
        End If

        ' Only child elements named purpose are handled, so comment nodes (named "#comment") and
        ' other children are skipped. A purpose whose key is not exactly Quality, Speed or
        ' CoInject is ignored, because the keys compare case-sensitively.
        For Each purposeNode In purposesNode
            If purposeNode.Name.Equals("purpose") Then
                If purposeNode.Attributes("key").Value.Equals(_PURPOSE_QUALITY_KEY) Then
                    strValue = purposeNode.Attributes("name").Value
                    otherConfig.SetQualityPurposeName(strValue)
                    pos = purposeNode.Attributes("pos").Value
                    ' CType converts the pos text to an integer, so "2" gives 2, while non-numeric
                    ' text throws InvalidCastException.
                    otherConfig.SetQualityPurposePosition(CType(pos, Integer))
                ElseIf purposeNode.Attributes("key").Value.Equals(_PURPOSE_SPEED_KEY) Then
                    strValue = purposeNode.Attributes("name").Value
                    otherConfig.SetSpeedPurposeName(strValue)
                    pos = purposeNode.Attributes("pos").Value
                    otherConfig.SetSpeedPurposePosition(CType(pos, Integer))
                ElseIf purposeNode.Attributes("key").Value.Equals(_PURPOSE_COINJECT_KEY) Then
                    strValue = purposeNode.Attributes("name").Value
                    otherConfig.SetCoInjectPurposeName(strValue)
                    pos = purposeNode.Attributes("pos").Value
                    otherConfig.SetCoInjectPurposePosition(CType(pos, Integer))

                End If
            End If
        Next

        ' The default element is looked up inside purposes, not at section level. It is checked
        ' only after all purpose entries have been stored, so a missing default still leaves those
        ' entries set.
        defaultPurposeNode = purposesNode.SelectSingleNode("default")
        If defaultPurposeNode Is Nothing Then
            Throw New ConfigurationErrorsException("The default purpose is missed!")
        End If
        strValue = defaultPurposeNode.Attributes("value").Value
        otherConfig.SetDefaultPurpose(strValue)


    End Sub

    Private Sub ReadConstraints(ByVal section As XmlNode)
        Dim constraintsNode As XmlNode
        Dim constraintNode As XmlNode
        Dim constraintsList As KeyValueList
        Dim key As String
        Dim value As String
        ' Each constraints element builds a new list. A purpose appearing twice keeps the last
        ' list, and an unknown purpose is dropped. Every child but an XML comment must carry key
        ' and value attributes.
        For Each constraintsNode In section
            If constraintsNode.Name.Equals("constraints") Then
                constraintsList = New KeyValueList
                For Each constraintNode In constraintsNode
                    If constraintNode.NodeType = XmlNodeType.Comment Then Continue For
                    key = constraintNode.Attributes("key").Value
                    value = constraintNode.Attributes("value").Value
                    constraintsList.Add(key, value)
                Next
                If constraintsNode.Attributes("purpose").Value.Equals(_PURPOSE_QUALITY_KEY) Then
                    OtherConfiguration.Instance.SetConstraintsQuality(constraintsList)
                ElseIf constraintsNode.Attributes("purpose").Value.Equals(_PURPOSE_SPEED_KEY) Then
                    OtherConfiguration.Instance.SetConstraintsSpeed(constraintsList)
                ElseIf constraintsNode.Attributes("purpose").Value.Equals(_PURPOSE_COINJECT_KEY) Then
                    OtherConfiguration.Instance.SetConstraintsCoInject(constraintsList)

                End If
            End If
        Next

    End Sub

    Private Sub ReadSettings(ByVal section As XmlNode)
        Dim settingsNode As XmlNode
        Dim settingNode As XmlNode
        Dim settingsList As KeyValueList
        Dim key As String
        Dim value As String
        For Each settingsNode In section
            ' Follows the same rules as ReadConstraints: each settings element builds a new list,
            ' the last element for a purpose wins, unknown purposes are dropped, and every
            ' non-comment child needs key and value attributes.
            If settingsNode.Name.Equals("settings") Then
                settingsList = New KeyValueList
                For Each settingNode In settingsNode
                    If settingNode.NodeType = XmlNodeType.Comment Then Continue For
                    key = settingNode.Attributes("key").Value
                    value = settingNode.Attributes("value").Value
                    settingsList.Add(key, value)
                Next
                If settingsNode.Attributes("purpose").Value.Equals(_PURPOSE_QUALITY_KEY) Then
                    OtherConfiguration.Instance.SetQualitySettings(settingsList)
                ElseIf settingsNode.Attributes("purpose").Value.Equals(_PURPOSE_SPEED_KEY) Then
                    OtherConfiguration.Instance.SetSpeedSettings(settingsList)
                ElseIf settingsNode.Attributes("purpose").Value.Equals(_PURPOSE_COINJECT_KEY) Then
                    OtherConfiguration.Instance.SetCoInjectSettings(settingsList)

                End If
            End If
        Next
    End Sub

    Private Sub ReadReportPoints(ByVal section As XmlNode)
        Dim ReportPointsNode As XmlNode
        Dim reportPointNode As XmlNode
        ' The list starts as Nothing, so when no generalReportPoints element exists, Nothing
        ' rather than an empty list is stored as the general list. The two later lists start empty
        ' instead.
        Dim ReportPointsList As ArrayList = Nothing

        For Each ReportPointsNode In section
            If ReportPointsNode.Name.Equals("generalReportPoints") Then
                ' Each generalReportPoints element replaces the list, so only the last such
                ' element counts.
                ReportPointsList = New ArrayList
                For Each reportPointNode In ReportPointsNode
                    If reportPointNode.NodeType = XmlNodeType.Comment Then Continue For
                    ' The whole XmlNode is stored rather than parsed values, so nothing inside a
                    ' report point element is checked here.
                    ReportPointsList.Add(reportPointNode)

                Next

            End If
        Next
        OtherConfiguration.Instance.SetGeneralReportPoints(ReportPointsList)
        ReportPointsList = New ArrayList

        ' ReportPointsList is reset before this pass. Without a coInjectReportPoints element,
        ' an empty list is stored as the co-inject list.
        For Each ReportPointsNode In section
            If ReportPointsNode.Name.Equals("coInjectReportPoints") Then
                ReportPointsList = New ArrayList
                For Each reportPointNode In ReportPointsNode
                    If reportPointNode.NodeType = XmlNodeType.Comment Then Continue For
                    ReportPointsList.Add(reportPointNode)

                Next

            End If
        Next
        OtherConfiguration.Instance.SetCoInjectReportPoints(ReportPointsList)
        ReportPointsList = New ArrayList

        For Each ReportPointsNode In section
            ' Uses the same scan as for coInjectReportPoints. Without a mixInjectReportPoints
            ' element, the empty list created just above is stored.
            If ReportPointsNode.Name.Equals("mixInjectReportPoints") Then
                ReportPointsList = New ArrayList
                For Each reportPointNode In ReportPointsNode
                    If reportPointNode.NodeType = XmlNodeType.Comment Then Continue For
                    ReportPointsList.Add(reportPointNode)

                Next

            End If
        Next
        OtherConfiguration.Instance.SetMixInjectReportPoints(ReportPointsList)

    End Sub

    Private Sub ReadPredefinedColumns(ByVal section As XmlNode)
        Dim predefinedColumnsNode As XmlNode
        Dim columNode As XmlNode
        ' Left as Nothing when the section has no predefinedColumns element, and in that case
        ' Nothing is stored as the column list.
        Dim columnList As KeyValueList = Nothing
        Dim key As String
        Dim value As String

        For Each predefinedColumnsNode In section
            If predefinedColumnsNode.Name.Equals("predefinedColumns") Then
                columnList = New KeyValueList
                For Each columNode In predefinedColumnsNode
                    If columNode.NodeType = XmlNodeType.Comment Then Continue For
                    key = columNode.Attributes("key").Value
                    ' Unlike constraints and settings, the value comes from the name attribute.
                    ' The key identifies the column kind, and the name is the heading that
                    ' LoadPredefinedColumns and IsIncludedInPredefinedColumns compare column names
                    ' against.
                    value = columNode.Attributes("name").Value
                    columnList.Add(key, value)
                Next

            End If
        Next

        OtherConfiguration.Instance.SetPredefinedColumns(columnList)

    End Sub

End Class
