Imports Solrato.Data.ControlDataManagement

Public Class ToolStripCurveCombobox
    Inherits ToolStripComboBox

    Private WithEvents _comboBox As ComboBox

    Public Sub New()
        MyBase.New()

        _comboBox = ComboBox
        ' OwnerDrawVariable makes the ComboBox raise MeasureItem for each item and leaves all
        ' painting to DrawItem. Without it neither handler runs.
        _comboBox.DrawMode = DrawMode.OwnerDrawVariable
    End Sub

    Private Sub DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _comboBox.DrawItem
        Try

            Dim myComboBox As ComboBox          'Combobox which fired event
            Dim myCurveItem As CurveItem        'object for drawing 
            Dim myRectangle As Rectangle        'work rectangle
            Dim mySolidBrush As SolidBrush      'brush for drawing text
            Dim myLineHeight As Integer         'upper/lower line
            Dim myStringSize As SizeF           'needed for measuring string

            myComboBox = CType(sender, ComboBox)

            ' Background and focus are drawn before the index check, so the area is cleared even
            ' when there is no item.
            e.DrawBackground()
            e.DrawFocusRectangle()

            If e.Index = -1 Then
                Exit Sub
            End If

            If myComboBox.Items.Count > e.Index Then
                ' Every item must be a CurveItem; any other type makes the cast fail and opens the
                ' error dialog.
                myCurveItem = CType(myComboBox.Items(e.Index), CurveItem)
            Else
                Exit Sub        'this can happen when the Index has already 
                '                changed due to a change in the number of items in the combobox
            End If

            'draw the little line (special curve colour)
            Dim myPen As New Pen(myCurveItem.BDataCurve.CurveColor)         'pen for drawing line
            myLineHeight = e.Bounds.Top + e.Bounds.Height \ 2               'horizontal center
            ' Half the caption button width; MeasureItem reserves the same amount. A 36-pixel
            ' button gives an 18-pixel line.
            Dim myLineSize As Integer = (SystemInformation.CaptionButtonSize.Width \ 2)  'width of the line drawn
            e.Graphics.DrawLine(myPen, e.Bounds.Left + 1, myLineHeight, e.Bounds.Left + myLineSize, myLineHeight)
            myPen.Dispose()

            'textfeld definieren
            myRectangle = New Rectangle(e.Bounds.Left + (myLineSize + 2), e.Bounds.Top, e.Bounds.Width - myLineSize - 2, e.Bounds.Height)

            'draw text
            mySolidBrush = New SolidBrush(e.ForeColor)
            myStringSize = e.Graphics.MeasureString(myCurveItem.CurveName, e.Font)
            ' Centres the text vertically: bounds top 0, height 20, text height 14 gives y = 10 -
            ' 7 = 3.
            e.Graphics.DrawString(myCurveItem.CurveName, e.Font, mySolidBrush, e.Bounds.Left + 2 + myLineSize, e.Bounds.Top + e.Bounds.Height \ 2 - CInt(myStringSize.Height) \ 2)
            mySolidBrush.Dispose()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles _comboBox.MeasureItem
        Try

            Dim myComboBox As ComboBox
            Dim myString As String          'String for measuring, text for ComboboxItem
            Dim myStringSize As SizeF       'Size of string

            myComboBox = CType(sender, ComboBox)

            ' Index -1 is the edit area, which has no item, so "X" sets its height.
            If (e.Index = -1) Then        'dummy string for item size
                myString = "X"
            Else
                myString = CType(myComboBox.Items(e.Index), CurveItem).CurveName
            End If

            myStringSize = e.Graphics.MeasureString(myString, myComboBox.Font)

            'size of items
            e.ItemHeight = CInt(myStringSize.Height)         'Height of item
            ' Keep this in step with DrawItem: text width plus the colour line width plus the
            ' 2-pixel gap before the text.
            e.ItemWidth = CInt(myStringSize.Width) + (SystemInformation.CaptionButtonSize.Width \ 2) + 2   'width is string + width of picture + 2 for border
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

End Class
