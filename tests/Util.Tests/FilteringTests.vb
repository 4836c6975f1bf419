Imports Solrato.SignalProcessing.Filtering

Public Class FilteringTests

    ''' <summary>
    ''' A noisy plateau fed in chunks comes out with every sample once the tail is flushed, and smoother than it went in.
    ''' </summary>
    <Fact>
    Public Sub FilterCurveReturnsAllSamplesSmoothed()
        Dim filter As New SensorgramFilter()
        filter.DeltaX = 100
        filter.SetDelay(300)
        Dim curve As New FilterCurve(filter)
        Dim random As New Random(7)
        Dim raw(399) As Double
        For i = 0 To raw.Length - 1
            raw(i) = 1000 + (random.NextDouble() - 0.5) * 0.2
        Next
        Dim output As New List(Of Double)
        For chunk = 0 To 3
            Dim part(99) As Double
            Array.Copy(raw, chunk * 100, part, 0, 100)
            Dim quality As Integer() = Nothing
            Dim filtered = curve.FilterSensorgramData(part, quality, False)
            If filtered IsNot Nothing Then output.AddRange(filtered)
        Next
        Dim noQuality As Integer() = Nothing
        output.AddRange(curve.FilterSensorgramData(Nothing, noQuality, True))

        Assert.Equal(raw.Length, output.Count)
        Assert.True(Spread(output.Skip(50).Take(300)) < Spread(raw.Skip(50).Take(300)) / 2)
    End Sub

    ''' <summary>
    ''' The short filter factor for threshold estimation sets the estimation factor and leaves the short filter threshold as it was.
    ''' </summary>
    <Fact>
    Public Sub ShortFilterFactorForThresholdEstimationSetsTheEstimationFactor()
        Dim filter As New SensorgramFilter()
        filter.ShortFilterFactorForThresholdEstimation = 3
        Assert.Equal(3.0F, filter.GetConfigParameters()("ShortFilterThresholdFac"))
        Assert.Equal(1.0F, filter.GetConfigParameters()("ShortFilterLenThreshold"))
    End Sub

    ''' <summary>
    ''' The settings the run data's filter provider gives, length factor then threshold, both stay as set.
    ''' </summary>
    <Fact>
    Public Sub ShortFilterThresholdKeepsTheLengthFactor()
        Dim filter As New SensorgramFilter()
        filter.ShortFilterLengthFactor = 20
        filter.ShortFilterThreshold = 0.1F
        Assert.Equal(20.0F, filter.GetConfigParameters()("ShortFilterLenFac"))
        Assert.Equal(0.1F, filter.GetConfigParameters()("ShortFilterLenThreshold"))
    End Sub

    Private Shared Function Spread(values As IEnumerable(Of Double)) As Double
        Dim mean = values.Average()
        Return System.Math.Sqrt(values.Sum(Function(v) (v - mean) * (v - mean)) / values.Count())
    End Function

End Class
