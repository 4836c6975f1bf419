' Filters a stream of equally spaced sensorgram samples. A sample is replaced by the median of its
' neighbours only when its time falls in a window around a registered event, and passes through
' unchanged otherwise. Samples are buffered in _data and _time, and _startIndex marks the next one
' to emit. Each scalar AddData call emits at most one sample, lagging the input by FilterSize
' samples so that the centred median window is complete. Events can be added at any time and are
' never removed. FlushLastData hands back the trailing unfiltered samples once, at the end of the
' stream.
Imports System
Imports System.Collections.Generic
Public Class MedianFiltSensorgram

    Public Sub New()
        _data = New List(Of Double)
        _time = New List(Of Double)
        _eventTimes = New List(Of Double)
        _startIndex = 0
    End Sub
    Private _lengthToFilter As Integer = 6
    Public Property LengthToFilter() As Integer
        Get
            Return _lengthToFilter
        End Get
        Set(ByVal value As Integer)
            _lengthToFilter = value
        End Set
    End Property
    Private _filterSize As Integer = 1
    Public Property FilterSize() As Integer
        Get
            Return _filterSize
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New ArgumentOutOfRangeException
            _filterSize = value
        End Set
    End Property
    Private _startIndex As Integer
    Private _startOffsetFromEvent As Integer = -2
    Public Property StartOffsetFromEvent() As Integer
        Get
            Return _startOffsetFromEvent
        End Get
        Set(ByVal value As Integer)
            _startOffsetFromEvent = value
        End Set
    End Property
    Private _eventTimes As List(Of Double)

    Public Sub AddEvents(ByVal events As List(Of Double))
        _eventTimes.AddRange(events)
    End Sub

    Public Sub AddEvent(ByVal eventTime As Double)
        _eventTimes.Add(eventTime)
    End Sub

    ''' <summary>
    ''' Feeds each time/value pair through the scalar AddData and keeps only the pairs it emits, so
    ''' the returned values and the replaced time list may be shorter than the input while the
    ''' filter fills. values must have at least as many items as time.
    ''' </summary>
    Public Function AddData(ByRef time As List(Of Double), ByVal values As List(Of Double)) As List(Of Double)
        Dim rvValues As New List(Of Double)
        Dim rvTimes As New List(Of Double)
        For i As Integer = 0 To time.Count - 1 'Loop the list and add each value
            Dim t As Double = time.Item(i)
            Dim v As Double = AddData(t, values.Item(i))
            If Not Double.IsNaN(t) And Not Double.IsNaN(v) Then
                rvTimes.Add(t)
                rvValues.Add(v)
            End If
        Next
        time = rvTimes
        Return rvValues
    End Function

    Private _data As List(Of Double)
    Private _time As List(Of Double)
    ''' <summary>
    ''' Add a value to be filtered
    ''' </summary>
    ''' <param name="time">In, expecting equi-distant time. Out, the time corresponding to the returned value</param>
    ''' <param name="value">First time, the value to be used to calculate the response, Second time the filtered value</param>
    ''' <returns>Filtered value</returns>
    Public Function AddData(ByRef time As Double, ByVal value As Double) As Double
        ' The buffers keep every sample for the whole run; nothing is ever removed from them.
        _data.Add(value)
        _time.Add(time)
        ' Counts samples added but not yet emitted, minus the FilterSize samples that must follow
        ' the centre of the window. With FilterSize 1, the first call gives 1-0-1 = 0 and returns
        ' NaN for both value and time, and the second gives 2-0-1 = 1 and emits sample 0.
        Dim remainingToProcess As Integer = _time.Count - _startIndex - _filterSize
        If remainingToProcess <= 0 Then
            time = Double.NaN
            Return Double.NaN
        End If
        ' The returned time is that of the emitted sample, not of the one just added.
        time = _time.Item(_startIndex)
        If _time.Count > 1 Then
            ' Sample spacing is taken from the first two samples only, so unequal spacing later in
            ' the stream shifts the event windows.
            Dim deltaTime As Double = _time.Item(1) - _time.Item(0)
            value = ProcessData(_startIndex, deltaTime)
        Else
            ' Reached only with a single buffered sample, which requires FilterSize 0.
            value = _data.Item(_startIndex)
        End If
        ' After the first emission, remainingToProcess stays 1 per call, so one sample is emitted
        ' and skipped past each time unless FilterSize is lowered mid-stream.
        _startIndex += remainingToProcess
        Return value
    End Function


    Private _flushed As Boolean = False
    ''' <summary>
    ''' Returns, once only, the samples AddData has not emitted: the last FilterSize raw values and
    ''' their times, unfiltered. If no more than FilterSize samples were added, nothing was emitted
    ''' and the internal lists themselves are returned. Later calls return an empty list and leave
    ''' time untouched.
    ''' </summary>
    Public Function FlushLastData(ByRef time As List(Of Double)) As List(Of Double)
        If _flushed Then Return New List(Of Double)
        _flushed = True
        If _filterSize < _time.Count Then
            time = _time.GetRange(_time.Count - _filterSize, _filterSize)
            Return _data.GetRange(_data.Count - _filterSize, _filterSize)
        End If
        time = _time
        Return _data
    End Function

#Region " Process "
    ''' <summary>
    ''' Process the data in _dataToFilter, and returns the filteredData
    ''' </summary>
    ''' <returns>A filtered value</returns>
    Private Function ProcessData(ByVal index As Integer, ByVal sampleTime As Double) As Double
        Dim i As Integer
        Dim medianFilterSize As Double = _filterSize
        ' Window lengths are converted from sample counts to time. With the defaults
        ' LengthToFilter 6 and StartOffsetFromEvent -2 and a 1 s spacing, an event at 10 s filters
        ' the samples timed 8 s to 14 s inclusive.
        Dim medianFilterLen As Double = _lengthToFilter * sampleTime
        Dim measureStart As Double = _startOffsetFromEvent * sampleTime
        Dim deltaTime As Double = _time.Item(index)
        Dim lastTime As Double = _time.Item(_time.Count - 1)
        ' Events are checked in the order they were added, and the first window that contains the
        ' sample decides the result.
        For Each eventTime As Double In _eventTimes
            If deltaTime >= eventTime + measureStart _
                    And deltaTime <= eventTime + measureStart + medianFilterLen Then
                i = index - _filterSize
                ' A sample within FilterSize of the start has no full left half-window and passes
                ' through raw. The right half is always complete because AddData holds FilterSize
                ' samples back.
                If i >= 0 Then   'Not the begining
                    ' Takes the median of the 2*FilterSize+1 samples centred on index. GetRange
                    ' copies them, so the sort inside Median leaves _data in its original order.
                    Return Median(_data.GetRange(i, _filterSize * 2 + 1))
                End If
                Return _data.Item(index)
            End If
        Next
        Return _data.Item(index)
    End Function

    ''' <summary>
    ''' Sorts the given list in place. An even count averages the two middle values, so {1,2,4,9}
    ''' gives 3, and an empty list gives 0.
    ''' </summary>
    Private Shared Function Median(ByVal values As List(Of Double)) As Double
        Dim ln As Integer = values.Count
        If ln = 0 Then Return 0
        values.Sort()
        If ln Mod 2 = 0 Then
            Return (values.Item(CInt(ln / 2) - 1) + values.Item(CInt(ln / 2))) / 2
        Else
            Return values.Item(CInt(System.Math.Floor(ln / 2)))
        End If
    End Function
#End Region
End Class
