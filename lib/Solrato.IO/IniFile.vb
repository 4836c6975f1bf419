Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Reads and writes a Windows ini file ("[Section]" lines, "key=value" lines, ";" comments).
''' Section and key names match without regard to case and the first matching key wins.
''' Every Set writes the file at once. With readEveryCall False the file is read once when the
''' object is made; with True every Get reads the file again, so changes made to it by others
''' in the meantime are seen. A missing file reads as empty and is created by the first Set.
''' </summary>
Public Class IniFile

    Private Shared ReadOnly _encoding As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly _fileName As String
    Private ReadOnly _readEveryCall As Boolean
    Private _lines As New List(Of String)

    Public Sub New(ByVal fileName As String, ByVal readEveryCall As Boolean)
        _fileName = fileName
        _readEveryCall = readEveryCall
        Load()
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>True when the first line that is neither blank nor a comment is a "[Section]" line.</summary>
    Public Shared Function IsIniFile(ByVal fileName As String) As Boolean
        For Each line As String In File.ReadAllLines(fileName, _encoding)
            Dim text As String = line.Trim()
            If text.Length > 0 AndAlso Not text.StartsWith(";") Then
                Return text.StartsWith("[") AndAlso text.EndsWith("]")
            End If
        Next
        Return False
    End Function

    Public Function GetString(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As String = "") As String
        Refresh()
        Dim index As Integer = FindKey(section, key)
        If index < 0 Then Return defaultValue
        Dim value As String = _lines(index).Substring(_lines(index).IndexOf("="c) + 1).Trim()
        If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then value = value.Substring(1, value.Length - 2)
        Return value
    End Function

    Public Function GetInteger(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim result As Integer
        If Integer.TryParse(GetString(section, key, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, result) Then Return result
        Return defaultValue
    End Function

    Public Function GetDouble(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Double = 0) As Double
        Dim result As Double
        If Double.TryParse(GetString(section, key, Nothing), NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>"1", "true" and "yes" read as True; "0", "false" and "no" as False; anything else gives the default.</summary>
    Public Function GetBoolean(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Boolean = False) As Boolean
        Dim value As String = GetString(section, key, String.Empty).ToLowerInvariant()
        Select Case value
            Case "1", "true", "yes"
                Return True
            Case "0", "false", "no"
                Return False
        End Select
        Return defaultValue
    End Function

    ''' <summary>The section's lines, each ending with a line feed, without trailing blank lines; Nothing if there is no such section.</summary>
    Public Function GetSection(ByVal section As String) As String
        Refresh()
        Dim index As Integer = FindSection(section)
        If index < 0 Then Return Nothing
        Dim last As Integer = SectionEnd(index)
        Do While last > index AndAlso _lines(last).Trim().Length = 0
            last -= 1
        Loop
        Dim text As New StringBuilder
        For i As Integer = index + 1 To last
            text.Append(_lines(i)).Append(vbLf)
        Next
        Return text.ToString()
    End Function

    Public Sub SetString(ByVal section As String, ByVal key As String, ByVal value As String)
        Refresh()
        Dim line As String = key & "=" & value
        Dim index As Integer = FindKey(section, key)
        If index >= 0 Then
            _lines(index) = _lines(index).Substring(0, _lines(index).IndexOf("="c) + 1) & value
        Else
            Dim header As Integer = FindSection(section)
            If header < 0 Then
                If _lines.Count > 0 AndAlso _lines(_lines.Count - 1).Trim().Length > 0 Then _lines.Add(String.Empty)
                _lines.Add("[" & section & "]")
                _lines.Add(line)
            Else
                Dim last As Integer = SectionEnd(header)
                Do While last > header AndAlso _lines(last).Trim().Length = 0
                    last -= 1
                Loop
                _lines.Insert(last + 1, line)
            End If
        End If
        File.WriteAllLines(_fileName, _lines.ToArray(), _encoding)
    End Sub

    Public Sub SetInteger(ByVal section As String, ByVal key As String, ByVal value As Integer)
        SetString(section, key, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub SetDouble(ByVal section As String, ByVal key As String, ByVal value As Double)
        SetString(section, key, value.ToString("R", CultureInfo.InvariantCulture))
    End Sub

    Public Sub SetBoolean(ByVal section As String, ByVal key As String, ByVal value As Boolean)
        SetString(section, key, value.ToString())
    End Sub

    Private Sub Refresh()
        If _readEveryCall Then Load()
    End Sub

    Private Sub Load()
        If File.Exists(_fileName) Then
            _lines = New List(Of String)(File.ReadAllLines(_fileName, _encoding))
        Else
            _lines = New List(Of String)
        End If
    End Sub

    Private Function FindSection(ByVal section As String) As Integer
        Dim header As String = "[" & section.Trim() & "]"
        For i As Integer = 0 To _lines.Count - 1
            If String.Compare(_lines(i).Trim(), header, StringComparison.OrdinalIgnoreCase) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Index of the section's last line (before the next header or the end of the file).</summary>
    Private Function SectionEnd(ByVal header As Integer) As Integer
        For i As Integer = header + 1 To _lines.Count - 1
            If _lines(i).TrimStart().StartsWith("[") Then Return i - 1
        Next
        Return _lines.Count - 1
    End Function

    Private Function FindKey(ByVal section As String, ByVal key As String) As Integer
        Dim header As Integer = FindSection(section)
        If header < 0 Then Return -1
        For i As Integer = header + 1 To SectionEnd(header)
            Dim equals As Integer = _lines(i).IndexOf("="c)
            If equals > 0 AndAlso Not _lines(i).TrimStart().StartsWith(";") AndAlso _
                String.Compare(_lines(i).Substring(0, equals).Trim(), key.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                Return i
            End If
        Next
        Return -1
    End Function

End Class
