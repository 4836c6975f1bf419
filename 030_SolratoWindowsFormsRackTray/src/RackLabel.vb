' Holds a text label tied to a grid index and draws it centred on the pixel point that its
' position anchor gives for that index. Circular anchors get text rotated to follow the circle,
' while every other anchor gets plain horizontal text. Clone builds a new label from the same
' text, index and anchor.
Imports System.Math

Friend Class RackLabel

    Public Sub New(ByVal text As String, _
                   ByVal index As Point, _
                   ByVal positionAnchor As PositionAnchor)
        _text = text
        _index = index
        _positionAnchor = positionAnchor
    End Sub

    Friend Function Clone() As RackLabel
        Return New RackLabel(_text, _index, _positionAnchor)
    End Function

    Public Sub Draw(ByVal scale As Scale)
        Dim font As New Font("Arial", 7, FontStyle.Regular)
        Dim size As SizeF = scale.g.MeasureString(_text, font)
        ' Both branches treat this point as the centre of the text, not its top-left corner.
        Dim location As Point = _positionAnchor.GetPixelPosition(scale, _index)

        If TypeOf _positionAnchor Is CircularPositionAnchor Then
            ' well need to draw this at an angle around the circle.
            Dim r As Rectangle = _
                   New Rectangle _
                   (CInt(size.Width / 2) - 1, _
                    CInt(size.Height / 2) - 1, _
                    CInt(size.Width / 2) + 1, _
                    CInt(size.Height / 2) + 1)
            Dim matrix As Drawing2D.Matrix = New Drawing2D.Matrix()
            ' Rotation is set before the translation is appended, so the text turns about its own
            ' centre and is then moved to location.
            matrix.Rotate _
                   (CType(_positionAnchor, CircularPositionAnchor).GetAngle(_index) - _
                    ANGLE_OFFSET)
            matrix.Translate(location.X, location.Y, Drawing2D.MatrixOrder.Append)

            ' use this nifty path to convert the nicely fonted text into a
            ' fillable path, so that we can use the matrix above.
            Dim path As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
            Dim format As StringFormat = _
                New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            ' Centre alignment at origin (0,0) puts the middle of the string on the origin, which
            ' is what the rotation pivots around.
            path.AddString _
               (_text, font.FontFamily, 0, size.Height, New PointF(0, 0), format)
            path.Transform(matrix)
            scale.g.FillPath(SystemBrushes.ControlText, path)
            ' These objects are created on each Draw call, so they are disposed here once the fill
            ' is done.
            path.Dispose()
            format.Dispose()
            matrix.Dispose()
        Else
            ' Subtracting half the measured width and height centres the string on location.
            scale.g.DrawString _
               (_text, _
                font, _
                SystemBrushes.ControlText, _
                location.X - size.Width / 2, _
                location.Y - size.Height / 2)
        End If

        ' The font is also made on each call and is released after either branch.
        font.Dispose()
    End Sub

#Region " RackTray::Properties "

    Private _text As String
    Private _index As Point
    Private _positionAnchor As PositionAnchor

    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    ''' <summary>
    ''' Text and index are fixed after construction, but the anchor can be replaced, which changes
    ''' where and how the next Draw places the label.
    ''' </summary>
    Friend Property PositionAnchor() As PositionAnchor
        Get
            Return _positionAnchor
        End Get
        Set(ByVal Value As PositionAnchor)
            _positionAnchor = Value
        End Set
    End Property

#End Region

End Class
