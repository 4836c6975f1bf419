' Provides a splitter control that paints a grip bitmap centred along its length, inside a border
' chosen by BorderStyle, and swaps to a highlighted bitmap while the mouse is over it. Orientation
' comes from Dock: Left or Right means vertical, anything else horizontal. The constructor loads
' four bitmaps from embedded resources. OnPaint lazily picks one through SetCorrectPictures,
' computes the centred offset and calls DrawHandle, which resizes the control and then draws the
' border and the image. MouseEnter and MouseLeave swap the bitmap and repaint, and report any
' exception against the nearest parent form.
Imports System.IO
Imports System.Windows.Forms

Namespace Splitter
Partial Public Class SolratoSplitter

    'Splitter
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        init()

    End Sub

#Region " Enums "

    ''' <summary>
    ''' DrawHandle casts to ButtonBorderStyle only for None, Dotted and Dashed, whose numbers equal
    ''' that enum's members. Raised and Solid are drawn with DrawBorder3D instead.
    ''' </summary>
    Public Enum Border
        Raised = 3
        Dashed = 2
        Solid = 4
        Dotted = 1
        None = 0
    End Enum

#End Region

#Region " Constants "
    ''' <summary>
    ''' Extra pixels DrawHandle adds for Dotted, Dashed and Solid borders: to the width of a
    ''' vertical splitter, to the height of a horizontal one.
    ''' </summary>
    Private Const _START_X_VALUE As Integer = 2

    Private Const _ADJUSTMENT_WIDTH As Integer = 2
    ''' <summary>
    ''' Added to the image thickness when a Raised splitter is sized in OnPaint, making room for the
    ''' 3D edges.
    ''' </summary>
    Private Const __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER As Integer = 3
#End Region

#Region " Variables "
    ''' <summary>
    ''' Defaults to None (0) until BorderStyle is set.
    ''' </summary>
    Private _border As Border
    ''' <summary>
    ''' Bitmap currently painted; stays Nothing until the first paint or mouse event chooses one.
    ''' </summary>
    Private _image As Bitmap
    Private _highlightedImage As Bitmap
    Private _verticalImage As Bitmap
    Private _horizontalImage As Bitmap
    Private _highligthedVerticalImage As Bitmap
    Private _highligthedHorizontalImage As Bitmap

#End Region

