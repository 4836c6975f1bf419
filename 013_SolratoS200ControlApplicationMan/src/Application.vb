' Reads and writes text files in the Windows-1252 code page, as one string or as a list of lines,
' either overwriting or appending. Each helper opens its stream through one of the three factory
' functions and disposes it before returning. A small event-args type carries the reason a wizard
' closed.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text

Public NotInheritable Class WindowsFileHandler
    ''' <summary>
    ''' The class only exposes shared helpers, so the private constructor keeps it from being
    ''' created.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Public Shared Function GetStreamReader(ByVal fileName As String) As StreamReader
        ' Passing True lets a byte order mark at the start of the file override the 1252 default,
        ' so UTF-8 or UTF-16 files with a BOM still decode.
        Return New StreamReader(fileName, Encoding.GetEncoding(1252), True)
    End Function
    Public Shared Function GetStreamWriter(ByVal fileName As String) As StreamWriter
        ' False truncates an existing file; 1252 has no preamble, so no byte order mark is
        ' written.
        Return New StreamWriter(fileName, False, Encoding.GetEncoding(1252))
    End Function
    Public Shared Function GetStreamWriterWithAppend(ByVal fileName As String) As StreamWriter
        Return New StreamWriter(fileName, True, Encoding.GetEncoding(1252))
    End Function

    Public Shared Function GetAllTextAsString(ByVal fileName As String) As String
        Using reader As StreamReader = GetStreamReader(fileName)
            Return reader.ReadToEnd()
        End Using
    End Function
    Public Shared Function GetAllTextAsStrings(ByVal fileName As String) As StringCollection
        GetAllTextAsStrings = New StringCollection

        Using reader As StreamReader = GetStreamReader(fileName)
            ' Peek returns -1 at end of stream; ReadLine drops terminators, so "a", newline, "b",
            ' newline gives two rows, and an empty file gives none.
            While reader.Peek >= 0
                GetAllTextAsStrings.Add(reader.ReadLine)
            End While
        End Using
    End Function

    Public Shared Sub WriteStringToFile(ByVal fileName As String, ByVal fileText As String)
        Using writer As StreamWriter = GetStreamWriter(fileName)
            writer.Write(fileText)
        End Using
    End Sub

    Public Shared Sub AppendStringToFile(ByVal fileName As String, ByVal fileText As String)
        Using writer As StreamWriter = GetStreamWriterWithAppend(fileName)
            writer.Write(fileText)
        End Using
    End Sub

    Public Shared Sub WriteStringsToFile(ByVal fileName As String, ByVal fileRows As StringCollection)
        Using writer As StreamWriter = GetStreamWriter(fileName)
            Dim row As String
            For Each row In fileRows
                ' Every row, the last included, ends with a newline, so GetAllTextAsStrings reads
                ' back the same rows.
                writer.WriteLine(row)
            Next
        End Using
    End Sub

    Public Shared Sub AppendStringsToFile(ByVal fileName As String, ByVal fileRows As StringCollection)
        Using writer As StreamWriter = GetStreamWriterWithAppend(fileName)
            Dim row As String
            For Each row In fileRows
                writer.WriteLine(row)
            Next
        End Using
    End Sub
End Class

Public Class WizardClosedEventArgs
    Inherits EventArgs
    Private _reason As WizardCloseReason
    Public ReadOnly Property Reason() As WizardCloseReason
        Get
            Return _reason
        End Get
    End Property

    ''' <summary>
    ''' Only code in this assembly can create it, and the reason cannot change afterwards.
    ''' </summary>
    Friend Sub New(ByVal reason As WizardCloseReason)
        MyBase.New()
        _reason = reason
    End Sub
End Class
