Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions


''' <summary>
''' Event log text with one event per line in the form "F&lt;time ms&gt;;&lt;event
''' id&gt;;&lt;parameters&gt;", each line ended by LF. The stored stream also has a leading "2"
''' line.
''' </summary>
Public Class CycleEventLog

   ''' <summary>
   ''' While false, lookups return Nothing, 0 or NaN and Save writes nothing.
   ''' </summary>
   Protected Valid As Boolean = False

   Private Const EVENTLOG_STREAMNAME As String = "EventLog"
   Private _eventLogData As String = ""

   ''' <summary>
   ''' Checks validity
   ''' </summary>
   Public ReadOnly Property IsValid() As Boolean
      Get
         Return Valid
      End Get
   End Property


   ''' <summary>
   ''' Returns or sets event data
   ''' </summary>
   Public Property EventLogData() As String
      Get
         Return _eventLogData
      End Get
      Set(ByVal value As String)
         Dim lines() As String
         ' Each non-blank line must start with F or f, digits, ';', digits and ';', as in
         ' "F1500;12;a3". Only this start of the line is checked.
         Dim badsyntax As New Regex("\A[fF]\d+;\d+;", RegexOptions.Compiled Or RegexOptions.Singleline)
         Dim line As String
         Dim nLine As Integer
         Dim sbTemp As New StringBuilder
         ' CRLF becomes LF; blank lines are dropped and every kept line ends in LF, which
         ' GetEvent needs to find the end of an event.
         value = value.Replace(vbCrLf, vbLf)

         lines = value.Split(New Char() {ControlChars.Lf})
         nLine = 0
         For Each line In lines
            nLine += 1
            line = line.Trim()
            If line.Length > 0 Then
               ' Check that the line contains valid event data
               If Not badsyntax.IsMatch(line) Then
                  Throw New Solrato.Math.ExpressionEvaluator.SyntaxException("Invalid syntax at line " & nLine & " : '" & line & "'")
               End If
               sbTemp.Append(line)
               sbTemp.Append(ControlChars.Lf)
            End If
         Next
         _eventLogData = sbTemp.ToString()
         ' Validity depends on the length of the normalized input, not on how many event lines
         ' were kept.
         Valid = (value.Length > 3)
      End Set
   End Property

   ''' <summary>
   ''' Loads the event log
   ''' </summary>
   ''' <param name="cycleStorage">Cycle base file storage handle</param>
   ''' <remarks>No exception thrown if eventlog does not exist in base file</remarks>
   Public Sub New(ByVal cycleStorage As Integer)
      ' The read buffer is fixed at 32000 characters.
      Dim sbEventLogData As String = New String(vbNullChar, 32000)
      Dim nlErrorCode As Integer
      Dim nDataSize As Integer
      nlErrorCode = dStmLoad(cycleStorage, EVENTLOG_STREAMNAME, sbEventLogData, sbEventLogData.Length, nDataSize)
      If nlErrorCode <> 0 Then
         ' no eventlog -> invalid eventlog data
         Exit Sub
      End If
      sbEventLogData = sbEventLogData.Substring(0, nDataSize)
      ' Only a stream that starts with "2" and LF is accepted; anything else leaves the log
      ' empty and invalid.
      If sbEventLogData.Length >= 2 AndAlso sbEventLogData(0) = "2"c AndAlso sbEventLogData(1) = ControlChars.Lf Then
         ' A trailing LF is ensured so the last event can be cut at its line end.
         If Not sbEventLogData.EndsWith(vbLf) Then
            sbEventLogData &= vbLf
         End If
         ' The "2" header line is removed here and written again by Save.
         _eventLogData = sbEventLogData.Substring(2)
         Valid = True
      End If
   End Sub

   ''' <summary>
   ''' Saves the event log
   ''' </summary>
   ''' <param name="cycleStorage">Cycle base file storage handle</param>
   ''' <exception cref="RTFReportException">If event log data is not saved</exception>
   ''' <remarks>No exception thrown is eventlog is invalid</remarks>
   Public Sub Save(ByVal cycleStorage As Integer)
      ' An invalid log is not written, so any existing stream is left as it was.
      If Valid Then
         Dim sbEventLogData As New StringBuilder
         Dim nlErrorCode As Integer
         ' Process data for new (update) version
         sbEventLogData.Append("2"c)
         sbEventLogData.Append(ControlChars.Lf)
         sbEventLogData.Append(_eventLogData)
         ' Save
         Dim eventlogData As String = sbEventLogData.ToString()
         nlErrorCode = dStmSave(cycleStorage, EVENTLOG_STREAMNAME, eventlogData, eventlogData.Length)
         If nlErrorCode <> 0 Then
            Throw New RTFReportException(RTFReportExceptionType.FailedToSaveDataStream, nlErrorCode.ToString(), EVENTLOG_STREAMNAME)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Check if an event exist of the given index in the event log
   ''' </summary>
   ''' <returns>True/False</returns>
   Public Function EventExists(ByVal eventId As Integer, Optional ByVal eventIndex As Integer = 1) As Boolean
      Return Not GetEvent(eventId, eventIndex) Is Nothing
   End Function

   ''' <summary>
   ''' Get the event count of the given id
   ''' </summary>
   Public Function EventCount(ByVal eventId As Integer) As Integer
      If Not Valid Then
         Return 0
      End If
      ' The id is matched between semicolons, so id 12 matches ";12;" but not ";112;".
      Dim pattern As String = String.Format(";{0};", eventId)
      Dim pos As Integer = _eventLogData.IndexOf(pattern)
      Dim count As Integer = 0
      While pos <> -1
         count += 1
         pos = _eventLogData.IndexOf(pattern, pos + 1)
      End While
      Return count
   End Function


   ''' <summary>
   ''' Gets the event time in seconds
   ''' </summary>
   ''' <param name="eventId">Event identifier</param>
   ''' <param name="eventIndex">Event index (Nth)</param>
   ''' <returns>Time for event in seconds</returns>
   ''' <exception cref="RTFReportException">If event does not exist</exception>
   Public Function GetEventTime(ByVal eventId As Integer, Optional ByVal eventIndex As Integer = 1) As Double
      Dim eventTime As Double = InternalGetEventTime(eventId, eventIndex)
      If Double.IsNaN(eventTime) Then
         Throw New RTFReportException(RTFReportExceptionType.CycleEventDoesNotExist)
      End If
      Return eventTime
   End Function


   ''' <summary>
   ''' Gets the value for the given parameter in a given event or nothing if there is no such event
   ''' </summary>
   ''' <param name="eventId">Event identifier</param>
   ''' <param name="eventIndex">Event index (Nth)</param>
   ''' <returns>String value or Nothing</returns>
   ''' <exception cref="RTFReportException">If the parameter does not exist in the event</exception>
   Public Function GetEventParameter(ByVal eventId As Integer, ByVal eventIndex As Integer, ByVal parameterId As Char) As String
      Dim eventData As String
      Dim arrParameters() As String
      Dim parameter As String
      Dim eventTime As Double
      ' Get time
      If parameterId = "@"c Then
         eventTime = InternalGetEventTime(eventId, eventIndex)
         If Double.IsNaN(eventTime) Then
            Return Nothing
         End If
         Return eventTime.ToString(Globalization.NumberFormatInfo.InvariantInfo)
      End If
      ' Get other parameter
      eventData = GetEvent(eventId, eventIndex)
      If eventData Is Nothing Then
         Return Nothing
      End If
      ' make parameterId lowercase always
      parameterId = Char.ToLower(parameterId)
      arrParameters = eventData.Split(New Char() {";"c})
      For Each parameter In arrParameters
         ' Parameters are matched by their first letter regardless of case, and the rest is
         ' returned, so "a3" gives "3" for 'A'.
         If parameter.Length > 0 AndAlso Char.ToLower(parameter(0)) = parameterId Then
            ' found it
            Return parameter.Substring(1)
         End If
      Next parameter
      Throw New RTFReportException(RTFReportExceptionType.CycleEventParameterNotFound, eventId.ToString(), parameterId)
   End Function

   Public Function GetEventParameters(ByVal eventId As Integer, ByVal eventIndex As Integer) As String()
      Dim sb As New StringBuilder
      Dim param As String()
      Dim p As String
      Dim eventData As String = GetEvent(eventId, eventIndex)
      If eventData Is Nothing Then
         Throw New RTFReportException(RTFReportExceptionType.CycleEventDoesNotExist)
      End If

      ' The first entry always names the cycle time; each parameter is then looked up as an
      ' enum member by the character code of its first letter.
      sb.Append(CType(CycleEventParameters.CycleTime, CycleEventParameters).ToString())
      If eventData.Length > 0 Then
         param = eventData.Split(New Char() {";"c})
         For Each p In param
            If p.Length = 0 Then Continue For
            sb.Append(","c)
            Try
               Dim name As String = System.Enum.GetName(GetType(CycleEventParameters), Asc(p(0)))
               If name Is Nothing Then
                  name = p.Substring(0, 1)
               End If
               sb.Append(name)

            Catch ex As Exception
               sb.Append(p(0))
            End Try
         Next p
      End If
      ' The list is split on commas, so a name containing a comma would be split apart.
      Return sb.ToString().Split(New Char() {","c})
   End Function

   ''' <summary>
   ''' Returns the text after ";id;" up to the end of the line for the Nth occurrence (1-based),
   ''' or Nothing if there is none.
   ''' </summary>
   Friend Function GetEvent(ByVal eventId As Integer, Optional ByVal eventIndex As Integer = 1) As String
      If Not Valid Then
         Return Nothing
      End If
      Dim pattern As String = String.Format(";{0};", eventId)
      Dim pos As Integer = _eventLogData.IndexOf(pattern)
      While eventIndex > 1
         If pos = -1 Then
            Return Nothing
         End If
         eventIndex -= 1
         pos = _eventLogData.IndexOf(pattern, pos + 1)
      End While
      If pos >= 0 Then
         ' Step past the event number
         pos += pattern.Length
         ' This relies on every stored line ending in LF.
         Return _eventLogData.Substring(pos, _eventLogData.IndexOf(ChrW(10), pos) - pos)
      End If
      Return Nothing
   End Function

   ''' <summary>
   ''' Gets the event time in seconds
   ''' </summary>
   ''' <param name="eventId">Event identifier</param>
   ''' <param name="eventIndex">Event index (Nth)</param>
   ''' <returns>Time for event in seconds</returns>
   Friend Function InternalGetEventTime(ByVal eventId As Integer, Optional ByVal eventIndex As Integer = 1) As Double
      If Not Valid Then
         Return Double.NaN
      End If
      Dim pattern As String = String.Format(";{0};", eventId)
      Dim pos As Integer
      Dim posTime As Integer = -1
      Dim lastIndexOfF As Integer
      ' The loop runs at least once, so an index of 0 or below behaves like 1.
      Do
         posTime = _eventLogData.IndexOf(pattern, posTime + 1)
         If posTime = -1 Then
            Return Double.NaN
         End If
         eventIndex -= 1
      Loop While eventIndex > 0
      ' The F marker is searched for only within the 9 characters before the ';'.
      pos = System.Math.Min(posTime, 9)
      lastIndexOfF = System.Math.Max(_eventLogData.LastIndexOf("F"c, posTime - 1, pos), _eventLogData.LastIndexOf("f", posTime - 1, pos))
      If lastIndexOfF = -1 Then
         Throw New RTFReportException(RTFReportExceptionType.CycleEventTimestampSyntax)
      End If
      ' Skip past 'f'
      lastIndexOfF += 1
      ' return number and convert from milliseconds to seconds
      Return CInt(_eventLogData.Substring(lastIndexOfF, posTime - lastIndexOfF)) / 1000.0
   End Function

End Class
