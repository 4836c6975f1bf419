Option Explicit On

''' -----------------------------------------------------------------------------
''' Project	 : BChartWrapper
''' Class	 : ODECurve
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines an ODE Curve. 
''' </summary>
''' <remarks>
''' It implements a set of properties and public methods.
''' </remarks>
''' -----------------------------------------------------------------------------
<System.CLSCompliant(False)> _
Public Class ODECurve
	Inherits BChartCurveBase

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Mathematical expression.<br></br>
    ''' For the complete syntax for mathematical expressions used in the chart library, 
    ''' please refer to the BChart Reference Manual.<br></br>
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected _expression As String

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''	Parameters to the mathematical expression (*app curve) or differential 
    '''	equation (*ode curve). If defined, this parameter set will override the previous 
    '''	setting. For the syntax of parameter definitions, please refer to the BChart 
    '''	Reference Manual. (ODE/APP specific)<br></br>
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected _parameters As String

    ''' <summary>
    ''' _x0 and _xMax are the start and end X passed to cCrvODECreate on every create.
    ''' </summary>
    Protected _x0 As Double
    Protected _xMax As Double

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


    Public ReadOnly Property Parameters() As String
        Get
            Return Me._parameters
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
     ByVal parameters As String, _
     ByVal x0 As Double, _
     ByVal xMax As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)
        MyBase.New(lChart, name)

        'setting the components of the ODE Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        Me._parameters = parameters
        Me._x0 = x0
        Me._xMax = xMax

        'define a new ODE Curve and get its unique Id
        Me._curveId = BChart5.cCrvODECreate(Me._chartId, _
         Me._name, _
         Me._expression, _
         Me._parameters, _
         Me._x0, _
         Me._xMax, _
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
     ByVal parameters As String, _
     ByVal x0 As Double, _
     ByVal xMax As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)
        MyBase.New(name)

        'setting the components of the ODE Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._expression = expression
        Me._parameters = parameters
        Me._x0 = x0
        Me._xMax = xMax
    End Sub

    Public Overloads Sub AttachChart(ByVal lChart As Int32)
        ' Any existing curve is deleted first, so calling this again moves the curve to lChart.
        Me.DetachChart()

        'create a new curve
        Me._curveId = BChart5.cCrvODECreate(lChart, Me._name, Me._expression, Me._parameters, Me._x0, Me._xMax, _
		Me._lineStyle, Me._lineWidth, ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
        End If

        ' The ids must be set before the X-value link below, because UseXValuesFromCurve calls the
        ' component only when attached.
        Me.AttachChart(lChart, Me._curveId)

        If Me._useXValuesFromCurve IsNot Nothing Then
            Me.UseXValuesFromCurve(Me._useXValuesFromCurve)
        End If

    End Sub

    Public Function Clone() As ODECurve
        Dim newODECurve As New ODECurve(Me._name, Me._expression, Me._parameters, Me._x0, Me._xMax)

        'Set the properties
        Me.CopyPropertiesTo(newODECurve)
        ' The template reference is shared with the original, not copied.
        newODECurve._useXValuesFromCurve = Me._useXValuesFromCurve
		
		If Me.IsAttachedToChart Then
            newODECurve.AttachChart(Me._chartId)
        End If

        Return newODECurve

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
