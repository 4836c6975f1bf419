' Connects to the instrument and runs its start-up. ConnectToInstrument stops leftover link
' processes, claims a communication port through the software-initiation link and assigns that
' port to every other link. From then on, ConnectionEvent codes from the supervisor link drive the
' connection state. Code 3 launches the init sequence, and a one-shot timer tick then waits for
' it, parses its captured stdout into configuration, rack and temperature state, starts the status
' processes and finishes the start-up. Problems collect in one shared exception list, which is
' passed out through InitiationIssuesEvent and then cleared. Every wait polls with Sleep and
' Application.DoEvents on the UI thread, so link events keep being handled while it waits.
Imports System.IO
Imports Solrato.Environment
Imports Solrato.S200.SharedModules
Imports log4net
Imports System.Windows.Forms
Imports System.Reflection
Public Class SystemInitation
#Region " Class variables "

    ''' <summary>
    ''' Link whose port claim decides the port for all other links; its ClientID is passed to the
    ''' init sequence and it captures that sequence's stdout for parsing.
    ''' </summary>
    Private WithEvents _softwareInitiationComLink As New BCommunicationLink
    ''' <summary>
    ''' Link that runs the init sequence; its ConnectionEvent, ProgressEvent and LoadMessageEvent
    ''' drive _connectionState and the ConnectionEvent raised to clients.
    ''' </summary>
    Private WithEvents _supervisorComLink As New BCommunicationLink
    ''' <summary>
    ''' Windows Forms timer, so Tick runs on the UI thread; the handler stops it first, so each
    ''' StartSystemInitiation leads to one tick.
    ''' </summary>
    Private WithEvents _timer As New System.Windows.Forms.Timer
    Private _failure As Boolean = False
    Private _busy As Boolean = False
    ''' <summary>
    ''' Shared issue list: filled by AddInitiationException and also handed to
    ''' CustomCommandManager.Initialize as an output list; it is cleared after each
    ''' InitiationIssuesEvent so issues are not reported twice.
    ''' </summary>
    Private _exceptionCollection As New ArrayList
    ''' <summary>
    ''' Last state sent through ConnectionEvent; written by the supervisor handlers, by
    ''' ConnectToInstrument and by FinalizeSystemInitialization.
    ''' </summary>
    Friend _connectionState As InstrumentConnectionState = InstrumentConnectionState.Offline
    ''' <summary>
    ''' Latest load message and percent; the supervisor ProgressEvent and LoadMessageEvent handlers
    ''' combine them into one ConnectionEventArgs.
    ''' </summary>
    Private _message As String = ""
    Private _progress As Integer = 0
    Private _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

#Region " Properties "

    ''' <summary>
    ''' True from StartSystemInitiation until the end of FinalizeSystemInitialization.
    ''' </summary>
    Public ReadOnly Property Busy() As Boolean
        Get
            Return Me._busy
        End Get
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised with the accumulated SystemInitiationException list; the list is cleared right after
    ''' raising.
    ''' </summary>
    Friend Event InitiationIssuesEvent(ByVal sender As Object, ByVal e As InitiationIssuesEventArgs)

    ''' <summary>
    ''' Returns False and reports NotConnected with instrument state UNDEF when the port cannot be
    ''' claimed; otherwise returns True, and the later start-up steps are driven by the supervisor
    ''' link's events.
    ''' </summary>
    Public Function ConnectToInstrument(ByVal communicationPort As Integer) As Boolean
        InstrumentManager.Instance.MethodControlItem.ConfigureMethodServer()
        InstrumentManager.Instance.IFCItem = IFC.CreateDefaultIFC()
        Dim dirToLoad As String = InstrumentManager.Instance.myInstrumentConfiguration.IFCType & _
                CStr(IIf(InstrumentManager.Instance.myInstrumentConfiguration.IFCRecovery, "rec\", "\"))

        ' Busy links are killed before the port is claimed, so processes from an earlier session
        ' are gone before the ports are reassigned.
        If _log.IsDebugEnabled Then _log.Debug("Killing all procs")
        Me.KillInstrumentProcesses()

        Me._softwareInitiationComLink.AppRootDir = InstrumentManager.Instance.PathToRootDirectory
        ' A port that is already occupied is turned into 0, and 0 serves as the not-connected
        ' value for all following steps.
        If Not Me._softwareInitiationComLink.ConnectIfUnoccupied(communicationPort) Then
            communicationPort = 0
        End If
        If _log.IsDebugEnabled Then _log.Debug("setting comport on all links")
        ' Runs even for port 0, so a failed claim leaves every link on port 0;
        ' KillInstrumentProcesses skips links on port 0 next time.
        ConnectAllLinks(communicationPort)
        ' Example: ConnectToInstrument(3) with port 3 occupied gives communicationPort 0, all
        ' links on 0, a NotConnected event, and False.
        If communicationPort = 0 Then
            Me._connectionState = InstrumentConnectionState.NotConnected
            InstrumentManager.Instance.InstrumentState.SetInstrumentConnectionState(ConnectionState.UNDEF)
            RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only appends; the list is reported and cleared by the timer handler,
    ''' FinalizeSystemInitialization and the supervisor failure case.
    ''' </summary>
    Friend Sub AddInitiationException(ByVal initiationError As SystemInitiationException)
        Me._exceptionCollection.Add(initiationError)
    End Sub

    ''' <summary>
    ''' Called on supervisor code 3. It spawns the init sequence and returns at once; the rest of
    ''' the start-up continues in _timer_Tick.
    ''' </summary>
    Private Sub StartSystemInitiation()

        Me._busy = True
        Me._failure = False
        'Clear the existing information in InstrumentConfiguration
        InstrumentManager.Instance.myInstrumentConfiguration.Clear()
        If _log.IsDebugEnabled Then _log.Debug("Starting instr.software init")

        ' Capture is switched on and the buffer emptied before the spawn, so
        ' ParseStdoutFromInitSeq sees only this run's output.
        Me._softwareInitiationComLink.StdoutCapture = True
        Me._softwareInitiationComLink.CapturedStdout = ""
        Me._supervisorComLink.Tag = ""
        ' The init sequence command line ends with the software-initiation link's ClientID.
        Me._supervisorComLink.Spawn = "sequence " & _
                                      "-q init.seq " & _
                                      Me._softwareInitiationComLink.ClientID  'Start init sequence
        ' Chip info upload is started here and completed by FinishChipInfoUpload in
        ' FinalizeSystemInitialization.
        InstrumentManager.Instance.ChipControlItem.StartChipInfoUpload()

        If Err.Number <> 0 Then
            Me._failure = True
        End If

        'Initiation was started. The rest of the initiation proccess (see _timer_Tick private method)
        'will take place when the init sequence has completed.
        'Start timer so to check periodically whether the init sequence has completed.
        Me._timer.Interval = 1000
        'async
        Me._timer.Start()

    End Sub

    ''' <summary>
    ''' The timer is stopped before any work so the tick cannot re-enter during the long waits. Any
    ''' exception escaping InitiateSystem is reported at once as UnexpectedOuterException.
    ''' </summary>
    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
        'The following code is needed since exceptions thrown within a thread started by a system timer
        'will otherwise bounce to the next catch of the calling thread which in this case will be the
        'framework libraries, resulting in a crash without any exception handling invoked.
        Try
            Me._timer.Stop()
            Me.InitiateSystem()
        Catch ex As Exception
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.UnexpectedOuterException, ex))
            RaiseEvent InitiationIssuesEvent(Me, New InitiationIssuesEventArgs(_exceptionCollection))
            Me._exceptionCollection.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to one minute for the init sequence to finish, records at most one outcome issue,
    ''' and then always goes on to parse, start the status processes and finish the start-up, even
    ''' after a failure.
    ''' </summary>
    Private Sub InitiateSystem()

        Dim timeOut As New TimeSpan(0, 1, 0)
        Dim deadLine As Date = Now.Add(timeOut)
        ' DoEvents lets the link's events be processed while polling every 50 ms; without it Busy
        ' could not change while this loop runs on the UI thread.
        While Me._supervisorComLink.Busy And _
              deadLine > Now
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        ' The checks run in this order, and only the first match is recorded: a timeout, then an
        ' abort or lost connection, then a non-zero exit code. Example: a sequence that times out
        ' while its exit code is non-zero records only InitSeqTimeout.
        If deadLine <= Now Then
            Me._failure = True
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InitSeqTimeout))
            _log.Fatal("Instrument initiation sequence timed out.")
        ElseIf InstrumentManager.IsAborted(Me._supervisorComLink) OrElse Me._supervisorComLink.ConnectionState <> BCommunicationLinkConnectionState.Connected Then
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InitSeqAborted))
            Me._failure = True
        ElseIf Me._supervisorComLink.LastExitcode <> 0 Then
            Me._failure = True
            _log.Fatal("Instrument initiation sequence exited with " & Me._supervisorComLink.LastExitcode)
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InitSeqFailedWithExitcode, Me._supervisorComLink.LastExitcode))
        End If

        If _log.IsInfoEnabled Then _log.Info("Instr.software init ready")
        ' Runs whatever the outcome above, so partial output from a failed sequence is still
        ' parsed.
        ParseStdoutFromInitSeq(Me._softwareInitiationComLink.CapturedStdout)
        If _log.IsDebugEnabled Then _log.Debug("Starting status processes in OS9")
        StartStatusProcesses()

        FinalizeSystemInitialization()
    End Sub

    ''' <summary>
    ''' Waits for the chip state, checks the instrument type and IFC options, completes the chip
    ''' upload, reports issues, initializes custom commands and finally marks the instrument Ready
    ''' and raises ConnectionEvent.
    ''' </summary>
    Private Sub FinalizeSystemInitialization()

        Dim timeOut As TimeSpan
        Dim deadLine As Date
        Dim displayExceptions As Boolean = False
        Dim configuration As InstrumentConfiguration

        configuration = InstrumentManager.Instance.InstrumentConfiguration

        If _log.IsDebugEnabled Then _log.Debug("Wait for chip state")
        timeOut = New TimeSpan(0, 1, 0)
        deadLine = Now.Add(timeOut)
        ' Waits at most one minute. It ends early when the state link stops being busy or a chip
        ' state other than UNDEF arrives.
        While InstrumentManager.IsBusy(InstrumentManager.Instance.InstrumentStateMonitor.stateComLink) And _
              InstrumentManager.Instance.State.ChipState = ChipState.UNDEF And _
              deadLine > Now
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        ' An abort or lost state link is only logged and adds no issue; only a real timeout adds
        ' WaitForChipStateTimeout.
        If InstrumentManager.Instance.Aborted Or _
                InstrumentManager.Instance.InstrumentStateMonitor.stateComLink.ConnectionState <> BCommunicationLinkConnectionState.Connected Then
            _log.Error("Wait for Chip state - Unconnected or aborted")
            Me._failure = True
        ElseIf Now > deadLine Then
            _log.Error("Wait for chip state timed out")
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.WaitForChipStateTimeout))
            Me._failure = True
        End If
        If _log.IsDebugEnabled Then _log.Debug("Wait for chip state - ready")

        ' Log startup info to usage log
        UsageLog.LogEnvironment()

        ' The allowed types come from the ProcessingUnit setting, which defaults to SolratoS200,
        ' and may be separated by commas or semicolons. Example: "SolratoS200;X" gives
        ' ["SolratoS200","X"], and type "solratos200" matches because the compare ignores case.
        Dim processingUnitsAllowed() As String = _
            InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting( _
            "Instrument Configuration", _
            "ProcessingUnit", _
            "SolratoS200", _
            False).Split(New Char() {","c, ";"c})
        Dim pUnitIsValid As Boolean = False
        For Each pUnit As String In processingUnitsAllowed
            If String.Compare(configuration.InstrumentType, pUnit, True) = 0 Then
                pUnitIsValid = True
                Exit For
            End If
        Next
        If Not pUnitIsValid Then
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InvalidInstrumentType))
        End If
        If Not Directory.Exists(InstrumentManager.Instance.PathToIFCOptions) Then
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InvalidIFCConfiguration))
        End If
        ' Write instrument and software settings to factory default text files.
        DefaultSettings.UpdateDefaultSettings()
        If _log.IsDebugEnabled Then _log.Debug("Upload-chipInfo")
        'Save chip info
        InstrumentManager.Instance.ChipControlItem.FinishChipInfoUpload()
        ' Issues are shown only when CheckStartupErrors is set; displayExceptions records that
        ' they were shown, which later forces a disconnect.
        If Me._exceptionCollection.Count > 0 AndAlso DefaultSettings.CheckStartupErrors Then
            RaiseEvent InitiationIssuesEvent(Me, New InitiationIssuesEventArgs(_exceptionCollection))
            displayExceptions = True
        End If
        ' Cleared whether shown or not, so the list starts empty before
        ' CustomCommandManager.Initialize fills it.
        Me._exceptionCollection.Clear()
        'Cache instrument attributes already at this point (before CCC Init()) before
        'launching other threads that may modify instrument attribute values.
        InstrumentManager.Instance.InstrumentConfiguration.Bioconf.BeginLoadAllValuesFromInstrument()
        CustomCommandManager.Instance.Initialize(Me._exceptionCollection)
        If Me._exceptionCollection.Count > 0 AndAlso DefaultSettings.CheckStartupErrors Then
            RaiseEvent InitiationIssuesEvent(Me, New InitiationIssuesEventArgs(_exceptionCollection))
        End If
        Me._exceptionCollection.Clear()
        ' The Ready and idle states are set whatever issues were found above; only
        ' displayExceptions changes the result.
        Me._connectionState = InstrumentConnectionState.Ready
        InstrumentManager.Instance.State.InstrumentState = ConnectionState.READY
        InstrumentManager.Instance.State.LEDState = LEDState.LED_OFF
        InstrumentManager.Instance.State.MethodState = MethodState.IDLE
        InstrumentManager.Instance.State.SensorgramState = SensorgramState.IDLE
        InstrumentManager.Instance.State.WizardState = WizardState.IDLE

        ' ConnectToInstrument(0) always ends with port 0: it kills the busy links, sets every link
        ' to port 0 and sets _connectionState to NotConnected. The ConnectionEvent below therefore
        ' reports NotConnected instead of Ready.
        If displayExceptions Then
            Me.ConnectToInstrument(0)
        End If
        Me._busy = False
        RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))

    End Sub
    ''' <summary>
    ''' Reads key/value lines from the init-sequence output. Known keys go to typed setters, and
    ''' every other "key=value" line becomes a configuration item. Any exception stops the rest of
    ''' the parse and is recorded as InitSeqParseFailure.
    ''' </summary>
    Private Sub ParseStdoutFromInitSeq(ByVal buffer As String)
        Dim item As String = Nothing
        Dim val As Double
        Dim f As Integer
        Dim key As String
        Dim manager As InstrumentManager
        ' Keys to skip in the generic pass at the end. The match ignores case.
        Dim loadedKey As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

        Try
            ' Line endings are made LF-only and the buffer is wrapped in LFs, so each line,
            ' including the first and last, starts after an LF as GetOS9OutputItem expects.
            buffer = buffer.Replace(vbCrLf, vbLf)
            buffer = buffer.Replace(vbCr, vbLf)
            buffer = vbLf & buffer & vbLf
            manager = InstrumentManager.Instance
            If Me.GetOS9OutputItem(buffer, "processing_unit=", item) Then
                manager.myInstrumentConfiguration.SetProcessingUnit(item)
            End If
            If Me.GetOS9OutputItem(buffer, "Instrument ID is", item) Then
                ' Keeps the text before the first comma. Example: "1234, rev B" gives "1234" and
                ' Id 1234. Non-integer text sets Id 0 and records InvalidInstrumentId.
                f = item.IndexOf(",")
                If f > 0 Then item = item.Substring(0, f).Trim()
                If (Double.TryParse(item, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.InvariantInfo, val)) Then
                    manager.myInstrumentConfiguration.SetInstrumentId(CInt(val))
                Else
                    manager.myInstrumentConfiguration.SetInstrumentId(0)
                    Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InvalidInstrumentId))
                End If
            End If
            ' IFC type
            If Me.GetOS9OutputItem(buffer, "ifctype=", item) Then
                ' Stored upper-cased both in the IFC and as the IFCType configuration item; when
                ' the key is missing, IFCTypeIsMissing is recorded.
                manager.IFCItem.SetIFCType(item.ToUpper)
                manager.myInstrumentConfiguration.AddConfigurationItem("IFCType", item.ToUpper)
            Else
                Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.IFCTypeIsMissing))
            End If
            ' "0" means no recovery, any other value means recovery, and a missing key also means
            ' no recovery.
            If Me.GetOS9OutputItem(buffer, "recovery=", item) Then
                If item = "0" Then
                    manager.IFCItem.SetRecovery(False)
                Else
                    manager.IFCItem.SetRecovery(True)
                End If
            Else
                manager.IFCItem.SetRecovery(False)
            End If
            ' Each GetOS9OutputItem call removes only the first matching line; listing the key
            ' here also keeps any later duplicate lines out of the generic pass.
            loadedKey.Add("recovery", True)

            'Recreate command configuration
            Try
                ' A failure here is recorded, and parsing continues with the racks.
                InstrumentManager.Instance.UpdateCommandConfiguration()
            Catch ex As Exception
                Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.CommandConfiguration, ex))
            End Try
            If Me.GetOS9OutputItem(buffer, "rack_1_file=", item) Then
                ' The extension check ignores case. Example: "Std.RACK" becomes "Std". A missing
                ' key sets an empty rack name in both the normal and the prerun rack base.
                If item.ToLower.EndsWith(".rack") Then
                    item = item.Substring(0, item.Length - ".rack".Length)
                End If
            Else
                item = ""
            End If
            manager.InstrumentState.RackBase.SetRack(RackBase.RackPositionId.R1, item)
            manager.InstrumentState.RackBaseForPrerun.SetRack(RackBase.RackPositionId.R1, item)
            loadedKey.Add("rack_1_file", True)
            If Me.GetOS9OutputItem(buffer, "rack_2_file=", item) Then
                If item.ToLower.EndsWith(".rack") Then
                    item = item.Substring(0, item.Length - ".rack".Length)
                End If
            Else
                item = ""
            End If
            manager.InstrumentState.RackBase.SetRack(RackBase.RackPositionId.R2, item)
            manager.InstrumentState.RackBaseForPrerun.SetRack(RackBase.RackPositionId.R2, item)
            loadedKey.Add("rack_2_file", True)
            'Set default reagent station name
            If Me.GetOS9OutputItem(buffer, "rack_s_file=", item) Then
                ' Cuts from the last dot. Example: "reagent.v2.rs" becomes "reagent.v2", and a
                ' name without a dot is kept whole.
                f = item.LastIndexOf("."c)
                If f >= 0 Then item = item.Substring(0, f)

                manager.myInstrumentConfiguration.SetReagentStationName(item)
                manager.MethodControlItem.methodClient.RackS = item
            Else
                item = manager.myInstrumentConfiguration.ReagentStationName
            End If
            loadedKey.Add("rack_s_file", True)

            If Me.GetOS9OutputItem(buffer, "calib_rows=", item) Then
                manager.myInstrumentConfiguration.AddConfigurationItem("calib_rows", item)
            End If
            ' The value is stored and also sent as a "config intensity=" command. LastErrorCode is
            ' checked after queueing, and a non-zero code is recorded as SetIntensityExitCode.
            If Me.GetOS9OutputItem(buffer, "default_intensity=", item) Then
                manager.myInstrumentConfiguration.AddConfigurationItem("default_intensity", item)
                'Sets intensity for optical unit uptil current DSP board version
                InstrumentManager.Instance.CommandItem.QueueSpawn("config intensity=" + item)
                If InstrumentManager.Instance.CommandItem.LastErrorCode <> 0 Then
                    Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.SetIntensityExitCode, InstrumentManager.Instance.CommandItem.LastErrorCode))
                    If _log.IsErrorEnabled Then _log.Error("Command 'config intensity' Failed, error=" + InstrumentManager.Instance.CommandItem.LastErrorCode.ToString())
                End If
            End If
            ' Only "0" disables the door lock; any other value or a missing key enables it.
            If Me.GetOS9OutputItem(buffer, "door_lock=", item) Then
                If item.Equals("0") Then
                    'In most common child instruments of the SolratoS200 group, the door lock feature is replaced by a door
                    'closed sensor that does not need any turn lock barrier like the original door interlock (lock) feature.
                    'This means that the door is ready when it is closed and locked.
                    manager.myInstrumentConfiguration.AddConfigurationItem("door_lock", False)
                Else
                    manager.myInstrumentConfiguration.AddConfigurationItem("door_lock", True)
                End If
            Else
                manager.myInstrumentConfiguration.AddConfigurationItem("door_lock", True)
            End If
            ' get default temperatures
            If Me.GetOS9OutputItem(buffer, "therm_o_default=", item) Then
                ' Parsed with invariant culture, so the decimal separator is always ".". A value
                ' that does not parse leaves the temperature as it was.
                If (Double.TryParse(item, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, val)) Then
                    manager.InstrumentState.SetAnalysisTemperature(CType(val, Single), False)
                End If
            End If
            loadedKey.Add("therm_o_default", True)
            If Me.GetOS9OutputItem(buffer, "therm_t_default=", item) Then
                If (Double.TryParse(item, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, val)) Then
                    ' CInt rounds halves to even. Example: "22.5" gives 22 and "23.5" gives 24.
                    manager.InstrumentState.SetRackTemperature(CInt(val), False)
                End If
            End If
            loadedKey.Add("therm_t_default", True)
            ' Needs a line starting "61:" whose trimmed rest contains ": ACTIVE", ignoring case.
            ' Example: "61: thermostat: active" passes, but "61: ACTIVE" fails because the trimmed
            ' rest "ACTIVE" has no ": " before it.
            If Not Me.GetOS9OutputItem(buffer, "61:", item) OrElse _
                  InStr(UCase(item), ": ACTIVE") <= 0 Then
                Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.ThermostatFailure))
            End If

            ' Only a present value other than "0" turns the prototype rack on.
            If Me.GetOS9OutputItem(buffer, "prototype_rack=", item) AndAlso _
                item <> "0" Then
                manager.myInstrumentConfiguration.SetPrototypeRack(True)
            Else
                manager.myInstrumentConfiguration.SetPrototypeRack(False)
            End If

            'Rack id
            If Me.GetOS9OutputItem(buffer, "R1=", item) Then
                ' CInt on non-numeric text throws, which ends the whole parse; a missing key
                ' stores -1.
                manager.InstrumentState.Rack1Id = CInt(item)
            Else
                manager.InstrumentState.Rack1Id = -1
            End If
            If Me.GetOS9OutputItem(buffer, "R2=", item) Then
                manager.InstrumentState.Rack2Id = CInt(item)
            Else
                manager.InstrumentState.Rack2Id = -1
            End If
            ' The tray flag is set only when both ids were read. Both ids equal to MISSING means
            ' no tray, and any other pair means a tray is loaded.
            If manager.InstrumentState.Rack1Id <> -1 AndAlso manager.InstrumentState.Rack2Id <> -1 Then
                If manager.InstrumentState.Rack1Id = RackIdConstants.MISSING AndAlso manager.InstrumentState.Rack2Id = RackIdConstants.MISSING Then
                    manager.InstrumentState.SetRackTrayLoaded(False)
                Else
                    manager.InstrumentState.SetRackTrayLoaded(True)
                End If
            End If
            loadedKey.Add("R1", True)
            loadedKey.Add("R2", True)

            'Degasser
            If Me.GetOS9OutputItem(buffer, "degas=", item) Then
                'Validate in InstrumentControl.UpdateState
                manager.myInstrumentConfiguration.DegasserType = item
            Else
                'Default Degasser
                manager.myInstrumentConfiguration.DegasserType = "Sanwa"
            End If

            'Set all other settings.
            Dim stdoutRows() As String = buffer.Split(vbLf)
            Dim i As Integer = 0
            While i < stdoutRows.Length
                item = stdoutRows(i)
                f = item.IndexOf("=")
                If f > 0 Then
                    key = item.Substring(0, f)
                    item = item.Substring(f + 1)
                    If Not loadedKey.ContainsKey(key) Then
                        'The setting has not been handled by any of the code above
                        manager.myInstrumentConfiguration.AddConfigurationItem(key, item)
                    End If
                End If
                i = i + 1
            End While
            manager = Nothing
        Catch ex As Exception
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InitSeqParseFailure, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first line that starts with itemId, returns the rest of that line trimmed, and
    ''' removes the line from buffer. The search is case-sensitive. Returns False and leaves result
    ''' unchanged when the line is absent.
    ''' </summary>
    Private Function GetOS9OutputItem(ByRef buffer As String, ByVal itemId As String, ByRef result As String) As Boolean
        Dim iFrom As Integer
        Dim iFrom2 As Integer
        Dim iTo As Integer

        ' The LF prefix makes the match line-anchored; this relies on the LF wrapping done by
        ' ParseStdoutFromInitSeq.
        iFrom = buffer.IndexOf(vbLf & itemId, 0)
        If iFrom >= 0 Then
            iFrom = iFrom + 1
            iFrom2 = iFrom - 1
            ' Trace: buffer "\nA=1\nB=2\n" with "B=" finds 4, result "2" and new buffer "\nA=1\n".
            ' The line's leading LF is dropped and its trailing LF kept, so the next lookup still
            ' sees LF-bounded lines.
            Dim buf1 As String = buffer.Substring(0, iFrom2)
            iFrom = iFrom + itemId.Length
            iTo = buffer.IndexOf(Chr(10), iFrom)
            If iTo > 0 Then
                result = buffer.Substring(iFrom, iTo - iFrom)
                buffer = buf1 & buffer.Substring(iTo)
            Else
                ' A match on a final line with no LF takes the rest of the buffer, which then ends
                ' without an LF.
                result = buffer.Substring(iFrom)
                buffer = buf1
            End If
            result = result.Trim

            GetOS9OutputItem = True
        Else
            GetOS9OutputItem = False
        End If
    End Function

    ''' <summary>
    ''' Kills every listed link that has a non-zero port and is busy. It then polls every 50 ms, for
    ''' at most 20 seconds, until none of them is busy. It returns after the deadline even if some
    ''' are still busy.
    ''' </summary>
    Private Sub KillInstrumentProcesses()

        Dim procList As ArrayList
        Dim busy As Boolean
        Dim busyProc As BCommunicationLink
        Dim deadLine As Date

        procList = New ArrayList
        'Add here if you add comlink.
        procList.Add(_softwareInitiationComLink)
        procList.Add(_supervisorComLink)
        procList.Add(InstrumentManager.Instance.InstrumentStateMonitor.stateComLink)
        procList.Add(InstrumentManager.Instance.MethodControlItem.runData.sensorgramCommunicationLink)
        procList.Add(InstrumentManager.Instance.MethodControlItem.runData.eventCommunicationLink)
        procList.Add(InstrumentManager.Instance.ChipControlItem.dockCommunicationLink)
        procList.Add(InstrumentManager.Instance.ChipControlItem.commandCommunicationLink)
        procList.Add(InstrumentManager.Instance.RackControlItem.rackCommunicationLink)
        procList.Add(InstrumentManager.Instance.StandByControlItem.standbyCommunicationLink)
        procList.Add(InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink)
        procList.Add(InstrumentManager.Instance.InstrumentFileHandlerItem.GetCommunicationLink)
        procList.Add(InstrumentManager.Instance.AbortHandlerItem.GetCommunicationLink)

        For Each busyProc In procList
            ' Links still on port 0, as left by a failed or forced disconnect, are never killed or
            ' waited for.
            If busyProc.ComPort <> 0 And busyProc.Busy Then
                busyProc.Kill()
            End If
        Next

        deadLine = Now.Add(New TimeSpan(0, 0, 20))
        Do
            busy = False
            For Each busyProc In procList
                If busyProc.ComPort <> 0 And busyProc.Busy Then
                    busy = True
                End If
            Next
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        Loop While busy And deadLine > Now
    End Sub

    ''' <summary>
    ''' Points the port of all dependent links at communicationPort. The software-initiation link is
    ''' not set here because its port comes from ConnectIfUnoccupied.
    ''' </summary>
    Private Sub ConnectAllLinks(ByVal communicationPort As Integer)
        Dim cwd As String = InstrumentManager.Instance.PathToRootDirectory

        InstrumentManager.Instance.MethodControlItem.ComPort = communicationPort

        Me._supervisorComLink.AppRootDir = cwd
        Me._supervisorComLink.ComPort = communicationPort
        InstrumentManager.Instance.MethodControlItem.runData.sensorgramCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.MethodControlItem.runData.sensorgramCommunicationLink.ComPort = communicationPort
        InstrumentManager.Instance.InstrumentStateMonitor.stateComLink.AppRootDir = cwd
        InstrumentManager.Instance.InstrumentStateMonitor.stateComLink.ComPort = communicationPort
        InstrumentManager.Instance.InstrumentStateMonitor.temperatureCommunication.AppRootDir = cwd
        InstrumentManager.Instance.InstrumentStateMonitor.temperatureCommunication.ComPort = communicationPort
        ' These links and the custom-command and Bioconf links receive only the port; their
        ' AppRootDir is not set here.
        InstrumentManager.Instance.InstrumentStateMonitor._errorResetComLink.ComPort = communicationPort
        InstrumentManager.Instance.InstrumentStateMonitor._rackTemperatureComLink.ComPort = communicationPort
        InstrumentManager.Instance.MethodControlItem.runData.eventCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.MethodControlItem.runData.eventCommunicationLink.ComPort = communicationPort
        InstrumentManager.Instance.StandByControlItem.standbyCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.StandByControlItem.standbyCommunicationLink.ComPort = communicationPort
        InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink.ComPort = communicationPort
        InstrumentManager.Instance.InstrumentFileHandlerItem.GetCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.InstrumentFileHandlerItem.GetCommunicationLink.ComPort = communicationPort
        InstrumentManager.Instance.AbortHandlerItem.GetCommunicationLink.AppRootDir = cwd
        InstrumentManager.Instance.AbortHandlerItem.GetCommunicationLink.ComPort = communicationPort
        CustomCommandManager.Instance.ComPort = communicationPort
        InstrumentManager.Instance.InstrumentConfiguration.Bioconf._bioconfCommunicationLink.ComPort = communicationPort
    End Sub

    ''' <summary>
    ''' Starts the standby monitor, devstate and evpump processes, each only if its link is idle,
    ''' and beeps and logs for any busy link. It then waits up to 40 seconds for a chip state,
    ''' returning early on TerminateAbortRecover.
    ''' </summary>
    Friend Sub StartStatusProcesses()

        Dim timeOut As TimeSpan
        Dim deadLine As Date

        'Start os9 proc that emit device status information
        If Not InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink.Busy Then
            ' Two queued spawns on the same link, given in this order.
            InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink.QueueSpawn = "standby m"
            InstrumentManager.Instance.StandByControlItem.standbyMonitorCommunicationLink.QueueSpawn = "standby m -d15"
        Else
            Beep()
            _log.Error("Standby monitor communication link is busy")
        End If

        If Not InstrumentManager.Instance.InstrumentStateMonitor.stateComLink.Busy Then
            InstrumentManager.Instance.InstrumentStateMonitor.StartDevState()
        Else
            Beep()
            _log.Error("devstate communication link is busy")
        End If

        If Not InstrumentManager.Instance.MethodControlItem.runData.eventCommunicationLink.Busy Then
            _log.Debug("eventCommunicationLink spawn=evpump")
            InstrumentManager.Instance.MethodControlItem.runData.eventCommunicationLink.Spawn = "evpump"
        Else
            Beep()
            _log.Error("evpump communication link is busy")
        End If

        'Note well that these status procs wait for some state change to be complete.
        'Be sure that any state change for which we wait before fetching start up done event
        'is monitored in these status procs.

        'Wait for platina to run a bit. Otherwise an abort immediately after start of instrument
        'may terminate instrument completely.
        timeOut = New TimeSpan(0, 0, 40)
        deadLine = Now.Add(timeOut)

        If _log.IsDebugEnabled Then
            'Debug Loggning
            _log.Debug("Wait for status procs")
        End If
        ' Stops on whichever comes first: the state link goes idle, the chip state becomes known,
        ' or 40 seconds pass.
        While ((InstrumentManager.Instance.InstrumentStateMonitor.stateComLink.Busy) AndAlso _
               (InstrumentManager.Instance.State.ChipState = ChipState.UNDEF) AndAlso _
               deadLine > Now)
            ' Returns without the completion log, and InitiateSystem then goes on to
            ' FinalizeSystemInitialization.
            If InstrumentManager.Instance.AbortHandlerItem.TerminateAbortRecover Then Exit Sub
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        End While
        If _log.IsInfoEnabled Then
            'Debug Loggning Starta all proc finished
            _log.Info("Status processes active")
        End If

    End Sub

    Private Sub _softwareInitiationComLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles _softwareInitiationComLink.ExitcodeEvent
        If Not Shutdown Then
        End If
    End Sub

    ''' <summary>
    ''' Carries the connection state; while loading it also carries the last load message and
    ''' progress percent.
    ''' </summary>
    Event ConnectionEvent(ByVal sender As Object, ByVal e As ConnectionEventArgs)
    ''' <summary>
    ''' Maps supervisor codes to connection state. Code 3 raises no event here, and its Ready or
    ''' NotConnected event comes from FinalizeSystemInitialization. Code 4 reports the errors from
    ''' the previous start-up.
    ''' </summary>
    Private Sub _supervisorComLink_ConnectionEvent(ByVal Connection As Integer) Handles _supervisorComLink.ConnectionEvent
        Const serverIdle As Integer = 0
        Const serverConnectionLost As Integer = 1
        Const serverInitiating As Integer = 2
        Const serverUploadMessages As Integer = 3
        Const serverInitiationFailure As Integer = 4

        Select Case Connection
            Case serverIdle
                Me._connectionState = InstrumentConnectionState.Offline
                InstrumentManager.Instance.State.InstrumentState = ConnectionState.OFFLINE
                RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))
            Case serverConnectionLost
                ' A loss counts as ConnectionLost only if the instrument had reached READY; a loss
                ' during start-up reports Offline.
                If InstrumentManager.Instance.State.InstrumentState = ConnectionState.READY Then
                    Me._connectionState = InstrumentConnectionState.ConnectionLost
                Else
                    Me._connectionState = InstrumentConnectionState.Offline
                End If
                InstrumentManager.Instance.State.InstrumentState = ConnectionState.OFFLINE
                RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))
            Case serverInitiating
                Me._connectionState = InstrumentConnectionState.Initiating
                InstrumentManager.Instance.State.InstrumentState = ConnectionState.INIT
                RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))
            Case serverUploadMessages
                Me._connectionState = InstrumentConnectionState.Initiating
                Me.StartSystemInitiation()
            Case serverInitiationFailure
                Me._connectionState = InstrumentConnectionState.InitiationFailure
                'Since initiation will not be started, get errors from previous start-up.
                Me.FetchStartUpErrors()
                If Me._exceptionCollection.Count > 0 Then
                    RaiseEvent InitiationIssuesEvent(Me, New InitiationIssuesEventArgs(_exceptionCollection))
                    Me._exceptionCollection.Clear()
                End If
                InstrumentManager.Instance.State.InstrumentState = ConnectionState.INIT_FAILED
                RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(_connectionState))
        End Select
    End Sub

    ''' <summary>
    ''' Reads Startup.err from the application data folder and does nothing if the file is absent.
    ''' Each non-blank line other than "0" adds InstrumentStartupError with the number before its
    ''' first comma. Example: "17,pump" gives code 17.
    ''' </summary>
    Private Sub FetchStartUpErrors()
        Dim instrumentMgr As InstrumentManager
        Dim log As String
        Dim errLog As FileInfo

        instrumentMgr = InstrumentManager.Instance
        Try
            If Not File.Exists(Path.Combine(instrumentMgr.PathToApplicationData, "Startup.err")) Then
                Exit Sub
            End If
            errLog = New FileInfo(Path.Combine(instrumentMgr.PathToApplicationData, "Startup.err"))
            With errLog.OpenText
                Try
                    Do
                        log = .ReadLine
                        If log Is Nothing Then
                            Exit Do
                        End If
                        log = log.Trim
                        If log.Length > 0 Then
                            If log <> "0" Then
                                ' Non-numeric text makes CInt throw; the Finally closes the
                                ' reader, the outer catch records UnexpectedOuterException, and
                                ' the remaining lines are skipped.
                                Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.InstrumentStartupError, CInt(log.Split(","c)(0))))
                            End If
                        End If
                    Loop
                Finally
                    .Close()
                End Try
            End With
        Catch ex As Exception
            Me.AddInitiationException(New SystemInitiationException(SystemInitiationExceptionType.UnexpectedOuterException, ex))
        End Try
    End Sub

	''' <summary>
	''' Each progress report switches the state to LoadingInstrument and keeps the last load
	''' message.
	''' </summary>
	Private Sub _supervisorComLink_ProgressEvent(ByVal Percent As Integer) Handles _supervisorComLink.ProgressEvent
		Me._progress = Percent
		Me._connectionState = InstrumentConnectionState.LoadingInstrument
		RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(InstrumentConnectionState.LoadingInstrument, Me._message, Me._progress))
	End Sub

	Private Sub _supervisorComLink_LoadMessageEvent(ByVal Message As String) Handles _supervisorComLink.LoadMessageEvent
		Me._message = Message
		' An empty message returns the state to Initiating and resets progress to 0. A non-empty
		' message keeps the last percent, so the message and progress reported together may come
		' from different updates.
		If Message = "" Then
			Me._connectionState = InstrumentConnectionState.Initiating
			Me._progress = 0
			RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(Me._connectionState, Me._message, Me._progress))
		Else
			Me._connectionState = InstrumentConnectionState.LoadingInstrument
			RaiseEvent ConnectionEvent(Me, New ConnectionEventArgs(InstrumentConnectionState.LoadingInstrument, Me._message, Me._progress))
		End If
	End Sub

#End Region


End Class
