' Loads a custom configuration section's XML into one shared RegenerationConfiguration object. The
' .NET configuration system calls Create, which runs the readers in a fixed order. Each reader
' pulls one part of the section (command name, rule type, constraint lists, settings and report
' points) and stores it through a Friend setter on the lazily created shared instance. Create then
' returns that same instance, so code that reads the section and code that uses Instance see the
' same values.
Imports System.Xml
Imports System.Configuration
Imports Solrato.MethodRun.Util

Public Class RegenerationConfiguration
    ''' <summary>
    ''' Created on first access to Instance, and every reader in RegenerationConfigurationHandler
    ''' writes into this one object.
    ''' </summary>
    Private Shared _Instance As RegenerationConfiguration

    Friend Shared ReadOnly Property Instance() As RegenerationConfiguration
        Get
            If _Instance Is Nothing Then
                _Instance = New RegenerationConfiguration
            End If
            Return _Instance
        End Get
    End Property

    Public Sub New()

    End Sub

    Private _regenerationName As String
    Friend ReadOnly Property regenerationName() As String
        Get
            Return _regenerationName
        End Get
    End Property

    Private _ruleType As String

    Friend ReadOnly Property ruleType() As String
        Get
            Return _ruleType
        End Get
    End Property

    ''' <summary>
    ''' Set only when a "constraints" element has the key "NoHighViscosity", and otherwise stays
    ''' Nothing.
    ''' </summary>
    Private _constraintsNoHighViscosity As KeyValueList
    Friend ReadOnly Property ConstraintsNoHighViscosity() As KeyValueList
        Get
            Return _constraintsNoHighViscosity
        End Get
    End Property

    ''' <summary>
    ''' Set only when a "constraints" element has the key "UseHighViscosity", and otherwise stays
    ''' Nothing.
    ''' </summary>
    Private _constraintsUseHighViscosity As KeyValueList
    Friend ReadOnly Property ConstraintsUseHighViscosity() As KeyValueList
        Get
            Return _constraintsUseHighViscosity
        End Get
    End Property

    Private _settings As KeyValueList
    Friend ReadOnly Property Settings() As KeyValueList
        Get
            Return _settings
        End Get
    End Property

    ''' <summary>
    ''' Holds the raw XmlNode children of "reportPoints" rather than parsed values, so each consumer
    ''' reads their attributes itself.
    ''' </summary>
    Private _reportPoints As System.Collections.ArrayList
    Friend ReadOnly Property ReportPoints() As System.Collections.ArrayList
        Get
            Return _reportPoints
        End Get

    End Property

    Friend Sub SetRegenerationName(ByVal name As String)
        _regenerationName = name
    End Sub

    Friend Sub SetRuleType(ByVal ruleTypeValue As String)
        _ruleType = ruleTypeValue
    End Sub

    Friend Sub SetContraintsNoHighViscosity(ByVal ConstraintsList As KeyValueList)
        _constraintsNoHighViscosity = ConstraintsList
    End Sub

    Friend Sub SetContraintsUseHighViscosity(ByVal ConstraintsList As KeyValueList)
        _constraintsUseHighViscosity = ConstraintsList
    End Sub

    Friend Sub SetSettings(ByVal settingsList As KeyValueList)
        _settings = settingsList
    End Sub
    Friend Sub SetReportPoints(ByVal reportPointsList As System.Collections.ArrayList)
        _reportPoints = reportPointsList
    End Sub

End Class

