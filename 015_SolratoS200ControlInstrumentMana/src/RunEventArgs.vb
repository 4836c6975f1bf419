' Bundles what handlers need about a run: the DataManager holding its data, the number of cycles
' and the start time. All three values are set once by the public constructor and exposed
' read-only.
Imports Solrato.Data.ControlDataManagement

Public Class RunEventArgs

    ''' <summary>
    ''' Holds the DataManager reference that was passed in.
    ''' </summary>
    Private _data As DataManager
    Private _numberOfCycles As Integer
    Private _startTime As DateTime

    Public ReadOnly Property NumberOfCycles() As Integer
        Get
            Return _numberOfCycles
        End Get
    End Property

    Public ReadOnly Property DataManager() As DataManager
        Get
            Return _data
        End Get
    End Property

    Public ReadOnly Property StartTime() As DateTime
        Get
            Return _startTime
        End Get
    End Property

    Public Sub New(ByVal data As DataManager, ByVal numberOfCycles As Integer, ByVal startTime As DateTime)
        _data = data
        _numberOfCycles = numberOfCycles
        _startTime = startTime
    End Sub

End Class
