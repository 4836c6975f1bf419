''' <summary>
''' Read-write values of one result report point: identity, timing, responses, statistics and
''' validity flags.
''' </summary>
Public Interface IResultReportPoint
    Property id() As String
    Property time() As Double
    Property window() As Double
    Property baseline() As Boolean
    Property absoluteResponse() As Double
    Property quality() As Boolean
    Property standardDeviation() As Double
    Property slope() As Double
    Property linearRegressionStandardDeviation() As Double
    Property relativeResponse() As Double
    Property isRelativeResponeValid() As Boolean
End Interface
