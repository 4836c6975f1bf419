Imports Solrato.IO

Namespace Configuration

    ''' <summary>
    ''' Settings of an ini file, named "Section/Key". The file is read once, when the object is
    ''' made, and never written.
    ''' </summary>
    Public Class IniConfiguration

        Private ReadOnly _iniFile As IniFile

        ''' <param name="name">The configuration's name.</param>
        ''' <param name="readOnly">The parts only read configurations; the file is never written.</param>
        Public Sub New(ByVal name As String, ByVal fileName As String, ByVal [readOnly] As Boolean)
            _iniFile = New IniFile(fileName, False)
        End Sub

        ''' <summary>The value of "Section/Key", or Nothing if the file has no such key.</summary>
        Public Function GetSetting(ByVal path As String) As String
            Return GetDefaultSetting(path, Nothing)
        End Function

        Public Function GetDefaultSetting(ByVal path As String, ByVal defaultValue As String) As String
            Dim slash As Integer = path.IndexOf("/"c)
            Return _iniFile.GetString(path.Substring(0, slash), path.Substring(slash + 1), defaultValue)
        End Function

        Public Function ContainsSetting(ByVal path As String) As Boolean
            Return GetSetting(path) IsNot Nothing
        End Function

        Public Function ContainsSection(ByVal section As String) As Boolean
            Return _iniFile.GetSection(section) IsNot Nothing
        End Function

        ''' <summary>The section's lines that are neither blank nor comments, or Nothing if there is no such section.</summary>
        Public Function GetSection(ByVal section As String) As ArrayList
            Dim text As String = _iniFile.GetSection(section)
            If text Is Nothing Then Return Nothing
            Dim lines As New ArrayList
            For Each line As String In text.Split(ControlChars.Lf)
                If line.Trim().Length > 0 AndAlso Not line.TrimStart().StartsWith(";") Then lines.Add(line.Trim())
            Next
            Return lines
        End Function

    End Class

End Namespace
