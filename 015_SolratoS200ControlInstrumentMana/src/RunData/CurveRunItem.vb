' Tracks one curve during an instrument run. It takes in curve data packages and can pass their Y
' values through a sensorgram filter. It also works through queues of pending report points and
' area points once the curve's X range has grown far enough. The constructor copies settings from
' the begin package. The first AddCurveData loads dead-volume time corrections from the cycle run
' and starts listening for later corrections. Each HandlePendingCurveRelatedData call handles
' report points first, then area points. Baseline values from report points carry over to later
' report points. CycleDataException, also defined here, stores its enum type as the message name.
Option Explicit On 
Option Strict On

Imports Solrato.LogManagement
Imports Solrato.ExceptionManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules

Namespace RunData

#Region "Run Data definitions"

    ''' <summary>
    ''' One instance exists per curve in a cycle run; the settings it holds are fixed at
    ''' construction, except the filter flags and LastDecompressValue.
    ''' </summary>
    Friend Class CurveRunItem

#Region "Private class members"
        Private _curve As CurveItem
        Private _curveId As Integer
        Private _curveCommandId As Integer

        ''' <summary>
        ''' Area points waiting for enough data, keyed by the area point's Id as a string; entries
        ''' are removed only after they have been handled.
        ''' </summary>
        Private _pendingAreaPoints As SortedCollection = New SortedCollection

        ''' <summary>
        ''' Report points waiting for enough data, keyed by UniqueId as a string, so the same key
        ''' must be used for removal.
        ''' </summary>
        Private _pendingReportPoints As SortedCollection = New SortedCollection

        ''' <summary>
        ''' The logger is shared by all instances and reassigned by every constructor.
        ''' </summary>
        Private Shared _log As log4net.ILog

        ''' <summary>
        ''' Holds the AbsolutResponse of the most recently handled baseline report point; it is
        ''' passed to each later report point's Calculate.
        ''' </summary>
        Private _baseline As Double

        ''' <summary>
        ''' Stays False until a report point flagged BaseLine has been handled, so earlier points
        ''' are calculated without a baseline.
        ''' </summary>
        Private _baselineAvailable As Boolean

        Private _currentTimeCorrectionValue As Double

        Private _cycleRun As CycleRunItem

        ''' <summary>
        ''' Left as Nothing until PerformInitializationBeforeData assigns it. Until then, and
        ''' forever if FlowCell is empty, UpdateTimeCorrection events from the cycle run are not
        ''' handled.
        ''' </summary>
        Private WithEvents _cycleRunItemEvents As CycleRunItem


        ''' <summary>
        ''' Caches the first X value once the curve has at least one point; see GetFirstXValue.
        ''' </summary>
        Private _isFirstDataPointAvailable As Boolean = False

        Private _firstDataPointX As Double = 0

        ''' <summary>
        ''' True until the first AddCurveData call, which runs the one-time initialization.
        ''' </summary>
        Private _dataPreparationPending As Boolean = True


        ''' <summary>
        ''' The time from which _lastTimeCorrectionDeltaTime applies. Starting at -1 with a delta of
        ''' 0 means any non-negative time gets zero correction until a correction is recorded.
        ''' </summary>
        Private _lastTimeCorrectionTime As Double = -1
        Private _lastTimeCorrectionDeltaTime As Double = 0

#Region "Filter Data Members"

        Private _sensorgramFilterProvider As SensorgramFilterProvider

        Private _deltaX As Integer = 0
        Private _filterTime As Integer = 0
        Private _filterRequested As Boolean = False

        ''' <summary>
        ''' Name of the instrument configuration entry read for the filter delay when filtering is
        ''' requested.
        ''' </summary>
        Private Const FILTER_DELAY_TIME_SETTING_NAME As String = "FilterDelayTime"

