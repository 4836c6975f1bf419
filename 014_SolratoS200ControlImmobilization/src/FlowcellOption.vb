' Holds a choice of up to four flow cells together with an immobilization mode, and draws that
' choice as a small icon with a text label. The selection lives in one four-element Boolean array.
' The indexer, the bitmask property and the constructor write it, and Draw,
' GetSelectedIndexFlowcell and GetSelectedFlowCellIndex read it. The mode decides how the array is
' read: as single cells, as the pairs begun by cells 1 and 3, or as all four cells together.
Imports System
Imports System.Text
Imports System.Drawing
Imports System.Collections.Generic

Class FlowcellOption
    ''' <summary>
    ''' The 26-pixel picture, which Draw shifts down by one pixel, plus one pixel on each side.
    ''' </summary>
    Public Const HEIGHT As Integer = 28

    Private Const _PICTURE_WIDTH As Integer = 26
    Private Const _PICTURE_HEIGHT As Integer = 26

    ''' <summary>
    ''' Indexes 0 to 3 hold flow cells 1 to 4.
    ''' </summary>
    Private _useFlowcell(3) As Boolean
    Private _immobMode As Integer

    Public Property ImmobMode() As Integer
        Get
            Return _immobMode
        End Get
        Set(ByVal value As Integer)
            _immobMode = value
        End Set
    End Property

    ''' <summary>
    ''' Takes a 1-based flow cell number, so any value outside 1 to 4 throws.
    ''' </summary>
    Default Public Property UseFlowcell(ByVal flowcell As Integer) As Boolean
        Get
            Return _useFlowcell(flowcell - 1)
        End Get
        Set(ByVal value As Boolean)
            _useFlowcell(flowcell - 1) = value
        End Set
    End Property

    Public Property FlowcellMask() As Integer
        Get
            ' Bit n is set when flow cell n+1 is used, e.g. cells 1 and 3 give 1 + 4 = 5.
            Dim returnMask As Integer = 0
            Dim index As Integer
            For index = 0 To _useFlowcell.GetUpperBound(0)
                If _useFlowcell(index) Then returnMask += CInt(System.Math.Pow(2, index))
            Next
            Return returnMask
        End Get
        Set(ByVal value As Integer)
            ' Only the low four bits are read; any higher bits are ignored.
            _useFlowcell(0) = ((value And 1) = 1)
            _useFlowcell(1) = ((value And 2) = 2)
            _useFlowcell(2) = ((value And 4) = 4)
            _useFlowcell(3) = ((value And 8) = 8)
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal flowcellMask As Integer, ByVal ImmobMode As Integer)
        Me.FlowcellMask = flowcellMask
        Me.ImmobMode = ImmobMode
    End Sub

    Public Sub Draw(ByVal g As Graphics, ByVal location As Point, ByVal font As Font, ByVal foreColor As Color)
        ' Shifts by one pixel so the picture sits inside the HEIGHT row.
        location.X += 1
        location.Y += 1
        Dim pictureBounds As Rectangle = New Rectangle(location.X, location.Y, _PICTURE_WIDTH, _PICTURE_HEIGHT)
        Dim b As SolidBrush = New SolidBrush(Color.FromArgb(234, 155, 153))
        g.FillRectangle(b, location.X + 1, location.Y + 1, _PICTURE_WIDTH - 2, _PICTURE_HEIGHT - 2)
        b.Dispose()
        ' The four border lines stop one pixel short of each corner, so the corners stay
        ' unpainted.
        g.DrawLine(Pens.Black, location.X + 1, location.Y, location.X + _PICTURE_WIDTH - 2, location.Y)
        g.DrawLine(Pens.Black, location.X, location.Y + 1, location.X, location.Y + _PICTURE_HEIGHT - 2)
        g.DrawLine(Pens.Black, location.X + 1, location.Y + _PICTURE_HEIGHT - 1, location.X + _PICTURE_WIDTH - 2, location.Y + _PICTURE_HEIGHT - 1)
        g.DrawLine(Pens.Black, location.X + _PICTURE_WIDTH - 1, location.Y + 1, location.X + _PICTURE_WIDTH - 1, location.Y + _PICTURE_HEIGHT - 2)
        Dim index As Integer
        Dim selectedCount As Integer = 0
        Dim selectedList As StringBuilder = New StringBuilder
        Select Case _immobMode
            ' Each cell is drawn in its own state, and the label lists the selected 1-based
            ' numbers, e.g. cells 2 and 4 give "2,4". With no cell selected the label reads "Flow
            ' cell: " with nothing after it.
            Case [SINGLE]
                For index = 0 To 3
                    DrawFlowcell(g, location.X, location.Y, index, _useFlowcell(index))
                    If _useFlowcell(index) Then
                        selectedCount += 1
                        If (selectedList.Length > 0) Then selectedList.Append(",")
                        selectedList.Append((index + 1).ToString)
                    End If
                Next
            ' Only cells 1 and 3 decide the label, each standing for the pair it begins. The count
            ' is forced to 2, so the label is always plural, even when neither cell is set.
            Case DUAL
                For index = 0 To 3
                    DrawFlowcell(g, location.X, location.Y, index, _useFlowcell(index))
                Next
                If _useFlowcell(0) AndAlso _useFlowcell(2) Then
                    selectedList.Append("1,2 + 3,4")
                ElseIf _useFlowcell(0) Then
                    selectedList.Append("1,2")
                ElseIf _useFlowcell(2) Then
                    selectedList.Append("3,4")
                End If
                selectedCount = 2
            ' All four cells are drawn as selected, whatever the array holds.
            Case MULTI
                DrawFlowcell(g, location.X, location.Y, 0, True)
                DrawFlowcell(g, location.X, location.Y, 1, True)
                DrawFlowcell(g, location.X, location.Y, 2, True)
                DrawFlowcell(g, location.X, location.Y, 3, True)
                selectedCount = 2
                selectedList.Append("1,2,3,4")
        End Select

        Dim textBrush As SolidBrush = New SolidBrush(foreColor)
        Dim textHeight As Integer = CInt(g.MeasureString("XX", font).Height)
        ' Centres the text on the picture: 13 is half the 26-pixel height, e.g. text 14 pixels
        ' high moves down 6.
        Dim moveDown As Integer = CInt(13 - (textHeight / 2))
        If selectedCount > 1 Then
            g.DrawString("Flow cells: " & selectedList.ToString, font, textBrush, location.X + _PICTURE_WIDTH + 3, location.Y + moveDown)
        Else
            g.DrawString("Flow cell: " & selectedList.ToString, font, textBrush, location.X + _PICTURE_WIDTH + 3, location.Y + moveDown)
        End If
        textBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the 1-based number of the selected cell at a zero-based position among the selected
    ''' cells, e.g. with cells 2 and 4 selected, position 1 skips cell 2 and returns 4. A negative
    ''' position, or one at or beyond the selected count, throws.
    ''' </summary>
    Public Function GetSelectedIndexFlowcell(ByVal selectionIndex As Integer) As Integer
        Dim index As Integer
        For index = 0 To _useFlowcell.GetUpperBound(0)
            If _useFlowcell(index) Then
                If (selectionIndex = 0) Then Return index + 1
                selectionIndex -= 1
            End If
        Next
        Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidSelectedFlowcellIndex)
    End Function

    ''' <summary>
    ''' The codes share one range: 0 to 3 for single cells, 4 and 5 for the pairs begun at cells 1
    ''' and 3, and 6 for all cells. Any other mode gives an empty list.
    ''' </summary>
    Public Function GetSelectedFlowCellIndex() As List(Of Integer)
        Dim returnList As List(Of Integer) = New List(Of Integer)
        Select Case _immobMode
            Case [SINGLE]
                Dim index As Integer
                For index = 0 To _useFlowcell.GetUpperBound(0)
                    If _useFlowcell(index) Then returnList.Add(index)
                Next
            Case DUAL
                If _useFlowcell(0) Then returnList.Add(4)
                If _useFlowcell(2) Then returnList.Add(5)
            Case MULTI
                returnList.Add(6)
        End Select
        Return returnList
    End Function

    ''' <summary>
    ''' Cells stack 5 pixels apart starting at y+5, e.g. cell index 2 sits at y+15. A selected cell
    ''' gets a longer blue line inside an 11 by 2 box; an unselected cell gets a shorter black line.
    ''' </summary>
    Private Sub DrawFlowcell(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal flowcellIndex As Integer, ByVal selected As Boolean)
        If selected Then
            g.DrawLine(Pens.Blue, x + 4, y + 5 + flowcellIndex * 5, x + 21, y + 5 + flowcellIndex * 5)
            g.DrawRectangle(Pens.Blue, x + 7, y + 4 + flowcellIndex * 5, 11, 2)
        Else
            g.DrawLine(Pens.Black, x + 7, y + 5 + flowcellIndex * 5, x + 18, y + 5 + flowcellIndex * 5)
        End If
    End Sub
End Class
