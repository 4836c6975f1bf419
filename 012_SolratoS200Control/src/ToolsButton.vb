''' <summary>
''' A Windows Forms button whose default size is 220 by 40 pixels, and whose constructor gives it a
''' gradient inactive caption background, a bold 9-point sans serif font and middle-left text
''' alignment. Size, Font and BackColor are redeclared so that reading or writing them goes to this
''' class's own fields. The constructor fills the font and color fields through those setters, while
''' the Size field keeps its empty value until assigned.
''' </summary>
Public Class ToolsButton
    Inherits System.Windows.Forms.Button

#Region " Constants "

    Private Const BUTTON_HEIGHT As Integer = 40
    Private Const BUTTON_WIDTH As Integer = 220

#End Region

#Region " Properties "

    Private _backColor As Color
    Private _font As Font
    Private _size As Size
#End Region

#Region "Appearence"
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(BUTTON_WIDTH, BUTTON_HEIGHT)
        End Get
    End Property
    Public Overloads Property Size() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
        End Set
    End Property

    Public Overrides Property Font() As Font
        Get
            Return _font
        End Get
        Set(ByVal value As Font)
            _font = value

        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return _backColor
        End Get
        Set(ByVal value As Color)
            _backColor = value
        End Set
    End Property
#End Region

#Region " Constructor "

    Public Sub New()
        Me.BackColor = SystemColors.GradientInactiveCaption
        Me.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Me.TextAlign = ContentAlignment.MiddleLeft
    End Sub

#End Region

End Class
