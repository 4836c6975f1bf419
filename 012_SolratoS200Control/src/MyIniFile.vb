' Lets callers read and write the INI settings handled by IniFile using the ConfigSections and
' ConfigKeys enumerations instead of raw strings. Each overload turns the enum value into its
' member name with ToString and forwards it to the string-keyed IniFile member of the same name.
' Defaults and values pass through unchanged, so the file itself still holds plain section and key
' names. Overloads keeps the base string versions callable alongside these.
Imports Solrato.IO

Public Class MyIniFile
   Inherits IniFile

   Public Sub New(ByVal fileName As String, ByVal readWriteMode As Boolean)
      ' The file name and read/write flag go straight to IniFile.
      MyBase.New(fileName, readWriteMode)
   End Sub

   Public Overloads Function GetString(ByVal section As ConfigSections, ByVal keyName As String, _
                                       Optional ByVal defaultValue As String = "") As String
      ' Only the section is an enum here; keyName is used as given, for keys that have no
      ' ConfigKeys member.
      Return GetString(section.ToString, keyName, defaultValue)
   End Function

   Public Overloads Function GetString(ByVal section As ConfigSections, ByVal key As ConfigKeys, _
                                       Optional ByVal defaultValue As String = "") As String
      Return GetString(section.ToString, key.ToString, defaultValue)
   End Function

#Region "GetInteger"
   Public Overloads Function GetInteger(ByVal section As ConfigSections, ByVal keyName As String, _
                                        ByVal defaultValue As Integer) As Integer
      Return GetInteger(section.ToString, keyName, defaultValue)
   End Function

   Public Overloads Function GetInteger(ByVal section As ConfigSections, ByVal key As ConfigKeys, _
                                        ByVal defaultValue As Integer) As Integer
      ' The default is passed through untouched to the string-keyed GetInteger; this overload only
      ' supplies the names.
      Return GetInteger(section.ToString, key.ToString, defaultValue)
   End Function
#End Region

#Region "GetBoolean"
   Public Overloads Function GetBoolean(ByVal section As ConfigSections, ByVal keyName As String, _
                                        ByVal defaultValue As Boolean) As Boolean
      Return GetBoolean(section.ToString, keyName, defaultValue)
   End Function

   Public Overloads Function GetBoolean(ByVal section As Configsections, ByVal key As ConfigKeys, _
                                        ByVal defaultValue As Boolean) As Boolean
      Return GetBoolean(section.ToString, key.ToString, defaultValue)
   End Function
#End Region


   ''' <summary>
   ''' Looks up a whole section by the enum member's name.
   ''' </summary>
   Public Overloads Function GetSection(ByVal section As ConfigSections) As String
      Return GetSection(section.ToString)
   End Function

   ''' <summary>
   ''' The writers follow the same pattern: the enum becomes the section or key name written to the
   ''' file.
   ''' </summary>
   Public Overloads Sub  SetString(ByVal section As ConfigSections, ByVal keyName As String, ByVal value As String)
      SetString(section.ToString, keyName, value )
   End Sub

   Public Overloads Sub SetString(ByVal section As ConfigSections, ByVal key As ConfigKeys, ByVal value As String)
      SetString(section.ToString, key.ToString, value)
   End Sub

   Public Overloads Sub  SetInteger(ByVal section As ConfigSections, ByVal keyName As String, ByVal value As Integer)
   SetInteger(section.ToString, keyName, value)

   End Sub

   Public Overloads Sub SetInteger(ByVal section As ConfigSections, ByVal key As ConfigKeys, ByVal value As Integer)
         SetInteger(section.ToString, key.ToString, value)

   End Sub

   Public Overloads Sub SetBoolean(ByVal section As ConfigSections, ByVal keyName As String, ByVal value As Boolean)
      SetBoolean(section.ToString, keyName, value)

   End Sub

    
End Class
