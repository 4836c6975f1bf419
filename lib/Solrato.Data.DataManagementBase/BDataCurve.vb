''' <summary>
''' A data curve held by the result-file engine (Bdata2): its points live in the engine under
''' BDataCurveHandle; name and presentation are kept here and saved with the points.
''' </summary>
Public Class BDataCurve
    Implements IDisposable, ICloneable

    ''' <summary>
    ''' Names of the two streams that Save writes into a curve storage and LoadStream reads back for
    ''' Open. Both sides must use the same names, or saved curves cannot be opened.
    ''' </summary>
    Private Const STREAM_ATTRIBUTES As String = ChrW(3) & "Attributes"
    Private Const STREAM_DATA As String = ChrW(3) & "Data"

    ''' <summary>
    ''' Engine handle of the curve's points. Every constructor and Clone create a new one, Dispose
    ''' sets it to 0, and every point access goes through it.
    ''' </summary>
    Private _handle As Integer
    Private _curveType As BDataCurveType = BDataCurveType.ResultType
    Private _curveClass As BDataCurveClass = BDataCurveClass.Sensorgram
    Private _hidden As Boolean
    Private _xLabel As String = ""
    Private _xUnit As String = ""
    Private _yLabel As String = ""
    Private _yUnit As String = ""
    ''' <summary>
    ''' -1 means no colour has been chosen; CurveColor then gives black.
    ''' </summary>
    Private _color As Integer = -1
    Private _lineStyle As Integer
    Private _displayOverlay As Boolean
    ''' <summary>
    ''' Kept in seconds, because SetDataSampleProperties divides its millisecond arguments by 1000.
    ''' Save and Open write and read these scaled values.
    ''' </summary>
    Private _xOffset As Double
    Private _deltaX As Double
    ''' <summary>
    ''' Save does not write this table, and Clone gives the copy a new empty one.
    ''' </summary>
    Private _timeCorrection As New TimeCorrectionTable

    ''' <summary>
    ''' Every constructor chains here, so each curve owns its own engine curve, which Dispose must
    ''' release.
    ''' </summary>
    Public Sub New()
        _handle = dCrvCreate()
    End Sub

    ''' <summary>
    ''' Type and class are set here and afterwards only by Open, which replaces them from the file.
    ''' </summary>
    Public Sub New(ByVal curveType As BDataCurveType, ByVal curveClass As BDataCurveClass, ByVal maxQShifts As Integer)
        Me.New()
        _curveType = curveType
        _curveClass = curveClass
    End Sub

    Public Sub New(ByVal curveType As BDataCurveType, ByVal curveClass As BDataCurveClass, ByVal dataType As BDataCurveDataType)
        Me.New()
        _curveType = curveType
        _curveClass = curveClass
    End Sub

    ''' <summary>
    ''' Turns a nonzero engine return code into a BDataException carrying that code; 0 means
    ''' success.
    ''' </summary>
    Private Shared Sub Check(ByVal code As Integer)
        If code <> 0 Then Throw New BDataException(BDataExceptionType.BDataError, code)
    End Sub

#Region "Properties"

    Public ReadOnly Property BDataCurveHandle() As Integer
        Get
            Return _handle
        End Get
    End Property

    Public Property Name() As String
        Get
            ' The engine is asked twice: first with a zero-length buffer to learn the name length,
            ' then with a buffer of that many spaces. The result is cut to the returned count, and
            ' a count of 0 or less gives an empty name.
            Dim buffer As String = ""
            Dim n As Integer = dCrvGetName(_handle, buffer, 0)
            If n <= 0 Then Return ""
            buffer = Space(n)
            n = dCrvGetName(_handle, buffer, n)
            Return buffer.Substring(0, n)
        End Get
        Set(ByVal value As String)
            dCrvSetName(_handle, value)
        End Set
    End Property

    Public ReadOnly Property CurveType() As BDataCurveType
        Get
            Return _curveType
        End Get
    End Property

    Public ReadOnly Property CurveClass() As BDataCurveClass
        Get
            Return _curveClass
        End Get
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _hidden
        End Get
        Set(ByVal value As Boolean)
            _hidden = value
        End Set
    End Property

    Public Property XLabel() As String
        Get
            Return _xLabel
        End Get
        Set(ByVal value As String)
            _xLabel = value
        End Set
    End Property

    Public Property XUnit() As String
        Get
            Return _xUnit
        End Get
        Set(ByVal value As String)
            _xUnit = value
        End Set
    End Property

    Public Property YLabel() As String
        Get
            Return _yLabel
        End Get
        Set(ByVal value As String)
            _yLabel = value
        End Set
    End Property

    Public Property YUnit() As String
        Get
            Return _yUnit
        End Get
        Set(ByVal value As String)
            _yUnit = value
        End Set
    End Property

    ''' <summary>The curve colour as a Win32 RGB value, -1 for the default colour.</summary>
    Public Property CurveColorAsWin32() As Integer
        Get
            Return _color
        End Get
        Set(ByVal value As Integer)
            _color = value
        End Set
    End Property

    Public ReadOnly Property CurveColor() As Color
        Get
            ' The -1 default is mapped to black before any Win32 conversion is attempted.
            If _color = -1 Then Return Color.Black
            Return ColorTranslator.FromWin32(_color)
        End Get
    End Property

    Public Property LineStyle() As Integer
        Get
            Return _lineStyle
        End Get
        Set(ByVal value As Integer)
            _lineStyle = value
        End Set
    End Property

    Public Property DisplayOverlay() As Boolean
        Get
            Return _displayOverlay
        End Get
        Set(ByVal value As Boolean)
            _displayOverlay = value
        End Set
    End Property

    ''' <summary>Dead volume time corrections recorded for the curve during a run.</summary>
    Public ReadOnly Property TimeCorrection() As TimeCorrectionTable
        Get
            Return _timeCorrection
        End Get
    End Property

#End Region

#Region "Data"

    ''' <summary>Makes the curve evenly spaced: xOffset and deltaX in milliseconds.</summary>
    Public Sub SetDataSampleProperties(ByVal xOffset As Double, ByVal deltaX As Double, ByVal meanCalculation As Integer)
        ' Example: xOffset 500 and deltaX 250 (ms) store 0.5 and 0.25. These are the values passed
        ' to the engine and later saved.
        _xOffset = xOffset / 1000
        _deltaX = deltaX / 1000
        Check(dCrvSetSampling(_handle, _xOffset, _deltaX))
    End Sub

    ''' <summary>Starts a data segment of up to length points; the engine grows curves as data comes, so nothing is reserved.</summary>
    Public Sub CreateNewSegment(ByVal length As Integer)
    End Sub

    ''' <summary>Releases memory reserved for points still to come; the engine reserves none.</summary>
    Public Sub ShrinkCurve()
    End Sub

    Public ReadOnly Property NumberOfPoints() As Integer
        Get
            ' The engine is asked on each read. A For loop evaluates its upper bound once, so the
            ' loops below query the count once per loop.
            Return dCrvGetNoPts(_handle)
        End Get
    End Property

    ''' <summary>The point at index; a BDataException for an index outside the curve.</summary>
    Public Function GetPoint(ByVal index As Integer, ByRef x As Double, ByRef y As Double) As Integer
        ' Check throws for any nonzero engine code, so the method returns 0 whenever it returns at
        ' all.
        Check(dCrvGetPt(_handle, index, x, y))
        Return 0
    End Function

    Public Function GetLastX() As Double
        Dim x, y As Double
        ' Index -1 asks the engine for the last point. Any nonzero engine code gives 0 instead of
        ' an exception.
        If dCrvGetPt(_handle, -1, x, y) <> 0 Then Return 0
        Return x
    End Function

    Public ReadOnly Property XMax() As Double
        Get
            Dim xMin, xMaximum, yMin, yMax As Double
            ' Each read scans every point through GetMinMax, so it costs a full pass over the
            ' curve.
            GetMinMax(xMin, xMaximum, yMin, yMax)
            Return xMaximum
        End Get
    End Property

    ''' <summary>Smallest and largest x and y of the curve (all 0 for an empty curve).</summary>
    Public Sub GetMinMax(ByRef xMin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double)
        Dim x, y As Double
        Dim n As Integer = NumberOfPoints
        ' Starting at 0 and taking the first point unconditionally (i = 0) means an empty curve
        ' reports all zeros. Example: points (1,5) and (3,2) give xMin 1, xMax 3, yMin 2, yMax 5.
        xMin = 0 : xMax = 0 : yMin = 0 : yMax = 0
        For i As Integer = 0 To n - 1
            dCrvGetPt(_handle, i, x, y)
            If i = 0 OrElse x < xMin Then xMin = x
            If i = 0 OrElse x > xMax Then xMax = x
            If i = 0 OrElse y < yMin Then yMin = y
            If i = 0 OrElse y > yMax Then yMax = y
        Next
    End Sub

    ''' <summary>Index of the point nearest to x (-1 for an empty curve), with that point.</summary>
    Public Function GetPointFromX(ByVal x As Double, ByRef snappedX As Double, ByRef y As Double) As Integer
        ' An empty curve leaves snappedX and y as the caller passed them and returns -1.
        Dim best As Integer = -1
        Dim px, py As Double
        For i As Integer = 0 To NumberOfPoints - 1
            dCrvGetPt(_handle, i, px, py)
            ' The first point is always taken, because best < 0. That also sets snappedX, so later
            ' distances compare against a real point. The strict < keeps the earlier point on a
            ' tie: for x = 2 with points at 1 and 3, index 0 is returned.
            If best < 0 OrElse Math.Abs(px - x) < Math.Abs(snappedX - x) Then
                best = i
                snappedX = px
                y = py
            End If
        Next
        Return best
    End Function

    Public Function GetPointFromX(ByVal x As Double, ByRef point As PointF) As Integer
        Dim px, py As Double
        Dim index As Integer = GetPointFromX(x, px, py)
        ' The values narrow to Single. For an empty curve the point is (0,0), since px and py keep
        ' their default values.
        point = New PointF(CSng(px), CSng(py))
        Return index
    End Function

    ''' <summary>y at x by linear interpolation; the engine's code (-37 outside the curve).</summary>
    Public Function InterpolateY(ByVal x As Double, ByRef y As Double) As Integer
        ' Unlike Check-based methods, this returns the engine's nonzero code instead of throwing,
        ' so callers must test it.
        Return dCrvInterpolateY(_handle, x, y)
    End Function

    Public Sub GetArrays(ByVal reduced As Boolean, ByRef xValues As Single(), ByRef yValues As Single())
        ' Passing 0 for both xFrom and xTo selects every point.
        GetArrays(reduced, 0, 0, xValues, yValues)
    End Sub

    ''' <summary>The points with x from xFrom to xTo (both 0: all points).</summary>
    Public Sub GetArrays(ByVal reduced As Boolean, ByVal xFrom As Double, ByVal xTo As Double, ByRef xValues As Single(), ByRef yValues As Single())
        Dim xs As New List(Of Single), ys As New List(Of Single)
        Dim x, y As Double
        For i As Integer = 0 To NumberOfPoints - 1
            dCrvGetPt(_handle, i, x, y)
            ' Both bounds at 0 mean all points, so a range of exactly 0 to 0 returns the whole
            ' curve. Otherwise both ends are inclusive: xFrom 1 and xTo 2 keep the points at 1,
            ' 1.5 and 2.
            If (xFrom = 0 AndAlso xTo = 0) OrElse (x >= xFrom AndAlso x <= xTo) Then
                xs.Add(CSng(x))
                ys.Add(CSng(y))
            End If
        Next
        xValues = xs.ToArray()
        yValues = ys.ToArray()
    End Sub

    Public Sub SetArrays(ByVal xValues As Single(), ByVal yValues As Single())
        ' Extra values in the longer array are ignored: 5 x values and 3 y values store 3 points.
        ' The Single values are widened to Double for the engine, and the new points replace the
        ' old ones.
        Dim n As Integer = Math.Min(xValues.Length, yValues.Length)
        Check(dCrvSetArrays(_handle, xValues.Select(Function(v) CDbl(v)).ToArray(), yValues.Select(Function(v) CDbl(v)).ToArray(), n))
    End Sub

#End Region

#Region "Result file"

    ''' <summary>Writes the curve's attributes and points into the curve storage.</summary>
    Public Sub Save(ByVal storageHandle As Integer)
        ' Invariant culture and the round-trip "R" format keep doubles exact and independent of
        ' the user's locale, so Open can parse them back with the same culture.
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim a As New StringBuilder
        ' Attributes are written one "Key=value" per LF-ended line. Open splits each line at the
        ' first '=' only, so a value may contain '=' but not a line feed.
        a.Append("Name=").Append(Name).Append(vbLf)
        a.Append("Type=").Append(CInt(_curveType)).Append(vbLf)
        a.Append("Class=").Append(CInt(_curveClass)).Append(vbLf)
        a.Append("Hidden=").Append(If(_hidden, "1", "0")).Append(vbLf)
        a.Append("XLabel=").Append(_xLabel).Append(vbLf)
        a.Append("XUnit=").Append(_xUnit).Append(vbLf)
        a.Append("YLabel=").Append(_yLabel).Append(vbLf)
        a.Append("YUnit=").Append(_yUnit).Append(vbLf)
        a.Append("Color=").Append(_color).Append(vbLf)
        a.Append("LineStyle=").Append(_lineStyle).Append(vbLf)
        a.Append("Overlay=").Append(If(_displayOverlay, "1", "0")).Append(vbLf)
        a.Append("XOffset=").Append(_xOffset.ToString("R", inv)).Append(vbLf)
        a.Append("DeltaX=").Append(_deltaX.ToString("R", inv)).Append(vbLf)
        ' The length passed is the string's character count.
        Check(dStmSave(storageHandle, STREAM_ATTRIBUTES, a.ToString(), a.Length))

        Dim d As New StringBuilder
        Dim x, y As Double
        For i As Integer = 0 To NumberOfPoints - 1
            dCrvGetPt(_handle, i, x, y)
            ' Each point is one line of x, a tab, then y. Open keeps only lines with exactly two
            ' tab-separated fields, so the empty piece after the last line feed is skipped.
            d.Append(x.ToString("R", inv)).Append(vbTab).Append(y.ToString("R", inv)).Append(vbLf)
        Next
        Check(dStmSave(storageHandle, STREAM_DATA, d.ToString(), d.Length))
    End Sub

    ''' <summary>Reads curve number curveIndex of an open result file.</summary>
    Public Sub Open(ByVal resultBlockHandle As Integer, ByVal curveIndex As Integer)
        ' A storage handle of 0 means the engine gave no storage for this curve; the engine's last
        ' error code goes into the exception.
        Dim storage As Integer = dRFGetCrvStg(resultBlockHandle, curveIndex)
        If storage = 0 Then Throw New BDataException(BDataExceptionType.BDataError, dGetLastErr())
        Try
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim attributes As New Dictionary(Of String, String)
            ' Lines without '=' or starting with it (i = 0) are skipped, including the empty piece
            ' after the last line feed. A repeated key keeps its last value.
            For Each line As String In LoadStream(storage, STREAM_ATTRIBUTES).Split(ControlChars.Lf)
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 Then attributes(line.Substring(0, i)) = line.Substring(i + 1)
            Next
            ' Every key that Save writes must be present. A missing key makes the dictionary
            ' lookup throw KeyNotFoundException, and Finally still closes the storage. Setting
            ' Name writes the name straight into the engine curve.
            Name = attributes("Name")
            _curveType = CType(CInt(attributes("Type")), BDataCurveType)
            _curveClass = CType(CInt(attributes("Class")), BDataCurveClass)
            _hidden = attributes("Hidden") = "1"
            _xLabel = attributes("XLabel")
            _xUnit = attributes("XUnit")
            _yLabel = attributes("YLabel")
            _yUnit = attributes("YUnit")
            _color = CInt(attributes("Color"))
            _lineStyle = CInt(attributes("LineStyle"))
            _displayOverlay = attributes("Overlay") = "1"
            _xOffset = Double.Parse(attributes("XOffset"), inv)
            _deltaX = Double.Parse(attributes("DeltaX"), inv)
            ' Sampling is restored in the engine only for data-type curves, using the seconds
            ' values just read.
            If _curveType = BDataCurveType.DataType Then Check(dCrvSetSampling(_handle, _xOffset, _deltaX))

            Dim xs As New List(Of Double), ys As New List(Of Double)
            For Each line As String In LoadStream(storage, STREAM_DATA).Split(ControlChars.Lf)
                Dim parts() As String = line.Split(ControlChars.Tab)
                If parts.Length = 2 Then
                    xs.Add(Double.Parse(parts(0), inv))
                    ys.Add(Double.Parse(parts(1), inv))
                End If
            Next
            ' The loaded points replace the curve's points in one call; an empty data stream gives
            ' zero points.
            Check(dCrvSetArrays(_handle, xs.ToArray(), ys.ToArray(), xs.Count))
        Finally
            ' Runs on success and on any exception, so the storage handle is released either way.
            dStgClose(storage)
        End Try
    End Sub

    Private Shared Function LoadStream(ByVal storage As Integer, ByVal streamName As String) As String
        Dim size As Integer
        Check(dStmGetSize(storage, streamName, size))
        ' The engine fills a buffer of size spaces, which is then cut to size; a size of 0 gives
        ' an empty string.
        Dim buffer As String = Space(size)
        Check(dStmLoad(storage, streamName, buffer, size, size))
        Return buffer.Substring(0, size)
    End Function

#End Region

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies every field, including the handle and the time correction table.
        ' Both are then replaced, so the copy owns its own engine curve and its own empty table,
        ' and disposing one curve leaves the other intact.
        Dim copy As BDataCurve = CType(MemberwiseClone(), BDataCurve)
        copy._handle = dCrvCreate()
        copy._timeCorrection = New TimeCorrectionTable
        copy.Name = Name
        If _curveType = BDataCurveType.DataType Then Check(dCrvSetSampling(copy._handle, _xOffset, _deltaX))
        Dim n As Integer = NumberOfPoints
        ' For an empty curve, n - 1 is -1, which makes zero-length arrays, and the loop does not
        ' run.
        Dim xs(n - 1), ys(n - 1) As Double
        For i As Integer = 0 To n - 1
            dCrvGetPt(_handle, i, xs(i), ys(i))
        Next
        Check(dCrvSetArrays(copy._handle, xs, ys, n))
        Return copy
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting the handle to 0 makes a second Dispose do nothing.
        If _handle <> 0 Then dCrvDestroy(_handle)
        _handle = 0
    End Sub

End Class

''' <summary>Dead volume time corrections: from each time on, its delta applies.</summary>
Public Class TimeCorrectionTable
    ''' <summary>
    ''' Parallel lists: index i of both belongs to one correction, kept in the order Add was called.
    ''' </summary>
    Private ReadOnly _times As New List(Of Double)
    Private ReadOnly _deltas As New List(Of Double)

    Public Sub Add(ByVal time As Double, ByVal deltaTime As Double)
        _times.Add(time)
        _deltas.Add(deltaTime)
    End Sub

    ''' <summary>The delta of the latest correction at or before fromTime; 0 before the first.</summary>
    Public Function GetDeltaTime(ByVal fromTime As Double) As Double
        Dim delta As Double = 0
        ' Every entry is scanned, and the last one in insertion order whose time is at or before
        ' fromTime wins. Example: corrections (10, 0.5) then (20, 1.2): fromTime 15 gives 0.5, 25
        ' gives 1.2, and 5 gives 0.
        For i As Integer = 0 To _times.Count - 1
            If _times(i) <= fromTime Then delta = _deltas(i)
        Next
        Return delta
    End Function
End Class
