''' <summary>A named stream of application data kept in a result file.</summary>
Public Class AppDataStreamItemBase
    Protected _name As String
    Protected _stream As String = ""

    Public Sub New(ByVal streamName As String)
        _name = streamName
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property StreamData() As String
        Get
            Return _stream
        End Get
    End Property
End Class

Public Class AppDataStreamItemCollectionBase
    Inherits ItemCollectionBase

    ''' <summary>
    ''' This is the base class's OrderedDictionary under a typed name, so entries keep the order in
    ''' which they were added.
    ''' </summary>
    Protected ReadOnly Property _appDataStreams() As OrderedDictionary
        Get
            Return _items
        End Get
    End Property

    Protected Overloads Sub Add(ByVal stream As AppDataStreamItemBase)
        ' The stream's name is its key, so Item(name) and ContainsKey(name) find it only under
        ' that exact name.
        MyBase.Add(stream.Name, stream)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal streamName As String) As AppDataStreamItemBase
        Get
            Return CType(MyBase.Item(streamName), AppDataStreamItemBase)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal stream As AppDataStreams) As AppDataStreamItemBase
        Get
            ' The enum overload converts the member to its name, so AppDataStreams.Method looks up
            ' the key "Method".
            Return Item(stream.ToString())
        End Get
    End Property

    Public Overloads Function ContainsKey(ByVal stream As AppDataStreams) As Boolean
        Return ContainsKey(stream.ToString())
    End Function
End Class

''' <summary>A key and value pair of the run's environment.</summary>
Public Class EnvironmentVariableItemBase
    Protected _key As String
    Protected _value As String = ""

    Public Sub New(ByVal key As String)
        _key = key
    End Sub

    Public Sub New(ByVal key As String, ByVal value As String)
        _key = key
        _value = value
    End Sub

    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
End Class

Public Class EnvironmentVariableItemCollectionBase
    Inherits ItemCollectionBase

    Protected ReadOnly Property _environmentVariables() As OrderedDictionary
        Get
            Return _items
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal key As String) As EnvironmentVariableItemBase
        Get
            Return CType(MyBase.Item(key), EnvironmentVariableItemBase)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal key As EnvironmentVariableKeys) As EnvironmentVariableItemBase
        Get
            Return Item(key.ToString())
        End Get
    End Property

    Public Overloads Function ContainsKey(ByVal key As EnvironmentVariableKeys) As Boolean
        Return ContainsKey(key.ToString())
    End Function

    ''' <summary>The value of a variable, or "" when the variable is not set.</summary>
    Public Function Value(ByVal key As String) As String
        ' A missing variable yields "" instead of an exception, so callers cannot tell an unset
        ' variable from one set to "".
        If Not ContainsKey(key) Then Return ""
        Return Item(key).Value
    End Function

    Public Function Value(ByVal key As EnvironmentVariableKeys) As String
        Return Value(key.ToString())
    End Function
End Class

''' <summary>A tag of the result file.</summary>
Public Class FileTagItemBase
    Protected _value As String

    Public Sub New(ByVal value As String)
        _value = value
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
End Class

Public Class FileTagItemCollectionBase
    Implements IEnumerable

    ''' <summary>
    ''' An ArrayList keeps tags in the order they were added, allows duplicates, and is read by
    ''' position only.
    ''' </summary>
    Protected _fileTags As New ArrayList

    Public Sub Add(ByVal fileTag As FileTagItemBase)
        _fileTags.Add(fileTag)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As FileTagItemBase
        Get
            ' An index outside 0 to Count - 1 makes ArrayList throw ArgumentOutOfRangeException.
            Return CType(_fileTags(index), FileTagItemBase)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _fileTags.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _fileTags.GetEnumerator()
    End Function
End Class

