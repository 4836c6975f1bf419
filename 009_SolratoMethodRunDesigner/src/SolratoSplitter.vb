Imports log4net

''' <summary>
''' Splitter that draws a handle image on its bar.
''' The control can only be used in windows forms.
''' The 3DBorder only works in color settings with Windows standard (blue)
''' Try switching the color settings to greyscale and the 3D border will not 
''' be available.
''' </summary>
Public Class SolratoSplitter

    Private _border As Border
    Private _image As Bitmap
    Private _verticalImage As Bitmap
    Private _horizontalImage As Bitmap
    Private _highligthedVerticalImage As Bitmap
    Private _highligthedHorizontalImage As Bitmap

    ''' <summary>
    ''' Used as x for vertical bars and as y for horizontal bars with the raised border.
    ''' </summary>
    Private Const _START_X_VALUE As Integer = 2     'start x if a vertical splitter 
    Private Const _ADJUSTMENT_WIDTH As Integer = 2            'adjustment of height/width to get border around handle
    Private Const __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER As Integer = 3   'adjustment of height/width to get border around handle for image if the border is 'raised' instead of 3D 
    ''' <summary>
    ''' These values are cast to ButtonBorderStyle when drawing non-solid styles, so changing a
    ''' number changes which line style is drawn.
    ''' </summary>
    Public Enum Border As Integer
        Raised = 3
        Dashed = 1
        Solid = 4
        Dotted = 2
        None = 0
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        ' Must run after InitializeComponent, since the image lists it reads are created there.
        init()
    End Sub

    Private Sub init()
        Me.GetPictures()
        ' Repaints the whole bar on every resize so the handle is centred again.
        Me.ResizeRedraw = True
    End Sub

#Region " Picture/image handling"
    Private Sub GetPictures()
        'Taken from the ImageLists. Each ImageList holds two pictures
        'normal and highlighted;
        'Horizontal picture
        _horizontalImage = CType(_imageList41x4.Images(0), Bitmap)
        _highligthedHorizontalImage = CType(_imageList41x4.Images(1), Bitmap)

        'Vertical picture
        _verticalImage = CType(_imageList4x41.Images(0), Bitmap)
        _highligthedVerticalImage = CType(_imageList4x41.Images(1), Bitmap)
    End Sub

    Private Sub SetCorrectPictures(Optional ByVal highligted As Boolean = False)
        'Sets the correct picture from the Get pictures 
        If highligted Then
            If IsVertical Then
                _image = _highligthedVerticalImage
            Else
                _image = _highligthedHorizontalImage
            End If
        Else
            If IsVertical Then
                _image = _verticalImage
            Else  'horizontal border
                _image = _horizontalImage
            End If
        End If
    End Sub

    Private Sub DrawHandle(ByVal theGraphics As Graphics, ByVal xPos As Integer, ByVal yPos As Integer, ByVal width As Integer, ByVal height As Integer, ByVal style3D As Boolean)
        'Here different rectangles for creating the picture are created. 
        Dim widthAdjustment, heightAdjustment As Integer

        If _border <> Border.None AndAlso Not _border = Border.Raised Then
            If IsVertical Then
                widthAdjustment = _ADJUSTMENT_WIDTH
            Else
                heightAdjustment = _ADJUSTMENT_WIDTH
            End If
        End If

        ' Drawing also resizes the control to the handle size plus the adjustment; for a
        ' horizontal bar with a border other than none or raised the height becomes 4 + 2 = 6.
        MyBase.Height = height + heightAdjustment
        MyBase.Width = width + widthAdjustment

        Dim aRectangle As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

        'You need to adjust the pos a bit for vertical line to get as close
        'as possible to middle (will be set to middle of divider)
        If Me.IsVertical Then
            xPos += 1

            ' Only the raised border passes true here, and it draws just the two long sides.
            If style3D Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0, MyBase.Width, MyBase.Height, Border3DStyle.Raised, Border3DSide.Left Or Border3DSide.Right)
            Else
                ' Solid draws only the two long sides; the other styles draw a rectangle on all
                ' four sides.
                If _border = Border.Solid Then
                    ControlPaint.DrawBorder3D(theGraphics, 0, 0, MyBase.Width, MyBase.Height, Border3DStyle.Flat, Border3DSide.Left Or Border3DSide.Right)
                Else
                    ControlPaint.DrawBorder(theGraphics, aRectangle, Color.Black, If(_border = Border.Dashed, ButtonBorderStyle.Dashed, If(_border = Border.Dotted, ButtonBorderStyle.Dotted, CType(_border, ButtonBorderStyle))))
                End If
            End If
        Else    'horizontal
            yPos += 1

            If style3D Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0, MyBase.Width, MyBase.Height, Border3DStyle.Raised, Border3DSide.Top Or Border3DSide.Bottom)
            Else
                If _border = Border.Solid Then
                    ControlPaint.DrawBorder3D(theGraphics, 0, 0, MyBase.Width, MyBase.Height, Border3DStyle.Flat, Border3DSide.Top Or Border3DSide.Bottom)
                Else
                    ControlPaint.DrawBorder(theGraphics, aRectangle, Color.Black, If(_border = Border.Dashed, ButtonBorderStyle.Dashed, If(_border = Border.Dotted, ButtonBorderStyle.Dotted, CType(_border, ButtonBorderStyle))))
                End If
            End If

        End If

        'Here the picture is drawn.
        theGraphics.DrawImage(_image, xPos, yPos, _image.Width, _image.Height)
    End Sub
