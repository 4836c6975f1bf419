''' <summary>
''' Fixed filter parameters: each property is ReadOnly with an initializer, so values change only
''' here. The slow slope range (-0.05, 0.05) lies inside the fast range (-1, 1), so a point within
''' the slow range is also within the fast range.
''' </summary>
Public Module SensorgramNoiseFilterSettings
	''' <summary>
	''' Slope threshold. Every data point with a slope falls in the range of (-threshold, threshold) will undergo a fast filtering
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property FastSlopeThreshold As Single = 1

	''' <summary>
	''' Slope threshold. Every data point with a slope falls in the range of (-threshold, threshold) will undergo a slow filtering
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property SlowSlopeThreshold As Single = 0.05

	''' <summary>
	''' Half Window size: the averaging point will be on both sides of the averge point in data set. 
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property FastHalfWSize As Integer = 400

	''' <summary>
	''' Filter rate: the higher the less data points will survive the averaging process
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property FastFilterRate As Single = 100

	''' <summary>
	''' Filter rate: the higher the less data points will survive the averaging process
	''' </summary>
	''' <remarks></remarks>
	Public ReadOnly Property SlowFilterRate As Single = 100

    ''' <summary>
    ''' Indicate the step-size-line threshold -- if the slope of a peak, at the knee, over this threshold the line will be consider
    ''' a step-size line and no filtering will be applied
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ShortFilterThreshold As Single = 0.1
    ''' <summary>
    ''' Half Window size for the short filter
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ShortFilterHalfSize As Integer = 500
    ''' <summary>
    ''' This is the factor to compute the averaging point
    ''' </summary>
    ''' <remarks>
    ''' The averaging point = end + (length of the peak segment) * ShortFilterLenghtFactor
    ''' </remarks>
    Public ReadOnly Property ShortFilterLenghtFactor As Single = 20

End Module