#End Region

        ''' <summary>
        ''' Last data string seen, raw from AddCurveData or filtered from FilterData or
        ''' FlushFilterData.
        ''' </summary>
        Private _data As String

        Private _dataType As Data.DataManagementBase.BDataCurveType

        Protected _qualityDataAvailable As Boolean = False

        Private _xAxisNameId As Integer
        Private _yAxisNameId As Integer


        ''' <summary>
        ''' This class only stores the value; it is read and written through LastDecompressValue.
        ''' </summary>
        Private _lastDecompressValue As Integer

        Private _compressedDataFormat As Boolean = False
        Private _compressedDecimalNumbers As Integer

#End Region

#Region "Constructor"

        ''' <summary>
        ''' All per-curve settings come from the begin package; the time-correction setup is
        ''' deferred until data actually arrives.
        ''' </summary>
        Friend Sub New(ByVal curve As CurveItem, ByVal beginPackage As CurveBeginPackage, ByVal cycleRunItem As CycleRunItem)
            _curve = curve

            _curveId = beginPackage.CurveId
            _curveCommandId = beginPackage.CurveCommandId

            _deltaX = beginPackage.DeltaX

            _cycleRun = cycleRunItem


            _dataPreparationPending = True

            _filterRequested = beginPackage.FilterRequested
            _filterTime = beginPackage.FilterTime

            _dataType = beginPackage.CurveDataType
            _xAxisNameId = beginPackage.XAxisTypeId

            _yAxisNameId = beginPackage.YAxisTypeId

            _qualityDataAvailable = beginPackage.QualityDataAvailable

            _compressedDataFormat = beginPackage.CompressedDataFormat
            _compressedDecimalNumbers = beginPackage.CompressedNumberOfDecimals

            ' Create and initialize the filter provider
            _sensorgramFilterProvider = New SensorgramFilterProvider()
            ' The provider is always created, but Initiate is only called when the begin package
            ' asked for filtering.
            If Me.FilterRequested Then
                ' The delay comes from the instrument configuration and is converted to Short
                ' before being handed to the filter provider.
                _sensorgramFilterProvider.Initiate(beginPackage.DeltaX, CType(InstrumentManager.Instance.Configuration(FILTER_DELAY_TIME_SETTING_NAME), Short))

            End If

            ' The logger is fetched for this class's type and stored in the shared field.
            _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        End Sub

        ''' <summary>
        ''' Runs once, just before the first data is added, so the cycle run's dead-volume
        ''' correction list is read at that moment.
        ''' </summary>
        Private Sub PerformInitializationBeforeData()
            ' An empty flow cell skips both loading corrections and subscribing to correction
            ' updates.
            If _curve.FlowCell <> "" Then
                ' Only the first token is used. For example, a FlowCell of "2-1" or "2,1" gives
                ' "2" as the flow cell passed to GetTimeCorrection.
                Dim strings As String() = _curve.FlowCell.Split(",-;".ToCharArray)

                ' Each correction is appended in list order. After the loop, the cached time and
                ' delta hold the last item's values.
                For Each deadVolumeTimeCorrectionItem As DeadVolumeTimeCorrectionItem In _cycleRun.DeadVolumeTimeCorrectionList
                    _lastTimeCorrectionTime = deadVolumeTimeCorrectionItem.Time

                    _lastTimeCorrectionDeltaTime = deadVolumeTimeCorrectionItem.GetTimeCorrection(strings(0))

                    _curve.BDataCurve.TimeCorrection.Add(_lastTimeCorrectionTime, _lastTimeCorrectionDeltaTime)
                Next

                ' Assigning the WithEvents field connects _cycleRunItemEvents_UpdateTimeCorrection
                ' to the cycle run's event from now on.
                _cycleRunItemEvents = _cycleRun
            End If
        End Sub

#End Region

#Region "Properties"
        Public ReadOnly Property Curve() As CurveItem
            Get
                Return _curve
            End Get
        End Property

        Public ReadOnly Property CompressedDataFormat() As Boolean
            Get
                Return _compressedDataFormat
            End Get
        End Property

        Public ReadOnly Property CompressedDecimalNumbers() As Integer
            Get
                Return _compressedDecimalNumbers
            End Get
        End Property

        Public Property LastDecompressValue() As Integer
            Get
                Return _lastDecompressValue
            End Get
            Set(ByVal Value As Integer)
                _lastDecompressValue = Value
            End Set
        End Property

        Public ReadOnly Property CurveId() As Integer
            Get
                Return _curveId
            End Get
        End Property

        Public ReadOnly Property CurveCommandId() As Integer
            Get
                Return _curveCommandId
            End Get
        End Property

        Public ReadOnly Property DeltaX() As Integer
            Get
                Return _deltaX
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The default is returned but not cached when the curve is empty, so a later call can
        ''' still pick up the real first point.
        ''' </summary>
        Public Function GetFirstXValue(ByVal defaultValue As Double) As Double
            If _isFirstDataPointAvailable Then
                Return _firstDataPointX

            ElseIf (_curve.BDataCurve.NumberOfPoints > 0) Then
                Dim yValue As Double
                _curve.BDataCurve.GetPoint(0, _firstDataPointX, yValue)

                _isFirstDataPointAvailable = True
                Return _firstDataPointX

            Else
                Return defaultValue
            End If
        End Function

#Region " Public curve related data "

        ''' <summary>
        ''' Report points are handled before area points. A CycleDataException from either is logged
        ''' here and then thrown again.
        ''' </summary>
        Public Sub HandlePendingCurveRelatedData(ByVal handledReportPoints As ArrayList, ByVal handledAreaPoints As ArrayList)
            Try
                HandlePendingReportPoints(handledReportPoints)
                HandlePendingAreaPoints(handledAreaPoints)
            Catch ex As CycleDataException
                ExceptionManager.Instance.LogException(ex)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' dataReduction is passed on by reference to the data modifier's AddCurveData.
        ''' </summary>
        Public Sub AddCurveData(ByVal dataPackage As CurveDataPackage, ByRef dataReduction As Boolean)
            ' The flag is cleared before initializing, so the initialization is never attempted a
            ' second time, even if it throws.
            If _dataPreparationPending Then
                _dataPreparationPending = False
                PerformInitializationBeforeData()
            End If

            _data = dataPackage.Data
            _curve.Window.Cycle.DataManager.GetDataModifier().AddCurveData(_curve, dataPackage.Data, dataReduction)

        End Sub

