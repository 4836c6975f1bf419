' Reads typed values from one named section of an IniFile through the ISimpleBagReader interface.
' The section is fixed at construction, so each call supplies only a key and a default. Boolean,
' Integer and String reads go straight to the IniFile's typed getters. Double and Long reads fetch
' the raw text and convert it here.
Imports Solrato.IO

Friend Class SimpleIniBag
    Implements ISimpleBagReader

#Region " Member variables "
    ''' <summary>
    ''' Shared by every getter and fixed at construction, so one instance reads only one section.
    ''' </summary>
    Protected _iniFile As IniFile
    Protected _sectionName As String
#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " Constructor "

    Public Sub New(ByVal iniFile As IniFile, ByVal sectionName As String)
        _iniFile = iniFile
        _sectionName = sectionName
    End Sub

#End Region

    '--------------------------------------------------------------------------------------------------------
#Region " ISimpleBagReader.GetSomething "

    Public Function GetBoolean(ByVal key As String, ByVal defaultValue As Boolean) As Boolean _
                Implements ISimpleBagReader.GetBoolean
        Return _iniFile.GetBoolean(_sectionName, key, defaultValue)
    End Function

    Public Function GetDouble(ByVal key As String, ByVal defaultValue As Double) As Double _
                Implements ISimpleBagReader.GetDouble
        ' The value is read as text so that it can be parsed with invariant formatting rather than
        ' by the IniFile.
        Dim value As String = _iniFile.GetString(_sectionName, key, "")
        Dim result As Double
        ' Invariant culture means a dot is always the decimal separator, so "1.5" reads as 1.5 on
        ' every system locale. Text that doesn't parse returns defaultValue.
        If Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, result) Then
            Return result
        End If
        Return defaultValue
    End Function

    Public Function GetInteger(ByVal key As String, ByVal defaultValue As Integer) As Integer _
                Implements ISimpleBagReader.GetInteger
        Return _iniFile.GetInteger(_sectionName, key, defaultValue)
    End Function

    Public Function GetLong(ByVal key As String, ByVal defaultValue As Long) As Long _
                Implements ISimpleBagReader.GetLong
        Dim value As String = _iniFile.GetString(_sectionName, key, "")
        Try
            ' Returning the String from a Long function converts it implicitly. Text that can't be
            ' converted throws, and the Catch turns that into defaultValue.
            Return value
        Catch
            Return defaultValue
        End Try
    End Function

    Public Function GetString(ByVal key As String, ByVal defaultValue As String) As String _
                Implements ISimpleBagReader.GetString
        Return _iniFile.GetString(_sectionName, key, defaultValue)
    End Function

#End Region

End Class
