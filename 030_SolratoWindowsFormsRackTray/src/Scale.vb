' Converts between centimillimeter coordinates and pixels using an integer ratio (multiplicator
' over divisor) plus a pixel origin, and carries the Graphics object that drawing code reaches
' through the g property. Positions (X, Y, points and rectangle corners) are scaled and then
' shifted by the origin, while lengths (single values, widths and heights) are only scaled. The
' Pixels2 methods undo these steps in reverse order. SetRelativeOrigo moves the origin, so every
' later positional conversion depends on the order of calls. All arithmetic uses integer division,
' so a round trip can lose a few units.
Imports System.Drawing

Partial Public Class Scale
    '*************************************************************
    ' Member Variables
    '*************************************************************

    Protected myScaleDivisor As Int32
    ''' <summary>
    ''' Together with myScaleDivisor this forms the pixels-per-centimillimeter ratio. Both must be
    ''' non-zero before any conversion, because each direction divides by one of them.
    ''' </summary>
    Protected myScaleMultiplicator As Int32
    Protected myPixelRectangle As Rectangle
    ''' <summary>
    ''' Pixel offset added after scaling a position and subtracted before unscaling one; lengths
    ''' ignore it.
    ''' </summary>
    Protected myPixelTopLeft As Point
    Protected myCentiMillimeterSize As Size
    ''' <summary>
    ''' Shared drawing surface exposed through g, so that vials can paint with the same scale they
    ''' are measured by.
    ''' </summary>
    Protected myG As Graphics

    '*************************************************************
    ' Constructors
    '*************************************************************

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Delegates all setup to ScaleArea with the optional Graphics, the source pixel rectangle and
    ''' the target size. The parameterless constructor sets nothing, which leaves both ratio fields
    ''' at zero.
    ''' </summary>
    Public Sub New(ByVal fromPixelRectangle As Rectangle, ByVal toCentiMillimeterSize As Size, Optional ByVal g As Graphics = Nothing)
        Me.ScaleArea(g, fromPixelRectangle, toCentiMillimeterSize)
    End Sub

    Public Function Clone() As Scale
        ' Field-by-field copy. The Graphics reference is shared rather than duplicated, so the
        ' original and the clone draw on the same surface.
        Dim clonedScale As New Scale
        clonedScale.myScaleDivisor = myScaleDivisor
        clonedScale.myScaleMultiplicator = myScaleMultiplicator
        clonedScale.myPixelRectangle = myPixelRectangle
        clonedScale.myPixelTopLeft = myPixelTopLeft
        clonedScale.myCentiMillimeterSize = myCentiMillimeterSize
        clonedScale.myG = myG
        Return clonedScale
    End Function

    '*************************************************************
    ' Properties
    '*************************************************************
    Public ReadOnly Property g() As Graphics
        Get
            Return myG
        End Get
    End Property

    '*************************************************************
    ' Methods
    '*************************************************************
    Public Sub SetRelativeOrigo(ByVal x As Int32, ByVal y As Int32)
        ' The new origin is computed with the current origin already added, so shifts accumulate.
        ' For example, with a 1/1 ratio and origin (10,20), calling SetRelativeOrigo(5,5) gives
        ' origin (15,25).
        myPixelTopLeft = Me.CentiMillimeter2Pixels(x, y)
    End Sub

    Public Function CentiMillimeter2Pixels(ByVal centiMillimeter As Int32) As Int32
        ' Offset-free length conversion that truncates toward zero. For example, with
        ' multiplicator 3 and divisor 10, 125 centimillimeters becomes 375 \ 10 = 37 pixels. The
        ' product is formed in Int32 before the division.
        Dim pixels As Int32 = (centiMillimeter * myScaleMultiplicator) \ myScaleDivisor
        Return pixels
    End Function

    Public Function CentiMillimeter2PixelsX(ByVal x As Int32) As Int32
        ' Scales first and then adds the origin, so an X of 0 maps to the origin's pixel column.
        Dim pixels As Int32 = (x * myScaleMultiplicator) \ myScaleDivisor + myPixelTopLeft.X
        Return pixels
    End Function

    Public Function CentiMillimeter2PixelsY(ByVal y As Int32) As Int32
        Dim pixels As Int32 = (y * myScaleMultiplicator) \ myScaleDivisor + myPixelTopLeft.Y
        Return pixels
    End Function

    Public Function CentiMillimeter2Pixels(ByVal x As Int32, ByVal y As Int32) As Point
        Dim pixelPoint As New Point(Me.CentiMillimeter2PixelsX(x), _
                                      Me.CentiMillimeter2PixelsY(y))
        Return pixelPoint
    End Function

    Public Function CentiMillimeter2Pixels(ByVal point As Point) As Point
        Dim pixelPoint As New Point(Me.CentiMillimeter2PixelsX(point.X), _
                                      Me.CentiMillimeter2PixelsY(point.Y))
        Return pixelPoint
    End Function

    Public Function CentiMillimeter2Pixels(ByVal rectangle As Rectangle) As Rectangle
        ' The corner goes through the origin-shifted X and Y conversions, while width and height
        ' use the plain length conversion so that sizes are not shifted.
        Dim pixelRectangle As New Rectangle(Me.CentiMillimeter2PixelsX(rectangle.Left), _
                                            Me.CentiMillimeter2PixelsY(rectangle.Top), _
                                            Me.CentiMillimeter2Pixels(rectangle.Width), _
                                            Me.CentiMillimeter2Pixels(rectangle.Height))
        Return pixelRectangle
    End Function

    Public Function Pixels2CentiMillimeter(ByVal pixels As Int32) As Int32
        ' Inverse length conversion, also truncating. Continuing the example above, 37 pixels
        ' become 370 \ 3 = 123, not the original 125.
        Dim centiMillimeter As Int32 = (pixels * myScaleDivisor) \ myScaleMultiplicator
        Return centiMillimeter
    End Function

    Public Function Pixels2CentiMillimeterX(ByVal x As Int32) As Int32
        ' Removes the origin before unscaling, which mirrors the order used in
        ' CentiMillimeter2PixelsX.
        Dim centiMillimeterX As Int32 = ((x - myPixelTopLeft.X) * myScaleDivisor) \ myScaleMultiplicator
        Return centiMillimeterX
    End Function

    Public Function Pixels2CentiMillimeterY(ByVal y As Int32) As Int32
        Dim centiMillimeterY As Int32 = ((y - myPixelTopLeft.Y) * myScaleDivisor) \ myScaleMultiplicator
        Return centiMillimeterY
    End Function

    Public Function Pixels2CentiMillimeter(ByVal pixelPoint As Point) As Point
        Dim centiMillimeter As New Point(Me.Pixels2CentiMillimeterX(pixelPoint.X), _
                                         Me.Pixels2CentiMillimeterY(pixelPoint.Y))
        Return centiMillimeter
    End Function

    Public Function Pixels2CentiMillimeter(ByVal rectangle As Rectangle) As Rectangle
        ' Mirrors the forward rectangle conversion: the corner is unshifted and unscaled, while
        ' width and height are only unscaled.
        Dim pixelRectangle As New Rectangle(Me.Pixels2CentiMillimeterX(rectangle.Left), _
                                            Me.Pixels2CentiMillimeterY(rectangle.Top), _
                                            Me.Pixels2CentiMillimeter(rectangle.Width), _
                                            Me.Pixels2CentiMillimeter(rectangle.Height))
        Return pixelRectangle
    End Function

End Class