#End Region

#Region " Report point data handling "

        ''' <summary>
        ''' Handling stops at the first report point that is not ready, so sorting decides which
        ''' points can block the others.
        ''' </summary>
        Friend Sub SortReportPoints()
            If _log.IsDebugEnabled Then
                _log.Debug("SortReportPoints:")

            End If
            _pendingReportPoints.Sort()
        End Sub

        Friend Sub SortAreaPoints()
            If _log.IsDebugEnabled Then
                _log.Debug("SortAreaPoints:")

            End If
            _pendingAreaPoints.Sort()
        End Sub

        ''' <summary>
        ''' Keyed by UniqueId, unlike area points, which use Id.
        ''' </summary>
        Friend Sub AddReportPoint(ByVal runReportPoint As ReportPointRunItem)
            _pendingReportPoints.Add(runReportPoint.UniqueId.ToString, runReportPoint)
        End Sub

        Friend Sub AddAreaPoint(ByVal runAreaPoint As AreaPointRunItem)
            _pendingAreaPoints.Add(runAreaPoint.Id.ToString, runAreaPoint)
        End Sub


        ''' <summary>
        ''' Walks the pending points in collection order and stops at the first point that lacks its
        ''' reference point, needs more data, or fails to calculate. Later points wait for the next
        ''' call even if they are ready. Each handled point is marked and appended to the caller's
        ''' list.
        ''' </summary>
        Private Sub HandlePendingReportPoints(ByVal handledReportPoints As ArrayList)

            If (_pendingReportPoints.Count = 0) Then
                If (_log.IsDebugEnabled) Then
                    _log.Debug(_curveId & " HandlePendingReportPoints: pendingReportPoints.Count = 0")

                End If
                Return
            End If

            Try

                For Each runReportPoint As ReportPointRunItem In _pendingReportPoints

                    If (_log.IsDebugEnabled) Then
                        _log.Debug(_curveId & " HandlePendingReportPoints: ------------------------------------------")
                        _log.Debug(_curveId & " HandlePendingReportPoints: Pending report point id=" & runReportPoint.Id)

                    End If

                    ' A point whose reference point is not yet available blocks every point after
                    ' it in this pass.
                    If (Not runReportPoint.ReferencePointAvailable) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Reference Point Not Available")
                        End If
                        Exit For
                    End If

                    ' Example: with NeededTime 120 and LastX 100 the loop stops; once added data
                    ' moves LastX to 120 or more, the next call continues from this point.
                    If (runReportPoint.NeededTime > LastX) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Need more time: " & runReportPoint.NeededTime.ToString & " > " & LastX.ToString)
                        End If
                        Exit For
                    Else
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Time OK : " & runReportPoint.NeededTime.ToString & " < " & LastX.ToString)

                        End If
                    End If

                    ' The current baseline state goes into the calculation, so a baseline point
                    ' handled earlier in this same loop already affects this point.
                    If (Not runReportPoint.Calculate(Me, _baselineAvailable, _baseline)) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Calculation failed")
                        End If

                        Exit For
                    Else
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Calculation succeded")
                        End If
                    End If

                    ' A baseline point updates the shared baseline only after its own calculation
                    ' succeeds.
                    If runReportPoint.BaseLine Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingReportPoints: Calculation baseline=true")

                        End If
                        _baselineAvailable = True
                        _baseline = runReportPoint.AbsolutResponse
                    End If

                    runReportPoint.Handled = True
                    handledReportPoints.Add(runReportPoint)
                Next

                ' Removal happens after the loop so the collection is not changed while it is
                ' being enumerated. It walks the caller's whole list, including any entries that
                ' were already there before this call.
                For Each runReportPoint As ReportPointRunItem In handledReportPoints
                    _pendingReportPoints.Remove(runReportPoint.UniqueId.ToString)

                Next

                If (_log.IsDebugEnabled) Then
                    _log.Debug(_curveId & " HandlePendingReportPoints: Pending after removal: " & _pendingReportPoints.ToString)

                End If

            Catch e As Exception
                ExceptionManager.Instance.LogException(e)

                Throw New CycleDataException(e)
            End Try

        End Sub

        ''' <summary>
        ''' Gives the largest X reached so far, used to decide whether a point has enough data. For
        ''' signal curves it asks the native curve for its last point; for other curves it uses
        ''' XMax.
        ''' </summary>
        Friend ReadOnly Property LastX() As Double
            Get
                If (_curve.BDataCurve.CurveType = Data.DataManagementBase.BDataCurveType.SignalCurve) Then
                    Dim numberOfPoints As Integer

                    Dim lastXValue As Double
                    Dim lastY As Double
                    Bdata2.dCrvSGetLastPt(_curve.BDataCurve.BDataCurveHandle, numberOfPoints, lastXValue, lastY)
                    Return lastXValue
                Else
                    Return _curve.BDataCurve.XMax
                End If

            End Get
        End Property

        Friend ReadOnly Property DataType() As Data.DataManagementBase.BDataCurveType
            Get
                Return _dataType
            End Get
        End Property

        Public ReadOnly Property QualityDataAvailable() As Boolean
            Get
                Return _qualityDataAvailable
            End Get
        End Property

        Public Property FilterRequested() As Boolean
            Get
                Return _filterRequested
            End Get
            Set(ByVal Value As Boolean)
                _filterRequested = Value
            End Set

        End Property

        Public Property FilterTime() As Integer
            Get
                Return _filterTime
            End Get
            Set(ByVal Value As Integer)
                _filterTime = Value
            End Set

        End Property


        Public ReadOnly Property XAxisTypeId() As Integer
            Get
                Return _xAxisNameId
            End Get
        End Property

        Public ReadOnly Property YAxisTypeId() As Integer
            Get
                Return _yAxisNameId
            End Get
        End Property

        ''' <summary>
        ''' Follows the same stop-at-first-blocker rules as report points but involves no baseline.
        ''' Only the points handled in this call are collected in newlyHandledPoints, so removal
        ''' leaves the caller's list alone.
        ''' </summary>
        Private Sub HandlePendingAreaPoints(ByVal handledPoints As ArrayList)
            Dim newlyHandledPoints As ArrayList = New ArrayList


            If (_pendingAreaPoints.Count = 0) Then
                If (_log.IsDebugEnabled) Then
                    _log.Debug(_curveId & " HandlePendingAreaPoints: pendingReportPoints.Count = 0")

                End If
                Return
            End If

            Try
                For Each runAreaPoint As AreaPointRunItem In _pendingAreaPoints

                    If (_log.IsDebugEnabled) Then
                        _log.Debug(_curveId & " HandlePendingAreaPoints: ------------------------------------------")
                        _log.Debug(_curveId & " HandlePendingAreaPoints: Pending report point id=" & runAreaPoint.Id)

                    End If

                    If (Not runAreaPoint.ReferencePointAvailable) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingAreaPoints: Reference Point Not Available")

                        End If
                        Exit For
                    End If

                    If (runAreaPoint.NeededTime > LastX) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingAreaPoints: Need more time: " & runAreaPoint.NeededTime.ToString & " > " & LastX.ToString)
                        End If
                        Exit For
                    Else
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingAreaPoints: Time OK : " & runAreaPoint.NeededTime.ToString & " < " & LastX.ToString)
                        End If
                    End If

                    ' The calculation receives this item, so the area point can read data from
                    ' this curve while it computes.
                    If (Not runAreaPoint.Calculate(Me)) Then
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingAreaPoints: Calculation failed")
                        End If
                        Exit For
                    Else
                        If (_log.IsDebugEnabled) Then
                            _log.Debug(_curveId & " HandlePendingAreaPoints: Calculation succeded")
                        End If
                    End If

                    runAreaPoint.Handled = True
                    newlyHandledPoints.Add(runAreaPoint)
                    handledPoints.Add(runAreaPoint)

                Next runAreaPoint

                For Each runAreaPoint As AreaPointRunItem In newlyHandledPoints
                    _pendingAreaPoints.Remove(runAreaPoint.Id.ToString)
                Next runAreaPoint


                If (_log.IsDebugEnabled) Then
                    _log.Debug(_curveId & " HandlePendingAreaPoints: Pending after removal: " & _pendingAreaPoints.ToString)

                End If

            Catch e As Exception
                ExceptionManager.Instance.LogException(e)

                Throw New CycleDataException(e)
            End Try

        End Sub
#End Region

#Region " Filter Data Handling "

        ''' <summary>
        ''' Runs the package's Y and quality values through the filter using the current FilterTime.
        ''' It returns a new package built from the filtered values and the original quality values,
        ''' or Nothing when the filter gives back no values.
        ''' </summary>
        Friend Function FilterData(ByVal dataPackage As CurveDataPackage) As CurveDataPackage
            Dim filteredDataArray As Single() = _sensorgramFilterProvider.FilterSensorgramData(dataPackage.YValues, dataPackage.QualityValues, FilterTime)

            ' Return if no data left to be filtered.
            If Not (Not filteredDataArray Is Nothing AndAlso filteredDataArray.GetLength(0) > 0) Then
                Return Nothing
            End If

            ' Create a new data package, substitue the old one
            Dim filteredDataPackage As CurveDataPackage = New CurveDataPackage(dataPackage.CurveId, filteredDataArray, dataPackage.QualityValues)
            _data = filteredDataPackage.Data

            Return filteredDataPackage
        End Function


        ''' <summary>
        ''' Asks the filter for whatever data it still holds at the end. The result array and the
        ''' quality values from FlushLastData become a new package for this curve.
        ''' </summary>
        Friend Function FlushFilterData() As CurveDataPackage
            Dim qualityValues As Integer() = Nothing

            Try
                Dim filteredDataArray As Single() = _sensorgramFilterProvider.FlushLastData(qualityValues, FilterTime)

                ' Return if no data left to be filtered.
                If Not (Not filteredDataArray Is Nothing) Then
                    Return Nothing
                End If

                ' Create a new data package, substitue the old one
                Dim filteredDataPackage As CurveDataPackage = New CurveDataPackage(_curveId, filteredDataArray, qualityValues)
                _data = filteredDataPackage.Data
                Return filteredDataPackage

            Catch ex As Exception
                Return Nothing

            End Try

        End Function