Public Class RegenerationConfigurationHandler
    Implements System.Configuration.IConfigurationSectionHandler

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parent and configContext arguments are ignored, and the returned object is the shared
    ''' instance, not a new copy.
    ''' </summary>
    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As System.Xml.XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
        Create = ReadConfiguration(section)
    End Function

    ''' <summary>
    ''' The command name and the rule type are read first, and each throws
    ''' ConfigurationErrorsException when its element is absent, so the later readers never run in
    ''' that case.
    ''' </summary>
    Private Function ReadConfiguration(ByVal section As System.Xml.XmlNode) As RegenerationConfiguration
        ReadSampleName(section)
        ReadRuleType(section)
        ReadConstraints(section)
        ReadSettings(section)
        ReadReportPoints(section)


        Return RegenerationConfiguration.Instance
    End Function

    Private Sub ReadSampleName(ByVal section As XmlNode)

        ' A relative name finds the first direct child element called "commandName", and that
        ' element must carry a "value" attribute.
        Dim sampleNameNode As XmlNode = section.SelectSingleNode("commandName")
        If sampleNameNode Is Nothing Then Throw New ConfigurationErrorsException("Command name does not exist.")

        Dim value As String = sampleNameNode.Attributes("value").Value
        RegenerationConfiguration.Instance.SetRegenerationName(value)

    End Sub

    Private Sub ReadRuleType(ByVal section As XmlNode)

        Dim ruleTypeNode As XmlNode = section.SelectSingleNode("ruleType")
        If ruleTypeNode Is Nothing Then Throw New ConfigurationErrorsException("Command name does not exist.")

        Dim value As String = ruleTypeNode.Attributes("value").Value
        RegenerationConfiguration.Instance.SetRuleType(value)

    End Sub

    Private Sub ReadConstraints(ByVal section As XmlNode)


        Dim constraintsNode As XmlNode = section.SelectSingleNode("constraints")
        Dim constraints As KeyValueList = New KeyValueList
        Dim key, value As String
        If constraintsNode IsNot Nothing Then
            For Each cNode As XmlNode In constraintsNode
                ' Only comments are skipped, so every other child node must carry "key" and
                ' "value" attributes.
                If cNode.NodeType = XmlNodeType.Comment Then Continue For
                key = cNode.Attributes("key").Value
                value = cNode.Attributes("value").Value
                constraints.Add(key, value)
            Next
        End If

        ' The loop variable reuses constraintsNode and walks every direct child of the section.
        ' Each "constraints" element gets its own fresh list, which is then routed by the
        ' element's "key" attribute. For example, two elements keyed "NoHighViscosity" and
        ' "UseHighViscosity" fill both properties. A repeated key overwrites the earlier list, and
        ' any other key is read and then discarded.
        For Each constraintsNode In section
            If (constraintsNode.Name.Equals("constraints")) Then
                constraints = New KeyValueList
                For Each cBiasNode As XmlNode In constraintsNode
                    If cBiasNode.NodeType = XmlNodeType.Comment Then Continue For
                    key = cBiasNode.Attributes("key").Value
                    value = cBiasNode.Attributes("value").Value
                    constraints.Add(key, value)
                Next
                ' Every "constraints" element must carry a "key" attribute. String.Equals compares
                ' ordinally, so "nohighviscosity" matches neither branch.
                If (constraintsNode.Attributes("key").Value.Equals("NoHighViscosity")) Then
                    RegenerationConfiguration.Instance.SetContraintsNoHighViscosity(constraints)
                ElseIf (constraintsNode.Attributes("key").Value.Equals("UseHighViscosity")) Then
                    RegenerationConfiguration.Instance.SetContraintsUseHighViscosity(constraints)
                End If
            End If
        Next
    End Sub


    Private Sub ReadSettings(ByVal section As XmlNode)


        Dim settingsNode As XmlNode = section.SelectSingleNode("settings")
        Dim settings As KeyValueList = New KeyValueList
        Dim key, value As String
        ' Every child of "settings" but a comment must carry "key" and "value" attributes, or
        ' the read fails.
        For Each cNode As XmlNode In settingsNode
            If cNode.NodeType = XmlNodeType.Comment Then Continue For
            key = cNode.Attributes("key").Value
            value = cNode.Attributes("value").Value
            settings.Add(key, value)
        Next

        ' This replaces any list stored by an earlier read of the section.
        RegenerationConfiguration.Instance.SetSettings(settings)
    End Sub

    Private Sub ReadReportPoints(ByVal section As XmlNode)
        ' The list stays Nothing when the section has no "reportPoints" element. When there are
        ' several, each match starts a new list, so only the last element's children are stored.
        Dim reportPointsList As ArrayList = Nothing
        For Each cNode As XmlNode In section
            If (cNode.Name.Equals("reportPoints")) Then
                reportPointsList = New ArrayList
                For Each cbNode As XmlNode In cNode
                    If cbNode.NodeType = XmlNodeType.Comment Then Continue For

                    ' The node itself is stored, with no check of its name or attributes.
                    reportPointsList.Add(cbNode)

                Next

            End If
        Next

        RegenerationConfiguration.Instance.SetReportPoints(reportPointsList)
    End Sub

End Class
