' Plain value structure grouping a curve's settings: spot, flow cell, class and type, axis labels
' and units, sampling, offsets, length limits, color and visibility. It has no behavior of its
' own.
Imports Solrato.Data.DataManagementBase

Public Structure CurveProperties
    Public Spot As String
    Public FlowCell As String
    Public DiodeRow As Integer
    Public CurveClass As BDataCurveClass
    Public CurveType As BDataCurveType
    Public WindowId As Integer
    Public CurveName As String
    Public xAxisLabel, yAxisLabel As String
    Public xAxisUnit, yAxisUnit As String
    Public DeltaX As Integer
    Public SamplingRate As Integer
    Public xOffset As Integer
    Public MeanCalculation As Integer
    Public MaxCurveLength As Integer
    Public MaxQShifts As Integer
    Public QualityDataAvailable As Boolean
    Public rgbColor As Integer
    Public Hidden As Boolean
End Structure