#End Region

    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
        End Set
    End Property

    Public Property BorderStyle() As Border
        Get
            Return _border
        End Get
        Set(ByVal Value As Border)
            ' No repaint is requested, so a new style shows at the next paint.
            _border = Value
        End Set
    End Property

    Private ReadOnly Property IsVertical() As Boolean
        Get
            ' Only Left and Right docking count as vertical; Top, Bottom, Fill and None all draw
            ' as horizontal.
            Return (MyBase.Dock = DockStyle.Left Or MyBase.Dock = DockStyle.Right)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal paintEvent As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = paintEvent.Graphics

        'This snippet, (MAGICALLY?) gets rid of an error in VS .NET
        'which led to the picture was not drawn properly after resizing
        'in some cases (link after click).
        MyBase.OnPaint(paintEvent)

        ' The image is first chosen on the first paint and afterwards only on mouse enter or
        ' leave, so changing Dock later keeps the old orientation image until the next hover.
        If _image Is Nothing Then
            SetCorrectPictures()
        End If

        Dim newYCord As Integer
        Dim newXCord As Integer

        If _border = Border.Raised Then
            If Me.IsVertical Then
                ' Centres the handle on the bar; with height 300 and image height 41 this is 150 -
                ' 20.5 = 129.5, which CInt rounds to even, giving 130.
                newYCord = CInt(MyBase.Height / 2 - _image.Height / 2)
                DrawHandle(g, _START_X_VALUE, newYCord, _image.Width + __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER, MyBase.Height, True)
            Else
                ' Same centring on the width; with width 200 this is 100 - 20.5 = 79.5, which
                ' rounds to 80.
                newXCord = CInt(MyBase.Width / 2 - _image.Width / 2)
                DrawHandle(g, newXCord, _START_X_VALUE, MyBase.Width, _image.Height + __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER, True)
            End If

        Else
            'What type and position of the border
            If Me.IsVertical Then
                newYCord = CInt(MyBase.Height / 2 - _image.Height / 2)
                DrawHandle(g, 0, newYCord, _image.Width, MyBase.Height, False)
            Else
                newXCord = CInt(MyBase.Width / 2 - _image.Width / 2)
                DrawHandle(g, newXCord, 0, MyBase.Width, _image.Height, False)
            End If
        End If

    End Sub

#Region " Events "
    Private Sub SolratoSplitter_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.MouseEnter
        Try
            SetCorrectPictures(True)
            ' Repaints at once so the highlight change is visible without waiting for the next
            ' paint.
            Me.Refresh()
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.FindForm, ex)
        End Try
    End Sub

    Private Sub SolratoSplitter_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.MouseLeave
        Try
            SetCorrectPictures()
            Me.Refresh()
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.FindForm, ex)
        End Try
    End Sub

#End Region

End Class
