' Sets up the chart control for the pixel chart. The base ChartManager gets the "Pixel: " prefix,
' the tooltip, the axis maximum and the data delegate. The constructor then sets zoom, popup menu,
' dialog defaults, a bottom legend, three axis labels and a primary vertical axis from 0 to
' yAxisMax.
Imports AxBchartLib

''' <summary>
''' The pixel chart of the detector view: the values of one pixel over the rows.
''' </summary>
Public Class PixelChartManager
    Inherits ChartManager

    <CLSCompliant(False)> _
    Public Sub New(ByVal chart As AxBchart, ByVal tooltip As System.Windows.Forms.ToolTip, _
                    ByVal yAxisMax As Integer, _
                    ByVal getDataDelegate As ChartManager.GetXYCurveData)
        MyBase.New("Pixel: ", chart, tooltip, yAxisMax, getDataDelegate)
        With chart
            .AutoZoom = True
            .AllowPopupMenu = True
            .DlgGridlines = CShort(SolratoDataClassesLib.CurveGridLines.Major)
            .DlgLabels = CShort(SolratoDataClassesLib.CurveDispLabel.Use)
            .DlgLegend = CShort(SolratoDataClassesLib.CurveDispLegend.Show)
            .DlgScale = CShort(SolratoDataClassesLib.CurveScalingMode.ScaleAll)
            .DoAutoActivateCrv = True
            ' Redraw is off while the many settings change, and it is turned back on before
            ' Refresh, so the chart paints once with the final settings.
            .AutoRedraw = False
            .LegendPos = CShort(SolratoDataClassesLib.CurveLegendPosition.Bottom)
            ' LabelId selects which label the following LabelText sets, so each LabelId must come
            ' right before its text.
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.XLabel)
            .LabelText = "Pixel:"
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.YLabel)
            .LabelText = "Reflectance"
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.BLabel)
            .LabelText = "Rows"
            ' AxisId selects the axis the following AxisMin and AxisMax apply to; the vertical
            ' range is fixed at 0 to yAxisMax, whatever the data.
            .AxisId = CShort(SolratoDataClassesLib.PredefAxesId.PrimVAxisId)
            .AxisMin = 0
            .AxisMax = yAxisMax
            .AutoRedraw = True
            .Refresh()
        End With
    End Sub
End Class