#Region " Methods "

    Private Sub init()
        GetPictures()
        ' Repaints on every resize so the grip is re-centred for the new length.
        Me.ResizeRedraw = True
    End Sub

    ''' <summary>
    ''' The incoming picture value is never read; the result is a new bitmap from the stream, which
    ''' is then closed, or Nothing when the resource was not found.
    ''' </summary>
    Private Function GetPicture(ByVal pictureStream As Stream, ByVal picture As Bitmap) As Bitmap
        If Not (pictureStream Is Nothing) Then
            picture = New Bitmap(pictureStream)
            pictureStream.Close()
            Return picture
        End If
        Return Nothing
    End Function

    Private Sub GetPictures()

        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly
        Dim pictureStream As Stream
        Dim assemblyName As String = assembly.GetName.Name
        ' Resource names are the calling assembly's simple name followed by the bitmap file name.
        pictureStream = assembly.GetManifestResourceStream(assemblyName & ".SeparatorVertical.bmp")

        _verticalImage = GetPicture(pictureStream, _verticalImage)

        pictureStream = assembly.GetManifestResourceStream(assemblyName & ".SeparatorVerticalHL.bmp")
        _highligthedVerticalImage = GetPicture(pictureStream, _highligthedVerticalImage)

        pictureStream = assembly.GetManifestResourceStream(assemblyName & ".SeparatorHorizontal.bmp")
        _horizontalImage = GetPicture(pictureStream, _horizontalImage)

        pictureStream = assembly.GetManifestResourceStream(assemblyName & ".SeparatorHorizontalHL.bmp")
        _highligthedHorizontalImage = GetPicture(pictureStream, _highligthedHorizontalImage)

    End Sub

    ''' <summary>
    ''' The orientation is read at call time, so after a Dock change the old image stays until the
    ''' next MouseEnter or MouseLeave.
    ''' </summary>
    Private Sub SetCorrectPictures(Optional ByVal highligted As Boolean = False)

        If highligted Then
            If IsVertical Then
                _image = _highligthedVerticalImage
            Else
                _image = _highligthedHorizontalImage
            End If
        Else
            If IsVertical Then
                _image = _verticalImage
            Else
                _image = _horizontalImage
            End If
        End If
    End Sub


    Private Sub DrawHandle(ByVal theGraphics As Graphics, _
                           ByVal xPos As Integer, _
                           ByVal yPos As Integer, _
                           ByVal width As Integer, _
                           ByVal height As Integer, _
                           ByVal style3D As Boolean)

        Dim moveForSplitter, moveForImage As Integer

        ' Only Dotted, Dashed and Solid borders get the extra pixels; None and Raised keep the
        ' size passed in.
        If _border <> SolratoSplitter.Border.None AndAlso _border <> SolratoSplitter.Border.Raised Then
            If IsVertical Then
                moveForSplitter = _START_X_VALUE
            Else
                moveForImage = _START_X_VALUE
            End If
        End If

        ' Painting resizes the control itself: with a border other than none or raised, a
        ' vertical splitter gets Width = width + 2 and a horizontal one Height = height + 2.
        Me.Height = height + moveForImage
        Me.Width = width + moveForSplitter

        ' Built after the resize so the border spans the whole control.
        Dim handleRect As New Rectangle(0, 0, Me.Width, Me.Height)

        If IsVertical Then

            ' Shifts the grip one pixel across the splitter's thickness, away from the left border
            ' line.
            xPos += 1

            If style3D Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0 _
                                          , Me.Width, Me.Height _
                                          , Border3DStyle.Raised, Border3DSide.Left Or Border3DSide.Right)
            ElseIf _border = SolratoSplitter.Border.Solid Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0 _
                                          , Me.Width, Me.Height _
                                          , Border3DStyle.Flat, Border3DSide.Left Or Border3DSide.Right)
            Else
                ControlPaint.DrawBorder(theGraphics, handleRect, _
                                        Color.Black, _
                                        CType(_border, ButtonBorderStyle))
            End If
        Else

            ' Same one-pixel shift, downwards, for a horizontal splitter.
            yPos += 1

            If style3D Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0 _
                                          , Me.Width, Me.Height _
                                          , Border3DStyle.Raised, Border3DSide.Top Or Border3DSide.Bottom)
            ElseIf _border = SolratoSplitter.Border.Solid Then
                ControlPaint.DrawBorder3D(theGraphics, 0, 0 _
                                          , Me.Width, Me.Height _
                                          , Border3DStyle.Flat, Border3DSide.Top Or Border3DSide.Bottom)
            Else
                ControlPaint.DrawBorder(theGraphics, handleRect, _
                                        Color.Black, _
                                        CType(_border, ButtonBorderStyle))
            End If

        End If

        ' Drawn last so the grip sits on top of the border, at the bitmap's own size.
        theGraphics.DrawImage(_image, xPos, yPos, _image.Width, _image.Height)

    End Sub


    ''' <summary>
    ''' Walks up the Parent chain and returns the first Form it meets. The topmost ancestor is still
    ''' tested before the walk stops, and the result is Nothing when no ancestor is a Form.
    ''' </summary>
    Private Function GetMyParentForm() As Form

        Dim form As Form = Nothing
        Dim x As Control = Me.Parent
        Dim isTopParentForm As Boolean = False
        While form Is Nothing AndAlso x IsNot Nothing AndAlso Not isTopParentForm
            form = TryCast(x, Form)
            If x.Parent IsNot Nothing Then
                x = x.Parent
            Else
                isTopParentForm = True
            End If
        End While
        Return form

    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' Private shadow of Width with the same behaviour; the unqualified Width in OnPaint resolves
    ''' here.
    ''' </summary>
    Private Shadows Property Width() As Integer
        Get
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            MyBase.Width = value
        End Set
    End Property

    Public Property BorderStyle() As Splitter.SolratoSplitter.Border
        Get
            Return _border
        End Get
        Set(ByVal Value As Splitter.SolratoSplitter.Border)
            _border = Value
        End Set
    End Property
    Private ReadOnly Property IsVertical() As Boolean
        Get

            ' Top, Bottom, Fill and None all count as horizontal.
            Return Dock = System.Windows.Forms.DockStyle.Left Or _
                Dock = System.Windows.Forms.DockStyle.Right

        End Get
    End Property

