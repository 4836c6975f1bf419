' Connects an instrument run to its result DataManager. It writes run environment variables at the
' start, creates and saves cycles, feeds communication link output into the current cycle as
' curves and events, and writes device usage and app data streams at the end. Calls are expected
' in this order: InitiateNewRun, then pairs of InitiateNewCycle and FinishCycle, then FinalizeRun,
' which clears both _data and _currentCycle. Sensorgram lines become curve data and event lines
' become cycle events. The dip link runs two passes whose output fills Norm and Raw sections of
' the Dip stream and completes the custom command stored by ReadDips. Many failures are passed to
' InstrumentManager.Instance.RaiseUnhandledExceptionsEvent instead of being rethrown.
Imports Solrato.Data
Imports Solrato.Data.DataManagementBase
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement.RunData
Imports Solrato.S200.SharedModules
Imports Solrato.IO
Imports Solrato.LogManagement
Imports log4net

Friend Class RunDataLink
  ''' <summary>
  ''' Output lines of this link become curve data of the current cycle, and any connection state
  ''' other than Connected resets the sensorgram state.
  ''' </summary>
  Friend WithEvents sensorgramCommunicationLink As BCommunicationLink
  ''' <summary>
  ''' Each output line of this link is stored as an event of the current cycle. Its exit code
  ''' decides whether an instrument error is raised and whether the sensorgram link is killed.
  ''' </summary>
  Friend WithEvents eventCommunicationLink As BCommunicationLink
  ''' <summary>
  ''' Used only for the two-pass dip read started by ReadDips; its ComLinkTag records which pass is
  ''' running.
  ''' </summary>
  Friend WithEvents dipCommunicationLink As BCommunicationLink
  ''' <summary>
  ''' Phase tags kept in dipCommunicationLink.ComLinkTag: N marks the first pass and R the second.
  ''' The tag is set to vbNullString once the second pass has been stored.
  ''' </summary>
  Private Const DIPSTATE_0_NONE As String = ""
  Private Const DIPSTATE_1_NORM As String = "N"
  Private Const DIPSTATE_2_RAW As String = "R"
  ''' <summary>
  ''' Command started by ReadDips, kept across both dip passes so the exit handler can end it
  ''' normally or with an error code.
  ''' </summary>
  Private _currentDipCustomCommand As CustomCommand
  ''' <summary>
  ''' Result data of the run in progress. It is Nothing before InitiateNewRun and after FinalizeRun,
  ''' which is how ReadDips and SetAbnormalRunEndReason tell that no run is active.
  ''' </summary>
  Private _data As DataManager
  ''' <summary>
  ''' Cycle receiving curves, events and points. It is set by InitiateNewCycle and cleared by
  ''' FinishCycle, SaveCycle and FinalizeRun. The AddEvent overloads check it for Nothing; the
  ''' point, keyword and window methods assume it is set.
  ''' </summary>
  Private _currentCycle As CycleRunItem
  ''' <summary>
  ''' Taken when a run is initiated; FinalizeRun subtracts these from the final readings to get
  ''' this run's share.
  ''' </summary>
  Private _degasserSnapshot As DegasserMonitor
  ''' <summary>
  ''' Start reading of the vacuum unit log, used the same way as the degasser snapshot.
  ''' </summary>
  Private _vacuumUnitSnapshot As VacuumUnitMonitor
  Private Shared _log As ILog

#Region " Construction"

  Public Sub New()
    _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Me.sensorgramCommunicationLink = New BCommunicationLink
    Me.eventCommunicationLink = New BCommunicationLink
    Me.dipCommunicationLink = New BCommunicationLink

  End Sub

#End Region

