' Stands in for the BchartLib COM type library of the sensorgram chart: the point label items and
' styles handed to cPointAdd, and the enums the callers name.

Namespace BchartLib

    Public Enum psMarkerStyle
        MARKERSTYLE_NONE = 0
    End Enum

    Public Enum piLabelOrientation
        TEXT_VERTICAL_CENTER = 270
    End Enum

    Public Enum piLabelPlacement
        LABEL_IN_CENTER_OF_CURVE_BASE = 1
    End Enum

    Public Enum piAxisId
        AXIS_PRIMARY_Y = 2
    End Enum

    ''' <summary>Marker styles for cCrvSetMarker.</summary>
    Public Enum bcCurveAttributes
        csmCross = 1
        csmUpTriangle = 7
    End Enum

    Public Enum WindowLabelIds
        Sensorgram = 1
    End Enum

    Public Enum AxisIds
        XBottom = 0
        YLeft = 2
        YRight = 3
    End Enum

    ''' <summary>Shared by reference: a change shows on every label that uses the style.</summary>
    Public Class bcPointStyle
        Public Property MarkerStyle As psMarkerStyle
        Public Property Visible As Boolean = True
    End Class

    Public Class bcPointStyleClass
        Inherits bcPointStyle
    End Class

    Public Class bcPointData
        Public Property Style As bcPointStyle
        Public Property Label As String
    End Class

    ''' <summary>A labelled point; the chart keeps the object itself, so later changes show.</summary>
    Public Class bcPointItem
        Public Property x As Single
        Public Property y As Single
        Public Property LabelOrientation As piLabelOrientation
        Public Property LabelPlacement As piLabelPlacement
        Public Property LabelVisible As Boolean
        Public Property Data As New bcPointData
        Public Property YAxisId As piAxisId = piAxisId.AXIS_PRIMARY_Y
    End Class

    Public Class bcPointItemClass
        Inherits bcPointItem
    End Class

End Namespace
