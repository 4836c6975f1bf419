Imports Syncfusion.Windows.Forms.Grid

<Serializable()> _
Public Class ImageCellModel
    Inherits GridStaticCellModel

#Region " Constructors "
    ''' <summary>
    ''' Deserialization constructor for this Serializable type. The base is rebuilt from the
    ''' serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal grid As GridModel)
        MyBase.New(grid)
    End Sub

#End Region


#Region " Overriden methods that are part of the model "

    ' Renderer creation
    Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
        ' Pairs this model with the renderer that draws the bitmap held in style.Tag.
        Return New ImageCellRenderer(control, Me)
    End Function

    ' Make sure this cell will draw a bitmap image as large as the bitmap is.
    Protected Overrides Function OnQueryPrefferedClientSize(ByVal g As System.Drawing.Graphics, _
                                                            ByVal rowIndex As Integer, _
                                                            ByVal colIndex As Integer, _
                                                            ByVal style As GridStyleInfo, _
                                                            ByVal queryBounds As GridQueryBounds) _
                                                            As System.Drawing.Size
        ' User specifies font and paddings, TextMargins+Borders.Border+Borders.ResizeBorder+Interior - just ask for the 
        ' default implementation to define what minimum width is required and what minimum height is required.

        Dim preferredSize As Size = MyBase.OnQueryPrefferedClientSize(g, _
                                                             rowIndex, _
                                                             colIndex, _
                                                             style, _
                                                             queryBounds)

        ' Any other tag, including Nothing, keeps the base size.
        If TypeOf style.Tag Is Drawing.Bitmap Then
            Dim cellImage As Bitmap = DirectCast(style.Tag, Bitmap)
            Dim imageSize As Size = New Size(cellImage.Width, cellImage.Height)

            ' Make cell large enough to display the image.
            If queryBounds = GridQueryBounds.Height Then
                ' Only the dimension asked for is changed, and it only ever grows. Example: a base
                ' height of 17 with a 32-pixel-high image gives 32, while a 10-pixel image leaves
                ' 17.
                preferredSize.Height = Math.Max(preferredSize.Height, imageSize.Height)
            End If

            If queryBounds = GridQueryBounds.Width Then
                preferredSize.Width = Math.Max(preferredSize.Width, imageSize.Width)
            End If
        End If

        Return preferredSize

    End Function

#End Region

End Class
