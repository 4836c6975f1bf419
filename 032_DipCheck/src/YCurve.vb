Option Explicit On

''' -----------------------------------------------------------------------------
''' Project	 : BChartWrapper
''' Class	 : YCurve
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines a YCurve Curve. 
''' </summary>
''' -----------------------------------------------------------------------------
<System.CLSCompliant(False)> _
Public Class YCurve
	Inherits BChartCurveBase

    ''' <summary>
    ''' X spacing passed to cCrvVCreate for the evenly spaced Y values. It is fixed once the curve
    ''' is created.
    ''' </summary>
    Protected _deltaX As Double

    ''' <summary>
    ''' Creates the curve in chart lChart at once. A create result of 0 or less is treated as an
    ''' error code and thrown.
    ''' </summary>
    Public Sub New(ByVal lChart As Int32, _
     ByVal name As String, _
     ByVal deltaX As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal color As KnownColor = KnownColor.Black)

        MyBase.New(lChart, name)


        Dim lineColor As Color = System.Drawing.Color.FromKnownColor(color)

        'setting the components of the Y Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = lineColor
        Me._deltaX = deltaX

        'define a new Y Curve and get its unique Id
        Me._curveId = BChart5.cCrvVCreate(lChart, _
         Me._name, _
         Me._deltaX, _
         Me._lineStyle, _
         Me._lineWidth, _
		 ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
        End If

    End Sub

    Public Sub New(ByVal name As String, _
     ByVal deltaX As Double, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

        MyBase.New(name)


        'setting the components of the Y Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth
        Me._lineColor = Color.FromKnownColor(lineColor)
        Me._deltaX = deltaX
    End Sub

    Public Overloads Sub AttachChart(ByVal lChart As Int32)
        ' Any existing curve is deleted first, so calling this again moves the curve to lChart.
        Me.DetachChart()

        'create a new curve
        Me._curveId = BChart5.cCrvVCreate(lChart, Me._name, Me._deltaX, Me._lineStyle, Me._lineWidth, ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
        End If

        Me.AttachChart(lChart, Me._curveId)
    End Sub

    Public Function Clone() As YCurve
        ' Line settings not passed here are overwritten by CopyPropertiesTo.
        Dim newXYCurve As New YCurve(Me._name, Me._deltaX)

        'Set the properties
        Me.CopyPropertiesTo(newXYCurve)
        If Me.IsAttachedToChart Then
            newXYCurve.AttachChart(Me._chartId)
        End If

        Return newXYCurve
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Insert a new y value to the end of the data array.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub AddY(ByVal y As Double)
        Dim e As Int32
        ' There is no check for a detached curve here. The component's result decides, and any
        ' nonzero code is thrown.
        e = BChart5.cCrvVAddVal(Me._chartId, Me._curveId, y)
        If e <> 0 Then
            Throw New ChartException(e)
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <param name="values">A text string containing the data values to be appended 
    ''' to the Y data array of the curve.</param>
    ''' <param name="delimiters">Recommended that only one character is used for 
    ''' delimiters to avoid the case when numbers are written using the scientific 
    ''' notation (i.e. 1.00e-008) </param>
    ''' -----------------------------------------------------------------------------
    Public Sub ParseValues(ByVal values As String, ByVal delimiters As String)
        Dim e As Int32
		' The whole string is handed to the component in one call. A nonzero code is thrown.
		e = BChart5.cCrvVParseVals(Me._chartId, Me._curveId, values, delimiters)
        If e <> 0 Then
            Throw New ChartException(e)
        End If

    End Sub

End Class
