Imports System.Xml
Imports System.Collections 'for ArrayList

Imports Solrato.MethodRun.Util 'For KeyValueList

''' -----------------------------------------------------------------------------
''' <summary>This class implements the System.Config.IConfigurationSectionHandler class
''' to be used by the .Net Configuration system to read this custom configuration
'''	section.  This is a very simple way to read custom configuration information.
'''	</summary>
''' -----------------------------------------------------------------------------
Public Class CaptureConfigurationHandler
    Implements System.Configuration.IConfigurationSectionHandler

    ''' <summary>
    ''' Both parent and configContext are ignored. The result is always the shared
    ''' CaptureConfiguration.Instance, so calling Create again overwrites its values instead of
    ''' building a new object.
    ''' </summary>
    Public Function Create(ByVal parent As Object, _
     ByVal configContext As Object, _
     ByVal section As System.Xml.XmlNode) _
     As Object _
     Implements System.Configuration.IConfigurationSectionHandler.Create

        Return ReadConfiguration(section)

    End Function

    ''' <summary>
    ''' Each step writes straight into the shared instance, so if a later step throws, the values
    ''' set by earlier steps stay in place.
    ''' </summary>
    Private Function ReadConfiguration(ByVal section As XmlNode) As CaptureConfiguration

        'command name
        ReadCommandName(section)

        'rule type
        ReadRuleType(section)

        'read constraints
        ReadConstraints(section)

        'read settings
        ReadSettings(section)

        'read report points
        ReadReportPoints(section)

        Return CaptureConfiguration.Instance
    End Function

    Private Sub ReadCommandName(ByVal section As System.Xml.XmlNode)
        Dim commandNameNode As XmlNode = section.SelectSingleNode("commandName")
        If commandNameNode Is Nothing Then
            Throw New Configuration.ConfigurationErrorsException("Command name does not exist.")
        End If

        ' The commandName element must carry a value attribute, because .Value is read without a
        ' check.
        Dim commandName As String = commandNameNode.Attributes("value").Value

        'Set the command name
        CaptureConfiguration.Instance.SetCommandName(commandName)
    End Sub

    Private Sub ReadRuleType(ByVal section As System.Xml.XmlNode)
        Dim ruleTypeNode As XmlNode = section.SelectSingleNode("ruleType")
        If ruleTypeNode Is Nothing Then
            Throw New Configuration.ConfigurationErrorsException("Command rule type does not exist.")
        End If

        Dim ruleType As String = ruleTypeNode.Attributes("value").Value

        'Set the rule type
        CaptureConfiguration.Instance.SetRuleType(ruleType)
    End Sub

    Private Sub ReadConstraints(ByVal section As XmlNode)
        'get Constraints Node
        Dim constraintsNode As XmlNode = section.SelectSingleNode("constraints")

        'create constraints list
        Dim ConstraintsList As KeyValueList = New KeyValueList

        Dim key As String
        Dim value As String
        ' Every child node becomes an entry and must have key and value attributes. A missing
        ' constraints element fails here with an ordinary exception, not a
        ' ConfigurationErrorsException.
        For Each node As XmlNode In constraintsNode
            'get key attribute
            key = node.Attributes("key").Value
            'get value attribute
            value = node.Attributes("value").Value
            'add keyvalue pair
            ConstraintsList.Add(key, value)
        Next

        CaptureConfiguration.Instance.SetContraints(ConstraintsList)
    End Sub

    Private Sub ReadSettings(ByVal section As XmlNode)
        'get Settings Node
        Dim settingsNode As XmlNode = section.SelectSingleNode("settings")
        If settingsNode Is Nothing Then
            Throw New Configuration.ConfigurationErrorsException("Settings do not exist.")
        End If

        'create settings list
        Dim settingsList As KeyValueList = New KeyValueList

        Dim key As String
        Dim value As String
        For Each node As XmlNode In settingsNode
            If node.NodeType = XmlNodeType.Comment Then Continue For
            If node.Attributes Is Nothing OrElse node.Attributes("key") Is Nothing OrElse node.Attributes("value") Is Nothing Then
                Throw New Configuration.ConfigurationErrorsException("Each setting must have key and value attributes.")
            End If
            'get key attribute
            key = node.Attributes("key").Value
            'get value attribute
            value = node.Attributes("value").Value
            'add keyvalue pair
            settingsList.Add(key, value)
        Next

        CaptureConfiguration.Instance.SetSettings(settingsList)
    End Sub

    Private Sub ReadReportPoints(ByVal section As XmlNode)
        Dim reportPoint As XmlNode
        ' Stays Nothing when the section has no reportPoints element.
        Dim reportPointsList As ArrayList = Nothing
        For Each node As XmlNode In section
            If node.Name.Equals("reportPoints") Then
                'collect the report points
                reportPointsList = New ArrayList
                For Each reportPoint In node
                    ' The XmlNode itself is stored, not its attribute values.
                    reportPointsList.Add(reportPoint)
                Next
            End If
        Next

        'set the report points
        CaptureConfiguration.Instance.SetReportPoints(reportPointsList)
    End Sub


End Class