''' <summary>A keyword (name and value) of a curve; system keywords are set by the software.</summary>
Public Class KeywordItemBase
    ''' <summary>
    ''' Keeps a reference back to the owning curve; neither constructor checks it for Nothing.
    ''' </summary>
    Protected _curve As CurveItemBase
    Protected _key As String = ""
    Protected _value As String = ""
    Protected _isSystemKeyword As Boolean

    Public Sub New(ByVal curve As CurveItemBase)
        _curve = curve
    End Sub

    Public Sub New(ByVal curve As CurveItemBase, ByVal key As String, ByVal value As String, ByVal isSystemKeyword As Boolean)
        _curve = curve
        _key = key
        _value = value
        _isSystemKeyword = isSystemKeyword
    End Sub

    Public ReadOnly Property Curve() As CurveItemBase
        Get
            Return _curve
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property IsSystemKeyword() As Boolean
        Get
            Return _isSystemKeyword
        End Get
    End Property

    Protected Sub SetValue(ByVal newValue As String)
        _value = newValue
    End Sub

    Protected Sub SetIsSystemKeyword(ByVal isSystemKeyword As Boolean)
        _isSystemKeyword = isSystemKeyword
    End Sub

    ''' <summary>The keyword as one "key=value" line of the curve's keyword stream.</summary>
    Public Function GetSaveStream() As String
        ' No escaping is done; key "Flowcell" with value "2" gives "Flowcell=2".
        Return _key & "=" & _value
    End Function
End Class

Public Class KeywordItemCollectionBase
    Inherits ItemCollectionBase

    Protected ReadOnly Property _keywords() As OrderedDictionary
        Get
            Return _items
        End Get
    End Property

    Protected Overloads Sub Add(ByVal keyword As KeywordItemBase)
        ' The keyword's Key becomes the dictionary key, and CurveItemBase and DataManagerBase look
        ' keywords up by it.
        MyBase.Add(keyword.Key, keyword)
    End Sub
End Class

''' <summary>What a report point calculation gives.</summary>
Public Structure ReportPointData
    Public AbsoluteResponse As Double
    Public RelativeResponse As Double
    Public SD As Double
    Public Slope As Double
    ''' <summary>Standard deviation of the points from the regression line.</summary>
    Public LRSD As Double
    ''' <summary>
    ''' IsValid is set whenever at least one sample or an interpolated value was found;
    ''' IsRelativeResponseValid needs that as well as a baseline passed in by the caller.
    ''' </summary>
    Public IsValid As Boolean
    Public IsRelativeResponseValid As Boolean
End Structure

''' <summary>Centre, left and right points of a report point marker.</summary>
Public Structure ThreePointPlotValues
    Public x As Double
    Public y As Double
    Public xLeft As Double
    Public yLeft As Double
    Public xRight As Double
    Public yRight As Double
End Structure

