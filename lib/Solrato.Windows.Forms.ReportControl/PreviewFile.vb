' Writes prepared report sections to an XML file in the temp folder and rebuilds them from it for
' the preview. Write stores each section's name, display name, new-page flag, variables and table
' rows. ReadSections reads them back in the same order into new section arguments. Values come
' back as strings, except pictures, which are stored as PNG and come back as Images. Section keys
' and declared field sizes are not written, so the rebuilt sections have Nothing as key and an
' empty size table.
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' A report printed to a file for the preview: its sections with their variables and table
''' rows, as XML (pictures as PNG in base64).
''' </summary>
Public Class PreviewFile

    Friend Sub New(ByVal fileName As String)
        Me.FileName = fileName
    End Sub

    Public ReadOnly Property FileName() As String

    ''' <summary>
    ''' Writes the sections to a new file in the temp folder.
    ''' </summary>
    Friend Shared Function Write(ByVal sections As List(Of PrepareReportSectionEventArgs)) As PreviewFile
        Dim report As New XElement("Report")
        For Each section As PrepareReportSectionEventArgs In sections
            report.Add(New XElement("Section",
                New XAttribute("Name", section.ReportSection.ReportSectionName),
                New XAttribute("DisplayName", section.ReportSection.DisplayName),
                New XAttribute("NewPage", section.ReportSection.StartOnNewPage),
                section.Variables.Select(Function(variable) ToElement("Variable", variable)),
                section.TableRows.Select(Function(row) New XElement("Row", row.Select(Function(cell) ToElement("Column", cell))))))
        Next
        ' GetTempFileName creates an empty file with a unique name, which Save then overwrites.
        Dim file As New PreviewFile(Path.GetTempFileName())
        report.Save(file.FileName)
        Return file
    End Function

    ''' <summary>
    ''' Reads the sections back.
    ''' </summary>
    Friend Function ReadSections() As List(Of PrepareReportSectionEventArgs)
        Dim sections As New List(Of PrepareReportSectionEventArgs)
        For Each element As XElement In XElement.Load(FileName).Elements("Section")
            ' The empty size table makes GetVariableProperty on a rebuilt section always fall back
            ' to the printable area. CBool reads the "true" or "false" text that XAttribute wrote.
            Dim section As New PrepareReportSectionEventArgs(New ReportSection(element.@Name, element.@DisplayName, Nothing, CBool(element.@NewPage)), New Dictionary(Of String, Size))
            For Each variable As XElement In element.Elements("Variable")
                section.Variables.SetVariable(variable.@Name, FromElement(variable))
            Next
            For Each row As XElement In element.Elements("Row")
                Dim tableRow As TableRowItem = section.TableRows.AddTableRow()
                For Each cell As XElement In row.Elements("Column")
                    tableRow.SetColumnVariable(cell.@Name, FromElement(cell))
                Next
            Next
            sections.Add(section)
        Next
        Return sections
    End Function

    Private Shared Function ToElement(ByVal name As String, ByVal item As VariableItem) As XElement
        Dim element As New XElement(name, New XAttribute("Name", item.Name))
        If TypeOf item.Value Is Image Then
            Dim picture As Image = CType(item.Value, Image)
            ' The picture is redrawn at the same pixel size on a white bitmap, so transparent
            ' areas become white and any Image type can be saved as PNG.
            Using image As New Bitmap(picture.Width, picture.Height), stream As New MemoryStream()
                Using g As Graphics = Graphics.FromImage(image)
                    g.Clear(Color.White)
                    g.DrawImage(picture, 0, 0, picture.Width, picture.Height)
                End Using
                image.Save(stream, ImageFormat.Png)
                element.Add(New XAttribute("Picture", "png"))
                element.Value = Convert.ToBase64String(stream.ToArray())
            End Using
        ElseIf item.Value IsNot Nothing Then
            ' A Nothing value leaves the element empty, so it reads back as an empty string.
            element.Value = item.Value.ToString()
        End If
        Return element
    End Function

    Private Shared Function FromElement(ByVal element As XElement) As Object
        If element.@Picture Is Nothing Then Return element.Value
        ' GDI+ needs the stream to stay open for the Image's lifetime, so the MemoryStream is not
        ' disposed here.
        Return Image.FromStream(New MemoryStream(Convert.FromBase64String(element.Value)))
    End Function

End Class
