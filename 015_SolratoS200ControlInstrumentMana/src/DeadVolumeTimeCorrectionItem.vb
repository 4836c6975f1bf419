Imports Solrato.Exceptions
Imports System
Class DeadVolumeTimeCorrectionItem
    Private _time As Double
    Private _flow As Double
    Private _flowpath As String
    Public ReadOnly Property Time() As Double
        Get
            Return _time
        End Get
    End Property

    Public ReadOnly Property Flow() As Double
        Get
            Return _flow
        End Get
    End Property

    Public ReadOnly Property FlowPath() As String
        Get
            Return _flowpath
        End Get
    End Property

    Public Sub New(ByVal time As Double, ByVal flow As Double, ByVal flowPath As String)
        _time = time
        _flow = flow
        _flowpath = flowPath
    End Sub

    'the time correction for this dead volume item, ie the time to get the flow past the ifc+the flowcell volume
    Public Function GetTimeCorrection(ByVal flowcell As String) As Double
        ' Zero or negative flow returns 0 instead of dividing by it.
        If (_flow <= 0) Then Return 0.0 'Flow is not set yet
        ' Dead volume times 60 divided by flow. For example, volume 2 and flow 30 give 2 * 60 / 30
        ' = 4.
        Return (InstrumentManager.Instance.InstrumentConfiguration.IFC.GetIFCDeadVolume(_flowpath, flowcell) * 60.0 / _flow)
    End Function

End Class
