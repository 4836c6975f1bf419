Partial Public Class Scale

    ''' <summary>
    ''' Maps the layout area (hundredths of a millimetre, origin at the top left) onto the pixel
    ''' rectangle with one factor for both axes, the largest at which the whole area fits.
    ''' </summary>
    Public Sub ScaleArea(ByVal g As Graphics, ByVal fromPixelRectangle As Rectangle, ByVal toCentiMillimeterSize As Size)
        myG = g
        myPixelRectangle = fromPixelRectangle
        myCentiMillimeterSize = toCentiMillimeterSize
        myPixelTopLeft = fromPixelRectangle.Location
        If toCentiMillimeterSize.Width <= 0 OrElse toCentiMillimeterSize.Height <= 0 OrElse fromPixelRectangle.Width <= 0 OrElse fromPixelRectangle.Height <= 0 Then
            myScaleMultiplicator = 1
            myScaleDivisor = 1
        ElseIf CLng(fromPixelRectangle.Width) * toCentiMillimeterSize.Height <= CLng(fromPixelRectangle.Height) * toCentiMillimeterSize.Width Then
            myScaleMultiplicator = fromPixelRectangle.Width
            myScaleDivisor = toCentiMillimeterSize.Width
        Else
            myScaleMultiplicator = fromPixelRectangle.Height
            myScaleDivisor = toCentiMillimeterSize.Height
        End If
    End Sub

End Class
