Imports Solrato.MethodRun.Util
Imports System.Xml
Imports System.Configuration
''' <summary>
''' Serves as a repository for the configuration data for this command.
''' </summary>
Public Class SolventCorrectionConfiguration


  ' The single instance that is used as the configuration section
  ' object. 
  Friend Shared ReadOnly Property Instance() As SolventCorrectionConfiguration
    Get
      ' Created on first use and never replaced, so every reader and setter shares this one object
      ' and a later Create overwrites its values.
      If _Instance Is Nothing Then
        _Instance = New SolventCorrectionConfiguration()
      End If
      Return _Instance
    End Get
  End Property

  Private Shared _Instance As SolventCorrectionConfiguration


#Region " Private Fields "

  ' Storage for the configuration data.

  Dim _solventCorrectionName As String

  Dim _ruleType As String

  ' Storage for the constraints.
  Private _constraints As KeyValueList

  ' Storage for the settings.
  Private _settings As KeyValueList

  Private _reportPoints As ArrayList

#End Region
  ''' <summary>
  ''' Command name which is expeced in the Ctor. of the command
  ''' </summary>
  ''' <value>Command name</value>
  Friend ReadOnly Property solventCorrectionName() As String
    Get
      Return _solventCorrectionName
    End Get
  End Property


  Friend ReadOnly Property ruleType() As String
    Get
      Return _ruleType
    End Get
  End Property

  ''' <summary>
  ''' Get the Settings list.
  ''' </summary>
  Friend ReadOnly Property Settings() As KeyValueList
    Get
      Return _settings
    End Get
  End Property

  Friend ReadOnly Property Constraints() As KeyValueList
    Get
      Return _constraints
    End Get
  End Property

  Friend ReadOnly Property ReportPoints() As ArrayList
    Get
      Return _reportPoints
    End Get
  End Property

  Friend Sub SetSolventCorrectionName(ByVal name As String)
    _solventCorrectionName = name
  End Sub

  Friend Sub SetRuleType(ByVal ruleTypeValue As String)

    _ruleType = ruleTypeValue
  End Sub
  ''' <summary>
  ''' Set the Setting list.
  ''' </summary>
  Friend Sub SetSettings(ByVal settingsList As KeyValueList)
    _settings = settingsList
  End Sub

  Friend Sub SetConstraints(ByVal constraintsList As KeyValueList)
    _constraints = constraintsList
  End Sub

  Friend Sub SetReportPoints(ByVal reportPointList As ArrayList)
    _reportPoints = reportPointList
  End Sub

End Class

Public Class SolventCorrectionConfigurationHandler
  Implements IConfigurationSectionHandler

  Function Create(ByVal parent As Object, ByVal configContext As Object, _
      ByVal section As XmlNode) As Object _
      Implements IConfigurationSectionHandler.Create

    ' Return the initialized configuration object, since the
    ' Singleton class has already done all the work.

    Return ReadConfiguration(section)

  End Function

  '****************************************************************************
  ' Method: ReadConfiguration
  ' Description: Reads information out of the XmlNode passed in,
  '              setting the appropriate properties in the SolventCorrection
  '              Configuration object.
  '****************************************************************************
  Private Function ReadConfiguration(ByVal section As XmlNode) As SolventCorrectionConfiguration

    ' Each reader stores straight into the shared instance, so a missing commandName or ruleType
    ' throws before constraints, settings or report points are replaced.
    ReadName(section)
    ReadRuleType(section)
    ReadConstraints(section)
    ReadSettings(section)
    ReadReportPoints(section)
    ' The shared instance is returned, not a new object.
    Return SolventCorrectionConfiguration.Instance

  End Function

  Private Sub ReadName(ByVal section As XmlNode)
    ' Read the name out of the config file and set it.

    Dim nameNode As XmlNode = section.SelectSingleNode("commandName")
    ' The commandName element is required, and it must carry a value attribute.
    If nameNode Is Nothing Then
      Throw New ConfigurationErrorsException("Command name does not exist.")
    End If

    Dim name As String = nameNode.Attributes("value").Value
    SolventCorrectionConfiguration.Instance.SetSolventCorrectionName(name)
  End Sub

  Private Sub ReadRuleType(ByVal section As XmlNode)

    Dim nameNode As XmlNode = section.SelectSingleNode("ruleType")
    ' The ruleType element is required, and it must carry a value attribute.
    If nameNode Is Nothing Then
      Throw New ConfigurationErrorsException("Command name does not exist.")
    End If

    Dim name As String = nameNode.Attributes("value").Value
    SolventCorrectionConfiguration.Instance.SetRuleType(name)
  End Sub

  Private Sub ReadConstraints(ByVal section As XmlNode)
    ' Read the constraints out of the config file and set it.

    Dim constraintsNode As XmlNode = section.SelectSingleNode("constraints")
    ' A fresh list on each read keeps entries from an earlier section out.
    Dim constraints As New KeyValueList
    Dim key As String
    Dim value As String

    Dim node As XmlNode
    ' The constraints element must exist, and each child other than a comment needs key and value attributes.
    For Each node In constraintsNode
      If node.NodeType <> XmlNodeType.Comment Then
        key = node.Attributes("key").Value
        value = node.Attributes("value").Value
        constraints.Add(key, value)
      End If
    Next
    SolventCorrectionConfiguration.Instance.SetConstraints(constraints)
  End Sub

  Private Sub ReadSettings(ByVal section As XmlNode)
    ' Read the settings out of the config file and set it.

    Dim settingsNode As XmlNode = section.SelectSingleNode("settings")
    ' A fresh list on each read keeps entries from an earlier section out.
    Dim settings As New KeyValueList
    Dim key As String
    Dim value As String

    Dim node As XmlNode
    ' The settings element must exist, and each child other than a comment needs key and value attributes.
    For Each node In settingsNode
      If node.NodeType <> XmlNodeType.Comment Then
        key = node.Attributes("key").Value
        value = node.Attributes("value").Value
        settings.Add(key, value)
      End If
    Next
    SolventCorrectionConfiguration.Instance.SetSettings(settings)
  End Sub

  Private Sub ReadReportPoints(ByVal section As XmlNode)

    Dim reportsNode As XmlNode
    Dim reportPointList As ArrayList = Nothing
    ' Every child of the section is scanned. If there are several reportPoints elements, only the
    ' last one's list is kept. If there are none, Nothing is stored.
    For Each reportsNode In section
      If reportsNode.Name.Equals("reportPoints") Then
        reportPointList = New ArrayList()

        Dim node As XmlNode
        For Each node In reportsNode
          ' Child nodes are stored as raw XmlNode objects and are not parsed here.
          reportPointList.Add(node)
        Next
      End If
    Next
    SolventCorrectionConfiguration.Instance.SetReportPoints(reportPointList)
  End Sub

End Class
