' Keeps the current flow, flowpath and detection mode in shared fields and reports changes to them
' through the StatusUpdated event of one lazily created instance. Events belong to instances, so
' the shared setters raise the event through Instance, and listeners must subscribe to
' CurrentStatus.Instance.
Option Explicit On 

Imports Solrato.S200.Control.ApplicationManagement

Public Class CurrentStatus
    Private Shared _lastInjectionVolume_st As Integer = 0
    Private Shared _flow_st As Integer
    Private Shared _flowpath_st As String
    Private Shared _detectionMode_st As String
    Private Shared _instance_st As CurrentStatus

    Public Shared ReadOnly Property Instance() As CurrentStatus
        Get
            ' The instance is created on first access and then reused for every notification.
            If _instance_st Is Nothing Then
                _instance_st = New CurrentStatus
            End If
            Return _instance_st
        End Get
    End Property

    Public Event StatusUpdated()

    Public Shared Property Flow() As Integer
        Get
            Return _flow_st
        End Get
        Set(ByVal Value As Integer)
            ' The event fires only when the value really changes, so assigning the same value
            ' again is silent.
            If _flow_st <> Value Then
                _flow_st = Value
                Instance.FireStatusUpdated()
            End If
        End Set
    End Property

    Public Shared Property Flowpath() As String
        Get
            Return _flowpath_st
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing between them raises
            ' no event.
            If _flowpath_st <> Value Then
                _flowpath_st = Value
                Instance.FireStatusUpdated()
            End If
        End Set
    End Property

    Public Shared Property DetectionMode() As String
        Get
            Return _detectionMode_st
        End Get
        Set(ByVal Value As String)
            If _detectionMode_st <> Value Then
                _detectionMode_st = Value
                Instance.FireStatusUpdated()
            End If
        End Set
    End Property

    Public Shared Property LastInjectionVolume() As Integer
        Get
            Return _lastInjectionVolume_st
        End Get
        Set(ByVal Value As Integer)
            ' This value is stored without comparison and never raises StatusUpdated.
            _lastInjectionVolume_st = Value
        End Set
    End Property

    Private Sub FireStatusUpdated()
        RaiseEvent StatusUpdated()
    End Sub

End Class
