' Gathers diagnostic data for a problem report: product names and folders from the registry,
' product log files, caller-supplied external files, shared-file versions, application event log
' errors, and machine details read through WMI. Each entry point builds a fresh ProblemReportDs,
' adds one InformationTypeRow that carries the caller's order number, hangs InformationItem and
' SubItem rows beneath it, and returns that type row. Most failures are caught and written as rows
' holding the exception message instead of being thrown. GetSystemInfo is the only instance
' method: it first runs RetrieveSystemInfo to fill the private fields and then copies them into
' rows, so those fields mean nothing before that call. GetAllLogs relies on
' GetInstalledSolratoSwPaths for the folders it searches, and the WMI helpers at the end serve
' both system-info methods.
Option Strict On

Imports ProblemReportShared.ProblemReportDs
Imports ProblemReportShared.Utils
Imports Microsoft.Win32
Imports System.Math
Imports System.Management
Imports System.Globalization


''' <summary>
''' SystemInfoProvider contains code needed for producing the problem report XML file from user inputs
''' </summary>
Public Class SystemInfoProvider
  '======== Private variables ====
  'Used by GetSystemInfo:
  Private _printerList() As String
  ''' <summary>
  ''' Set to the name of the printer whose WMI Default property converts to True; if several are
  ''' flagged the last one wins, and it stays Nothing when none is.
  ''' </summary>
  Private _defaultPrinter As String
  Private _computer As String
  Private _cpu As String
  ''' <summary>
  ''' The three separators come from the current thread culture, so they reflect the regional
  ''' settings in effect when the report is made.
  ''' </summary>
  Private _separatorDecimal As String
  Private _separatorDigitGroup As String
  Private _separatorList As String
  Private _operatingSystem As String
  ''' <summary>
  ''' The four RAM fields hold megabyte figures rounded to one decimal, or a "Failed to read:" text
  ''' naming the WMI property that could not be converted.
  ''' </summary>
  Private _ramPhysicalTotal As String
  Private _ramPhysicalFree As String
  Private _ramVirtualTotal As String
  Private _ramVirtualFree As String
  Private _servicePack As String
  ''' <summary>
  ''' Holds the three-letter ISO code of the current region (for example USA), not a language name.
  ''' </summary>
  Private _language As String
  ''' <summary>
  ''' _drives and _driveInfo are parallel arrays sized to the logical disk count; index i of one
  ''' describes the same disk as index i of the other.
  ''' </summary>
  Private _drives() As String
  Private _driveInfo() As String
  Private _installedSolratoSw() As String
  'Used by GetSystemInfo (if the system information includes network info):
  Private _networkProvider() As String
  ''' <summary>
  ''' Both network arrays are filled only when ConfigurationItems.GetNetworkInfo is True; otherwise
  ''' they stay Nothing, and GetSystemInfo reads them only under the same flag.
  ''' </summary>
  Private _networkProtocol() As String


  '===================================================
  '==== GetSolratoSharedFilesInfo ====================
  '===================================================
  Friend Shared Function GetSolratoSharedFilesInfo(ByVal stepOrder As Short) As InformationTypeRow
    Dim reportDs As New ProblemReportShared.ProblemReportDs
    ' The searched folder is the configured directory name under the common program files folder,
    ' and its full path goes into the type row's title.
    Dim sharedFilesDir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), ConfigurationItems.SolratoSharedFilesDirectory)
    Dim infoType As InformationTypeRow = reportDs.InformationType.AddInformationTypeRow("Solrato shared files in directory: " & sharedFilesDir, stepOrder)
    Dim infoItemRow As InformationItemRow
    Try
      ' GetFiles is not recursive; a missing or unreadable folder throws here and the Catch turns
      ' it into one explanatory row, so the returned type row never has zero items.
      Dim files() As String = IO.Directory.GetFiles(sharedFilesDir)
      For Each fileName As String In files
        Dim dateStr As String
        Dim versionStr As String
        With System.Diagnostics.FileVersionInfo.GetVersionInfo(fileName)
          ' The last write time is formatted with the current culture's default date and time
          ' pattern.
          dateStr = System.IO.File.GetLastWriteTime(fileName).ToString
          versionStr = .FileMajorPart & "." & .FileMinorPart & "." & .FileBuildPart & "." & .FilePrivatePart
        End With
        ' Only the file name part is used as the item name, since the full folder already appears
        ' in the type row.
        infoItemRow = reportDs.InformationItem.AddInformationItemRow(GetLastPartOfPathOrFileName(fileName), "", infoType)
        reportDs.SubItem.AddSubItemRow("Date", dateStr, infoItemRow)
        reportDs.SubItem.AddSubItemRow("Version", versionStr, infoItemRow)
      Next
    Catch ex As Exception
      ' Files listed before a failure inside the loop stay in the result; the Catch adds a single
      ' reason row after them.
      infoItemRow = reportDs.InformationItem.AddInformationItemRow(GetLastPartOfPathOrFileName("Could not find shared Solrato files"), "Reason: " & ex.Message, infoType)
    End Try
    Return infoType
  End Function

  '===================================================
  '==== GetExternalFiles ====================
  '===================================================
  Friend Shared Function GetExternalFiles(ByVal externalFiles() As String, ByVal stepOrder As Short) As InformationTypeRow
    Dim reportDs As New ProblemReportShared.ProblemReportDs
    Dim infoType As InformationTypeRow = Nothing
    ' An empty list returns Nothing instead of a type row, so callers receive Nothing in that
    ' case.
    If externalFiles.Length > 0 Then
      infoType = reportDs.InformationType.AddInformationTypeRow("External files", stepOrder)
      For Each externalFile As String In externalFiles
        Dim contents As String
        ' Each path yields exactly one item row: the whole text when readable, a read error when
        ' opening or reading fails, or a note that the file did not exist.
        If IO.File.Exists(externalFile) Then
          Dim logReader As IO.StreamReader = Nothing
          Try
            ' StreamReader detects the encoding from a byte order mark and falls back to UTF-8;
            ' the Finally closes it whether or not the read succeeded.
            logReader = New IO.StreamReader(externalFile)
            contents = logReader.ReadToEnd
          Catch ex As Exception
            contents = "Could not read external file " & externalFile & ". Reason: " & ex.Message
          Finally
            If Not logReader Is Nothing Then
              logReader.Close()
            End If
          End Try
        Else
          contents = "The file " & externalFile & " did not exist"
        End If
        ' The item is named with the path exactly as the caller passed it.
        reportDs.InformationItem.AddInformationItemRow(externalFile, contents, infoType)
      Next
    End If
    Return infoType
  End Function

  '===================================================
  '==== GetSolratoErrorsFromWindowsEventLog ===========================
  '===================================================
  Friend Shared Function GetSolratoErrorsFromWindowsEventLog(ByVal stepOrder As Short, ByVal status As StatusProvider) As InformationTypeRow
    Dim reportDs As New ProblemReportShared.ProblemReportDs
    Dim infoType As InformationTypeRow = reportDs.InformationType.AddInformationTypeRow("Solrato errors from Windows event log", stepOrder)
    Dim infoItemRow As InformationItemRow
    Try
      ' Only the Application log is scanned, and the whole scan sits in one Try, so an exception
      ' on any entry stops the scan, keeping the rows added so far plus one reason row.
      Using eventLog As EventLog = New EventLog("Application")
        Dim entryCount As Integer = 0
        Dim total As Integer = eventLog.Entries.Count
        ' Progress is reported about every 2 percent: with 10,000 entries statusChange is 200, so
        ' entry 200 shows 2 and entry 10,000 shows 100. Fewer than 26 entries round to 0 and
        ' report no sub-progress.
        Dim statusChange As Integer = CType(total / 50, Integer)

        ' Entries are enumerated in log order. Errors whose source does not start with "Solrato"
        ' only advance the counter.
        Dim eventEnumerator As IEnumerator = eventLog.Entries.GetEnumerator
        While eventEnumerator.MoveNext
          Dim theEvent As EventLogEntry = CType(eventEnumerator.Current, EventLogEntry)
          entryCount += 1

          ' Kept entries must be of type Error with a source starting with the product prefix;
          ' each becomes an item row named after its source, with Type, Date and Time subitems.
          If theEvent.EntryType = EventLogEntryType.Error AndAlso theEvent.Source.StartsWith("Solrato") Then
            infoItemRow = reportDs.InformationItem.AddInformationItemRow(theEvent.Source, "", infoType)
            reportDs.SubItem.AddSubItemRow("Type", theEvent.EntryType.ToString, infoItemRow)
            ' Date and time go into separate subitems with fixed patterns, day-abbreviated
            ' month-year and 24-hour time, independent of culture settings.
            reportDs.SubItem.AddSubItemRow("Date", theEvent.TimeGenerated.ToString("dd-MMM-yyyy"), infoItemRow)
            reportDs.SubItem.AddSubItemRow("Time", theEvent.TimeGenerated.ToString("HH:mm:ss"), infoItemRow)
            ' Instance id 1 entries from the Components source store their own layout in the
            ' replacement strings: element 0 is the message, 1 the DLL, 2 the EXE, and any further
            ' ones are listed as String3, String4 and so on.
            If theEvent.InstanceId = 1 AndAlso theEvent.Source.StartsWith("Solrato Components") Then
              reportDs.SubItem.AddSubItemRow("Message", theEvent.ReplacementStrings(0), infoItemRow)
              If theEvent.ReplacementStrings.Length > 1 Then reportDs.SubItem.AddSubItemRow("DLL", theEvent.ReplacementStrings(1), infoItemRow)
              If theEvent.ReplacementStrings.Length > 2 Then reportDs.SubItem.AddSubItemRow("EXE", theEvent.ReplacementStrings(2), infoItemRow)
              For i As Integer = 3 To theEvent.ReplacementStrings.Length - 1
                reportDs.SubItem.AddSubItemRow("String" & i, theEvent.ReplacementStrings(i), infoItemRow)
              Next
            Else
              ' For all other kept entries the formatted message is used, and every replacement
              ' string is also listed from String0 upward.
              reportDs.SubItem.AddSubItemRow("Message", theEvent.Message, infoItemRow)
              For i As Integer = 0 To theEvent.ReplacementStrings.Length - 1
                reportDs.SubItem.AddSubItemRow("String" & i, theEvent.ReplacementStrings(i), infoItemRow)
              Next
            End If
          End If
          If statusChange > 0 AndAlso entryCount Mod statusChange = 0 Then
            status.ShowSubProgress(CType(entryCount / total * 100, Integer))
          End If
        End While
      End Using
    Catch ex As Exception
      infoItemRow = reportDs.InformationItem.AddInformationItemRow(GetLastPartOfPathOrFileName("Could not log Solrato related entries from Windows event log"), "Reason: " & ex.Message, infoType)
    End Try
    Return infoType
  End Function

  '===================================================
  '==== AddLog ============
  '===================================================
  Friend Shared Sub AddLog(ByVal reportDs As ProblemReportDs, ByVal infoType As InformationTypeRow, ByVal rootPath As String, ByVal logName As String)

    ' Looks for logName in rootPath and in its appdata and AppData subfolders, then adds exactly
    ' one item row to infoType: the file contents, a read error, a not-found note, or a locating
    ' failure.
    Dim logReader As IO.StreamReader = Nothing
    Dim fs As IO.FileStream = Nothing
    Dim contents As String
    Dim logFileNameAndPath As String = Nothing

    Try

      Dim path As String = IO.Path.Combine(rootPath, logName)
      Dim logFileNameTemp As String
      If IO.File.Exists(path) Then
        logFileNameTemp = path
        ' Starting from Nothing, each existing candidate is passed together with the current
        ' choice to GetMostRecentlyChangedFile, and its result is kept, so one choice is built up
        ' across the three checks.
        logFileNameAndPath = GetMostRecentlyChangedFile(logFileNameAndPath, logFileNameTemp)
      End If

      path = IO.Path.Combine(IO.Path.Combine(rootPath, "appdata"), logName)
      If IO.File.Exists(path) Then
        logFileNameTemp = path
        logFileNameAndPath = GetMostRecentlyChangedFile(logFileNameAndPath, logFileNameTemp)
      End If

      path = IO.Path.Combine(IO.Path.Combine(rootPath, "AppData"), logName)
      If IO.File.Exists(path) Then
        logFileNameTemp = path
        logFileNameAndPath = GetMostRecentlyChangedFile(logFileNameAndPath, logFileNameTemp)
      End If

      ' Nothing here means none of the three candidate paths existed; the row names only rootPath,
      ' not the subfolders that were also checked.
      If logFileNameAndPath Is Nothing Then
        reportDs.InformationItem.AddInformationItemRow(logName & " does not exist in: " & rootPath, "", infoType)
      Else

        Try
          ' FileShare.ReadWrite lets the file be opened while another process still holds it open
          ' for writing, as a live log may be.
          fs = New IO.FileStream(logFileNameAndPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
          ' Code page 1252 is used unless the file starts with a byte order mark, because
          ' detection is switched on by the third argument.
          logReader = New IO.StreamReader(fs, System.Text.Encoding.GetEncoding(1252), True)
          contents = logReader.ReadToEnd
          reportDs.InformationItem.AddInformationItemRow("Contents of file: " & logFileNameAndPath, contents, infoType)
        Catch ex As Exception
          reportDs.InformationItem.AddInformationItemRow("Cannot read: " & logFileNameAndPath, ex.Message, infoType)
        Finally
          If Not logReader Is Nothing Then logReader.Close()
          If Not fs Is Nothing Then fs.Close()
        End Try

      End If

    Catch ex As Exception
      ' Reached when combining paths or checking existence throws, for example on invalid
      ' characters in rootPath or logName.
      reportDs.InformationItem.AddInformationItemRow("Failed locating " & logName & " in " & rootPath, ex.Message, infoType)
    End Try

  End Sub

  '===================================================
  '==== GetAllLogs ======
  '===================================================
  Friend Shared Function GetAllLogs(ByVal logName As String, ByVal orderNo As Short) As InformationTypeRow
    ' One type row is shared by every product path, and AddLog adds one item per path, so N
    ' registered paths give N items.
    Dim reportDs As New ProblemReportShared.ProblemReportDs
    Dim infoType As InformationTypeRow = reportDs.InformationType.AddInformationTypeRow("Log information: " & logName, orderNo)

    ' When the Solrato root key is missing, the single "path" is the explanatory message, so
    ' AddLog reports the log as not existing in that text.
    For Each rootPath As String In GetInstalledSolratoSwPaths()
      AddLog(reportDs, infoType, rootPath, logName)
    Next

    Return infoType
  End Function

  '===================================================
  '==== GetProductAndVersionFromVersion_Log ===========================
  '===================================================
  Private Shared Function GetProductAndVersionFromVersion_Log(ByVal productPath As String) As String
    ' Builds a product label from a version.log in productPath, preferring system\version.log over
    ' version.log; each fixed fallback label here starts with "#".
    Dim regKeyStr As String
    'Find product and version from version.log if Solrato registry regKey missing
    Dim productFolderName As String = GetLastPartOfPathOrFileName(productPath)
    ' This starting value is always replaced below, by the values from the log, by the missing-log
    ' text or by the exception text.
    regKeyStr = "#Version.log: " & GetLastPartOfPathOrFileName(productPath)
    Dim versionLog As String = Nothing
    Try
      If IO.File.Exists(IO.Path.Combine(productPath, "system\version.log")) Then
        versionLog = IO.Path.Combine(productPath, "system\version.log")
      ElseIf IO.File.Exists(IO.Path.Combine(productPath, "version.log")) Then
        versionLog = IO.Path.Combine(productPath, "version.log")
      End If

      If Not versionLog Is Nothing Then
        'productName found in version.log
        regKeyStr = GetIniFileKey(versionLog, "version", "Application", "#Version.log:Appl:" & productFolderName)
        regKeyStr = regKeyStr & " v:" & GetIniFileKey(versionLog, "version", "Version", "#Version.log:Ver")
      Else
        'version.log is missing and the registry reg key is improper
        regKeyStr = "#Version.log missing: " & productFolderName
      End If

    Catch ex As Exception
      ' IO errors, such as an invalid productPath, end up here and give a label naming only the
      ' folder.
      regKeyStr = "#Version.log exception: " & productFolderName
    End Try
    Return regKeyStr
  End Function
  '===================================================
  '==== GetInstalledSolratoSwNames ===========================
  '===================================================
  Friend Overloads Shared Function GetInstalledSolratoSwNames() As String()
    ' Returns one label per product subkey under the root key opened below; failure to open the
    ' root key, including its absence, becomes a single explanatory element through the outer
    ' Catch.
    Try
      Dim regKeyfbi As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Solrato")
      If regKeyfbi Is Nothing Then
        'Reg key for Solrato were not found. That compolte reg key has to be present since the instrumnet SW is installed
        Throw New Exception("HKLM\Software\Solrato RegKey is Nothing")
      End If

      Dim regkeys As New Collections.Specialized.StringCollection

      ' With a Version value the label is Name plus " v:" plus Version, so Name "Analyzer" and
      ' Version "3.1" give "Analyzer v:3.1"; without Version but with Path the label comes from
      ' that folder's version.log; with neither the subkey adds nothing.
      For Each productName As String In regKeyfbi.GetSubKeyNames
        ' The inner Try keeps one bad subkey from losing the others; such a subkey is listed as
        ' "#Reg exception:" plus its name.
        Try
        Dim regKeyfbi2 As RegistryKey = regKeyfbi.OpenSubKey(productName)
        Dim regVersion As String = CStr(regKeyfbi2.GetValue("Version"))
        Dim regPath As String = CStr(regKeyfbi2.GetValue("Path"))

        If regVersion Is Nothing Then
          If regPath IsNot Nothing Then
            regkeys.Add(GetProductAndVersionFromVersion_Log(regPath))
          End If
        Else
          Dim regName As String = CStr(regKeyfbi2.GetValue("Name"))
          ' A missing or blank Name is replaced by "#Reg:" and the last part of the Path value.
          If regName Is Nothing OrElse Trim(regName) = "" Then
            regName = "#Reg: " & GetLastPartOfPathOrFileName(regPath)
          End If
          regkeys.Add(regName & " v:" & regVersion)
        End If
        regKeyfbi2.Close()
        Catch exKey As Exception
          regkeys.Add("#Reg exception: " & productName)
        End Try
      Next

      regKeyfbi.Close()

      ' With no usable subkeys the upper bound is -1, which allocates an empty array.
      Dim s(regkeys.Count - 1) As String
      regkeys.CopyTo(s, 0)
      Return s

    Catch exReg As Exception
      Return New String() {"Solrato registry root key was not found, " & _
                           "no Solrato softwares are installed in this computer"}
    End Try

  End Function

  '==========================================================================
  '==== GetInstalledSolratoSwPaths - needed for log collecting  ====
  '=========================================================================
  Friend Overloads Shared Function GetInstalledSolratoSwPaths() As String()
    'Collects paths where the log shall bee searched from
    Dim productPath As String
    ' Reads the Path value of each subkey under the same root key as GetInstalledSolratoSwNames;
    ' subkeys without Path are skipped, so the result can be shorter than the subkey list or
    ' empty.
    Dim regKeyfbi As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Solrato")
    If regKeyfbi IsNot Nothing Then

      Dim regPathList As New ArrayList

      For Each regkeyname As String In regKeyfbi.GetSubKeyNames
        Dim regKeyfbi2 As RegistryKey = regKeyfbi.OpenSubKey(regkeyname)
        If regKeyfbi2.GetValue("Path") IsNot Nothing Then
          productPath = CStr(regKeyfbi2.GetValue("Path"))

          regPathList.Add(productPath)

        End If
        regKeyfbi2.Close()

      Next
      regKeyfbi.Close()

      ' The untyped ArrayList is copied into a String array with CStr on each element so the
      ' method can return a typed array.
      Dim regPaths(regPathList.Count - 1) As String
      For i As Integer = 0 To regPathList.Count - 1
        regPaths(i) = CStr(regPathList(i))
      Next

      Return regPaths
    Else
      'Reg key for Solrato were not found. That compolte reg key has to be present since the instrumnet SW is installed
      Return New String() {"Solrato registry root key was not found, " & _
                           "no Solrato softwares are installed in this computer"}
    End If
  End Function
  '==========================================================================
  '==== GetSolratoInfo:
  '=========================================================================
  Friend Shared Function GetSolratoInfo(ByVal orderNo As Short) As InformationTypeRow
    Dim reportDs As New ProblemReportShared.ProblemReportDs

    Dim infoType As InformationTypeRow = reportDs.InformationType.AddInformationTypeRow("Installed Solrato SW", orderNo)

    ' Every label, including the single not-found message, becomes an item row with an empty
    ' value.
    For Each product As String In GetInstalledSolratoSwNames()
      reportDs.InformationItem.AddInformationItemRow(product, "", infoType)
    Next
    Return infoType
  End Function

  '===================================================
  '==== GetSystemInfo ====
  '===================================================
  Friend Function GetSystemInfo(ByVal orderNo As Short, ByVal status As StatusProvider) As InformationTypeRow
    ' Must run on an instance because it reads the fields that RetrieveSystemInfo fills in its
    ' first step; if that step throws, only the failure row is returned and no field is read.
    Dim reportDs As New ProblemReportShared.ProblemReportDs
    Dim infoType As InformationTypeRow = reportDs.InformationType.AddInformationTypeRow("Computer information", orderNo)
    Dim infoItemRow As InformationItemRow
    status.ShowMessage("Collecting system information...")
    Try
      RetrieveSystemInfo(status)
    Catch ex As Exception
      reportDs.InformationItem.AddInformationItemRow("System information acquirement failed", "Reason: " & ex.Message, infoType)
      Return infoType
    End Try

    reportDs.InformationItem.AddInformationItemRow("Computer", _computer, infoType)
    reportDs.InformationItem.AddInformationItemRow("CPU", _cpu, infoType)
    infoItemRow = reportDs.InformationItem.AddInformationItemRow("Drives", "", infoType)
    ' Each drive becomes a subitem pairing the name in _drives with the text at the same index in
    ' _driveInfo.
    For i As Integer = 0 To _drives.Length - 1
      reportDs.SubItem.AddSubItemRow(_drives(i), _driveInfo(i), infoItemRow)
    Next
    Try
      ' The RAM values are the megabyte strings, or failure texts, already prepared by
      ' RetrieveSystemInfo.
      reportDs.InformationItem.AddInformationItemRow("RAM physical total", _ramPhysicalTotal, infoType)
      reportDs.InformationItem.AddInformationItemRow("RAM physical free", _ramPhysicalFree, infoType)
      reportDs.InformationItem.AddInformationItemRow("RAM virtual total", _ramVirtualTotal, infoType)
      reportDs.InformationItem.AddInformationItemRow("RAM virtual free", _ramVirtualFree, infoType)
    Catch ex As Exception
      reportDs.InformationItem.AddInformationItemRow("Failed to read drive: ", ex.Message, infoType)
    End Try

    infoItemRow = reportDs.InformationItem.AddInformationItemRow("Installed printers", "", infoType)
    Try
      ' Printers are numbered from "# 0"; with no printers the Installed printers item keeps no
      ' subitems.
      For i As Integer = 0 To _printerList.Length - 1
        reportDs.SubItem.AddSubItemRow("# " & CStr(i), _printerList(i), infoItemRow)
      Next
    Catch ex As Exception
      reportDs.SubItem.AddSubItemRow("Printer info could not be acquired.", "Reason: " & ex.Message, infoItemRow)
    End Try

    reportDs.InformationItem.AddInformationItemRow("Operating system", _operatingSystem, infoType)
    reportDs.InformationItem.AddInformationItemRow("Service Pack", _servicePack, infoType)
    reportDs.InformationItem.AddInformationItemRow("Language", _language, infoType)
    reportDs.InformationItem.AddInformationItemRow("Decimal separator", _separatorDecimal, infoType)
    reportDs.InformationItem.AddInformationItemRow("Digit group separator", _separatorDigitGroup, infoType)
    reportDs.InformationItem.AddInformationItemRow("List separator", _separatorList, infoType)
    ' LastBootUpTime is a WMI datetime, converted to local time. For example, 90 minutes after boot gives 1.5 h.
    Try
      reportDs.InformationItem.AddInformationItemRow("Time since boot", (Now - ManagementDateTimeConverter.ToDateTime(GetWMIInfo(GetManagementObjectCollection("Win32_OperatingSystem"), "LastBootUpTime"))).TotalHours.ToString("0.0") & " h", infoType)
    Catch ex As Exception
      reportDs.InformationItem.AddInformationItemRow("Time since boot", "No info: " & ex.Message, infoType)
    End Try
    reportDs.InformationItem.AddInformationItemRow("Temp folder", System.IO.Path.GetTempPath, infoType)

    Dim theCollection As ManagementObjectCollection

    ' Only the first display controller instance is read, through the index-0 overload of
    ' GetWMIInfo.
    theCollection = GetManagementObjectCollection("Win32_DisplayControllerConfiguration")
    Dim screenHeightStr, screenWitdhStr, screenColorsStr As String
    screenHeightStr = GetWMIInfo(theCollection, "VerticalResolution")
    screenWitdhStr = GetWMIInfo(theCollection, "HorizontalResolution")
    screenColorsStr = GetWMIInfo(theCollection, "BitsPerPixel")
    Dim EfiScreenArea As String = screenWitdhStr & " x " & screenHeightStr

    reportDs.InformationItem.AddInformationItemRow("Color depth (bits per pixel)", screenColorsStr, infoType)

    Dim netRegKey As RegistryKey = Nothing
    Try
      ' Lists runtime versions from the Policy key; a missing key is thrown on purpose so the
      ' Catch writes one ".NET framework not found" row.
      netRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\.NETFramework\Policy")
      If netRegKey Is Nothing Then
        'Reg key for .NET framework were not found. That compolte reg key has to be present since the instrumnet SW is installed
        Throw New Exception("SOFTWARE\Microsoft\.NETFramework\Policy")
      End If
      For Each keyName As String In netRegKey.GetSubKeyNames
        Dim c() As Char = keyName.ToCharArray
        ' Only subkey names starting with "v" and a digit and at least four characters long count
        ' as versions, so "v2.0" passes. Each value name inside becomes a row, so value "50727"
        ' under "v2.0" shows as "v2.0.50727".
        If c.Length >= 4 And c(0) = "v" And c(1) >= "0"c And c(1) <= "9"c Then
          Dim netRegKey2 As RegistryKey = Nothing
          Try
            netRegKey2 = netRegKey.OpenSubKey(keyName)
            For Each subKey As String In netRegKey2.GetValueNames
              reportDs.InformationItem.AddInformationItemRow(".NET framework", keyName & "." & subKey, infoType)
            Next
          Finally
            If Not netRegKey2 Is Nothing Then netRegKey2.Close()
          End Try
        End If
      Next
      ' The running runtime version is added after the registry list and is skipped whenever the
      ' registry part throws.
      reportDs.InformationItem.AddInformationItemRow(".NET framework from Environment", System.Environment.Version.ToString, infoType)
    Catch ex As Exception
      reportDs.InformationItem.AddInformationItemRow(".NET info", ".NET framework not found. Reason: " & ex.Message, infoType)
    Finally
      If Not netRegKey Is Nothing Then
        netRegKey.Close()
      End If
    End Try

    ' Uses the same flag that decided in RetrieveSystemInfo whether the network arrays were
    ' filled.
    If ConfigurationItems.GetNetworkInfo Then
      Dim infoItemRow_Protocols As InformationItemRow = reportDs.InformationItem.AddInformationItemRow("Network Protocols", "", infoType)
      For i As Integer = 0 To _networkProtocol.Length - 1
        reportDs.SubItem.AddSubItemRow("# " & CStr(i), _networkProtocol(i), infoItemRow_Protocols)
      Next
      Dim infoItemRow_Providers As InformationItemRow = reportDs.InformationItem.AddInformationItemRow("Network Providers", "", infoType)
      For i As Integer = 0 To _networkProvider.Length - 1
        reportDs.SubItem.AddSubItemRow("# " & CStr(i), _networkProvider(i), infoItemRow_Providers)
      Next
    End If
    ' Completes the sub-progress that RetrieveSystemInfo left at 90.
    status.ShowSubProgress(100)

    Return infoType

  End Function

  ' Retrieves a fairly large amount of system information.
  Private Sub RetrieveSystemInfo(ByVal status As StatusProvider)

    ' Begin gathering information ------------------------------------------------------------
    status.ShowSubProgress(2)

    Dim printerInfoObjectCollection As ManagementObjectCollection

    ' Sub-progress runs 2, then 5 to 15 across printers, then 20, 30, 40, 50, 60, 70 and 90;
    ' GetSystemInfo finally sets 100.
    printerInfoObjectCollection = GetManagementObjectCollection("Win32_Printer")
    status.ShowSubProgress(5)

    ' Convert to printerList()
    ReDim _printerList(printerInfoObjectCollection.Count - 1)
    ' Zero printers gives an empty array through ReDim to -1 and skips the loop. Progress spreads
    ' 10 points over the printers: with 4, i = 0 gives 5 + CInt(2.5) = 7 because CInt rounds
    ' halves to even, and the last gives 15.
    For i As Integer = 0 To Me._printerList.Length - 1
      Me._printerList(i) = GetWMIInfo(printerInfoObjectCollection, "Name", i)
      Try
        ' A Default value that cannot convert to Boolean, such as a "No info:" text, is ignored so
        ' one odd printer does not stop the list.
        If CBool(GetWMIInfo(printerInfoObjectCollection, "Default", i)) Then Me._defaultPrinter = Me._printerList(i)
      Catch ex As Exception
        'Ignore this exception and continue
      End Try
      status.ShowSubProgress(5 + CInt(10 / (_printerList.Length) * (i + 1)))
    Next

    ' Model and processor name come from the first instance of each class.
    Me._computer = GetWMIInfo(GetManagementObjectCollection("Win32_ComputerSystem"), "Model")
    Me._cpu = GetWMIInfo(GetManagementObjectCollection("Win32_Processor"), "Name")

    _separatorDecimal = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
    _separatorDigitGroup = NumberFormatInfo.CurrentInfo.NumberGroupSeparator
    _separatorList = CultureInfo.CurrentCulture.TextInfo.ListSeparator

    status.ShowSubProgress(20)

    'Retrieve some useful information
    Dim operatingSystemInfoObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_OperatingSystem")
    ' The operating system and computer system collections are fetched once here and reused for
    ' several properties below.
    Dim computerSystemInfoObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_ComputerSystem")
    status.ShowSubProgress(30)

    Dim logicalDiskObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_LogicalDisk")
    status.ShowSubProgress(40)
    Dim diskDriveObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_DiskDrive")
    status.ShowSubProgress(50)
    If (ConfigurationItems.GetNetworkInfo) Then
      Dim networkProtocolObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_NetworkProtocol")
      Dim networkProviderObjectCollection As ManagementObjectCollection = GetManagementObjectCollection("Win32_NetworkConnection")
      'Convert to array
      ReDim _networkProtocol(networkProtocolObjectCollection.Count - 1)
      ReDim _networkProvider(networkProviderObjectCollection.Count - 1)
      ' Protocol names and network connection provider names are copied by index; each GetWMIInfo
      ' call walks the collection from the start up to that index.
      For i As Integer = 0 To Me._networkProtocol.Length - 1
        _networkProtocol(i) = GetWMIInfo(networkProtocolObjectCollection, "Name", i)
      Next

      For i As Integer = 0 To _networkProvider.Length - 1
        _networkProvider(i) = GetWMIInfo(networkProviderObjectCollection, "ProviderName", i)
      Next
    End If
    status.ShowSubProgress(60)

    Me._operatingSystem = GetWMIInfo(operatingSystemInfoObjectCollection, "Caption")
    Try
      ' WMI reports FreePhysicalMemory in kilobytes, so dividing by 1000 gives roughly megabytes,
      ' e.g. 4,123,456 becomes 4123.5. A non-numeric value such as "No info:" text makes CDbl
      ' throw and leaves the failure text instead.
      Me._ramPhysicalFree = Round(CDbl(GetWMIInfo(operatingSystemInfoObjectCollection, "FreePhysicalMemory")) / 1000, 1).ToString
    Catch ex As Exception
      Me._ramPhysicalFree = "Failed to read: FreePhysicalMemory"
    End Try

    Try
      ' TotalPhysicalMemory is in bytes, hence the divisor of 1,000,000: 17,079,869,440 bytes
      ' becomes 17079.9.
      Me._ramPhysicalTotal = Round(CDbl(GetWMIInfo(computerSystemInfoObjectCollection, "TotalPhysicalMemory")) / 1000000, 1).ToString
    Catch ex As Exception
      Me._ramPhysicalTotal = "Failed to read: TotalPhysicalMemory"
    End Try

    Try
      ' The two virtual memory figures are also in kilobytes and use the same divisor of 1000.
      Me._ramVirtualFree = Round(CDbl(GetWMIInfo(operatingSystemInfoObjectCollection, "FreeVirtualMemory")) / 1000, 1).ToString
    Catch ex As Exception
      Me._ramVirtualFree = "Failed to read: FreeVirtualMemory"
    End Try

    Try
      Me._ramVirtualTotal = Round(CDbl(GetWMIInfo(operatingSystemInfoObjectCollection, "TotalVirtualMemorySize")) / 1000, 1).ToString
    Catch ex As Exception
      Me._ramVirtualTotal = "Failed to read: TotalVirtualMemorySize"
    End Try

    'ServicePack. 
    status.ShowSubProgress(70)
    ' When CSDVersion is null, the ToString call inside GetWMIInfo throws and a "No info:" text is
    ' stored instead.
    Me._servicePack = GetWMIInfo(operatingSystemInfoObjectCollection, "CSDVersion")
    Me._language = System.Globalization.RegionInfo.CurrentRegion.ThreeLetterISORegionName

    Dim driveCount As Integer = 0
    ' Both arrays are sized before the loop so every index gets a value, even when its disk fails.
    Me._drives = New String(logicalDiskObjectCollection.Count - 1) {}
    Me._driveInfo = New String(logicalDiskObjectCollection.Count - 1) {}
    Dim driveName, driveInfo, driveType, freeSpaceGB, driveCapacity As String
    For i As Integer = 0 To logicalDiskObjectCollection.Count - 1
      ' Any failure for disk i, such as a non-numeric DriveType making CInt throw, replaces that
      ' entry with "# i" and the exception message.
      Try

        'Find drive
        freeSpaceGB = ""
        driveName = GetWMIInfo(logicalDiskObjectCollection, "Name", i)
        'Physical disk drive (local or remote)
        driveType = GetDriveTypeDescription(CInt(GetWMIInfo(logicalDiskObjectCollection, "DriveType", i)))
        'Ignore all except local drives
        Dim mediaType As String = GetWMIInfo(logicalDiskObjectCollection, "MediaType", i)
        ' Disks whose media type is not 12 keep only the type description, e.g. "Network drive".
        driveInfo = driveType
        Dim freeSpaceBytes As Double = 0
        Dim capacityBytes As Double = 0
        ' Do not consider cd-drives.
        If mediaType = "12" Then
          'mediaType 12 means Fixed hard disk that is most probably local
          'mediaType 13 means DVD-drives
          'A partition can be seen as logical drive even though it is the same physical drive.
          'There can also be "logical drive" and/or network drive created for all mediaType
          'but they can be ignored.

          'Find drive info for this drive
          ' On Windows XP, this call might choke (General exception from server) for
          ' usb-connected devices (flash drives, voice recorders, mobile phones) and files,
          ' if not inserted at the time of problem report generation.
          Try
            freeSpaceBytes = CDbl(GetWMIInfo(logicalDiskObjectCollection, "FreeSpace", i))
          Catch ex As Exception
            'Do not report error
          End Try
          ' Bytes are shown as decimal gigabytes: 256,060,514,304 becomes 256.1 GB, and a failed
          ' FreeSpace read leaves 0 and shows "0 GB".
          freeSpaceGB = Round(freeSpaceBytes / 10 ^ 9, 1).ToString & " GB"

          'Drive information from diskdrive collection
          Try
            ' The logical disk is traced through its partition to the Win32_DiskDrive instance
            ' it lies on.
            capacityBytes = GetPhysicalDiskSize(logicalDiskObjectCollection, i)
          Catch ex As Exception
            'Do not report error
          End Try

          ' Capacity is the size of the whole physical disk, not of the partition, so several
          ' logical drives on one disk show the same total; a failed lookup shows "0 GB".
          driveCapacity = Round(capacityBytes / 10 ^ 9, 1).ToString & " GB"
          driveInfo = driveInfo & " , free space: " & freeSpaceGB & " of totally " & driveCapacity

          driveCount += 1
        End If

        'This info will be added outside this index
        Me._drives(i) = driveName
        Me._driveInfo(i) = driveInfo
      Catch ex As Exception
        Me._drives(i) = "# " & CStr(i)
        Me._driveInfo(i) = "No info: " & ex.Message
      End Try
    Next

    status.ShowSubProgress(90)
  End Sub

  ''' <summary>
  ''' Returns the instances of the named WMI class in the default namespace; WMI errors usually
  ''' surface only when callers count or enumerate the result.
  ''' </summary>
  Private Shared Function GetManagementObjectCollection(ByVal managementClassName As String) As ManagementObjectCollection


    Dim managementClass As New ManagementClass(managementClassName)
    If Not managementClass Is Nothing Then
      If Not managementClass.GetInstances Is Nothing Then
        Return New ManagementClass(managementClassName).GetInstances

      Else
        Throw New Exception("ManagementObjectCollection for ManagementClass " & managementClassName & " do not exist.")
      End If
    Else
      Throw New Exception("ManagementClass " & managementClassName & " do not exist.")
    End If

  End Function

  'Overloaded version of GetWMIInfo
  Private Shared Function GetWMIInfo(ByVal theCollection As ManagementObjectCollection, ByVal objectName As String) As String

    ' Reads the property from the first instance of the collection.
    Return GetWMIInfo(theCollection, objectName, 0)

  End Function

  'Checks existence of management object and returns the value of chosen required data type like
  'Name or Size
  Private Shared Function GetWMIInfo(ByVal theCollection As ManagementObjectCollection, ByVal objectName As String, ByVal targetIndexBaseZero As Integer) As String
    'Return targetIndex number element in management collection theCollection
    Dim currentIndex As Integer

    ' An index past the end returns a message instead of throwing, e.g. index 2 on a two-instance
    ' collection gives "Target index 2 is too large for collection size 2".
    If theCollection.Count <= targetIndexBaseZero Then
      Return "Target index " & targetIndexBaseZero & " is too large for collection size " & theCollection.Count
    Else
      'Search for property and return it
      currentIndex = 0
      ' The collection can only be enumerated, so the loop counts up to the wanted index, and each
      ' call walks from the start again.
      For Each mbo As ManagementObject In theCollection
        If currentIndex = targetIndexBaseZero Then
          Try
            ' Leading spaces are trimmed; a null property makes ToString throw and an unknown
            ' property name makes the lookup throw, and both become a "No info:" text.
            Return mbo(objectName).ToString.TrimStart(" "c)
          Catch ex As Exception
            Return "No info: " & ex.Message
          End Try
        End If
        currentIndex += 1
      Next
      'If we come here the loop terminated without the expected result
      Return ""
    End If

  End Function

  'Returns the size in bytes of the physical disk holding the logical disk at the given index, or 0
  Private Shared Function GetPhysicalDiskSize(ByVal theCollection As ManagementObjectCollection, ByVal targetIndexBaseZero As Integer) As Double
    ' Follows the associations from the logical disk at the given index to its partitions and from
    ' each partition to its disk drives, returning the Size of the first drive found; a logical
    ' disk with no partition gives 0.
    Dim currentIndex As Integer = 0
    For Each logicalDisk As ManagementObject In theCollection
      If currentIndex = targetIndexBaseZero Then
        For Each partition As ManagementObject In logicalDisk.GetRelated("Win32_DiskPartition")
          For Each disk As ManagementObject In partition.GetRelated("Win32_DiskDrive")
            Return CDbl(disk("Size"))
          Next
        Next
      End If
      currentIndex += 1
    Next
    Return 0
  End Function

  Private Shared Function GetDriveTypeDescription(ByVal driveTypeNumericValue As Integer) As String

    ' Maps the Win32_LogicalDisk DriveType codes 0 to 6 to text; any other number gives "Info not
    ' available".
    Select Case driveTypeNumericValue
      Case 0
        Return "Unknown"
      Case 1
        Return "No root directory"
      Case 2
        Return "Removable disk"
      Case 3
        Return "Local disk"
      Case 4
        Return "Network drive"
      Case 5
        Return "Compact disk"
      Case 6
        Return "RAM disk"
      Case Else
        Return "Info not available"
    End Select

  End Function


End Class