''' <summary>
''' A report point: the mean response of a curve over a window centred on a time. A baseline
''' point gives the reference for the relative responses of the points after it.
''' </summary>
Public Class ReportPointItemBase
    Protected _name As String = ""
    Protected _time As Double
    Protected _window As Double
    Protected _isBaseline As Boolean
    Protected _curve As CurveItemBase
    ''' <summary>
    ''' Until CalculateReportPoint runs, every result property reads zero and both validity flags
    ''' read False.
    ''' </summary>
    Protected _calculatedData As ReportPointData

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal time As Double, ByVal window As Double, ByVal baseline As Boolean, ByVal curve As CurveItemBase)
        _name = name
        _time = time
        _window = window
        _isBaseline = baseline
        _curve = curve
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Time() As Double
        Get
            Return _time
        End Get
    End Property

    Public ReadOnly Property Window() As Double
        Get
            Return _window
        End Get
    End Property

    Public ReadOnly Property IsBaseline() As Boolean
        Get
            Return _isBaseline
        End Get
    End Property

    Public ReadOnly Property Curve() As CurveItemBase
        Get
            Return _curve
        End Get
    End Property

    Public ReadOnly Property AbsoluteResponse() As Double
        Get
            Return _calculatedData.AbsoluteResponse
        End Get
    End Property

    Public ReadOnly Property RelativeResponse() As Double
        Get
            Return _calculatedData.RelativeResponse
        End Get
    End Property

    Public ReadOnly Property SD() As Double
        Get
            Return _calculatedData.SD
        End Get
    End Property

    Public ReadOnly Property Slope() As Double
        Get
            Return _calculatedData.Slope
        End Get
    End Property

    Public ReadOnly Property LRSD() As Double
        Get
            Return _calculatedData.LRSD
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _calculatedData.IsValid
        End Get
    End Property

    Public ReadOnly Property IsRelativeResponseValid() As Boolean
        Get
            Return _calculatedData.IsRelativeResponseValid
        End Get
    End Property

    Protected Sub SetName(ByVal newName As String)
        _name = newName
    End Sub

    Protected Sub SetTime(ByVal newTime As Double)
        _time = newTime
    End Sub

    Protected Sub SetWindow(ByVal newWindow As Double)
        _window = newWindow
    End Sub

    Protected Sub SetBaseline(ByVal newBaselineValue As Boolean)
        _isBaseline = newBaselineValue
    End Sub

    ''' <summary>
    ''' Averages the curve points within window/2 of the time (the value at the time itself when
    ''' no point lies there) and, with a baseline, the difference to it. False when the curve has
    ''' no data at the time.
    ''' </summary>
    Protected Friend Function CalculateReportPoint(ByVal isBaselineDefined As Boolean, ByVal baselineAbsoluteRepsonse As Double) As Boolean
        ' A fresh structure on each call clears the values of an earlier run, so a failed
        ' calculation leaves zeros and IsValid False.
        Dim result As New ReportPointData
        Dim curve As BDataCurve = _curve.BDataCurve
        Dim xs As New List(Of Double), ys As New List(Of Double)
        Dim x, y As Double
        For i As Integer = 0 To curve.NumberOfPoints - 1
            curve.GetPoint(i, x, y)
            ' The window is inclusive on both sides: time 100 with window 10 takes every point
            ' whose x lies in [95, 105].
            If Math.Abs(x - _time) <= _window / 2 Then
                xs.Add(x)
                ys.Add(y)
            End If
        Next
        ' The fallback is used only when no point lies in the window and InterpolateY returns 0,
        ' and the value at the time then becomes the single sample.
        If xs.Count = 0 AndAlso curve.InterpolateY(_time, y) = 0 Then
            xs.Add(_time)
            ys.Add(y)
        End If
        If xs.Count > 0 Then
            Dim n As Integer = xs.Count
            Dim meanX As Double = xs.Average()
            ' The absolute response is the plain mean of the sampled y values; meanX is needed
            ' only for the regression sums.
            result.AbsoluteResponse = ys.Average()
            Dim sxx, sxy, syy As Double
            For i As Integer = 0 To n - 1
                ' The three sums are the centred sums of squares and products used for the
                ' least-squares slope and the residual spread.
                sxx += (xs(i) - meanX) ^ 2
                sxy += (xs(i) - meanX) * (ys(i) - result.AbsoluteResponse)
                syy += (ys(i) - result.AbsoluteResponse) ^ 2
            Next
            ' This is the sample standard deviation with n - 1, so a single sample leaves SD at 0.
            If n > 1 Then result.SD = Math.Sqrt(syy / (n - 1))
            ' With a single sample, or with all x equal, sxx is 0 and the slope stays 0.
            If sxx > 0 Then result.Slope = sxy / sxx
            ' The residual sum of squares syy - sxy²/sxx is divided by n - 2, and Max(0, …) keeps
            ' rounding from giving a negative root. For (0,1), (1,3), (2,5): sxx=2, sxy=4, syy=8,
            ' slope 2, residual 0, so LRSD is 0 and SD is 2.
            If n > 2 AndAlso sxx > 0 Then result.LRSD = Math.Sqrt(Math.Max(0, syy - sxy * sxy / sxx) / (n - 2))
            result.IsValid = True
            If isBaselineDefined Then
                ' This is the difference from the caller's baseline: an absolute response of 120
                ' against a baseline of 100 gives 20.
                result.RelativeResponse = result.AbsoluteResponse - baselineAbsoluteRepsonse
                result.IsRelativeResponseValid = True
            End If
        End If
        ' The result is stored even when it is invalid, so an earlier valid value never survives a
        ' failed recalculation.
        _calculatedData = result
        Return result.IsValid
    End Function

    ''' <summary>
    ''' The point for a chart marker: the mean at the time and the regression line at both ends
    ''' of the window.
    ''' </summary>
    Public Function GetTriPlotValues() As ThreePointPlotValues
        Dim p As New ThreePointPlotValues
        p.x = _time
        p.y = _calculatedData.AbsoluteResponse
        p.xLeft = _time - _window / 2
        ' The ends follow the slope over half the window: with mean 3, slope 2 and window 2, the
        ' left end is (time - 1, 1) and the right end is (time + 1, 5).
        p.yLeft = p.y - _calculatedData.Slope * _window / 2
        p.xRight = _time + _window / 2
        p.yRight = p.y + _calculatedData.Slope * _window / 2
        Return p
    End Function

    ''' <summary>The point as one "name TAB time TAB window TAB type" line (type 1 = baseline).</summary>
    Public Function GetSaveStream() As String
        ' The "R" format with the invariant culture writes doubles that parse back exactly, always
        ' with "." as the decimal mark; for example "Rp1", 100, 10 and a baseline give
        ' "Rp1⇥100⇥10⇥1".
        Return String.Join(ControlChars.Tab, New String() {_name, _time.ToString("R", CultureInfo.InvariantCulture), _window.ToString("R", CultureInfo.InvariantCulture), If(_isBaseline, "1", "0")})
    End Function
End Class

Public Class ReportPointItemCollectionBase
    Inherits ItemCollectionBase

    Protected Overloads Sub Add(ByVal reportPoint As ReportPointItemBase)
        ' The point's name is its key, so Remove by name finds the same entry.
        MyBase.Add(reportPoint.Name, reportPoint)
    End Sub

    Protected Overloads Sub Remove(ByVal reportPointName As String)
        MyBase.Remove(reportPointName)
    End Sub
End Class

''' <summary>
''' An area point: the area between a curve and the intercept level over xWidth from the time,
''' less the offset.
''' </summary>
Public Class AreaPointItemBase
    Protected _name As String
    Protected _time As Double
    Protected _intercept As Double
    Protected _xWidth As Double
    Protected _offset As Double
    Protected _curve As CurveItemBase
    Protected _area As Double
    Protected _isValid As Boolean

    Public Sub New(ByVal name As String, ByVal time As Double, ByVal intercept As Double, ByVal xWidth As Double, ByVal offset As Double, ByVal curve As CurveItemBase)
        _name = name
        _time = time
        _intercept = intercept
        _xWidth = xWidth
        _offset = offset
        _curve = curve
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Area() As Double
        Get
            Return _area
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
    End Property

    ''' <summary>Trapezoid area of (y - intercept) over the points in [time, time + xWidth]; False with fewer than two points.</summary>
    Protected Function CalculateAreaPoint() As Boolean
        Dim curve As BDataCurve = _curve.BDataCurve
        Dim x, y, lastX, lastY As Double
        Dim n As Integer
        ' Resetting here stops repeated calls from adding to an earlier area.
        _area = 0
        For i As Integer = 0 To curve.NumberOfPoints - 1
            curve.GetPoint(i, x, y)
            ' Only points with x in [time, time + xWidth], both ends included, take part, and each
            ' segment joins two such points in a row.
            If x >= _time AndAlso x <= _time + _xWidth Then
                ' Each segment adds its width times the mean height above the intercept: (0,2) and
                ' (1,4) with intercept 1 add 1 × (3 - 1) = 2.
                If n > 0 Then _area += (x - lastX) * ((y + lastY) / 2 - _intercept)
                lastX = x
                lastY = y
                n += 1
            End If
        Next
        ' The offset is subtracted after the sum, so with fewer than two points the area equals
        ' -offset.
        _area -= _offset
        ' At least two points in the range are needed to form a segment; with fewer, the area is
        ' kept but flagged invalid.
        _isValid = n > 1
        Return _isValid
    End Function
End Class

Public Class AreaPointItemCollectionBase
    Inherits ItemCollectionBase

    Protected Overloads Sub Add(ByVal areaPoint As AreaPointItemBase)
        MyBase.Add(areaPoint.Name, areaPoint)
    End Sub
End Class
