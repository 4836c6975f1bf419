Imports System.Configuration
Imports System.Xml
Imports Solrato.MethodRun.Util

''' <summary>
''' User configuration handler that contains all configuration information for CarryOver.
''' </summary>
Public Class CarryOverConfigurationHandler
    Implements IConfigurationSectionHandler
#Region "Shared ───────────────────────────────────────────────────────────────"

#End Region

#Region "Friend ──────────────────────────────────────────────────────────────"

#End Region

#Region "Private ──────────────────────────────────────────────────────────────"

    ''' <summary>
    ''' Read configuration file data and store in instance of CarryOverConfiguration.
    ''' </summary>
    ''' <param name="section">Configuration xml data.</param>
    ''' <returns>Instance of CarryOverConfiguration with configuration data loaded.</returns>
    Private Function ReadConfiguration(ByVal section As XmlNode) As CarryOverConfiguration
        ' Each step writes straight into the shared instance. If a later step throws, the
        ' values set by earlier steps stay in place.
        ReadName(section)
        ReadRuleType(section)
        ReadConstraints(section)
        ReadSettings(section)
        ReadReportPoints(section)
        ' Repeated Create calls hand back the same object, holding whatever was read last.
        Return CarryOverConfiguration.Instance
    End Function

    Private Sub ReadName(ByVal section As XmlNode)
        ' The element is required, and loading stops with ConfigurationErrorsException when it
        ' is absent. If the value attribute is absent, Attributes.Item returns Nothing and
        ' reading Value throws NullReferenceException.
        Dim node As XmlNode = section.SelectSingleNode("commandName")
        If node Is Nothing Then
            Throw New ConfigurationErrorsException("Command name does not exist.")
        End If
        Dim name As String = node.Attributes("value").Value
        CarryOverConfiguration.Instance.SetCarryOverName(name)
    End Sub

    Private Sub ReadRuleType(ByVal section As XmlNode)
        Dim node As XmlNode = section.SelectSingleNode("ruleType")
        If node Is Nothing Then
            Throw New ConfigurationErrorsException("Command name does not exist.")
        End If
        Dim ruleTypeValue As String = node.Attributes("value").Value
        CarryOverConfiguration.Instance.SetRuleType(ruleTypeValue)
    End Sub

    ''' <summary>
    ''' Read constraints from configuration file and store in instance of CarryOverConfiguration.
    ''' </summary>
    ''' <param name="section">Node from configuration file where list of constraints are.</param>
    Private Sub ReadConstraints(ByVal section As XmlNode)
        Dim constraintsNode As XmlNode = section.SelectSingleNode("constraints")
        Dim constraints As New KeyValueList
        Dim key As String
        Dim value As String
        ' Every child node must carry both key and value attributes. Pairs are added in
        ' document order.
        For Each keyValuePair As XmlNode In constraintsNode
            key = keyValuePair.Attributes("key").Value
            value = keyValuePair.Attributes("value").Value
            constraints.Add(key, value)
        Next
        CarryOverConfiguration.Instance.SetConstraints(constraints)
    End Sub

    ''' <summary>
    ''' Read settings from configuration file and store in instance of CarryOverConfiguration.
    ''' </summary>
    ''' <param name="section">Node from configuration file where list of settings is.</param>
    Private Sub ReadSettings(ByVal section As XmlNode)
        Dim settingsNode As XmlNode = section.SelectSingleNode("settings")
        Dim settings As New KeyValueList
        Dim key As String
        Dim value As String
        For Each keyValuePair As XmlNode In settingsNode
            key = keyValuePair.Attributes("key").Value
            value = keyValuePair.Attributes("value").Value
            settings.Add(key, value)
        Next
        CarryOverConfiguration.Instance.SetSettings(settings)
    End Sub

    Private Sub ReadReportPoints(ByVal section As XmlNode)
        Dim reportPointsNode As XmlNode
        Dim reportPoint As XmlNode
        Dim reportList As ArrayList = Nothing
        ' Direct children are matched by name. Each match starts a fresh list, so with several
        ' reportPoints elements only the last one's points are kept. With none, Nothing is
        ' stored rather than an empty list.
        For Each reportPointsNode In section
            If reportPointsNode.Name.Equals("reportPoints") Then
                'were we given a ReportPoints section?
                reportList = New ArrayList()
                ' Child nodes are added as they are, unparsed and of any node type.
                ' Interpreting them is left to whoever reads ReportPoints.
                For Each reportPoint In reportPointsNode
                    'loop over each report point node
                    reportList.Add(reportPoint)
                Next
            End If
        Next
        CarryOverConfiguration.Instance.SetReportPoints(reportList)
    End Sub
#End Region
#Region "Public ──────────────────────────────────────────────────────────────"
    ''' <summary>
    ''' Implementation of IConfigurationSectionHandler
    ''' </summary>
    ''' <param name="parent">Ignored.</param>
    ''' <param name="configContext">Ignored.</param>
    ''' <param name="section">Configuration xml data. </param>
    ''' <returns>Instance of CarryOverConfiguration with configuration data loaded.</returns>
    Public Function Create( _
            ByVal parent As Object, _
            ByVal configContext As Object, _
            ByVal section As System.Xml.XmlNode _
            ) As Object Implements System.Configuration.IConfigurationSectionHandler.Create

        ' parent and configContext are not used, so nothing is inherited from a parent
        ' configuration level.
        Return ReadConfiguration(section)
    End Function
#End Region
End Class
