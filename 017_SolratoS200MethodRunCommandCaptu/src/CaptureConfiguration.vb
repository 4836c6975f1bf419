' Keeps the configuration for a capture command in one shared object: a command name, a rule type,
' two key-value lists and a list of report points. Setter methods fill the fields and read-only
' properties hand them back, so each value stays Nothing until its setter runs.
Imports Solrato.MethodRun.Util
Imports System.Collections

Public Class CaptureConfiguration

#Region "Member Variables"
    Private Shared _Instance As CaptureConfiguration

    Private _commandName As String
    Private _ruleType As String
    ''' <summary>
    ''' Like the other fields, stays Nothing until its setter is called.
    ''' </summary>
    Private _constraints As KeyValueList
    Private _settings As KeyValueList
    Private _reportPoints As ArrayList
#End Region

#Region "Properties"

    Friend Shared ReadOnly Property Instance() As CaptureConfiguration
        Get
            ' Created on first access only, so every later call returns the same object and its
            ' values.
            If _Instance Is Nothing Then
                _Instance = New CaptureConfiguration()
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
#End Region

#Region "Methods"
    Friend Sub SetCommandName(ByVal name As String)
        _commandName = name
    End Sub

    Friend Sub SetRuleType(ByVal ruleTypeValue As String)
        _ruleType = ruleTypeValue
    End Sub

    Friend Sub SetContraints(ByVal ConstraintsList As KeyValueList)
        _constraints = ConstraintsList
    End Sub

    Friend Sub SetSettings(ByVal settingsList As KeyValueList)
        _settings = settingsList
    End Sub

    ''' <summary>
    ''' Keeps the ArrayList reference itself, so later changes made to that list are seen through
    ''' ReportPoints.
    ''' </summary>
    Friend Sub SetReportPoints(ByVal reportPointsList As ArrayList)
        _reportPoints = reportPointsList
    End Sub
#End Region
End Class
