#Region " Imports "

Imports System.Runtime.InteropServices
Imports Solrato.ExceptionManagement
Imports System.IO

#End Region

#Region " UsageLog class "

''' <summary>
''' This class encapsulates the usage log management.
''' </summary>
Public Class UsageLog

    ''' <summary>
    ''' ANSI profile read. The value is copied into the caller's preset string and the result is
    ''' the number of characters copied, not counting the terminator. Values longer than the
    ''' preset string are cut, so the Space(n) sizes used below cap each value. These two stand in
    ''' for the Windows profile calls of these names (kernel32), which other platforms lack.
    ''' </summary>
    Private Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
        Dim value As String = lpDefault
        If lpApplicationName IsNot Nothing AndAlso lpKeyName IsNot Nothing Then value = New Solrato.IO.IniFile(lpFileName, False).GetString(lpApplicationName, lpKeyName, lpDefault)
        If value.Length >= nSize Then value = value.Substring(0, System.Math.Max(nSize - 1, 0))
        lpReturnedString = value & lpReturnedString.Substring(System.Math.Min(value.Length, lpReturnedString.Length))
        Return value.Length
    End Function
    Private Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, _
                                                                                                         ByVal lpFileName As String) As Int32
        If lpApplicationName Is Nothing OrElse lpKeyName Is Nothing Then Return 0
        Dim profile As New Solrato.IO.IniFile(lpFileName, False)
        profile.SetString(lpApplicationName, lpKeyName, lpString)
        Return 1
    End Function

    'Section names
    Private Const SECT_CONFIG As String = "Config"

    'Entries
    Private Const _LOGKEY_CLASS As String = "Class"
    Private Const _LOGKEY_TYPE As String = "Type"
    Private Const _LOGKEY_COUNT As String = "Count"
    Private Const _LOGKEY_TIME As String = "Time"
    Private Const _LOGKEY_TIMESTAMP As String = "Timestamp"
    Private Const _LOGKEY_TOOLTIMESTAMP As String = "ToolTimestamp"
    Private Const _LOGKEY_DEFTIMESTAMP As String = "DefaultTimestamp"
    Private Const _LOGKEY_DAYS As String = "Days"
    Private Const _LOGKEY_MAX_DAYS As String = "MaxDays"

    ''' <summary>
    ''' Read-only key under HKEY_LOCAL_MACHINE that supplies the Computer and MasterVer values
    ''' for the Config section.
    ''' </summary>
    Private Const _RKEY_SOLRATO As String = "Software\Solrato"

    Private Shared _logFile As String
    Private Shared _currentRunSection As String
    ''' <summary>
    ''' Timing starts held only in memory, keyed by prefix plus name and compared ignoring case.
    ''' A start is lost when the process ends unless PERSISTANT_TIMING wrote it to the file.
    ''' </summary>
    Private Shared _timingHashTable As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    Private Const _DETCTOR_LED_SECTION_NAME As String = "DetectorLed"
    Private Const _DETCTOR_LED_CURRENT_VALUE As String = "CurrentValue"
    Private Const _DETCTOR_LED_MAX_VALUE As String = "MaxValue"
    Private Const _DETCTOR_LED_MIN_VALUE As String = "MinValue"

#Region " Static methods "

    Shared Sub New()
        ' Fixed path under the executable's folder. LogUsage, LogOS9Exitcode and
        ' LogConfiguration return early when it is empty.
        _logFile = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "AppData", "Usage.log")
    End Sub

    ''' <summary>
    ''' Adds an entry in the usage log.
    ''' </summary>
    ''' <param name="name">Name of the object to register in the usage log.</param>
    ''' <param name="logClass">Class of name.</param>
    ''' <param name="logType">Log types. One or more.</param>
    Public Shared Sub LogUsage(ByVal name As String, ByVal logClass As LogClass, ByVal logType As LogType)
        ' Flags are handled in a fixed order within one call: run start, run part, timing
        ' start or restore, Days, MaxDays, start removal, time, count. A single call may
        ' combine several of them.
        Dim returnString As String
        Dim ld As Int32
        Dim namePrefix As String = Nothing

        Try
            If String.IsNullOrEmpty(_logFile) Then Exit Sub

            'This is a start of a run section. Save the current run name.
            If logType And LogType.RUNSTART Then _currentRunSection = name

            ' A run part is written into the section of the last started run, with its own
            ' name as key prefix. For example, part "Wash" during run "Run1" counts under key
            ' "Wash-Count" in section Run1.
            If logType And LogType.RUNPART Then
                'This is a run part section. Change name prefix, and set name to the current run name.
                namePrefix = name & "-"
                name = _currentRunSection
            End If

            ' Starting again replaces any earlier start for the same key, so the time before
            ' the restart is never counted.
            If logType And LogType.TIMINGSTART Then
                'Timing start. remember it in the hash table. If it already is there, delete it and add current time.
                If _timingHashTable.ContainsKey(namePrefix & name) Then _timingHashTable.Remove(namePrefix & name)
                _timingHashTable.Add(namePrefix & name, Date.Now)

                'If persistant data, remember that it shall be logged as timestamp.
                If logType And LogType.PERSISTANT_TIMING Then logType = logType Or LogType.TIME

            ElseIf logType And LogType.PERSISTANT_TIMING AndAlso Not _timingHashTable.ContainsKey(namePrefix & name) Then
                'Read the persisted timing start from the log.
                returnString = Space(32)
                ' Restores a start that a previous process wrote as Timestamp. When the key is
                ' missing, the default is now, so the elapsed time starts from this call.
                Dim key As String = namePrefix & _LOGKEY_TIMESTAMP
                ' The default is formatted with the invariant culture, matching how Timestamp
                ' is written, so the parse below always accepts it.
                ld = UsageLog.GetPrivateProfileString(name, key, Now.ToOADate.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), returnString, Len(returnString), _logFile)
                returnString = returnString.Substring(0, ld).Trim

                Dim tmpvalue As Double
                If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, tmpvalue) Then
                    _timingHashTable(namePrefix & name) = Date.FromOADate(tmpvalue)
                Else
                    _timingHashTable(namePrefix & name) = Date.Now
                End If
            End If

            ' Days is a running total over all timed intervals. For example, a stored 1.5 plus
            ' a 12-hour interval writes 2.
            If logType And LogType.TIMINGEND AndAlso _timingHashTable.ContainsKey(namePrefix & name) Then
                'Timing end. Write time since timing start.
                Dim startTime As Date = CDate(_timingHashTable(namePrefix & name))
                Dim days As TimeSpan
                returnString = Space(32)
                ld = UsageLog.GetPrivateProfileString(name, namePrefix & _LOGKEY_DAYS, "0", returnString, Len(returnString), _logFile)
                returnString = returnString.Substring(0, ld).Trim

                Dim tmpvalue As Double
                If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, tmpvalue) Then
                    days = TimeSpan.FromDays(tmpvalue)
                Else
                    days = TimeSpan.Zero
                End If

                days = days.Add(Date.Now.Subtract(startTime))
                UsageLog.WritePrivateProfileString(name, namePrefix & _LOGKEY_DAYS, days.TotalDays.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
            End If

            ' MaxDays keeps only the longest single interval. With a stored 0.25, an 8-hour
            ' interval (about 0.333) replaces it and a 4-hour one does not.
            If logType And LogType.TIMINGEND_MAXTIME AndAlso _timingHashTable.ContainsKey(namePrefix & name) Then
                'Timing end. Check if it is the longest ever done. Write time since timing start.

                Dim startTime As Date = CDate(_timingHashTable(namePrefix & name))
                Dim timeSpan As TimeSpan = Date.Now.Subtract(startTime)
                Dim maxTimeSoFar As TimeSpan

                returnString = Space(32)
                ld = UsageLog.GetPrivateProfileString(name, namePrefix & _LOGKEY_MAX_DAYS, "0", returnString, Len(returnString), _logFile)
                returnString = returnString.Substring(0, ld).Trim

                Dim tmpvalue As Double
                If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, tmpvalue) Then
                    maxTimeSoFar = System.TimeSpan.FromDays(tmpvalue)
                Else
                    maxTimeSoFar = System.TimeSpan.Zero
                End If

                If maxTimeSoFar.CompareTo(timeSpan) < 0 Then
                    maxTimeSoFar = timeSpan
                    UsageLog.WritePrivateProfileString(name, namePrefix & _LOGKEY_MAX_DAYS, maxTimeSoFar.TotalDays.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
                End If
            End If

            ' The start is removed only after both end flags are handled, so one call can
            ' update Days and MaxDays from the same start.
            If (logType And LogType.TIMINGEND_MAXTIME) OrElse (logType And LogType.TIMINGEND) Then
                If _timingHashTable.ContainsKey(namePrefix & name) Then
                    _timingHashTable.Remove(namePrefix & name)
                End If
            End If

            ' Time is for people to read. The month abbreviation follows the current culture,
            ' so it is not parsed back. Timestamp is the invariant OADate number that
            ' GetLoggedTimestamp and the persisted-timing restore read.
            If logType And LogType.TIME Then
                'Timestamp. Write time
                Dim TimeOfDayKey As String = namePrefix & _LOGKEY_TIME
                UsageLog.WritePrivateProfileString(name, TimeOfDayKey, Date.Now.Date.ToString("dd-MMM-yyyy") & " " & Date.Now.TimeOfDay.ToString(), _logFile)
                UsageLog.WritePrivateProfileString(name, namePrefix & _LOGKEY_TIMESTAMP, Now.ToOADate.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
            End If

            If (logType And LogType.COUNT) Then
                Dim i As Int32
                ' The count is read as Double so that stored text such as "12.0" still parses.
                ' A missing or unparsable value restarts the count at 1.
                returnString = Space(16)
                ld = UsageLog.GetPrivateProfileString(name, namePrefix & _LOGKEY_COUNT, "0", returnString, Len(returnString), _logFile)
                returnString = returnString.Substring(0, ld).Trim
                Dim tmpvalue As Double
                Try
                    If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, tmpvalue) Then
                        ' Clamped one below the maximum so the increment below cannot overflow
                        ' Int32.
                        If tmpvalue > Int32.MaxValue Then
                            i = Int32.MaxValue - 1
                        Else
                            ' CInt rounds to even, so a stored "2.5" continues from 2.
                            i = CInt(tmpvalue)
                        End If
                    Else
                        i = 0
                    End If

                Catch ex As Exception
                    ' Catches the overflow from CInt for values below Int32.MinValue. The
                    ' count then restarts at 1.
                    i = 0
                End Try

                i = i + 1

                UsageLog.WritePrivateProfileString(name, namePrefix & _LOGKEY_COUNT, i.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
            End If

        Catch ex As Exception
            ' Failures are only logged and never reach the caller.
            ExceptionManager.Instance.LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes only when the configured last-used current differs from the logged CurrentValue.
    ''' Min and max are updated only on such a change. A missing key reads as -1, so the first
    ''' known current is always written and a negative stored min or max counts as unset.
    ''' </summary>
    Public Shared Function UpdateDetectorLedSettingsInLog() As Boolean
        Dim tmpLastUsedDetectionLedCurrent As Short
        Dim tmpDetectionLedMinValue As Short = -1
        Dim tmpDetectionLedMaxValue As Short = -1
        If InstrumentManager.Instance.InstrumentConfiguration.DetectionLedLastUsedCurrentExists Then
            'Check if something has changed
            tmpLastUsedDetectionLedCurrent = InstrumentManager.Instance.InstrumentConfiguration.DetectionLedLastUsedCurrent
            Dim tmpCurrentValueInUsageLog As Short = GetShortValueFromUsageLogFile(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_CURRENT_VALUE)
            If tmpCurrentValueInUsageLog <> tmpLastUsedDetectionLedCurrent Then
                LogValue(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_CURRENT_VALUE, tmpLastUsedDetectionLedCurrent)

                'Get current min and max value
                tmpDetectionLedMinValue = GetShortValueFromUsageLogFile(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_MIN_VALUE)
                tmpDetectionLedMaxValue = GetShortValueFromUsageLogFile(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_MAX_VALUE)

                'If tmpLastUsedDetectionLedCurrent is smaller than current min value then update value in log
                If tmpDetectionLedMinValue < 0 OrElse tmpDetectionLedMinValue > tmpLastUsedDetectionLedCurrent Then
                    LogValue(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_MIN_VALUE, tmpLastUsedDetectionLedCurrent)
                End If

                'If tmpLastUsedDetectionLedCurrent is bigger than current max value then update value in log
                If tmpDetectionLedMaxValue < 0 OrElse tmpDetectionLedMaxValue < tmpLastUsedDetectionLedCurrent Then
                    LogValue(_DETCTOR_LED_SECTION_NAME, _DETCTOR_LED_MAX_VALUE, tmpLastUsedDetectionLedCurrent)
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Logs the local date and time of the log in the ToolTimestamp key.
    ''' </summary>
    ''' <param name="name">Name of the object</param>
    Public Shared Sub LogToolTimestamp(ByVal name As String)
        ' GetLoggedTimestamp reads ToolTimestamp before Timestamp, so once this is written it
        ' takes precedence for that section.
        UsageLog.WritePrivateProfileString(name, _LOGKEY_TOOLTIMESTAMP, Now.ToOADate.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
    End Sub

    ''' <summary>
    ''' Adds to a number kept as invariant text. A missing or unparsable value starts from 0.
    ''' Stored text longer than 32 characters is cut before parsing.
    ''' </summary>
    Public Shared Sub IncrementCustomValue(ByVal name As String, ByVal key As String, ByVal value As Double)
        Dim oldValue As Double
        Dim storedValue As String = Space(32)
        Dim res As Int32
        res = GetPrivateProfileString(name, key, "0", storedValue, Len(storedValue), _logFile)
        storedValue = storedValue.Substring(0, res).Trim

        If Not Double.TryParse(storedValue, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, oldValue) Then
            oldValue = 0.0
        End If

        oldValue = oldValue + value
        WritePrivateProfileString(name, key, oldValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
    End Sub

    ''' <summary>
    ''' Sums as Double and writes the Double text, so a stored fraction is kept. For example,
    ''' 2.5 plus 3 writes "5.5".
    ''' </summary>
    Public Shared Sub IncrementCustomValue(ByVal name As String, ByVal key As String, ByVal value As Integer)
        Dim oldValue As Double
        Dim storedValue As String = Space(32)
        Dim res As Int32
        res = GetPrivateProfileString(name, key, "0", storedValue, Len(storedValue), _logFile)
        storedValue = storedValue.Substring(0, res).Trim

        If Not Double.TryParse(storedValue, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, oldValue) Then
            oldValue = 0.0
        End If

        oldValue = oldValue + value
        WritePrivateProfileString(name, key, oldValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
    End Sub

    ''' <summary>
    ''' Logs E18 Exitcodes
    ''' </summary>
    ''' <param name="exitCode">Received exitcode</param>
    ''' <remarks>This method is not really in scope according to the object definition but it is used for statistical purposes only</remarks>
    Public Shared Sub LogOS9Exitcode(ByVal exitCode As Integer)
        Dim exitCodeKey As String
        Dim occ As String
        Dim res As Int32
        Dim existingOccNum As Int32
        Dim exitCodeByte As Int32

        Try
            If _logFile = "" Then Exit Sub

            'Build up the exitcode field.
            exitCodeByte = exitCode \ 256
            ' Key is the high byte and low byte, each as three digits. For example, 1281
            ' becomes "005:001" in section Exitcodes. Unlike DecodeExitCode, this form is
            ' zero-padded.
            exitCodeKey = exitCodeByte.ToString("000") & ":"

            exitCodeByte = exitCode Mod 256
            exitCodeKey = exitCodeKey & exitCodeByte.ToString("000")

            'Find out how many registered instances already exists. 
            occ = Space(16)
            res = GetPrivateProfileString("Exitcodes", exitCodeKey, "0", occ, occ.Length, _logFile)
            occ = occ.Substring(0, res).Trim
            Try
                ' A non-numeric stored count throws here and restarts at 1.
                existingOccNum = CType(occ, Int32)
            Catch ex As Exception
                existingOccNum = 0
            End Try

            'Increment and write info
            existingOccNum = existingOccNum + 1
            WritePrivateProfileString("Exitcodes", exitCodeKey, existingOccNum.ToString("0"), _logFile)

        Catch ex As Exception
            ExceptionManager.Instance.LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs full instrument configuration.
    ''' </summary>
    ''' <remarks>Shall be called when the state of the object is set to "Available"</remarks>
    Public Shared Sub LogConfiguration(ByVal applicationFullName As String, ByVal applicationVersion As String)
        Dim osName As String = Nothing
        Dim returnString As String
        Dim lenReturnString As Int32

        Try
            ' In Visual Basic, comparing with "" is also true for Nothing, so an unset path
            ' exits here.
            If _logFile = "" Then Exit Sub

            Dim renameLogFile As Boolean

            'Start by checking the latest application running. Since this usage.log is shared by all
            'firmware versions, we need to rename it if a new firmware version is used.
            'We also need to solve accumulations after date changes.
            renameLogFile = False

            returnString = Space(80)
            ' A stored Version that differs from the current one, ignoring case, moves the old
            ' file aside and starts a new one. No stored Version means a new file. In both
            ' cases StartDate is written. If the move fails, the error is only logged and
            ' writing continues into the existing file.
            lenReturnString = UsageLog.GetPrivateProfileString(SECT_CONFIG, "Version", "", returnString, Len(returnString), _logFile)
            returnString = returnString.Substring(0, lenReturnString).Trim

            If returnString <> "" AndAlso String.Compare(applicationVersion, returnString, True) <> 0 Then
                'Different version than the current. Change name of the old Usage.log file AND start a new one
                returnString = returnString.Replace("*", "")
                returnString = returnString.Replace("?", "")
                returnString = returnString.Replace("\", "")
                returnString = returnString.Replace("/", "")
                returnString = returnString.Replace(".", "")
                returnString = returnString.Replace(":", "")

                Try
                    Dim oFile As New System.IO.FileInfo(_logFile)
                    ' After the move, the next profile write creates a fresh file at the
                    ' original path.
                    System.IO.File.Move(_logFile, System.IO.Path.Combine(oFile.Directory.FullName, "Usage " & returnString & ".log"))
                Catch ex As Exception
                    ExceptionManager.Instance.LogException(ex)
                End Try
                renameLogFile = True

            ElseIf returnString = "" Then
                renameLogFile = True
            End If

            If renameLogFile Then
                WritePrivateProfileString(SECT_CONFIG, "StartDate", Date.Now.Date.ToString("dd-MMM-yyyy"), _logFile)
            End If

            'Log the new Config data
            WritePrivateProfileString(SECT_CONFIG, "Software", applicationFullName, _logFile)
            WritePrivateProfileString(SECT_CONFIG, "Version", applicationVersion, _logFile)

            'Get the Computer properties from the Registry
            'Log Computername and master version data
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(_RKEY_SOLRATO, False)
            If regKey IsNot Nothing Then returnString = CType(regKey.GetValue("Computer"), String) Else returnString = Nothing
            If returnString Is Nothing Then
                returnString = "N/A"
            End If
            WritePrivateProfileString(SECT_CONFIG, "Computer", returnString, _logFile)
            If regKey IsNot Nothing Then returnString = CType(regKey.GetValue("MasterVer"), String) Else returnString = Nothing
            If returnString Is Nothing Then
                returnString = "N/A"
            End If
            WritePrivateProfileString(SECT_CONFIG, "MasterVersion", returnString, _logFile)
            If regKey IsNot Nothing Then regKey.Close()

            'Log OS Version and OS
            Dim strOsVersion As String
            strOsVersion = Environment.OSVersion.Version.Major.ToString() & "." & Environment.OSVersion.Version.Minor.ToString()
            ' Only NT 4.0, 5.0 and 5.1 get names. Every other platform or version is written
            ' as unknown with the full OSVersion text. OSVersion and OSBuild below always
            ' record the raw numbers.
            Select Case Environment.OSVersion.Platform
                Case PlatformID.Win32S
                    osName = "Win32s"
                Case PlatformID.Win32Windows
                    osName = "Unsupported OS (Win 95/98)"
                Case PlatformID.Win32NT
                    If Environment.OSVersion.Version.Major = 4 Then
                        osName = "Windows NT"
                    Else
                        If Environment.OSVersion.Version.Major = 5 Then
                            If Environment.OSVersion.Version.Minor = 0 Then
                                osName = "Windows 2000"
                            Else
                                If Environment.OSVersion.Version.Minor = 1 Then
                                    osName = "Windows XP"
                                Else
                                    osName = "Unknown OS ID (" & Environment.OSVersion.ToString & ")"
                                End If
                            End If
                        Else
                            osName = "Unknown OS ID (" & Environment.OSVersion.ToString & ")"
                        End If
                    End If
                Case Else
                    osName = "Unknown OS ID (" & Environment.OSVersion.ToString & ")"
            End Select
            WritePrivateProfileString(SECT_CONFIG, "OS", osName, _logFile)
            WritePrivateProfileString(SECT_CONFIG, "OSVersion", strOsVersion, _logFile)
            WritePrivateProfileString(SECT_CONFIG, "OSBuild", Environment.OSVersion.Version.Build.ToString(), _logFile)

        Catch ex As Exception
            ExceptionManager.Instance.LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a performed software update.
    ''' </summary>
    ''' <param name="index">Query index. Shall be unique per update.</param>
    ''' <param name="description">Description of the software update</param>
    ''' <remarks>Shall be called from within the update routine of EXEUpdate</remarks>
    Public Shared Sub LogSoftwareUpdate(ByVal index As Integer, ByVal description As String)
        ' The next slot is written empty so the list ends after this entry. Slots beyond it
        ' are left as they were.
        WritePrivateProfileString(SECT_CONFIG, "Update" & index, description, _logFile)
        WritePrivateProfileString(SECT_CONFIG, "Update" & (index + 1), "", _logFile)
    End Sub

    ''' <summary>
    ''' Logs the absence of Applied software updates.
    ''' </summary>
    ''' <remarks>Shall be called from within the update routine of EXEUpdate</remarks>
    Public Shared Sub LogNoSoftwareUpdatesInstalled()
        ' An empty Update1 marks that no updates were applied. Later slots are not touched.
        WritePrivateProfileString(SECT_CONFIG, "Update" & 1, "", _logFile)
    End Sub

    ''' <summary>
    ''' Logs usage related environment data.
    ''' </summary>
    ''' <remarks>Shall be called when the state of the object is set to "Available"</remarks>
    Public Shared Sub LogEnvironment()
        Dim renameLogFile As Boolean
        Dim returnString As String
        Dim lenReturnString As Int32
        Dim tmpInstrumentId As Integer
        Dim oldSWversionName As String = Nothing
        Dim oldswName As String = Nothing

        Try
            'Start by checking the previous InstrumentID. For some cases, the logging system does not get
            'access to the ConfigurationDB such as BES-restoration.
            renameLogFile = False
            returnString = Space(80)
            lenReturnString = UsageLog.GetPrivateProfileString(SECT_CONFIG, "InstrumentId", "", returnString, Len(returnString), _logFile)
            returnString = returnString.Substring(0, lenReturnString).Trim
            If returnString.Equals("") Then
                tmpInstrumentId = -1
            Else
                ' A non-numeric stored InstrumentId throws here. The outer handler logs it and
                ' none of the entries below are written.
                tmpInstrumentId = CType(returnString, Int32)
            End If

            ' -1 means no id was logged yet, which never triggers a move. On a different id,
            ' the old file is kept as "Usage <Software> <Version> ID<id>.log".
            If tmpInstrumentId <> -1 And tmpInstrumentId <> InstrumentManager.Instance.myInstrumentConfiguration.InstrumentId Then
                renameLogFile = True
                Try
                    'Change name of the old Usage.log file
                    returnString = Space(80)
                    lenReturnString = UsageLog.GetPrivateProfileString(SECT_CONFIG, "Version", "", returnString, Len(returnString), _logFile)
                    returnString = returnString.Substring(0, lenReturnString).Trim
                    oldSWversionName = returnString 'Could be used for logging configuration

                    returnString = Space(80)
                    lenReturnString = UsageLog.GetPrivateProfileString(SECT_CONFIG, "Software", "", returnString, Len(returnString), _logFile)
                    returnString = returnString.Substring(0, lenReturnString).Trim
                    oldswName = returnString 'Could be used for logging configuration

                    Dim oFile As New System.IO.FileInfo(_logFile)
                    System.IO.File.Move(_logFile, System.IO.Path.Combine(oFile.Directory.FullName, "Usage " & oldswName & " " & oldSWversionName & " ID" & tmpInstrumentId.ToString & ".log"))
                Catch ex As Exception
                    ExceptionManager.Instance.LogException(ex)
                End Try
            End If

            If renameLogFile Then
                ' Called after the move so the fresh file finds no Version and gets a
                ' StartDate. It receives the old file's Software and Version values.
                LogConfiguration(oldswName, oldSWversionName)
            End If

            'Log instrument and IFC data
            WritePrivateProfileString(SECT_CONFIG, "ProcessingUnit", InstrumentManager.Instance.myInstrumentConfiguration.InstrumentType, _logFile)
            WritePrivateProfileString(SECT_CONFIG, "InstrumentId", InstrumentManager.Instance.myInstrumentConfiguration.InstrumentId.ToString, _logFile)

            WritePrivateProfileString(SECT_CONFIG, "IFC", InstrumentManager.Instance.IFCItem.IFCType, _logFile)

        Catch ex As Exception
            ExceptionManager.Instance.LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the logged timestamp for the given usage log object.
    ''' </summary>
    ''' <param name="itemName">The usage log object name</param>
    ''' <returns>The logged time or DateTime.MaxValue (31 dec 9999) if no entry found.</returns>
    ''' <remarks>The timestamp is logged as the Date.OADate value formatted with decimal point.</remarks>
    Public Shared Function GetLoggedTimestamp(ByVal itemName As String) As Date
        Dim res As Int32
        ' 128-character buffer, so a longer value is cut before parsing.
        Dim returnString As String = New String(ControlChars.NullChar, 128)
        Dim timestampInOADate As Double

        'Most current item
        res = GetPrivateProfileString(itemName, _LOGKEY_TOOLTIMESTAMP, "", returnString, returnString.Length, _logFile)
        returnString = returnString.Substring(0, res).Trim
        If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, timestampInOADate) Then
            Return Date.FromOADate(timestampInOADate)
        Else
            returnString = New String(ControlChars.NullChar, 128)
            res = GetPrivateProfileString(itemName, _LOGKEY_TIMESTAMP, "", returnString, returnString.Length, _logFile)
            returnString = returnString.Substring(0, res).Trim
            If Double.TryParse(returnString, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, timestampInOADate) Then
                Return Date.FromOADate(timestampInOADate)
            End If
        End If

        'Set date to max value if not found (31 Dec 9999)
        Return Date.MaxValue
    End Function

#End Region

#Region " Private helper methods "

    ''' <summary>
    ''' Returns -1 when no id is logged. Non-numeric text throws on conversion.
    ''' </summary>
    Private Shared Function GetInstrumentId() As Integer
        Dim res As Int32
        Dim returnString As String = Space(80)
        res = GetPrivateProfileString(SECT_CONFIG, "InstrumentId", "", returnString, Len(returnString), _logFile)
        returnString = returnString.Substring(0, res).Trim

        If returnString.Equals("") Then
            Return -1
        Else
            Return CType(returnString, Int32)
        End If
    End Function

    ''' <summary>
    ''' A missing key returns -1 through the "-1" default. Text that does not parse or is out of
    ''' Int16 range returns 0, because TryParse sets its output to zero on failure.
    ''' </summary>
    Private Shared Function GetShortValueFromUsageLogFile(ByVal sectionName As String, ByVal fieldName As String) As Int16
        Dim res As Int32
        Dim returnValue As Int16 = -1

        Dim returnString As String = Space(32)
        res = GetPrivateProfileString(sectionName, fieldName, "-1", returnString, Len(returnString), _logFile)
        returnString = returnString.Substring(0, res).Trim
        Int16.TryParse(returnString, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.InvariantInfo, returnValue)

        Return returnValue
    End Function

    Private Shared Sub LogValue(ByVal sectionName As String, ByVal fieldName As String, ByVal text As String)
        UsageLog.WritePrivateProfileString(sectionName, fieldName, text, _logFile)
    End Sub

    Private Shared Sub LogValue(ByVal sectionName As String, ByVal fieldName As String, ByVal numericValue As Int16)
        UsageLog.WritePrivateProfileString(sectionName, fieldName, numericValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo), _logFile)
    End Sub

#End Region

End Class

#End Region
