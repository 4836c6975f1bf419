' Holds the carry-over configuration: command name, rule type, constraint and setting lists, and
' report point nodes, all in one shared instance created on first use. The configuration handler
' fills it through the Set methods, and other code reads it through the read-only properties.
' Every value stays Nothing until its setter runs.
Imports Solrato.MethodRun.Util

''' <summary>
''' Singleton class to hold the carry-over configuration data.
''' </summary>
Public Class CarryOverConfiguration
#Region "Private ──────────────────────────────────────────────────────────────"

#Region "Static Members"
    ''' <summary>
    ''' Created on the first read of Instance, then returned to every later caller.
    ''' </summary>
    Private Shared _Instance As CarryOverConfiguration
#End Region

#Region "Variables"
    Private _carryOverName As String
    Private _ruleType As String
    Private _constraints As KeyValueList
    Private _settings As KeyValueList
    ''' <summary>
    ''' The handler fills this with the child XmlNodes of the last reportPoints element. It is
    ''' Nothing when the section has none.
    ''' </summary>
    Private _reportPoints As ArrayList
#End Region

#End Region 'Private
#Region "Internal ─────────────────────────────────────────────────────────────"

#Region "Static Members"
    Friend Shared ReadOnly Property Instance() As CarryOverConfiguration
        Get
            If _Instance Is Nothing Then
                _Instance = New CarryOverConfiguration
            End If
            Return _Instance
        End Get
    End Property
#End Region

#Region "Members"
    Friend ReadOnly Property carryOverName() As String
        Get
            Return _carryOverName
        End Get
    End Property
    Friend ReadOnly Property ruleType() As String
        Get
            Return _ruleType
        End Get
    End Property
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
    ''' <summary>
    ''' Returns the stored list itself, so changes made by a caller show up in the configuration.
    ''' </summary>
    Friend ReadOnly Property ReportPoints() As ArrayList
        Get
            Return _reportPoints
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Each setter replaces the whole value rather than merging into it.
    ''' </summary>
    Friend Sub SetCarryOverName(ByVal name As String)
        _carryOverName = name
    End Sub
    Friend Sub SetRuleType(ByVal ruleTypeValue As String)
        _ruleType = ruleTypeValue
    End Sub
    Friend Sub SetSettings(ByVal settingsList As KeyValueList)
        _settings = settingsList
    End Sub
    Friend Sub SetConstraints(ByVal constraintsList As KeyValueList)
        _constraints = constraintsList
    End Sub
    Friend Sub SetReportPoints(ByVal reportPointList As ArrayList)
        _reportPoints = reportPointList
    End Sub
#End Region

#End Region 'Internal
#Region "Constructors ─────────────────────────────────────────────────────────"
    ''' <summary>
    ''' A New instance made here is separate from the shared Instance and starts empty.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

End Class
