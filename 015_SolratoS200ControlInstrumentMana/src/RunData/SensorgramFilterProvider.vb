' Adapts the shared SensorgramFilter singleton, through one FilterCurve, to Single-valued
' sensorgram arrays. Input is widened to Double for filtering, and the result is narrowed back to
' Single. Initiate writes DeltaX, the delay and the noise-filter settings into the same shared
' instance the FilterCurve was built with, so any other code using that instance sees them too.
' FlushLastData asks the FilterCurve to flush and converts its result the same way.
#Region " Imports "

Imports Solrato.S200.SharedModules

#End Region

Namespace RunData

    Public Class SensorgramFilterProvider

#Region " Member Variables "
        Private _filterCurve As SignalProcessing.Filtering.FilterCurve
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Not public due to singleton
        ''' </summary>
        Friend Sub New()
            _filterCurve = New SignalProcessing.Filtering.FilterCurve(SignalProcessing.Filtering.SensorgramFilter.Instance)
        End Sub
#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Nothing as input, or Nothing from the filter, yields Nothing, so callers must check the
        ''' result. qualityValues is passed on by reference, so the filter can replace the caller's
        ''' array.
        ''' </summary>
        Public Function FilterSensorgramData(ByVal yValues As Single(), ByRef qualityValues As Integer(), ByVal sampleTime As Integer) As Single()
            If yValues Is Nothing Then
                Return Nothing
            End If
            Dim filteredData() As Double = _filterCurve.FilterSensorgramData(Array.ConvertAll(Of Single, Double)(yValues, AddressOf System.Convert.ToDouble), _
                                                                              qualityValues, False, sampleTime)
            If filteredData Is Nothing Then
                Return Nothing
            End If
            ' Narrowing back to Single drops the extra Double precision.
            Return Array.ConvertAll(Of Double, Single)(filteredData, AddressOf System.Convert.ToSingle)
        End Function

        Public Function FlushLastData(ByRef qualityValues As Integer(), ByVal sampleTime As Integer) As Single()
            ' Passes Nothing for two of the FilterCurve arguments, and returns Nothing when the
            ' filter does.
            Dim filteredData() As Double = _filterCurve.FlushLastData(qualityValues, Nothing, sampleTime, Nothing)
            If filteredData Is Nothing Then
                Return Nothing
            End If
            Return Array.ConvertAll(Of Double, Single)(filteredData, AddressOf System.Convert.ToSingle)
        End Function

        ''' <summary>
        ''' The settings go to the shared singleton rather than to this object, so they apply to
        ''' later filtering by any user of SensorgramFilter.Instance.
        ''' </summary>
        Public Sub Initiate(ByVal deltaX As Integer, ByVal delay As Short)
            SignalProcessing.Filtering.SensorgramFilter.Instance.DeltaX = deltaX
            SignalProcessing.Filtering.SensorgramFilter.Instance.SetDelay(delay)
            SignalProcessing.Filtering.SensorgramFilter.Instance.FastSlopeThreshold = SensorgramNoiseFilterSettings.FastSlopeThreshold
            SignalProcessing.Filtering.SensorgramFilter.Instance.SlowSlopeThreshold = SensorgramNoiseFilterSettings.SlowSlopeThreshold
            SignalProcessing.Filtering.SensorgramFilter.Instance.FastHalfSize = SensorgramNoiseFilterSettings.FastHalfWSize
            SignalProcessing.Filtering.SensorgramFilter.Instance.ShortFilterHalfSize = SensorgramNoiseFilterSettings.ShortFilterHalfSize
            SignalProcessing.Filtering.SensorgramFilter.Instance.ShortFilterLengthFactor = SensorgramNoiseFilterSettings.ShortFilterLenghtFactor
            SignalProcessing.Filtering.SensorgramFilter.Instance.ShortFilterThreshold = SensorgramNoiseFilterSettings.ShortFilterThreshold
            SignalProcessing.Filtering.SensorgramFilter.Instance.SlowFilterRate = SensorgramNoiseFilterSettings.SlowFilterRate
            SignalProcessing.Filtering.SensorgramFilter.Instance.FastFilterRate = SensorgramNoiseFilterSettings.FastFilterRate

        End Sub
#End Region

    End Class

End Namespace
