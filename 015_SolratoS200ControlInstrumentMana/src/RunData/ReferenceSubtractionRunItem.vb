' Groups the destination, source and reference curves of one reference subtraction, together with
' several public fields, and owns a MedianFiltSensorgram for outlier reduction. The filter is
' configured once from instrument settings. IsAffectedByUpdate tells whether a flow cell,
' optionally narrowed to a spot, matches the source or reference curve.
Imports Solrato.LogManagement
Imports System
Namespace RunData
Class ReferenceSubtractionRunItem

    Const MEDIAN_FILTER_SIZE_SETTING_NAME As String = "MedianFilterSize"
    Const MEDIAN_FILTER_LENGTH_SETTING_NAME As String = "MedianFilterLength"
    Const MEDIAN_FILTER_START_SETTING_NAME As String = "MedianFilterStartOffset"

    Public lInstrCrvId As Long
    Public hDestCrv As Integer
    Public hSrcCrv As Integer
    Public hRefCrv As Integer
    Public rcDestCrv, rcSrcCrv, rcRefCrv As CurveRunItem
    Public lPtInx As Integer
    Public lFlowEvInx As Long
    Public _reduceOutlier As MedianFiltSensorgram
    Public Sub New()
        _reduceOutlier = New MedianFiltSensorgram
        ' Each setting goes through CShort, which throws if the configured value cannot be
        ' converted, and FilterSize also rejects a negative size.
        _reduceOutlier.FilterSize = CShort(InstrumentManager.Instance.Configuration(MEDIAN_FILTER_SIZE_SETTING_NAME))
        _reduceOutlier.LengthToFilter = CShort(InstrumentManager.Instance.Configuration(MEDIAN_FILTER_LENGTH_SETTING_NAME))
        _reduceOutlier.StartOffsetFromEvent = CShort(InstrumentManager.Instance.Configuration(MEDIAN_FILTER_START_SETTING_NAME))
    End Sub

    ''' <summary>
    ''' Flow cell and spot must both match on the same curve, not one on each curve.
    ''' </summary>
    Public Function IsAffectedByUpdate(ByVal flowCell As String, ByVal spot As String) As Boolean
        Return (rcSrcCrv.Curve.FlowCell.Equals(flowCell) And rcSrcCrv.Curve.Spot.Equals(spot)) Or _
               (rcRefCrv.Curve.FlowCell.Equals(flowCell) And rcRefCrv.Curve.Spot.Equals(spot))
    End Function

    Public Function IsAffectedByUpdate(ByVal flowCell As String) As Boolean
        Return rcSrcCrv.Curve.FlowCell.Equals(flowCell) Or rcRefCrv.Curve.FlowCell.Equals(flowCell)
    End Function
End Class
End Namespace
