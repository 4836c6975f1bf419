' Reads a custom XML configuration section into one shared EnhancementConfiguration object. The
' configuration system calls Create with the section node, and ReadConfiguration runs five readers
' in a fixed order. Each reader reads one child element and stores the result on the shared
' Instance through a Friend setter. The object returned is that same Instance, so the value read
' from the section and the Instance property hold the same data. Command name and rule type are
' required; constraints and settings become key/value lists; report points are kept as raw XML
' nodes.
Imports System.Configuration
Imports System.Xml
Imports System.Collections
Imports Solrato.MethodRun.Util


Public Class EnhancementConfiguration
    Private Shared _Instance As EnhancementConfiguration
    Private _commandName As String
    Private _ruleType As String
    Private _constraints As KeyValueList
    Private _settings As KeyValueList
    Private _reportPoints As ArrayList

    ''' <summary>
    ''' Created on first access and returned unchanged afterwards. Each parse overwrites its fields,
    ''' so a second parse replaces the earlier values.
    ''' </summary>
    Friend Shared ReadOnly Property Instance() As EnhancementConfiguration
        Get
            If _Instance Is Nothing Then
                _Instance = New EnhancementConfiguration()
            End If
            Return _Instance
        End Get
    End Property

    Friend ReadOnly Property commandName() As String
        Get
            Return _commandName
        End Get
    End Property

    Friend ReadOnly Property ruleType() As String
        Get
            Return _ruleType
        End Get
    End Property

    Friend ReadOnly Property Constraints() As KeyValueList
        Get
            Return _constraints
        End Get
    End Property

    Friend ReadOnly Property Settings() As KeyValueList
        Get
            Return _settings
        End Get
    End Property

    Friend ReadOnly Property ReportPoints() As ArrayList
        Get
            Return _reportPoints
        End Get
    End Property


    ''' <summary>
    ''' Objects built with this constructor get no parsed values; only Instance is filled by the
    ''' handler.
    ''' </summary>
    Public Sub New()
    End Sub

    Friend Sub SetCommandName(ByVal name As String)
        _commandName = name
    End Sub


    Friend Sub SetRuleType(ByVal ruleTypeValue As String)
        _ruleType = ruleTypeValue
    End Sub

    Friend Sub SetConstraints(ByVal ConstraintsList As KeyValueList)
        _constraints = ConstraintsList
    End Sub

    Friend Sub SetSettings(ByVal settingsList As KeyValueList)
        _settings = settingsList
    End Sub

    Friend Sub SetReportPoints(ByVal reportPointsList As ArrayList)
        _reportPoints = reportPointsList
    End Sub
End Class


Public Class EnhancementConfigurationHandler : Implements IConfigurationSectionHandler
    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As System.Xml.XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
        ' The parent and configContext arguments are ignored; the result depends only on the
        ' section node.
        Return ReadConfiguration(section)
    End Function

    Private Function ReadConfiguration(ByVal section As System.Xml.XmlNode) As EnhancementConfiguration
        ' The required elements are read first, so a missing commandName or ruleType throws before
        ' any list is built. Values set before the throw stay on Instance.
        ReadCommandName(section)
        ReadRuleType(section)
        ReadConstraints(section)
        ReadSettings(section)
        ReadReportPoints(section)

        Return EnhancementConfiguration.Instance
    End Function

    Private Sub ReadCommandName(ByVal section As System.Xml.XmlNode)
        ' The relative name matches only a direct child element named commandName, not deeper
        ' descendants.
        Dim elem As System.Xml.XmlNode = section.SelectSingleNode("commandName")
        If elem Is Nothing Then
            Throw New ConfigurationErrorsException("Command name does not exist.")
        End If

        Dim name As String = elem.Attributes("value").Value
        EnhancementConfiguration.Instance.SetCommandName(name)
    End Sub

    Private Sub ReadRuleType(ByVal section As System.Xml.XmlNode)
        Dim elem As System.Xml.XmlNode = section.SelectSingleNode("ruleType")
        If elem Is Nothing Then
            Throw New ConfigurationErrorsException("Command rule type does not exist.")
        End If

        Dim ruleTypeValue As String = elem.Attributes("value").Value
        EnhancementConfiguration.Instance.SetRuleType(ruleTypeValue)
    End Sub

    Private Sub ReadConstraints(ByVal section As System.Xml.XmlNode)
        Dim elements As System.Xml.XmlNode = section.SelectSingleNode("constraints")
        Dim ConstraintsList As New KeyValueList()

        Dim key, value As String
        ' Enumerating a node walks its direct children in document order. Each child must carry
        ' both key and value attributes.
        For Each element As System.Xml.XmlNode In elements
            key = element.Attributes("key").Value
            value = element.Attributes("value").Value
            ConstraintsList.Add(key, value)
        Next

        EnhancementConfiguration.Instance.SetConstraints(ConstraintsList)
    End Sub

    Private Sub ReadSettings(ByVal section As System.Xml.XmlNode)
        Dim elements As System.Xml.XmlNode = section.SelectSingleNode("settings")
        Dim settingsList As New KeyValueList()

        Dim key, value As String
        For Each element As System.Xml.XmlNode In elements
            key = element.Attributes("key").Value
            value = element.Attributes("value").Value
            settingsList.Add(key, value)
        Next

        EnhancementConfiguration.Instance.SetSettings(settingsList)
    End Sub

    Private Sub ReadReportPoints(ByVal section As System.Xml.XmlNode)
        Dim reportPointsList As ArrayList = Nothing
        Dim node As System.Xml.XmlNode
        Dim subNode As System.Xml.XmlNode

        ' All direct children are scanned. Each reportPoints element starts a new list, so with
        ' two such elements of 2 and 3 children, only the 3 from the later one are kept. With
        ' none, Nothing is stored.
        For Each node In section
            If node.Name.Equals("reportPoints") Then
                reportPointsList = New ArrayList()
                For Each subNode In node
                    ' Every child node is stored as it stands, whatever its node type, and is left
                    ' for later code to interpret.
                    reportPointsList.Add(subNode)
                Next
            End If
        Next

        EnhancementConfiguration.Instance.SetReportPoints(reportPointsList)
    End Sub
End Class
