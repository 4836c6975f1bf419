'Holds Vial Display Name mapping information and performs the mapping.
Friend Class VialDisplayNameMapper

   Private _removeTextCollection As New Specialized.StringCollection
   Private _prefix As String = ""
   Private _includeRackId As Boolean = True
   ''' <summary>
   ''' Keys are compared case-insensitively, so a vial name matches its mapping whatever its case,
   ''' even though keys are also stored uppercased when loaded.
   ''' </summary>
   Private _vialNameMap As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

   Public ReadOnly Property IncludeRackId() As Boolean
      Get
         Return _includeRackId
      End Get
   End Property

   Public ReadOnly Property IsDisplayNamesDefined() As Boolean
      Get
         ' Only remove texts, mappings or a non-empty prefix count as defined display names; the
         ' INCLUDERACKID setting alone does not.
         If _removeTextCollection.Count <= 0 AndAlso _vialNameMap.Count <= 0 AndAlso _prefix = "" Then
            Return False
         Else
            Return True
         End If
      End Get
   End Property

   ''' <summary>
   ''' On return, line holds the next section header, or Nothing at the end of the stream, so the
   ''' caller can go on parsing from there.
   ''' </summary>
   Friend Sub New(ByVal rackFileStream As IO.StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
      Me.LoadVialDisplayNameSection(rackFileStream, strictSyntaxChecking, line)
   End Sub

   'Maps Vial Names to Vial Display Names.
   Friend Function GetVialDisplayName(ByVal [name] As String) As String
      Dim sb As New System.Text.StringBuilder(_prefix)

      ' An explicit mapping takes precedence, and remove texts are not applied to it; the prefix
      ' is prepended in both cases.
      If _vialNameMap.ContainsKey([name]) Then
         sb.Append(CStr(_vialNameMap([name])))
      Else
         Dim text As String
         ' Only the first remove text found in the name is applied, case-sensitively, but every
         ' occurrence of it is removed. For example, with REMOVE=_std and PREFIX=S-, "A1_std"
         ' becomes "S-A1".
         For Each text In _removeTextCollection
            If text.Length > 0 AndAlso [name].IndexOf(text) >= 0 Then
               [name] = [name].Replace(text, "")
               Exit For
            End If
         Next
         sb.Append([name])
      End If

      Return sb.ToString() 'Note that this may return an empty string!
   End Function

   'Loads Vial Display Name definitions from the Rack File.
   Private Sub LoadVialDisplayNameSection(ByVal rackFileStream As IO.StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
      line = rackFileStream.ReadLine

      While line IsNot Nothing

         line = line.Trim()

         ' A section header ends this section and is handed back through line.
         If line.StartsWith("[") Then Exit While

         ' The line is split at the first '=', so a value may itself contain '='.
         Dim equalSignPos As Integer = line.IndexOf("="c)
         If line.Length = 0 Then
         ElseIf line.StartsWith(";") Then
         ElseIf equalSignPos >= 0 Then
            Dim keyword As String = line.Substring(0, equalSignPos)
            Dim value As String = line.Substring(equalSignPos + 1)

            keyword = keyword.Trim().ToUpper()
            Select Case keyword
               Case "REMOVE"
                  _removeTextCollection.Add(value.Trim())

               Case "PREFIX"
                  ' The value is not trimmed, so spaces around the prefix are kept.
                  _prefix = value

               Case "INCLUDERACKID"

                  value = value.Trim().ToUpper()
                  ' Only the first character is checked, so "Yes", "true" and "1" all give True.
                  If value.StartsWith("Y") OrElse value.StartsWith("T") OrElse value.StartsWith("1") Then
                     _includeRackId = True
                  ElseIf value.StartsWith("N") OrElse value.StartsWith("F") OrElse value.StartsWith("0") Then
                     _includeRackId = False
                  Else
                     Throw New RackTrayException(RackTrayExceptionType.InvalidBooleanValueInRackFile, line)
                  End If

               Case Else

                  ' Any other keyword maps a vial name. A repeated name makes Hashtable.Add throw,
                  ' and leading spaces in the value are kept.
                  _vialNameMap.Add(keyword, value.TrimEnd)

            End Select

         Else
            ' A line with no '=' is skipped silently unless strict checking is on.
            If strictSyntaxChecking Then
               ' We want to display a message to the user saying that a garbage line has been detected in the INI file. 
               Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileVialDisplayNameSection, line)
            End If
         End If

         line = rackFileStream.ReadLine
      End While
   End Sub



End Class
