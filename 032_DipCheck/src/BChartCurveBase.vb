Option Explicit On

''' -----------------------------------------------------------------------------
''' Project	 : BChartWrapper
''' Class	 : BChartCurveBase
''' 
''' -----------------------------------------------------------------------------
''' <summary>
'''  Abstract base class for all curve objects.
''' </summary>
''' <remarks>It implements a set of common properties for all curves, such as Color
''' enabled/disabled, visible/ invisible. The drawing properties (line style,width, 
''' color, marker style, etc, are all common.
''' 
''' Every curve needs at least an X and an Y Axis. Because the user will usually 
''' use the same Y axis for several curves, the standard, permanent Y axis cannot be 
''' deleted. As a result, the two X and Y axes are always present.
''' In case you want to create more X and Y axes, the values vary from 4 to 255.
''' 
''' X center:
''' Bottom = 0
''' Top = 1
''' 
''' Y Left:
''' Left = 2
''' Right = 3
''' 
''' The curves can be mapped to the same X/Y axes as the basic Point Curves, as well
''' as to the other X/Y axes. 
''' </remarks>
<System.CLSCompliant(False)> _
Public MustInherit Class BChartCurveBase
	Implements IDisposable

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The internal chart Id, returned from the COM chart control. 
	''' It is implemented as an integer.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _chartId As Integer = -1

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The internal curve Id
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _curveId As Integer = -1

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Curve name 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _name As String

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Curve visible status 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _visible As Boolean = True

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Curve enabled status 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _enabled As Boolean = True

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Visibility status in the Legend
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _showInLegend As Boolean = True

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Curve color
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _lineColor As Color = Color.Black

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Line width. 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _lineWidth As Int32

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Line style.<br></br>
	''' Default Value: BChartLineStyles.Null
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _lineStyle As BChartLineStyles = BChartLineStyles.Null

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Marker size.<br></br>
	''' Default value: 10
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _markerSize As Int32 = 10

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Marker style.<br></br>
	''' Default value: BChartMarkerStyles.None
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _markerStyle As BChartMarkerStyles = BChartMarkerStyles.None

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Marker Color.
	''' Default Value: Color Black 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _markerColor As Color = Color.Black

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The default X Axis ID
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _mappedToXAxisId As Integer = BChartXAxisId.Bottom

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The default Y Axis ID
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _mappedToYAxisId As Integer = BChartYAxisId.Left

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' A generic Tag that can be used to store information that will travel with 
	''' the object. 
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected _tag As Object


	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve name
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property Name() As String
		Get
			Return Me._name
		End Get
		Set(ByVal Value As String)
			' Any nonzero chart id sends the change to the component; with id 0 only the field is
			' updated. The component is called before the field is written, so a failed call
			' throws and the field keeps its old value. The other appearance setters follow the
			' same order.
			If Me._chartId Then
				Dim e As Int32 = BChart5.cCrvSetName(Me._chartId, Me._curveId, Value)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._name = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve visibility status
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property Visible() As Boolean
		Get
			Return Me._visible
		End Get
		Set(ByVal Value As Boolean)
			If Me._chartId Then
				' A detached curve does not send this value until AttachChart, which sends it only
				' when it is False.
				Dim e As Int32 = BChart5.cCrvShow(Me._chartId, Me._curveId, Value)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._visible = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve enabled status
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property Enabled() As Boolean
		Get
			Return Me._enabled
		End Get
		Set(ByVal Value As Boolean)
			If Me._chartId Then
				Dim e As Int32 = BChart5.cCrvEnable(Me._chartId, Me._curveId, Value)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._enabled = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve status in the Legend
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property ShowInLegend() As Boolean
		Get
			Return Me._showInLegend
		End Get
		Set(ByVal Value As Boolean)
			If Me._chartId Then
				Dim e As Int32 = BChart5.cCrvShowInLegend(Me._chartId, Me._curveId, Value)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If


            Me._showInLegend = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve line style
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property LineStyle() As BChartLineStyles
		Get
			Return Me._lineStyle
		End Get
		Set(ByVal Value As BChartLineStyles)
			If Me._chartId Then
				' cCrvSetAttr sets style, width and color in one call, so the stored width and
				' color are sent along with the new style.
				Dim e As Int32 = BChart5.cCrvSetAttr(Me._chartId, Me._curveId, Value, Me._lineWidth, ColorTranslator.ToWin32(Me._lineColor))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._lineStyle = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve line Color
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property LineColor() As Color
		Get
			Return Me._lineColor
		End Get
		Set(ByVal Value As Color)
			If Me._chartId Then
				' The stored style and width go with the new color because cCrvSetAttr always
				' takes all three.
				Dim e As Int32 = BChart5.cCrvSetAttr(Me._chartId, Me._curveId, Me._lineStyle, Me._lineWidth, ColorTranslator.ToWin32(Value))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._lineColor = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve line Width
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property LineWidth() As Int32
		Get
			Return Me._lineWidth
		End Get
		Set(ByVal Value As Int32)
			If Me._chartId Then
				' The stored style and color go with the new width because cCrvSetAttr always
				' takes all three.
				Dim e As Int32 = BChart5.cCrvSetAttr(Me._chartId, Me._curveId, Me._lineStyle, Value, ColorTranslator.ToWin32(Me._lineColor))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._lineWidth = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the marker style
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MarkerStyle() As BChartMarkerStyles
		Get
			Return Me._markerStyle
		End Get
		Set(ByVal Value As BChartMarkerStyles)
			If Me._chartId Then
				' cCrvSetMarker sets style, size and color together, so the stored size and color
				' are sent with the new style.
				Dim e As Int32 = BChart5.cCrvSetMarker(Me._chartId, Me._curveId, Value, Me._markerSize, ColorTranslator.ToWin32(Me._markerColor))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._markerStyle = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the marker size
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MarkerSize() As Int32
		Get
			Return Me._markerSize
		End Get
		Set(ByVal Value As Int32)
			If Me._chartId Then
				' The stored marker style and color go with the new size.
				Dim e As Int32 = BChart5.cCrvSetMarker(Me._chartId, Me._curveId, Me._markerStyle, Value, ColorTranslator.ToWin32(Me._markerColor))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If


            Me._markerSize = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the marker Color
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MarkerColor() As Color
		Get
			Return Me._markerColor
		End Get
		Set(ByVal Value As Color)
			If Me._chartId Then
				' The stored marker style and size go with the new color.
				Dim e As Int32 = BChart5.cCrvSetMarker(Me._chartId, Me._curveId, Me._markerStyle, Me._markerSize, ColorTranslator.ToWin32(Value))
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._markerColor = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets or Sets the curve Tag
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property Tag() As Object
		Get
			Return Me._tag
		End Get
		Set(ByVal Value As Object)
			Me._tag = Value
		End Set
	End Property


	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets the Chart Id
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property ChartId() As Int32
		Get
			Return Me._chartId
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets the Curve Id
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property CurveId() As Int32
		Get
			Return Me._curveId
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The X Axis to which this curve is mapped to.<br></br>
	''' It can take the following values:
	''' BChartXAxisId.Bottom
	''' BChartXAxisId.Top
	''' If the value is not set here or in the Constructor, it defaults to Bottom
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MappedToXAxis() As BChartXAxisId
		Get
			' Only ids 0 and 1 map to named X axes. Any other id reads back as VirtualAxis.
			Select Case Me._mappedToXAxisId
				Case BChartXAxisId.Bottom
					Return BChartXAxisId.Bottom
				Case BChartXAxisId.Top
					Return BChartXAxisId.Top
				Case Else
					Return BChartXAxisId.VirtualAxis

			End Select

		End Get
		Set(ByVal Value As BChartXAxisId)
			' VirtualAxis is what the getter returns for any id other than 0 or 1, so it cannot be
			' set back here. Use MappedToVirtualXAxisId for those axes.
			If Value = BChartXAxisId.VirtualAxis Then
                Throw New ChartException(ChartExceptionType.IncorrectAxisId)
			End If

            ' The enum value is passed on unchanged as the integer axis id.
            Me.MappedToVirtualXAxisId = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The X Axis to which this curve is mapped to.<br></br>
	''' This takes the Integer Id of the Axis
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MappedToVirtualXAxisId() As Int32
		Get
			Return Me._mappedToXAxisId
		End Get
		Set(ByVal Value As Int32)
			' cCrvMapToAxis always takes both axes, so the current Y id is sent with the new X id.
			' As in the other setters, the field changes only after a successful call.
			If Me._chartId <> 0 Then
				Dim e As Int32 = BChart5.cCrvMapToAxis(Me._chartId, Me._CurveId, Value, Me._mappedToYAxisId)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._mappedToXAxisId = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The Y Axis to which this curve is mapped to.<br></br>
	''' It can take the following values:
	''' BChartXAxisId.Left
	''' BChartXAxisId.Right
	''' If the value is not set here or in the Constructor, it defaults to Left
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MappedToYAxis() As BChartYAxisId
		Get
			' Only ids 2 and 3 map to named Y axes. Any other id reads back as VirtualAxis.
			Select Case Me._mappedToYAxisId
				Case BChartYAxisId.Left
					Return BChartYAxisId.Left
				Case BChartYAxisId.Right
					Return BChartYAxisId.Right
				Case Else
					Return BChartYAxisId.VirtualAxis

			End Select

		End Get
		Set(ByVal Value As BChartYAxisId)
			' VirtualAxis cannot be set back, for the same reason as in MappedToXAxis.
			If Value = BChartYAxisId.VirtualAxis Then
                Throw New ChartException(ChartExceptionType.IncorrectAxisId)
			End If

            Me.MappedToVirtualYAxisId = Value
        End Set
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' The Y Axis to which this curve is mapped to.<br></br>
	''' It takes the Integer ID of the Axis
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Property MappedToVirtualYAxisId() As Int32
		Get
			Return Me._mappedToYAxisId
		End Get
		Set(ByVal Value As Int32)
			If Me._chartId <> 0 Then
				' The current X id is sent with the new Y id because the call sets both.
				Dim e As Int32 = BChart5.cCrvMapToAxis(Me._chartId, Me._curveId, Me._mappedToXAxisId, Value)
                If e <> 0 Then
                    Throw New ChartException(e)
                End If
			End If

            Me._mappedToYAxisId = Value

        End Set
	End Property


	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets the number of data points in this curve
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property NumberOfPoints() As Int32
		Get
			' A detached curve reports 0 points without calling the component.
			If Me._chartId = 0 Then
				Return 0
			End If

			Dim e As Int32
			e = BChart5.cCrvGetNoPts(Me._chartId, Me._curveId)
            ' The call returns the point count, or a negative error code.
            If e < 0 Then
                Throw New ChartException(e)
            End If

			Return e

        End Get
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create a new Curve by passing a chart ID and curve name.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Sub New(ByVal lChart As Int32, ByVal name As String)
        ' The curve id stays -1 until the derived constructor creates the curve and stores the id
        ' the component returns.
        Me._chartId = lChart
        Me._name = name
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' By passing a name, this Curve will be created in the TEMP (CHART ID=0) container.<br></br>
    ''' Any of the properties with accessors will be NOT be initialized. After the 
    ''' Curve has been attached to a valid Chart, the ChartWrapper methods will be 
    ''' called to initialize the properies as they have been set by the user.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Sub New(ByVal name As String)
		' Chart id 0 marks the curve as detached. Settings are kept only in the fields until
		' AttachChart sends them.
		Me._chartId = 0
        Me._name = name
    End Sub

    ''' <summary>
    ''' Called after a derived class has created the curve in chart lChart. Both ids must be set
    ''' first, because the axis property setters reach the component only when _chartId is nonzero.
    ''' </summary>
    Protected Sub AttachChart(ByVal lChart As Int32, ByVal curveId As Int32)
        Dim e As Int32   ' error codes
        Me._chartId = lChart
        Me._CurveId = curveId

        ' First set the non default properties
        If Not Me._visible Then
            ' Only settings that differ from the field defaults are sent: shown, in legend, no
            ' marker, enabled, X axis Bottom and Y axis Left. Line style, width and color were already
            ' passed to the create call.
            e = BChart5.cCrvShow(Me._chartId, Me._curveId, 0)
            If e <> 0 Then
                Throw New ChartException(e)
            End If
        End If

        If Not Me._showInLegend Then
            ' A nonzero code from any of these calls is thrown, as in the property setters.
            e = BChart5.cCrvShowInLegend(Me._chartId, Me._curveId, 0)
            If e <> 0 Then
                Throw New ChartException(e)
            End If
        End If

        If Me._markerStyle <> BChartMarkerStyles.None Then
            e = BChart5.cCrvSetMarker(Me._chartId, Me._CurveId, Me._markerStyle, Me._markerSize, ColorTranslator.ToWin32(Me._markerColor))
            If e <> 0 Then
                Throw New ChartException(e)
            End If
        End If

        If Not Me._enabled Then
            e = BChart5.cCrvEnable(Me._chartId, Me._CurveId, Me._enabled)
            If e <> 0 Then
                Throw New ChartException(e)
            End If
        End If


        ' The axis mappings go through the property setters, which do throw on a component error.
        If Me._mappedToXAxisId <> BChartXAxisId.Bottom Then
            Me.MappedToVirtualXAxisId = Me._mappedToXAxisId
        End If

        If Me._mappedToYAxisId <> BChartYAxisId.Left Then
            Me.MappedToVirtualYAxisId = Me._mappedToYAxisId
        End If

    End Sub

    ''' <summary>
    ''' Only a positive chart id has a curve to delete. If the delete fails, the exception leaves
    ''' both ids unchanged, so the object still counts as attached.
    ''' </summary>
    Public Sub DetachChart()
        If Me._chartId > 0 Then
            Dim e As Int32
			e = BChart5.cCrvDelete(Me._chartId, Me._CurveId)
            If e <> 0 Then
                Throw New ChartException(e)
            End If

        End If

        ' Chart id 0 with curve id -1 is the detached state the AttachChart overloads start from.
        Me._chartId = 0
        Me._CurveId = -1
    End Sub

    ''' <summary>
    ''' Copies appearance, name, tag and chart id onto another curve. The curve id becomes -1
    ''' because the copy has no curve of its own yet. Axis mappings are not copied, so the
    ''' destination keeps its own.
    ''' </summary>
    Protected Sub CopyPropertiesTo(ByVal destination As BChartCurveBase)
        With destination
            ._chartId = Me._chartId
            ._curveId = -1
            ._lineColor = Me._lineColor
            ._lineStyle = Me._lineStyle
            ._lineWidth = Me._lineWidth
            ._markerColor = Me._markerColor
            ._markerSize = Me._markerSize
            ._markerStyle = Me._markerStyle
            ._name = Me._name
            ._showInLegend = Me._showInLegend
            ._tag = Me._tag
            ._visible = Me._visible
            ._enabled = Me._enabled
        End With

    End Sub

	''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Curves can found in two states:<br></br>
    ''' They can exist as separate objects on their own, <i>not</i> attached to any 
    ''' chart.<br></br>
    ''' A Curve object can be made to exist in a chart by calling one of its methods. <br></br>
    ''' </summary>
    ''' <returns>
    ''' True   :The Curve object is part of a valid chart.<br></br>
    ''' False  :The Curve object is <b>not</b> associated with a chart.<br></br>
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function IsAttachedToChart() As Boolean
        ' Only 0 means detached. DetachChart and Dispose both reset the id to it.
        If Me._chartId <> 0 Then
            Return True
        End If

        Return False

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <param name="index">Index to the data point as int32</param>
    ''' <param name="x">X value, as comming from the Chart (byRef)</param>
    ''' <param name="y">Y value, as comming from the Chart (byRef)</param>
    ''' <returns>
    ''' True  :The Request was successfull.<br></br>
    ''' False :The Request failed because:<br></br>
    ''' 1. The Curve object is not attached to a Chart.<br></br>
    ''' 2. No data points in the Curve for the given index.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function GetXY(ByVal index As Int32, ByRef x As Double, ByRef y As Double) As Boolean
        ' Returns False without a component call when detached.
        If Me._chartId = 0 Then
            'the Curve is not attached to a Chart.
            Return False
        End If
        Dim e As Int32
		e = BChart5.cCrvGetXY(Me._chartId, Me._curveId, index, x, y)

        ' Any nonzero code counts as failure. x and y are meaningful only when True is returned.
        If e Then
            'the Request failed
            Return False
        End If

        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <param name="fromX">X is in Chart coordinates</param>
    ''' <param name="fromY">Y is in Chart coordinates</param>
    ''' <param name="x">X value, as comming from the Chart (byRef)</param>
    ''' <param name="y">Y value, as comming from the Chart (byRef)</param>
    ''' <returns>
    ''' True  :The Request was successfull
    ''' False :The Request failed because:<br></br>
    ''' 1. The Curve object is not attached to a Chart<br></br>
    ''' 2. There are no data points within radius from the given position 
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function GetPointFromXY(ByVal fromX As Double, ByVal fromY As Double, ByRef index As Int32, ByRef x As Double, ByRef y As Double) As Boolean
        If Me._chartId = 0 Then
            'the Curve is not attached to a Chart.
            Return False
        End If
        Dim e As Int32
		' fromX and fromY are in chart coordinates. index, x and y receive the point found.
		e = BChart5.cCrvGetPtFromXY(Me._chartId, Me._curveId, fromX, fromY, index, x, y)

        If e Then
            'the Request failed
            Return False
        End If

        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Overriding the default ToString() method so that the Curve actually displays 
    ''' the Curve name when used in a storage object like collection.<br></br>
    ''' Return the Curve name stored in the _name member variable.
    ''' </summary>
    ''' <returns>
    ''' Curve name.
    ''' </returns>
    ''' <remarks>Overrides the Object.ToString method.</remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ToString() As String
        ' Returns Nothing if the curve was created with no name.
        Return Me._name
    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated calls do nothing. The result of the delete is not checked,
        ' so unlike DetachChart a component error does not surface here.
        If Not Me.disposedValue Then
            If Me._chartId > 0 Then
                Dim e As Int32
				e = BChart5.cCrvDelete(Me._chartId, Me._curveId)
            End If

            ' After disposal the chart id is 0, so the property setters only change fields.
            Me._chartId = 0
            Me._curveId = -1

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
