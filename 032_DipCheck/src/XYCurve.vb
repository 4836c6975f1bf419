Option Explicit On

Imports System.Runtime.InteropServices


''' -----------------------------------------------------------------------------
''' Project	 : BChartWrapper
''' Class	 : XYCurve
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines a XY Curve
''' </summary>
''' <remarks>
''' XYCurve are composed of X and Y data point values.<br></br>
''' XY data could be generated from measuremts or from previously defined curves. 
''' By defining XY curves, the user can draw more than one curve of chart, by adding
'''  the next XY curve, after defined.<br></br>
''' Any type of data variable can be converted into the XY form, including parametric
''' curves, vectors, marker position, indices to Y amplitudes, etc.
''' </remarks>
''' -----------------------------------------------------------------------------
<System.CLSCompliant(False)> _
Public Class XYCurve
	Inherits BChartCurveBase

#Region "Enums"
	''' <summary>
	''' Tells cCrvXYSetArrays the element type in the buffers: 1 for Single, 2 for Double.
	''' </summary>
	Private Enum BChartDataType As Int32
		SingleDataType = 1
		DoubleDataType = 2
	End Enum
#End Region

    ''' <summary>
    ''' Creates the curve in chart lChart at once. A create result of 0 or less is treated as an
    ''' error code and thrown.
    ''' </summary>
    Public Sub New(ByVal lChart As Int32, _
     ByVal name As String, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

		MyBase.New(lChart, name)

		'setting the components of the XY Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth

		Me._lineColor = Color.FromKnownColor(lineColor)

		'define a new XY Curve and get its unique Id
        Me._curveId = BChart5.cCrvCreate(lChart, _
         Me._name, _
         -1, _
         0, _
         Me._lineStyle, _
         Me._lineWidth, _
		 ColorTranslator.ToWin32(Me._lineColor))

        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
		If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
		End If


    End Sub

    Public Sub New(ByVal name As String, _
     Optional ByVal lineStyle As BChartLineStyles = BChartLineStyles.InsideFrame, _
     Optional ByVal lineWidth As Int32 = 0, _
     Optional ByVal lineColor As KnownColor = KnownColor.Black)

		MyBase.New(name)

        'setting the components of the XY Curve
        Me._lineStyle = lineStyle
        Me._lineWidth = lineWidth

        Me._lineColor = Color.FromKnownColor(lineColor)
    End Sub

    Public Overloads Sub AttachChart(ByVal lChart As Int32)
        ' Any existing curve is deleted first, so calling this again moves the curve to lChart.
        Me.DetachChart()

        'create a new curve
        Me._curveId = BChart5.cCrvCreate(lChart, Me._name, 0, 0, Me._lineStyle, Me._lineWidth, ColorTranslator.ToWin32(Me._lineColor))


        'check the Curve ID. If it is <=0 then set the Curve object not to a valid Curve!
        If Me._curveId <= 0 Then
            Throw New ChartException(Me._curveId)
		End If

		Me.AttachChart(lChart, Me._curveId)
	End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Append a new XY data pair to the data arrays (each with a size of one).
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub AddXY(ByVal x As Double, ByVal y As Double)
        Dim e As Int32
		e = BChart5.cCrvXYAdd(Me._chartId, Me._curveId, x, y)

        If e <> 0 Then
            Throw New ChartException(e)
        End If

    End Sub

    Public Sub AddXYArrays(ByVal xArray() As Double, ByVal yArray() As Double)
        Dim xPtr As IntPtr
        Dim yPtr As IntPtr
        Dim e As Int32

        Try
        ' An empty xArray throws IndexOutOfRangeException at xArray(0). The buffer size is element
        ' size times length; for example, 100 Doubles need 800 bytes.
        xPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(xArray(0)) * xArray.Length)
        Marshal.Copy(xArray, 0, xPtr, xArray.Length)

		yPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(yArray(0)) * yArray.Length)
		
		Marshal.Copy(yArray, 0, yPtr, yArray.Length)

		' Only the shorter length is sent, so 5 X values with 3 Y values give 3 points. The
		' addresses are passed as pointers.
		e = BChart5.cCrvXYSetArrays(
										Me._chartId,
		Me._curveId,
		CInt(BChartDataType.DoubleDataType),
		Math.Min(xArray.Length, yArray.Length),
		xPtr,
		yPtr
		)

		Finally
		' The buffers are freed right after the call, before its result is checked.
		Marshal.FreeCoTaskMem(xPtr)
		Marshal.FreeCoTaskMem(yPtr)
		End Try

		' Only negative results are treated as errors here.
		If e < 0 Then
			Throw New ChartException(e)
		End If
	End Sub

    Public Sub AddXYArrays(ByVal xArray() As Single, ByVal yArray() As Single)
        Dim xPtr As IntPtr
        Dim yPtr As IntPtr
        Dim e As Int32

        Try
        ' Same steps as the Double overload with 4-byte elements; for example, 100 Singles need
        ' 400 bytes.
        xPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(xArray(0)) * xArray.Length)
        Marshal.Copy(xArray, 0, xPtr, xArray.Length)

		yPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(yArray(0)) * yArray.Length)
		
		Marshal.Copy(yArray, 0, yPtr, yArray.Length)

		e = BChart5.cCrvXYSetArrays(
										Me._chartId,
		Me._curveId,
		CInt(BChartDataType.SingleDataType),
		Math.Min(xArray.Length, yArray.Length),
		xPtr,
		yPtr
		)

		Finally
		Marshal.FreeCoTaskMem(xPtr)
		Marshal.FreeCoTaskMem(yPtr)
		End Try

		If e < 0 Then
			Throw New ChartException(e)
		End If
	End Sub

End Class
