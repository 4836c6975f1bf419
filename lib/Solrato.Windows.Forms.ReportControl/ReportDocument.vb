Imports System.Drawing.Printing
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Lays the prepared sections of a report out on pages, as lines of text, tables and pictures,
''' and draws them on the printer or on page images for the preview.
''' </summary>
Friend Class ReportDocument
    Inherits PrintDocument

    ''' <summary>
    ''' Units per inch of the page images: one unit is a hundredth of an inch, as on the printer.
    ''' </summary>
    Friend Const Resolution As Integer = 100
    ''' <summary>
    ''' The page of the preview, A4, and its printable area inside one-inch margins.
    ''' </summary>
    Friend Shared ReadOnly PageSize As New Size(827, 1169)
    Friend Shared ReadOnly PreviewMarginBounds As New Rectangle(100, 100, 627, 969)
    ''' <summary>
    ''' That printable area in hundredths of a centimetre.
    ''' </summary>
    Friend Shared ReadOnly PrintableSize As New Size(CInt(Math.Floor(627 * 2.54)), CInt(Math.Floor(969 * 2.54)))

    Private ReadOnly _sections As List(Of PrepareReportSectionEventArgs)
    Private _pages As List(Of List(Of ReportBlock))
    Private _pageIndex As Integer

    Friend Sub New(ByVal sections As List(Of PrepareReportSectionEventArgs))
        _sections = sections
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        _pages = Nothing
        _pageIndex = 0
        MyBase.OnBeginPrint(e)
    End Sub

    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        MyBase.OnPrintPage(e)
        If _pages Is Nothing Then _pages = Paginate(e.Graphics, e.MarginBounds)
        If _pages.Count > 0 Then DrawPage(e.Graphics, e.MarginBounds, _pages(_pageIndex))
        _pageIndex += 1
        e.HasMorePages = _pageIndex < _pages.Count
    End Sub

    ''' <summary>
    ''' Draws every page on an image of the preview page.
    ''' </summary>
    Friend Function RenderPages() As List(Of Bitmap)
        Dim images As New List(Of Bitmap)
        Dim pages As List(Of List(Of ReportBlock)) = Nothing
        Do
            Dim image As New Bitmap(PageSize.Width, PageSize.Height)
            image.SetResolution(Resolution, Resolution)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.White)
                If pages Is Nothing Then pages = Paginate(g, PreviewMarginBounds)
                If pages.Count > 0 Then DrawPage(g, PreviewMarginBounds, pages(images.Count))
            End Using
            images.Add(image)
        Loop While images.Count < pages.Count
        Return images
    End Function

    ''' <summary>
    ''' Splits the report into pages that fit bounds. A section that asks for it starts a new page.
    ''' </summary>
    Friend Function Paginate(ByVal g As Graphics, ByVal bounds As Rectangle) As List(Of List(Of ReportBlock))
        Dim pages As New List(Of List(Of ReportBlock))
        Dim page As List(Of ReportBlock) = Nothing
        Dim y As Single
        For Each block As ReportBlock In CreateBlocks()
            block.Measure(g, bounds.Width, bounds.Height)
            If page Is Nothing OrElse (page.Count > 0 AndAlso (block.StartsPage OrElse y + block.Height > bounds.Height)) Then
                page = New List(Of ReportBlock)
                pages.Add(page)
                y = 0
            End If
            page.Add(block)
            y += block.Height
        Next
        Return pages
    End Function

    Private Sub DrawPage(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal page As List(Of ReportBlock))
        Dim y As Single = bounds.Top
        For Each block As ReportBlock In page
            block.Draw(g, bounds.Left, y, bounds.Width)
            y += block.Height
        Next
    End Sub

    ''' <summary>
    ''' Each section gives its display name as heading, a line for each variable that has a value
    ''' (a paragraph a line; a picture below its name), and a table of its rows under the names of
    ''' their columns.
    ''' </summary>
    Private Function CreateBlocks() As List(Of ReportBlock)
        Dim blocks As New List(Of ReportBlock)
        For Each section As PrepareReportSectionEventArgs In _sections
            blocks.Add(New ReportBlock(True, section.ReportSection.StartOnNewPage, section.ReportSection.DisplayName))
            For Each variable As VariableItem In section.Variables
                Dim value As Object = PlainValue(variable.Value)
                If TypeOf value Is Image Then
                    blocks.Add(New ReportBlock(False, False, variable.Name))
                    blocks.Add(New ReportBlock(False, False, value))
                ElseIf CStr(value).Length > 0 Then
                    Dim label As String = variable.Name
                    For Each paragraph As String In CStr(value).Replace(vbCr, "").Split(ControlChars.Lf)
                        blocks.Add(New ReportBlock(False, False, label, paragraph))
                        label = String.Empty
                    Next
                End If
            Next
            Dim columns As New List(Of String)
            For Each row As TableRowItem In section.TableRows
                columns.AddRange(row.Select(Function(cell) cell.Name).Except(columns).ToArray())
            Next
            If columns.Count > 0 Then blocks.Add(New ReportBlock(True, False, columns.ToArray()))
            For Each row As TableRowItem In section.TableRows
                blocks.Add(New ReportBlock(False, False, columns.Select(Function(name) If(row.Contains(name), PlainValue(row(name).Value), String.Empty)).ToArray()))
            Next
        Next
        Return blocks
    End Function

    ''' <summary>
    ''' A picture as it is; anything else as plain text, RTF and HTML without their markup.
    ''' </summary>
    Private Shared Function PlainValue(ByVal value As Object) As Object
        If TypeOf value Is Image Then Return value
        Dim text As String = If(value Is Nothing, String.Empty, value.ToString())
        If text.StartsWith("{\rtf") Then
            Using box As New RichTextBox()
                box.Rtf = text
                Return box.Text
            End Using
        End If
        If text.TrimStart().StartsWith("<") Then
            text = Regex.Replace(text, "<(head|style|script)\b.*?</\1>", String.Empty, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            text = Regex.Replace(text, "<(br|/p|/div|/tr|/li|/h\d)\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
            Return WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", String.Empty))
        End If
        Return text
    End Function

End Class

''' <summary>
''' A line of the laid-out report: its cells side by side in equal widths, each a text or a picture.
''' </summary>
Friend Class ReportBlock

    Private Shared ReadOnly TextFont As New Font(FontFamily.GenericSansSerif, 9)
    Private Shared ReadOnly BoldFont As New Font(TextFont, FontStyle.Bold)
    Private Const Padding As Single = 3

    Friend Sub New(ByVal bold As Boolean, ByVal startsPage As Boolean, ByVal ParamArray cells() As Object)
        Me.Bold = bold
        Me.StartsPage = startsPage
        Me.Cells = cells
    End Sub

    Friend ReadOnly Property Bold() As Boolean
    Friend ReadOnly Property StartsPage() As Boolean
    Friend ReadOnly Property Cells() As Object()
    Friend Property Height() As Single

    ''' <summary>
    ''' Sets Height to fit the cells into width; a picture is scaled to its cell's width, at most
    ''' to the height of a page.
    ''' </summary>
    Friend Sub Measure(ByVal g As Graphics, ByVal width As Single, ByVal pageHeight As Single)
        Dim cellWidth As Single = width / Cells.Length
        Height = 0
        For Each cell As Object In Cells
            Dim cellHeight As Single
            If TypeOf cell Is Image Then
                cellHeight = Math.Min(CType(cell, Image).Height * cellWidth / CType(cell, Image).Width, pageHeight - Padding)
            Else
                cellHeight = g.MeasureString(CStr(cell), If(Bold, BoldFont, TextFont), CInt(cellWidth) - 2 * Padding).Height
            End If
            Height = Math.Max(Height, cellHeight + Padding)
        Next
    End Sub

    Friend Sub Draw(ByVal g As Graphics, ByVal left As Single, ByVal top As Single, ByVal width As Single)
        Dim cellWidth As Single = width / Cells.Length
        For i As Integer = 0 To Cells.Length - 1
            Dim x As Single = left + i * cellWidth
            If TypeOf Cells(i) Is Image Then
                Dim picture As Image = CType(Cells(i), Image)
                Dim scale As Single = Math.Min(cellWidth / picture.Width, (Height - Padding) / picture.Height)
                g.DrawImage(picture, x, top, picture.Width * scale, picture.Height * scale)
            Else
                g.DrawString(CStr(Cells(i)), If(Bold, BoldFont, TextFont), Brushes.Black, New RectangleF(x + Padding, top, cellWidth - 2 * Padding, Height))
            End If
        Next
    End Sub

End Class
