''' <summary>
''' ResultReportPoint contains the information about one report point returned from a run.
''' </summary>
Public Class ResultReportPoint
	Implements IResultReportPoint

#Region "Members"
	''' <summary>
	''' Each field backs exactly one property below and is stored and returned unchanged, with no
	''' range or null check; until a setter runs, the id is Nothing, the Double fields are 0 and the
	''' Boolean fields are False.
	''' </summary>
	Private _id As String
	Private _time As Double
	Private _window As Double
	Private _baseline As Boolean
	Private _absoluteResponse As Double
	Private _quality As Boolean
	Private _standardDeviation As Double
	Private _slope As Double
	Private _linearRegressionStandarDeviation As Double
	Private _relativeResponse As Double
	''' <summary>
	''' Tied to _relativeResponse only through its name; nothing in this class sets it from the
	''' response value, so callers must keep the two in step themselves.
	''' </summary>
	Private _isRelativeResponseValid As Boolean
#End Region

	''' <summary>
	''' Every property implements the member of the same name on IResultReportPoint, so renaming one
	''' here needs the interface member renamed as well, or the Implements clause no longer
	''' compiles.
	''' </summary>
	Public Property id() As String Implements IResultReportPoint.id
		Get
			Return _id
		End Get
		Set(Value As String)
			_id = Value
		End Set
	End Property
	Public Property time() As Double Implements IResultReportPoint.time
		Get
			Return _time
		End Get
		Set(Value As Double)
			_time = Value
		End Set
	End Property
	Public Property window() As Double Implements IResultReportPoint.window
		Get
			Return _window
		End Get
		Set(Value As Double)
			_window = Value
		End Set
	End Property
	Public Property baseline() As Boolean Implements IResultReportPoint.baseline
		Get
			Return _baseline
		End Get
		Set(Value As Boolean)
			_baseline = Value
		End Set
	End Property
	Public Property absoluteResponse() As Double Implements IResultReportPoint.absoluteResponse
		Get
			Return _absoluteResponse
		End Get
		Set(Value As Double)
			_absoluteResponse = Value
		End Set
	End Property
	Public Property quality() As Boolean Implements IResultReportPoint.quality
		Get
			Return _quality
		End Get
		Set(Value As Boolean)
			_quality = Value
		End Set
	End Property
	Public Property standardDeviation() As Double Implements IResultReportPoint.standardDeviation
		Get
			Return _standardDeviation
		End Get
		Set(Value As Double)
			_standardDeviation = Value
		End Set
	End Property
	Public Property slope() As Double Implements IResultReportPoint.slope
		Get
			Return _slope
		End Get
		Set(Value As Double)
			_slope = Value
		End Set
	End Property
	''' <summary>
	''' The Implements clause, not the field name, is what links this property to the interface
	''' member; the getter and setter reach the field _linearRegressionStandarDeviation.
	''' </summary>
	Public Property linearRegressionStandardDeviation() As Double _
	   Implements IResultReportPoint.linearRegressionStandardDeviation
		Get
			Return _linearRegressionStandarDeviation
		End Get
		Set(Value As Double)
			_linearRegressionStandarDeviation = Value
		End Set
	End Property
	Public Property relativeResponse() As Double Implements IResultReportPoint.relativeResponse
		Get
			Return _relativeResponse
		End Get
		Set(Value As Double)
			_relativeResponse = Value
		End Set
	End Property

	''' <summary>
	''' Named as on the interface so the Implements clause binds; the value lives in
	''' _isRelativeResponseValid.
	''' </summary>
	Public Property isRelativeResponeValid() As Boolean Implements IResultReportPoint.isRelativeResponeValid
		Get
			Return _isRelativeResponseValid
		End Get
		Set(Value As Boolean)
			_isRelativeResponseValid = Value
		End Set
	End Property

End Class
