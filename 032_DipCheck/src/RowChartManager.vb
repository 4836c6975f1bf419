' Sets up a chart control to show row data. It passes the "Row: " prefix, tooltip, y-axis maximum
' and data delegate to ChartManager. It then sets display options, axis labels and a primary
' vertical axis range of 0 to yAxisMax. CanDisplay adds one rule to the base check.
Option Explicit On 
Option Strict On

Imports AxBchartLib

Public Class RowChartManager
    Inherits ChartManager

    <CLSCompliant(False)> _
    Public Sub New(ByVal chart As AxBchart, ByVal tooltip As System.Windows.Forms.ToolTip, _
                    ByVal yAxisMax As Integer, _
                    ByVal getDataDelegate As ChartManager.GetXYCurveData)
        MyBase.New("Row: ", chart, tooltip, yAxisMax, getDataDelegate)
        With chart
            .AutoZoom = True
            .AllowPopupMenu = True
            .DlgGridlines = CShort(SolratoDataClassesLib.CurveGridLines.Major)
            .DlgLabels = CShort(SolratoDataClassesLib.CurveDispLabel.Use)
            .DlgLegend = CShort(SolratoDataClassesLib.CurveDispLegend.Show)
            .DlgScale = CShort(SolratoDataClassesLib.CurveScalingMode.ScaleAll)

            .DoAutoActivateCrv = True
            ' Redraw is off while properties change and is turned back on with an explicit
            ' Refresh, so the chart repaints once.
            .AutoRedraw = False

            .LegendPos = CShort(SolratoDataClassesLib.CurveLegendPosition.Bottom)
            ' LabelId selects which label the next LabelText applies to, so each pair must stay in
            ' this order.
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.XLabel)
            .LabelText = "Row:"
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.YLabel)
            .LabelText = "Reflectance"
            .LabelId = CShort(SolratoDataClassesLib.PredefLabelVal.BLabel)
            .LabelText = "Pixels"
            ' AxisId selects the axis that the following AxisMin and AxisMax apply to.
            .AxisId = CShort(SolratoDataClassesLib.PredefAxesId.PrimVAxisId)
            .AxisMin = 0
            .AxisMax = yAxisMax

            .AutoRedraw = True
            .Refresh()
        End With
    End Sub

    Protected Overrides Function CanDisplay(ByVal data() As String) As Boolean
        ' AndAlso reads data(0) only after the base check passes, and data whose first element is
        ' "-1" is rejected.
        If MyBase.CanDisplay(data) AndAlso data(0) <> "-1" Then
            Return True
        End If
        Return False
    End Function
End Class
