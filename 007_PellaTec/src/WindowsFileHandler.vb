Imports System
Imports System.IO
Imports System.Text

''' <summary>
''' Handles read / write to file
''' </summary>
Public NotInheritable Class WindowsFileHandler

    ''' <summary>
    ''' supress contruction
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Reads as Windows-1252. The True argument lets a byte order mark override that, so UTF-8 or
    ''' UTF-16 files with a mark are still decoded correctly.
    ''' </summary>
    Public Shared Function GetStreamReader(fileName As String) As StreamReader
        Return New StreamReader(fileName, System.Text.Encoding.GetEncoding(1252), True)
    End Function

    ''' <summary>
    ''' Overwrites any existing file. Code page 1252 has no byte order mark, so none is written.
    ''' </summary>
    Public Shared Function GetStreamWriter(fileName As String) As StreamWriter
        Return New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding(1252))
    End Function

    ''' <summary>
    ''' Appends to the end, creating the file if it does not exist.
    ''' </summary>
    Public Shared Function GetStreamWriterWithAppend(fileName As String) As StreamWriter
        Return New StreamWriter(fileName, True, System.Text.Encoding.GetEncoding(1252))
    End Function


    ''' <summary>
    ''' The reader is closed by Using even when ReadToEnd throws.
    ''' </summary>
    Public Shared Function GetAllTextAsString(fileName As String) As String
        Using reader As StreamReader = GetStreamReader(fileName)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' returns all rows as a collection of strings
    ''' </summary>
    ''' <param name="fileName">name of file tor read from</param>
    ''' <returns>collection of strings with all the lines</returns>
    Public Shared Function GetAllTextAsStrings(fileName As String) As Collections.Specialized.StringCollection
        Dim rows As New Collections.Specialized.StringCollection
        Using reader As StreamReader = GetStreamReader(fileName)
            ' Peek returns -1 at end of stream, so a trailing newline adds no empty row. An empty
            ' file gives an empty collection. ReadLine drops the CR/LF.
            Do While reader.Peek() >= 0
                rows.Add(reader.ReadLine())
            Loop
        End Using
        Return rows
    End Function

    Public Shared Sub WriteStringToFile(fileName As String, fileText As String)
        Using writer As StreamWriter = GetStreamWriter(fileName)
            writer.Write(fileText)
        End Using
    End Sub

    Public Shared Sub AppendStringToFile(fileName As String, fileText As String)
        Using writer As StreamWriter = GetStreamWriterWithAppend(fileName)
            writer.Write(fileText)
        End Using
    End Sub
    ''' <summary>
    ''' writes a collection of strings to file.
    ''' </summary>
    ''' <param name="fileName">name of file tor write to</param>
    ''' <param name="fileRows">string of rows to write</param>
    Public Shared Sub WriteStringsToFile(fileName As String, fileRows As Collections.Specialized.StringCollection)
        ' WriteLine ends every row, including the last, with a line break. A Nothing collection
        ' throws.
        Using writer As StreamWriter = GetStreamWriter(fileName)
            Dim e As Collections.Specialized.StringEnumerator = fileRows.GetEnumerator
            Do While e.MoveNext
                Dim row As String = e.Current
                writer.WriteLine(row)
            Loop

        End Using
    End Sub
    ''' <summary>
    ''' append a collection of strings to file.
    ''' </summary>
    ''' <param name="fileName">name of file tor write to</param>
    ''' <param name="fileRows">string of rows to write</param>
    Public Shared Sub AppendStringsToFile(fileName As String, fileRows As Collections.Specialized.StringCollection)
        ' Same as WriteStringsToFile but keeps the existing content and writes after it.
        Using writer As StreamWriter = GetStreamWriterWithAppend(fileName)
            Dim e As Collections.Specialized.StringEnumerator = fileRows.GetEnumerator
            Do While e.MoveNext
                Dim row As String = e.Current
                writer.WriteLine(row)
            Loop
        End Using
    End Sub
End Class
