''' <summary>
''' A marker drawn over a vial as lines, an image or text. Setting Style, Color, Image or Text
''' raises Redraw. Setting LineWidth does not.
''' </summary>
Public Class VialMarker

#Region "Constructors"

   ''' <summary>
   ''' LineWidth stays 0 here, which means Draw derives the width from the vial size.
   ''' </summary>
   Public Sub New(ByVal style As VialMarkerStyles, ByVal color As Color)
      _style = style
      _color = color
      _image = Nothing
   End Sub

   Public Sub New(ByVal style As VialMarkerStyles, ByVal color As Color, ByVal lineWidth As Integer)
      _style = style
      _color = color
      _lineWidth = lineWidth
      _image = Nothing
   End Sub

   ''' <summary>
   ''' Creates an instance of the VialMarker class by specifing a Vial marker image.
   ''' </summary>
   ''' <param name="image">The image of Vial marker.</param>
   ''' <remarks>
   ''' The specified image must contain appropriate transparent pixels around the area where the 
   ''' marker image will appear.
   ''' When the marker image is rendered, the background beneath the image will be whateever color 
   ''' the background pixels are in the image.
   ''' For example if you want an X-marker image to be rendered in “Transparent” background (i.e.
   ''' the colors beneath the X-marker image should show through the background), make sure the marker 
   ''' image’s background pixels are originally in “Transparent” color.
   ''' </remarks>
   Public Sub New(ByVal image As Image)
      ' Style None means only the image is drawn. The color is not used for an image.
      _style = VialMarkerStyles.None
      _color = Color.Red
      _image = image
   End Sub

   ''' <summary>
   ''' Creates an instance of the VialMarker class by specifying numbers or text that belong 
   ''' to the same line (single line). If the text value is more than one line of number or test 
   ''' then item paint may be inconsistent.
   ''' </summary>
   ''' <remarks>The text or number will be paint on the center of vial grid.</remarks>
   Public Sub New(ByVal text As String, ByVal color As Color)
      _text = text
      _color = color
      ' Style None stops the default X lines from being drawn under the text.
      _style = VialMarkerStyles.None
      _image = Nothing
   End Sub

#End Region

#Region "Events"
   ''' <summary>
   ''' Raised so the owning tray can repaint the vial after a visible property changes.
   ''' </summary>
   Friend Event Redraw(ByVal sender As VialMarker)
#End Region

#Region "Properties"

   Private _style As VialMarkerStyles = VialMarkerStyles.X

   Public Property Style() As VialMarkerStyles
      Get
         Return _style
      End Get
      Set(ByVal Value As VialMarkerStyles)
         _style = Value
         RaiseEvent Redraw(Me)
      End Set
   End Property

   Private _lineWidth As Integer
   Public Property LineWidth() As Integer
      Get
         Return _lineWidth
      End Get
      Set(ByVal Value As Integer)
         ' 0 is allowed and means automatic width in Draw. The accepted range is 0 to 50.
         If Value < 0 OrElse Value > 50 Then
            Throw New RackTrayException(RackTrayExceptionType.InvalidVialMarkerLineWidth)
         End If
         ' No Redraw is raised here, so the new width shows at the next repaint.
         _lineWidth = Value
      End Set
   End Property

   Private _color As Color = Color.Red
   Public Property Color() As Color
      Get
         Return _color
      End Get
      Set(ByVal Value As Color)
         _color = Value
         RaiseEvent Redraw(Me)
      End Set
   End Property

   Private _image As Image
   Public Property Image() As Image
      Get
         Return _image
      End Get
      Set(ByVal value As Image)
         _image = value
         RaiseEvent Redraw(Me)
      End Set
   End Property

   Private _text As String = Nothing
   Public Property Text() As String
      Get
         Return _text
      End Get
      Set(ByVal Value As String)
         _text = Value
         RaiseEvent Redraw(Me)
      End Set
   End Property

#End Region

   ''' <summary>
   ''' Lines are drawn first, then the image over them, then the text on top. A marker given
   ''' several of these after construction shows all of them.
   ''' </summary>
   Friend Sub Draw(ByVal g As Graphics, ByVal bounds As Rectangle)

      Dim lineWidth As Integer
      Dim useBounds As Rectangle = bounds
      lineWidth = Me._lineWidth

      'If linewidth not defined, set it to a good default (1/8 width of Vial).
      If lineWidth <= 0 Then
         ' For example, a vial 40 px wide gets a 5 px line.
         lineWidth = bounds.Width \ 8
      End If

      'Adjust linewidth if it's too wide (in case the vial gets really small when zoomed out). 
      'Max line width is half of the vial width.
      If lineWidth > bounds.Width \ 2 Then
         ' For example, LineWidth 30 on a vial 20 px wide is reduced to 10 px.
         lineWidth = bounds.Width \ 2
      End If

      'Deal with non-image markers
      If Me._style <> VialMarkerStyles.None Then
         Dim p As New Pen(Me._color, lineWidth)

         Select Case Me._style
            Case VialMarkerStyles.Bar
               Dim x As Integer = bounds.Left + bounds.Width \ 2
               g.DrawLine(p, x, bounds.Top, x, bounds.Bottom)

            Case VialMarkerStyles.Dash
               Dim y As Integer = bounds.Top + bounds.Height \ 2
               g.DrawLine(p, bounds.Left, y, bounds.Right, y)

            Case VialMarkerStyles.SlantDown
               g.DrawLine(p, useBounds.Left, useBounds.Top, useBounds.Right, useBounds.Bottom)

            Case VialMarkerStyles.SlantUp
               g.DrawLine(p, useBounds.Left, useBounds.Bottom, useBounds.Right, useBounds.Top)

            Case VialMarkerStyles.X
               g.DrawLine(p, useBounds.Left, useBounds.Top, useBounds.Right, useBounds.Bottom)
               g.DrawLine(p, useBounds.Left, useBounds.Bottom, useBounds.Right, useBounds.Top)
         End Select

         p.Dispose()
      End If

      'Draw any image if defined:
      If Me._image IsNot Nothing Then
         'In the past, image was drawn inset to show the lines (bounds were defined smaller)
         'Now, since we never assign a marker image, but just draw our own, just draw the image
         'the full size of the VialRectangle.
         g.DrawImage(_image, useBounds)
      End If

      If Not String.IsNullOrEmpty(_text) Then
         ' The font's pixel height is the vial height divided by the character count, so longer
         ' text shrinks. For example, 24 px and "12" give a 12 px font. Text with several lines
         ' is not fitted.
         Dim fnt As New Font("Tahoma", CType(useBounds.Height, Single) / _text.Length, FontStyle.Regular, GraphicsUnit.Pixel)
         Dim b As New SolidBrush(_color)
         Dim sf As New StringFormat()
         sf.Alignment = StringAlignment.Center
         sf.LineAlignment = StringAlignment.Center
         useBounds.Offset(1, 1)
         g.DrawString(_text, fnt, b, useBounds, sf)
         b.Dispose()
         fnt.Dispose()
         sf.Dispose()
      End If

   End Sub

End Class
