' Renders the bitmap stored in a grid cell's style tag and is the renderer that ImageCellModel
' creates, whose size query makes room for that same bitmap. Cells with an empty client area or a
' tag that is not a bitmap get no drawing from this override.
Imports Syncfusion.Windows.Forms.Grid

Public Class ImageCellRenderer
    Inherits GridStaticCellRenderer

#Region " Constructor "
    Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
        MyBase.New(grid, cellModel)
    End Sub

#End Region

#Region " Overriden methods that are part of the view "

    Protected Overrides Sub OnDraw(ByVal g As System.Drawing.Graphics, _
                                   ByVal clientRectangle As System.Drawing.Rectangle, _
                                   ByVal rowIndex As Integer, _
                                   ByVal colIndex As Integer, _
                                   ByVal style As GridStyleInfo)

        ' Draws the bitmap held in the cell's tag: scaled into the cell when it is larger,
        ' otherwise centred in the cell at its own size.

        If Not clientRectangle.IsEmpty Then
            If (TypeOf style.Tag Is Drawing.Bitmap) Then

                Dim cellImage As Bitmap = DirectCast(style.Tag, Bitmap)

                ' If either side is larger, the image is stretched to the whole cell without
                ' keeping its aspect ratio, so a 40x10 image in a 30x20 cell is drawn at 30x20.
                If (cellImage.Width > clientRectangle.Width Or cellImage.Height > clientRectangle.Height) Then
                    g.DrawImage(cellImage, clientRectangle)
                Else
                    ' CInt rounds halves to even, so with top 0, height 21 and image height 10, 0
                    ' + 11 / 2 = 5.5 becomes 6.
                    Dim top As Integer = CInt(clientRectangle.Top + (clientRectangle.Height - cellImage.Height) / 2)
                    Dim left As Integer = CInt(clientRectangle.Left + (clientRectangle.Width - cellImage.Width) / 2)
                    Dim imageRect As Rectangle = New Rectangle(left, top, _
                                                               cellImage.Width, _
                                                               cellImage.Height)

                    g.DrawImage(cellImage, imageRect)
                End If
            End If
        End If
    End Sub

#End Region

End Class