#End Region

#Region " Eventhandlers "

    Protected Overrides Sub OnPaint(ByVal paintEvent As PaintEventArgs)

        Dim theGraphics As Graphics = paintEvent.Graphics
        Dim position As Integer

        MyBase.OnPaint(paintEvent)

        ' First paint with no mouse event yet: choose the normal bitmap for the current
        ' orientation.
        If _image Is Nothing Then SetCorrectPictures()

        If _border = SolratoSplitter.Border.Raised Then

            If IsVertical Then
                ' Centres the grip vertically, e.g. Height 200 and image height 40 give 100 − 20 =
                ' 80. CInt rounds halves to even, so Height 201 gives 80.5, which rounds to 80.
                position = CInt(Me.Height / _
                                    2 - _
                                    _image.Height / _
                                    2)
                ' Raised vertical: the image sits 2 pixels in, and the control width becomes image
                ' width + 3. Style3D draws raised left and right edges.
                DrawHandle(theGraphics _
                            , 2 _
                            , position _
                            , _image.Width + __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER _
                            , Me.Height _
                            , True)

            Else
                ' Horizontal case: centres along the width, e.g. Width 300 and image width 50 give
                ' 150 − 25 = 125.
                position = CInt(Width / _
                                    2 - _
                                    _image.Width / _
                                    2)
                DrawHandle(theGraphics _
                            , position _
                            , 2 _
                            , Width _
                            , _image.Height + __ADJUSTMENT_WIDTH_FOR_RAISED_SPLITTER _
                            , True)
            End If

        Else

            If IsVertical Then
                position = CInt(Me.Height / _
                                    2 - _
                                    _image.Height / _
                                    2)
                ' Non-raised vertical: the width starts at the bare image width, and DrawHandle
                ' adds 2 pixels if the border is Dotted, Dashed or Solid.
                DrawHandle(theGraphics _
                            , 0 _
                            , position _
                            , _image.Width _
                            , Me.Height, False)

            Else
                position = CInt(Width / _
                                    2 - _
                                    _image.Width / _
                                    2)
                DrawHandle(theGraphics _
                            , position _
                            , 0 _
                            , Width _
                            , _image.Height _
                            , False)
            End If
        End If
    End Sub

    Private Sub SolratoSplitter_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter

        Try
            ' Switches to the highlighted bitmap; Refresh repaints at once rather than waiting for
            ' the next paint.
            SetCorrectPictures(True)
            Me.Refresh()
        Catch ex As Exception
            ' Errors are shown against the nearest ancestor Form, which may be Nothing if the
            ' splitter is not on a form.
            Dim form As Form = GetMyParentForm()
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(form, ex)
        End Try
    End Sub

    Private Sub SolratoSplitter_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave

        Try
            ' Restores the normal bitmap for the current orientation when the mouse leaves.
            SetCorrectPictures(False)
            Me.Refresh()
        Catch ex As Exception
            Dim form As Form = GetMyParentForm()
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(form, ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