#Region " Public Methods"


  Public ReadOnly Property CurrentCycle() As CycleRunItem
    Get
      Return Me._currentCycle
    End Get
  End Property

  Public ReadOnly Property Data() As DataManager
    Get
      Return Me._data
    End Get
  End Property
  Public ReadOnly Property SensorgramClientID() As String
    Get
      Return sensorgramCommunicationLink.ClientID
    End Get
  End Property

  ''' <summary>
  ''' A file that already has InstrumentType continues an earlier run: only AppendNewRun is
  ''' called, and the instrument details and chip are not written again; start snapshots are retaken.
  ''' </summary>
  Public Sub InitiateNewRun(ByVal data As DataManager)
    Dim dataModifier As DataModifier
    Dim instrumentConfiguration As InstrumentConfiguration
    instrumentConfiguration = InstrumentManager.Instance.InstrumentConfiguration

    dataModifier = data.GetDataModifier()

    Me._data = data

    ' The presence of InstrumentType marks a file that has already been initialized, so the
    ' identity variables below are written once per file.
    If Not _data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.InstrumentType) Then
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.InstrumentType, instrumentConfiguration.InstrumentType)
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.InstrumentId, instrumentConfiguration.InstrumentId.ToString())
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.InstrumentIFCType, instrumentConfiguration.IFCType)
      ' A new GUID in hyphenated D format identifies the run. StartTime is an OLE Automation date
      ' (days as a Double) written with invariant culture, so its decimal separator is always a
      ' period.
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.RUN_ID, Guid.NewGuid.ToString("D"))
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.StartTime, DateTime.Now.ToOADate().ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.UserName, Environment.UserName)
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.MachineName, Environment.MachineName)
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.OSPlatform, Environment.OSVersion.Platform.ToString())
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.OSVersion, Environment.OSVersion.Version.ToString())

      ' Snapshots are taken in both branches because FinalizeRun always subtracts them from its
      ' own final readings.
      _degasserSnapshot = InstrumentManager.Instance.InstrumentState.GetDegasserLogSnapshot()
      _vacuumUnitSnapshot = InstrumentManager.Instance.InstrumentState.GetVacuumUnitLogSnapshot()

      ' A run started without a chip (AllowStartWithoutChip) keeps the file's empty chip information.
      If InstrumentManager.Instance.InstrumentState.Chip IsNot Nothing Then dataModifier.SetChipInformation(InstrumentManager.Instance.InstrumentState.Chip.Clone())

      ' The new file is saved at once, so the instrument details and chip are on disk before any
      ' cycle data.
      _data.SaveResultFile()
    Else
      _degasserSnapshot = InstrumentManager.Instance.InstrumentState.GetDegasserLogSnapshot()
      _vacuumUnitSnapshot = InstrumentManager.Instance.InstrumentState.GetVacuumUnitLogSnapshot()
      _data.AppendNewRun()
    End If
  End Sub

  ''' <summary>
  ''' Asks the data modifier for a new run cycle and wraps it in a CycleRunItem that becomes the
  ''' current cycle. The underlying CycleItem is returned.
  ''' </summary>
  Public Function InitiateNewCycle() As CycleItem
    Me._currentCycle = New CycleRunItem(Me._data.GetDataModifier.NewRunCycle())
    Return Me._currentCycle.Cycle
  End Function

  ''' <summary>
  ''' Lets the cycle finish and then saves. The cycle reference is dropped whether or not the save
  ''' worked, because SaveCycle reports failures through the unhandled exceptions event and returns
  ''' False instead of throwing.
  ''' </summary>
  Public Sub FinishCycle()
    Me._currentCycle.FinishCycle()
    SaveCycle()
    Me._currentCycle = Nothing
  End Sub

  ''' <summary>
  ''' Writes StopTime, this run's degasser and vacuum unit usage, the Bioconf values and the method
  ''' and dump streams, then saves. Each usage value adds this run's delta to any value already in
  ''' the file, so appended runs accumulate. For example, start working time 1000 s, final 1300 s
  ''' and stored 500 give 300 + 500 = 800, written as text. When no run is active nothing is
  ''' written, but both fields are still cleared.
  ''' </summary>
  Public Sub FinalizeRun(ByVal method As String, ByVal dumpData As String)
    Dim dataModifier As DataModifier
    Dim degasserLogFinalSnapshot As DegasserMonitor
    Dim vacuumunitLogFinalSnapshot As VacuumUnitMonitor
    Dim workingTime As Integer
    Dim idleTime As Integer
    Dim errorCount As Integer

    If Not _data Is Nothing Then
      dataModifier = Me.Data.GetDataModifier()

      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.StopTime, DateTime.Now.ToOADate().ToString(System.Globalization.NumberFormatInfo.InvariantInfo))

      degasserLogFinalSnapshot = InstrumentManager.Instance.InstrumentState.GetDegasserLogSnapshot().SubtractWith(_degasserSnapshot)
      ' CInt rounds the seconds to a whole number, for example 299.6 s becomes 300.
      workingTime = CInt(degasserLogFinalSnapshot.WorkingTime.TotalSeconds())
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.DegasserWorkingTime) Then
        workingTime += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.DegasserWorkingTime).Value, Integer)
      End If

      ' Working and idle times are written only when the sum is positive, while the error counts
      ' below are written even when zero.
      If workingTime > 0 Then dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.DegasserWorkingTime, workingTime.ToString())

      idleTime = CInt(degasserLogFinalSnapshot.IdleTime.TotalSeconds())
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.DegasserIdleTime) Then
        idleTime += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.DegasserIdleTime).Value, Integer)
      End If

      If idleTime > 0 Then dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.DegasserIdleTime, idleTime.ToString())

      errorCount = degasserLogFinalSnapshot.ErrorCount
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.DegasserErrors) Then
        errorCount += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.DegasserErrors).Value, Integer)
      End If

      dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.DegasserErrors, errorCount.ToString())

      vacuumunitLogFinalSnapshot = InstrumentManager.Instance.InstrumentState.GetVacuumUnitLogSnapshot().SubtractWith(_vacuumUnitSnapshot)
      workingTime = CInt(vacuumunitLogFinalSnapshot.WorkingTime.TotalSeconds())
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.VacuumUnitWorkingTime) Then
        workingTime += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.VacuumUnitWorkingTime).Value, Integer)
      End If

      If workingTime > 0 Then dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.VacuumUnitWorkingTime, workingTime.ToString())

      idleTime = CInt(vacuumunitLogFinalSnapshot.IdleTime.TotalSeconds())
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.VacuumUnitIdleTime) Then
        idleTime += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.VacuumUnitIdleTime).Value, Integer)
      End If

      If idleTime > 0 Then dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.VacuumUnitIdleTime, idleTime.ToString())

      errorCount = vacuumunitLogFinalSnapshot.ErrorCount
      If _data.EnvironmentVariables.ContainsKey(ControlEnvironmentVariableKeys.VacuumUnitErrors) Then
        errorCount += CType(_data.EnvironmentVariables(ControlEnvironmentVariableKeys.VacuumUnitErrors).Value, Integer)
      End If

      dataModifier.SetEnvironmentVariable(ControlEnvironmentVariableKeys.VacuumUnitErrors, errorCount.ToString())

      ' Bioconf values are added on every finalize, whether the run is new or appended.
      dataModifier.AddAppDataStream("Bioconf", InstrumentManager.Instance.InstrumentConfiguration.Bioconf.GetAllValues())


      ' The method passed in is stored only when the file does not already hold one, and the dump
      ' only when it is non-empty.
      If Not Me.Data.Method.IsAvailable Then dataModifier.AddAppDataStream(AppDataStreams.Method, method)
      If Not dumpData Is Nothing AndAlso dumpData <> "" Then dataModifier.AddAppDataStream(AppDataStreams.Dump, dumpData)

      ' A failed save is reported; the fields below are cleared either way, so the next run
      ' starts fresh.
      Try
        'Finalize and save data of the current run on disk
        _data.SaveAfterRun(False)
      Catch ex As Exception
        InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
      End Try

    End If
    Me._currentCycle = Nothing
    _data = Nothing

  End Sub

  ''' <summary>
  ''' Saves during the run only when the result file already has a name; an empty FileName skips the
  ''' write but still returns True. Once the data is written, the current cycle is dropped and a
  ''' collection is forced.
  ''' </summary>
  Private Function SaveCycle() As Boolean
    Try
      If _log.IsInfoEnabled Then _log.Info("Starting to save data to file (SaveCycles).")
      If _data.FileName.Length > 0 Then
        _data.SaveDuringRun()
      End If
      If _log.IsInfoEnabled Then _log.Info("Save data to file finished (SaveCycles).")

      If Not _currentCycle Is Nothing Then
        _currentCycle = Nothing
        ' Garbage collection is forced to increase available memory for next cycle.
        System.GC.Collect()
      End If
    Catch ex As Exception
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
      Return False
    End Try
    Return True
  End Function

  Public Sub AddFileTag(ByVal tag As String)
    Me._data.GetDataModifier.AddFileTag(tag)
  End Sub

  ''' <summary>
  ''' Millisecond arguments become seconds as Single. The / operator on Integers yields a Double in
  ''' Visual Basic, so 1500 ms becomes 1.5 rather than 1.
  ''' </summary>
  Public Sub AddReportPoint(ByVal id As String, ByVal uniqueId As Integer, ByVal wait As Boolean, ByVal referencePointId As Integer, ByVal CurveCommandId As Integer, ByVal ReferencePointOffset_ms As Integer, ByVal offsetWindow_ms As Integer, ByVal baseline As Boolean)
    Me._currentCycle.AddReportPoint(id, uniqueId, wait, referencePointId, CurveCommandId, CSng(ReferencePointOffset_ms / 1000), CSng(offsetWindow_ms / 1000), baseline)
  End Sub

  ''' <summary>
  ''' Converts the three millisecond values to seconds as AddReportPoint does; yOffset is passed
  ''' unchanged.
  ''' </summary>
  Public Sub AddAreaPoint(ByVal id As String, ByVal referencePointId As Integer, ByVal curveCommandId As Integer, ByVal referencePointOffset_ms As Integer, ByVal xWidth_ms As Integer, ByVal interceptWindow_ms As Integer, ByVal yOffset As Single)
    Me._currentCycle.AddAreaPoint(id, referencePointId, curveCommandId, CSng(referencePointOffset_ms / 1000), CSng(xWidth_ms / 1000), CSng(interceptWindow_ms / 1000), yOffset)
  End Sub

  Public Sub AddReferencePoint(ByVal id As Integer, ByVal time_ms As Integer)
    Me._currentCycle.AddReferencePoint(id, CSng(time_ms / 1000))
  End Sub

  ''' <summary>
  ''' Needs a current cycle. The keyword is handed to it, and the PendingKeyword it returns is
  ''' passed back.
  ''' </summary>
  Public Function AddKeyword(ByVal name As String, ByVal value As String, ByVal system As Boolean) As PendingKeyword
    Return Me._currentCycle.AddKeyword(name, value, system)
  End Function

  ''' <summary>
  ''' Each AddEvent overload returns False and stores nothing when no cycle is active. Events
  ''' arriving between FinishCycle and the next InitiateNewCycle are therefore dropped.
  ''' </summary>
  Public Function AddEvent(ByVal data As String) As Boolean
    If (_currentCycle Is Nothing) Then Return False
    Me._currentCycle.AddEvent(data)
    Return True
  End Function

  Public Function AddEvent(ByVal id As Integer, ByVal parameters As String) As Boolean
    If (_currentCycle Is Nothing) Then Return False
    Me._currentCycle.AddEvent(id, parameters)
    Return True
  End Function

  ''' <summary>
  ''' The integer time is widened to Double and passed with True to the cycle's four-argument
  ''' AddEvent; LogInitialCycleEvents uses this form with time 0.
  ''' </summary>
  Public Function AddEvent(ByVal id As Integer, ByVal time As Integer, ByVal parameters As String) As Boolean
    If (_currentCycle Is Nothing) Then Return False
    Me._currentCycle.AddEvent(id, CDbl(time), parameters, True)
    Return True
  End Function

  ''' <summary>
  ''' Creates a window in the data modifier under the current cycle's number, so a current cycle is
  ''' required.
  ''' </summary>
  Public Function AddWindow(ByVal windowId As Integer, ByVal title As String) As WindowItem
    Return Me._data.GetDataModifier.CreateWindow(Me._currentCycle.Cycle.CycleNumber, windowId, title)
  End Function

#Region " Temporary solution SemTex simulation presentaions "

  Friend Sub SetSensorgramCaption(ByVal windowId As Integer, ByVal sensorgramCaption As String)
    Me._data.GetDataModifier.SetSensorgramCaption(Me._currentCycle.Cycle, windowId, sensorgramCaption)
  End Sub

#End Region

#End Region

#Region " Private Methods"

  Friend Enum AbnormalRunEndReason As Integer
    Normal = 0
    Abort
    InstrumentError
    ConnectionLost
  End Enum
  ''' <summary>
  ''' Records only the first abnormal end reason. Once RunTerminationReason exists, later calls
  ''' change nothing. Normal writes no value, and nothing happens when no run is active.
  ''' </summary>
  Friend Sub SetAbnormalRunEndReason(ByVal runTerminationReason As RunDataLink.AbnormalRunEndReason)
    If Not _data Is Nothing AndAlso Not _data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.RunTerminationReason) Then
      Select Case runTerminationReason
        Case AbnormalRunEndReason.Abort
          Me.Data.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.RunTerminationReason, "Run aborted")
        Case AbnormalRunEndReason.InstrumentError
          Me.Data.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.RunTerminationReason, "Instrument error")
        Case AbnormalRunEndReason.ConnectionLost
          Me.Data.GetDataModifier().SetEnvironmentVariable(EnvironmentVariableKeys.RunTerminationReason, "Connection to instrument lost")
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Starts the first dip pass. The command is stored, capture is cleared and the N tag is set
  ''' before QueueSpawn queues the process, so the exit handler sees fresh output and the right
  ''' phase. Without a run, the command fails at once with
  ''' ReadDipsNotAllowedWhenNoResultsAreAvailable. An exception while setting up the link ends it
  ''' with the Exception code.
  ''' </summary>
  Friend Sub ReadDips(ByVal customCommand As CustomCommand)

    If _data Is Nothing Then

      customCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.ReadDipsNotAllowedWhenNoResultsAreAvailable)

    Else

      Try

        _currentDipCustomCommand = customCommand

        dipCommunicationLink.ComPort = InstrumentManager.Instance.comPort 'Set a differend comport for the rdip process
        dipCommunicationLink.StdoutCapture = True
        dipCommunicationLink.CapturedStdout = ""
        dipCommunicationLink.ComLinkTag = DIPSTATE_1_NORM
        dipCommunicationLink.QueueSpawn = "rawdata m"

      Catch error1 As Exception
        InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(error1)
        customCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.Exception)
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Forwards to the current cycle, so InitiateNewCycle must have been called.
  ''' </summary>
  Public Sub FlushFilteredData()
    _currentCycle.FlushFilteredData()
  End Sub

  ''' <summary>
  ''' Writes the instrument state as events at time 0 when the first data line of a cycle arrives.
  ''' Payloads carry a one-letter prefix before their value, such as t for temperatures.
  ''' AreInitialCycleEventsPresent is set only after all events are added; an exception leaves it
  ''' unset and is reported instead.
  ''' </summary>
  Private Sub LogInitialCycleEvents()
    Dim stateMonitor As InstrumentState
    Try
      AddEvent(BiaEvent.EV_TIMESTAMP, 0, "d" & Date.Now.ToOADate.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)) 'Add start time event as d-event (elapsed since 30-12-1899 in days)
      'The following events will be logged after a reset (during calibration) no metohodstart and cmdheader are visible
      stateMonitor = InstrumentManager.Instance.InstrumentStateMonitor
      If stateMonitor.TemperatureControlActive Then 'Safety for beta instruments which miss cartridge data

        AddEvent(BiaEvent.EV_SETTEMP, 0, "t" & stateMonitor.ReferenceTemperature.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
        AddEvent(BiaEvent.EV_TEMPERATURE, 0, "t" & stateMonitor.ActualTemperature.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
        If Not stateMonitor.TemperatureStabile Then AddEvent(BiaEvent.EV_TEMP_UNSTABLE, 0, "")

      Else

        AddEvent(BiaEvent.EV_TEMP_OFF, 0, "")
      End If
      ' Rack temperatures, flow rate, sampling rate and buffer are logged only when set: positive
      ' rack temperatures, a non-negative flow rate, a nonzero sampling rate and a non-empty
      ' buffer id.
      If stateMonitor.ReferenceRackTemperature > 0 Then
        AddEvent(BiaEvent.EV_RACKTEMP, 0, "t" & stateMonitor.ReferenceRackTemperature.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
      End If
      If stateMonitor.ActualRackTemperature > 0 Then
        AddEvent(BiaEvent.EV_RACKTEMP_ACTUAL, 0, "t" & stateMonitor.ActualRackTemperature.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
      End If
      AddEvent(BiaEvent.EV_FLOWPATH, 0, "c" & stateMonitor.Flowcell)
      If stateMonitor.FlowRate >= 0 Then AddEvent(BiaEvent.EV_FLOW, 0, "f" & CStr(stateMonitor.FlowRate))
      Dim samplingRate As Double = _currentCycle.CurrentSamplingRate
      If samplingRate <> 0 Then
        AddEvent(BiaEvent.EV_DATACOLLECTION, 0, "z" & samplingRate.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
      End If
      If stateMonitor.BufferId <> "" Then AddEvent(BiaEvent.EV_USE_BUFFER, 0, "b" & stateMonitor.BufferId)
      ' Degasser states other than Failure, Off and Run add no event.
      Select Case stateMonitor.DegasserState
        Case DegasserStates.Failure
          AddEvent(BiaEvent.EV_DEGASSER_ERROR, 0, "")
        Case DegasserStates.Off
          AddEvent(BiaEvent.EV_DEGASSER_OFF, 0, "")
        Case DegasserStates.Run
          AddEvent(BiaEvent.EV_DEGASSER_ON, 0, "")
      End Select
      If InstrumentManager.Instance.InstrumentConfiguration.VacuumUnitExists Then
        ' Working and PressureOk both count as the vacuum unit being on. Vacuum events are skipped
        ' entirely on instruments without the unit.
        Select Case stateMonitor.VacuumUnitState
          Case VacuumUnitState.Failure
            AddEvent(BiaEvent.EV_VACUUMUNIT_ERROR, 0, "")
          Case VacuumUnitState.Off
            AddEvent(BiaEvent.EV_VACUUMUNIT_OFF, 0, "")
          Case VacuumUnitState.Working
            AddEvent(BiaEvent.EV_VACUUMUNIT_ON, 0, "")
          Case VacuumUnitState.PressureOk
            AddEvent(BiaEvent.EV_VACUUMUNIT_ON, 0, "")
        End Select
      End If
      If stateMonitor.PowerSave Then
        AddEvent(BiaEvent.EV_INFO, 0, "xWARNING: Power save mode on")
      End If
      _currentCycle.AreInitialCycleEventsPresent = True
      stateMonitor = Nothing
    Catch ex As Exception
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
    End Try
  End Sub

  Private Function ReformatDipData(ByVal rawData As String) As String

    Dim sb As New System.Text.StringBuilder

    Dim tmpString As String
    Dim dipPosition As String = ""
    Dim rowIndex As Integer = 1
    Dim posEquals As Integer
    Dim posComma As Integer
    Dim diodeRow As String
    Dim flowcell As String

    Dim rawItemArray As String() = rawData.Split(Constants.vbLf.ToCharArray())

    For Each item As String In rawItemArray

      posEquals = InStr(item, "=")
      If posEquals > 0 Then
        ' A new = line first flushes the pending position and advances rowIndex, so the written
        ' row numbers count positions from 1.
        If dipPosition <> "" Then
          sb.Append(dipPosition)
          sb.Append(Constants.vbLf)
          rowIndex += 1
          dipPosition = ""
        End If

        tmpString = item.Substring(0, posEquals - 1)
        item = Mid(item, posEquals + 1)

        posComma = InStr(tmpString, ",")
        If posComma > 0 Then
          diodeRow = tmpString.Substring(0, posComma - 1)
          tmpString = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting("DiodeRow to Flowcell Mapping", diodeRow, "0", True)
          posComma = InStr(tmpString, ",")
          If posComma > 0 Then : flowcell = Left(tmpString, posComma - 1) : Else : flowcell = tmpString : End If
          dipPosition = rowIndex & "=" & diodeRow & "," & flowcell & ";"
          tmpString = item
          tmpString = tmpString.Replace(";", ",")
          dipPosition += tmpString
        Else
          InstrumentManager.Instance.RaiseUnhandledExceptionsEvent( _
            New InstrumentManagerException(InstrumentManagerExceptionType.InvalidDipPacketFormat, item))
          Return Nothing
        End If

      Else
        'Not first line, ignore prompt lines  and empty lines 
        If InStr(item, "%") = 0 AndAlso item.Length > 0 Then
          tmpString = item
          tmpString = tmpString.Replace(";", ",")
          dipPosition += "," & tmpString
        End If

      End If
    Next

    'Last line, ignore prompt lines
    If dipPosition <> "" Then
      ' The final position has no later = line to flush it, so it is written here.
      sb.Append(dipPosition)
      sb.Append(Constants.vbLf)
      rowIndex += 1
      dipPosition = ""
    End If

    Return sb.ToString()
  End Function

#End Region

#Region " Event propagators"

  Public Event NewCurveEvent(ByVal sender As Object, ByVal data As CurveEventArgs)

#End Region

#Region " Event listeners"

  ''' <summary>
  ''' Upper-cases each line. A begin package starts a curve that is announced through NewCurveEvent;
  ''' any other line is appended to the current curve. The first data line seen while
  ''' SensorgramState is not RUN switches it to RUN, logs the initial cycle events and initializes
  ''' reference subtraction. That happens again only after the state leaves RUN, for example when
  ''' the connection event sets UNDEF.
  ''' </summary>
  Private Sub sensorgramCommunicationLink_StdoutEvent(ByVal Line As String) Handles sensorgramCommunicationLink.StdoutEvent

    Line = Line.ToUpper()

    Try

      Dim curveRunItem As CurveRunItem
      If CurveBeginPackage.IsBeginPackage(Line) Then
        curveRunItem = Me._currentCycle.CreateNewCurve(Line)
        RaiseEvent NewCurveEvent(Me, New CurveEventArgs(curveRunItem.Curve))
      Else
        If InstrumentManager.Instance.State.SensorgramState <> SensorgramState.RUN Then
          InstrumentManager.Instance.State.SensorgramState = SensorgramState.RUN
          ' Add information events to run data.
          LogInitialCycleEvents()
          _currentCycle.InitializeReferenceSubtraction()
        End If
        curveRunItem = Me._currentCycle.AddData2Curve(Line)
      End If

    Catch ex As Exception
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)

    End Try
  End Sub

  Private Sub sensorgramCommunicationLink_ConnectionEvent(ByVal Connection As Integer) Handles sensorgramCommunicationLink.ConnectionEvent
    ' Any connection value other than Connected resets the state, so the next data line logs initial
    ' events again.
    If Connection <> BCommunicationLinkConnectionState.Connected Then
      InstrumentManager.Instance.State.SensorgramState = SensorgramState.UNDEF
    End If
  End Sub

  Private Sub eventCommunicationLink_StdoutEvent(ByVal Line As String) Handles eventCommunicationLink.StdoutEvent 'ErrorCheck and save to file
    'Event format example: F-1;1;enn,nnn,nnn where nnn is a error code 3-digit number with decimal sign as separator.

    Try
      ' Matches F, an optional minus, digits, then the EV_EXITCODE id between semicolons. For such
      ' a line the digits after ;e become the InstrumentException code, so a line ending in
      ' ;e012,003 gives 12. The line is then stored as an event; if reading the code throws, the
      ' exception is reported and the line is not stored.
      Dim exitCodeEvent As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Line, "F-?\d+;" & BiaEvent.EV_EXITCODE.ToString() & ";")
      Dim errorCode As System.Text.RegularExpressions.Match
      If exitCodeEvent.Success Then
        errorCode = System.Text.RegularExpressions.Regex.Match(Line, "(?<=;e)\d+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(CInt(errorCode.Value)))
      End If
      Me.AddEvent(Line)

    Catch ex As Exception
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Ignored during shutdown. Otherwise exit codes 0, 2 and 3 count as normal and any other is
  ''' logged and raised as an InstrumentException. In every non-shutdown case a busy sensorgram link
  ''' is killed as well.
  ''' </summary>
  Private Sub eventCommunicationLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles eventCommunicationLink.ExitcodeEvent
    If Not Shutdown Then

      If Exitcode <> 0 AndAlso Exitcode <> 2 AndAlso Exitcode <> 3 AndAlso Not Shutdown Then
        _log.Error("EventHl exitcode: " & Exitcode.ToString)
        InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(New InstrumentException(Exitcode))
      End If

      If sensorgramCommunicationLink.Busy Then sensorgramCommunicationLink.Kill()
    End If
  End Sub

  ''' <summary>
  ''' Completes one dip pass. An aborted link ends the command normally. A nonzero exit code adds an
  ''' EV_EXITCODE event tagged with the phase and then fails the command with that code. Otherwise
  ''' the Dip stream, created empty if missing, is copied to a temp file so its Index section can be
  ''' read and updated as an INI file. Pass N increments the count, stores it with a timestamp,
  ''' appends a Norm section and queues pass R. Pass R appends a Raw section with the same index and
  ''' ends the command. The temp file is deleted in every case.
  ''' </summary>
  Private Sub dipCommunicationLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles dipCommunicationLink.ExitcodeEvent
    Dim tempFile As TempFile = Nothing
    Try

      tempFile = New TempFile("rdip")

      If InstrumentManager.IsAborted(dipCommunicationLink) Then
        _currentDipCustomCommand.Terminate(CustomCommandExitAction.ExitCommand)
        Return
      End If

      If Exitcode <> 0 Then

        Me.AddEvent(BiaEvent.EV_EXITCODE, "e" & CStr(Exitcode) & ";x- dip state=" & dipCommunicationLink.ComLinkTag)

        _currentDipCustomCommand.TerminateWithErrorCode(Exitcode)
        Return
      End If

      Dim iniFile As New IniFile(tempFile.TempFileName, True)
      Dim dipIndex As Integer
      Dim formattedDip As String
      Dim dipStream As AppDataStreamItem

      If _data.AppDataStreams.ContainsKey(AppDataStreams.Dip) Then
        dipStream = _data.AppDataStreams.Item(AppDataStreams.Dip)

        Dim tempFileWriter As New System.IO.StreamWriter(tempFile.TempFileName, False, System.Text.Encoding.GetEncoding(1252))
        Try
          tempFileWriter.Write(dipStream.StreamData)
        Finally
          tempFileWriter.Close()
        End Try
      Else
        _data.GetDataModifier.AddAppDataStream(AppDataStreams.Dip, "")
        dipStream = _data.AppDataStreams.Item(AppDataStreams.Dip)
      End If

      ' On a file's first dip the new, empty stream has no Count, so pass N turns 0 into 1. Pass R
      ' then reads the stored Count of 1 and names its section Raw1.
      dipIndex = iniFile.GetInteger("Index", "Count", 0)
      If dipCommunicationLink.ComLinkTag.Equals(DIPSTATE_1_NORM) Then
        dipIndex += 1
      End If
      formattedDip = ReformatDipData(dipCommunicationLink.CapturedStdout)
      ' With =, an empty string equals vbNullString in Visual Basic. So an empty result and the
      ' Nothing returned for a malformed line both fail the command with DipParseFailure.
      If formattedDip = vbNullString Then
        _currentDipCustomCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.DipParseFailure)
        Return
      End If

      If dipCommunicationLink.ComLinkTag.Equals(DIPSTATE_1_NORM) Then
        iniFile.SetInteger("Index", "Count", dipIndex)
        ' Str writes a period as decimal separator and a leading space for positive numbers, which
        ' Trim removes. The value is the current time as an OLE Automation date.
        iniFile.SetString("Index", "Timestamp" & CStr(dipIndex), Str(Now.ToOADate).Trim)
        iniFile = Nothing

        Dim tempFileReader As New System.IO.StreamReader(tempFile.TempFileName)
        Try
          ' The whole temp file, now holding the updated Index section, replaces the Dip stream
          ' before the Norm section is appended to it.
          _data.GetDataModifier.SetAppDataStream(AppDataStreams.Dip, tempFileReader.ReadToEnd())
        Finally
          tempFileReader.Close()
        End Try
      End If
      iniFile = Nothing

      ' Read again so the append below builds on the stream just written.
      dipStream = _data.AppDataStreams.Item(AppDataStreams.Dip)
      If dipCommunicationLink.ComLinkTag.Equals(DIPSTATE_1_NORM) Then
        _data.GetDataModifier.SetAppDataStream(AppDataStreams.Dip, dipStream.StreamData & "[Norm" & CStr(dipIndex) & "]" & Constants.vbLf & formattedDip & Constants.vbLf & Constants.vbLf)
        Try
          ' Pass R reuses the same com port. The tag and fresh capture must be set before
          ' QueueSpawn so the next exit event is handled as the raw pass.
          dipCommunicationLink.ComLinkTag = DIPSTATE_2_RAW
          dipCommunicationLink.StdoutCapture = True
          dipCommunicationLink.CapturedStdout = ""
          dipCommunicationLink.QueueSpawn = "rawdata m -u"
        Catch ex As Exception
          _currentDipCustomCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.Exception)
          InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
      Else
        _data.GetDataModifier.SetAppDataStream(AppDataStreams.Dip, dipStream.StreamData & "[Raw" & CStr(dipIndex) & "]" & Constants.vbLf & formattedDip & Constants.vbLf & Constants.vbLf)
        ' Clearing the tag and setting the com port to 0 leaves the dip link idle until the next
        ' ReadDips.
        Me.dipCommunicationLink.ComLinkTag = vbNullString
        Me.dipCommunicationLink.ComPort = 0
        _currentDipCustomCommand.Terminate(CustomCommandExitAction.ExitCommand)
      End If

    Catch ex As Exception

      _currentDipCustomCommand.TerminateWithErrorCode(CustomCommandOS9ExitCode.Exception)
      InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)

    Finally
      If Not tempFile Is Nothing Then
        If System.IO.File.Exists(tempFile.TempFileName) Then System.IO.File.Delete(tempFile.TempFileName)
        tempFile.Dispose()
        tempFile = Nothing
      End If
    End Try
  End Sub

#End Region

End Class
