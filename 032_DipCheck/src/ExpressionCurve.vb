Option Explicit On


''' -----------------------------------------------------------------------------
''' Project	 : BChartWrapper
''' Class	 : ExpressionCurve
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Define a Expression Curve. 
''' </summary>
''' <remarks>
''' It implements a set of properties and public methods.
''' </remarks>
''' -----------------------------------------------------------------------------
<System.CLSCompliant(False)> _
Public Class ExpressionCurve
	Inherits BChartCurveBase

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mathematical expression.<br></br>
    ''' For the complete syntax for mathematical expressions used in the chart library, 
    ''' please refer to the BChart Reference Manual.<br></br>
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected _expression As String
	''' <summary>
	''' _minX and _maxX are the X range passed to cCrvExprCreate on every create.
	''' </summary>
	Protected _minX As Double
	Protected _maxX As Double
	''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' if defined, this curve will use the X values from the curve specified here.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected _useXValuesFromCurve As BChartCurveBase

#Region " Properties "


    Public ReadOnly Property Expression() As String
        Get
            Return Me._expression
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Creates the curve in chart lChart at once. A create result of 0 or less is treated as an
    ''' error code and thrown.
    ''' </summary>
    Public Sub New(ByVal lChart As Int32, _
     ByVal name As String, _
     ByVal expression As String, _
     ByVal minX As Double, _
     ByVal maxX As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

        MyBase.New(lChart, name)

        'setting the components of the Expression Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        Me._minX = minX
        Me._maxX = maxX

        'define a new Expression Curve and get its unique Id
        Me._curveId = BChart5.cCrvExprCreate(Me._chartId, _
         Me._name, _
         Me._expression, _
         Me._minX, _
         Me._maxX, _
         Me._lineStyle, _
         Me._lineWidth, _
		 ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
        End If

    End Sub

    Public Sub New(ByVal lChart As Int32, _
     ByVal name As String, _
     ByVal expression As String, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

        MyBase.New(lChart, name)

        'setting the components of the Expression Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        ' Without a range, both bounds get the same value -1.0E+37, which is passed to the
        ' component as is.
        Me._minX = -1.0E+37
        Me._maxX = -1.0E+37

        'define a new Expression Curve and get its unique Id
        Me._curveId = BChart5.cCrvExprCreate(Me._chartId, _
         Me._name, _
         Me._expression, _
         Me._minX, _
         Me._maxX, _
         Me._lineStyle, _
         Me._lineWidth, _
		 ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
        End If

    End Sub

    ''' <summary>
    ''' Detached constructor: nothing reaches the component until AttachChart is called.
    ''' </summary>
    Public Sub New(ByVal name As String, _
     ByVal expression As String, _
     ByVal minX As Double, _
     ByVal maxX As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

        MyBase.New(name)

        'setting the components of the Expression Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        Me._minX = minX
        Me._maxX = maxX
    End Sub

    Public Sub New(ByVal name As String, _
     ByVal expression As String, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

        MyBase.New(name)

        'setting the components of the Expression Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        Me._minX = -1.0E+37
        Me._maxX = -1.0E+37
    End Sub

    ''' <summary>
    ''' Any existing curve is deleted first, so calling this again moves the curve to lChart.
    ''' </summary>
    Public Overloads Sub AttachChart(ByVal lChart As Int32)
        Me.DetachChart()

        'create a new curve
        Me._curveId = BChart5.cCrvExprCreate(lChart, Me._name, Me._expression, Me._minX, Me._maxX, _
		Me._lineStyle, Me._lineWidth, ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            ' On failure _chartId is still 0 from DetachChart, so the object stays detached.
            Throw New ChartException(Me._curveId)
        End If

        ' The ids must be set before the X-value link below, because UseXValuesFromCurve calls the
        ' component only when attached.
        Me.AttachChart(lChart, Me._curveId)

        If Me._useXValuesFromCurve IsNot Nothing Then
            Me.UseXValuesFromCurve(Me._useXValuesFromCurve)
        End If

    End Sub

    Public Function Clone() As ExpressionCurve
        Dim newExprCurve As New ExpressionCurve(Me._name, Me._expression, Me._minX, Me._maxX)


        'Set the properties
        Me.CopyPropertiesTo(newExprCurve)
        ' The template reference is shared with the original, not copied.
        newExprCurve._useXValuesFromCurve = Me._useXValuesFromCurve
		
		If Me.IsAttachedToChart Then
            newExprCurve.AttachChart(Me._chartId)
        End If

        Return newExprCurve

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' if defined, this curve will use the X values from the curve specified here.
    ''' </summary>
    ''' <param name="curveTemplate">The Curve whose X values this curve uses.</param>
    ''' -----------------------------------------------------------------------------
    Public Sub UseXValuesFromCurve(ByVal curveTemplate As BChartCurveBase)
        ' When detached, the template is only stored and is applied by AttachChart. When attached,
        ' the template must also be in a chart.
        If Me._chartId <> 0 Then
            'is this curveTemplate is in a chart?
            If curveTemplate.ChartId = 0 Then
                Throw New ChartException(ChartExceptionType.ObjectNotInChart)
            End If

            Dim e As Int32
			e = BChart5.cCrvUseXValuesFromCrv(Me._chartId, Me._curveId, curveTemplate.CurveId)
            If e <> 0 Then
                Throw New ChartException(e)
            End If

        End If

        ' Stored only after a successful call, so a failure keeps the previous template.
        Me._useXValuesFromCurve = curveTemplate
    End Sub

End Class
