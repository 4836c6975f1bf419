' Stands in for the enums of the SolratoDataClassesLib type library that set up the chart
' (dialog settings, legend position, label and axis ids of AxBchartLib.AxBchart).

Namespace SolratoDataClassesLib

    Public Enum CurveGridLines
        Major = 1
    End Enum

    Public Enum CurveDispLabel
        Use = 1
    End Enum

    Public Enum CurveDispLegend
        Show = 1
    End Enum

    Public Enum CurveScalingMode
        ScaleAll = 3
    End Enum

    Public Enum CurveLegendPosition
        Bottom = 2
    End Enum

    ''' <summary>Label ids: XLabel is the chart title line, YLabel the left axis, BLabel the bottom axis.</summary>
    Public Enum PredefLabelVal
        XLabel = 1
        YLabel = 3
        BLabel = 6
    End Enum

    Public Enum PredefAxesId
        PrimVAxisId = 2
    End Enum

End Namespace