#End Region

#Region "Run Time Correction"

        ''' <summary>
        ''' Example: if the last correction was recorded at time 300 with delta 12, fromTime 350
        ''' returns 12 directly. fromTime 200 is looked up in the curve's TimeCorrection table.
        ''' </summary>
        Public Function GetTimeCorrection(ByVal fromTime As Double) As Double
            If (fromTime >= _lastTimeCorrectionTime) Then
                Return _lastTimeCorrectionDeltaTime
            Else
                Return _curve.BDataCurve.TimeCorrection.GetDeltaTime(fromTime)
            End If
        End Function

        ''' <summary>
        ''' Does the same work as one pass of the initialization loop for a single new correction.
        ''' It advances the cached time and delta, so GetTimeCorrection returns the new delta for
        ''' times at or after it.
        ''' </summary>
        Private Sub _cycleRunItemEvents_UpdateTimeCorrection(ByVal timeCorrectionItem As Solrato.S200.Control.InstrumentManagement.DeadVolumeTimeCorrectionItem) Handles _cycleRunItemEvents.UpdateTimeCorrection
            Try
                Dim strings As String() = _curve.FlowCell.Split(",-;".ToCharArray)
                _lastTimeCorrectionTime = timeCorrectionItem.Time

                _lastTimeCorrectionDeltaTime = timeCorrectionItem.GetTimeCorrection(strings(0))

                _curve.BDataCurve.TimeCorrection.Add(_lastTimeCorrectionTime, _lastTimeCorrectionDeltaTime)

            Catch e As Exception
                'Not so severe that it should abort the run, log it and continue.
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(e)

            End Try
        End Sub

#End Region

    End Class
#End Region

#Region "Exception management classes"

    ''' <summary>
    ''' Carries a CycleDataExceptionType by storing its name as the base exception's type text.
    ''' </summary>
    Public Class CycleDataException
        Inherits SolratoException


        Public Sub New(ByVal type As CycleDataExceptionType)

            MyBase.New(type.ToString)

        End Sub

        ''' <summary>
        ''' No type name is passed to the base class here, only the inner exception.
        ''' </summary>
        Public Sub New(ByVal exception As Exception)

            MyBase.New(exception)

        End Sub

        Public Sub New(ByVal type As CycleDataExceptionType, ByVal exception As Exception)

            MyBase.New(type.ToString, exception)

        End Sub

        Public Sub New(ByVal type As CycleDataExceptionType, ByVal ParamArray arguments As String())
            MyBase.New(type.ToString, arguments)
        End Sub


        Public ReadOnly Property Type() As CycleDataExceptionType
            Get
                ' Parses the base type string back into the enum, ignoring case. Enum.Parse throws
                ' ArgumentException if that string is not a member name.
                Return CType([Enum].Parse(GetType(CycleDataExceptionType), MyBase.Type, True), CycleDataExceptionType)
            End Get
        End Property

    End Class

#End Region

End Namespace
