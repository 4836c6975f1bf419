' Stands in for the S200 instrument behind the COM links on one port: its configuration, file
' store, dock, rack tray, thermostats, pump and standby, and the OS-9 commands the program spawns
' (sequence, DOCK, devstate, evpump, standby, config, rawdata, led_set, blulg, temp_o, temp_t,
' reset, degas, vacuum), each answering in the form its parser reads, with an exit code.

Namespace SimulatedInstrument

    Public Class Instrument

        Friend Const ExitKilled As Integer = 2
        Friend Const ExitDisconnected As Integer = 3
        Friend Const ExitBadArgument As Integer = 187
        Friend Const ExitNotFound As Integer = 216
        Friend Const ExitNoFile As Integer = 18183
        Friend Const ExitNoCassette As Integer = 20993
        Friend Const ExitNoChip As Integer = 20994
        ''' <summary>Flow cells of the integrated fluidic cartridge (IFC) of the instrument.</summary>
        Friend Const FlowCells As Integer = 4
        Private Const DipPixels As Integer = 64

        Private Shared ReadOnly _ports As New Dictionary(Of Integer, Instrument)
        Private Shared ReadOnly _clock As Stopwatch = Stopwatch.StartNew()
        Private Shared _clockReal As Double
        Private Shared _clockSimulated As Double
        Private Shared _timeScale As Double = ReadTimeScale()

        Private ReadOnly _port As Integer
        ''' <summary>Keeps what the device keeps across connections for the programs on the port.</summary>
        Private ReadOnly _stateFile As String
        Private ReadOnly _stateLock As New Object
        Private _stateText As String = ""
        Private ReadOnly _config As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Guards the device's files, kept in a folder beside the state file as the device keeps them.</summary>
        Private ReadOnly _filesLock As New Object
        Private ReadOnly _links As New Dictionary(Of String, ComLink)
        Private ReadOnly _eventPumps As New List(Of Job)
        Private ReadOnly _analysis As Thermostat
        Private ReadOnly _rack As Thermostat
        Private _docked As Boolean
        Private _bandPosition As Integer
        ''' <summary>The simulated tray starts inserted, holding the racks that the configuration names.</summary>
        Private _trayLoaded As Boolean = True
        Private _rack1Id As Integer = 31
        Private _rack2Id As Integer = 31
        Private _flow As Integer
        Private _flowPath As String = ""
        Private _standby As Char = "N"c
        Private _standbyStart As Double
        Private _degasser As Char = "P"c
        Private _vacuum As Char = "O"c
        Private _light As Char = "D"c

        ''' <summary>True while a chip cassette sits in the chip compartment, so DOCK D can dock it.</summary>
        Public Property CassetteInserted As Boolean = True

        ''' <summary>The buffer the pump draws from (devstate U).</summary>
        Friend Property Buffer As String = "A"

        Private Sub New(ByVal port As Integer)
            _port = port
            For Each setting As String In {"processing_unit=SolratoS200", "ifctype=TYPE104", "recovery=0",
                                           "rack_1_file=Microplate96.rack", "rack_2_file=Reagent.rack", "default_intensity=0.5",
                                           "intensity=0.5", "door_lock=0", "therm_o_default=25",
                                           "therm_t_default=20", "prototype_rack=0", "degas=Sanwa",
                                           "use_vacuum=False", "led_last_current=120", "chipload_data=0,0",
                                           "chipload_offset=0", "therm_air_calib=8017,3003,1311", "standby_time=604800"}
                Dim parts() As String = setting.Split("="c)
                _config(parts(0)) = parts(1)
            Next
            ' The detector settings DipCheck reads, as rawdata reads the detector: one diode row per
            ' flow cell (the calibration rows), DipPixels pixels.
            For Each setting As String In {"default_led_last_current=120", "ad_row_width=1", "ad_cycle=10", "ad_scans=1", "ad_cut_limit=800", "set_fpga=0x0C"}
                _config(setting.Split("="c)(0)) = setting.Split("="c)(1)
            Next
            _config("calib_rows") = String.Join(",", Enumerable.Range(1, FlowCells))
            _config("ad_count") = FlowCells.ToString(CultureInfo.InvariantCulture)
            _config("detector_row_range") = "1," & FlowCells.ToString(CultureInfo.InvariantCulture)
            _config("norm_limits") = "0," & DipPixels.ToString(CultureInfo.InvariantCulture)
            _analysis = New Thermostat(Number(_config("therm_o_default")))
            _rack = New Thermostat(Number(_config("therm_t_default")))
            ' A device that other programs used keeps their state; its temperatures have settled.
            _stateFile = Path.Combine(Path.GetTempPath(), "S200Instrument.COM" & port.ToString(CultureInfo.InvariantCulture) & ".state")
            LoadState()
            _analysis = New Thermostat(_analysis.Target)
            _rack = New Thermostat(_rack.Target)
        End Sub

        ''' <summary>Takes over the state (chip docked, band position, temperatures set, configuration
        ''' written) that a program on the port left in the state file, one "key=value" a line.</summary>
        Private Sub LoadState()
            Dim text As String
            SyncLock _stateLock
                Try
                    text = File.ReadAllText(_stateFile)
                Catch ex As IOException
                    Return
                End Try
                ' A file being written is empty or lacks its last line feed.
                If text = _stateText OrElse Not text.EndsWith(vbLf) Then Return
                _stateText = text
                For Each line As String In text.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim key As String = line.Substring(0, line.IndexOf("="c))
                    Dim value As String = line.Substring(key.Length + 1)
                    Select Case key
                        Case "#docked"
                            _docked = (value = "1")
                        Case "#band"
                            _bandPosition = CInt(Number(value))
                        Case "#temp_o"
                            If _analysis.Target <> Number(value) Then _analysis.Target = Number(value)
                        Case "#temp_t"
                            If _rack.Target <> Number(value) Then _rack.Target = Number(value)
                        Case Else
                            SyncLock _config
                                _config(key) = value
                            End SyncLock
                    End Select
                Next
            End SyncLock
        End Sub

        ''' <summary>Writes the state to the state file when a command has changed it.</summary>
        Private Sub SaveState()
            Dim lines As New List(Of String) From {"#docked=" & If(_docked, "1", "0"), "#band=" & _bandPosition.ToString(CultureInfo.InvariantCulture),
                                                   "#temp_o=" & Format1(_analysis.Target), "#temp_t=" & Format1(_rack.Target)}
            SyncLock _config
                lines.AddRange(_config.Select(Function(setting) setting.Key & "=" & setting.Value))
            End SyncLock
            Dim text As String = String.Join(vbLf, lines) & vbLf
            SyncLock _stateLock
                If text = _stateText Then Return
                _stateText = text
                Try
                    File.WriteAllText(_stateFile, text)
                Catch ex As IOException
                    ' Another program on the port is writing it: its state stands.
                End Try
            End SyncLock
        End Sub

        ''' <summary>The instrument on the COM port (1 and up), created at first use.</summary>
        Public Shared Function OnPort(ByVal port As Integer) As Instrument
            SyncLock _ports
                If Not _ports.ContainsKey(port) Then _ports(port) = New Instrument(port)
                Return _ports(port)
            End SyncLock
        End Function

#Region " Simulated time "

        ''' <summary>Simulated seconds per real second. The environment variable S200_INSTRUMENT_SPEED sets
        ''' the start value (1 when unset).</summary>
        Public Shared Property TimeScale As Double
            Get
                Return _timeScale
            End Get
            Set(ByVal value As Double)
                SyncLock _clock
                    Clock()
                    _timeScale = Math.Max(value, 0.001)
                End SyncLock
            End Set
        End Property

        Private Shared Function ReadTimeScale() As Double
            Dim value As Double
            If Double.TryParse(Environment.GetEnvironmentVariable("S200_INSTRUMENT_SPEED"), NumberStyles.Float, CultureInfo.InvariantCulture, value) AndAlso value > 0 Then Return value
            Return 1
        End Function

        ''' <summary>Simulated seconds since the first instrument started; follows changes of TimeScale.</summary>
        Friend Shared Function Clock() As Double
            SyncLock _clock
                Dim real As Double = _clock.Elapsed.TotalSeconds
                _clockSimulated += (real - _clockReal) * _timeScale
                _clockReal = real
                Return _clockSimulated
            End SyncLock
        End Function

        Friend Shared Function RealTime(ByVal seconds As Double) As TimeSpan
            Return TimeSpan.FromSeconds(Math.Max(0, seconds) / _timeScale)
        End Function

#End Region

#Region " Links, events and files "

        Friend Sub Register(ByVal link As ComLink)
            SyncLock _links
                _links(link.ClientId) = link
            End SyncLock
        End Sub

        Friend Sub Unregister(ByVal link As ComLink)
            SyncLock _links
                If _links.ContainsKey(link.ClientId) AndAlso _links(link.ClientId) Is link Then _links.Remove(link.ClientId)
            End SyncLock
        End Sub

        Private Function FindLink(ByVal clientId As String) As ComLink
            Dim link As ComLink = Nothing
            SyncLock _links
                _links.TryGetValue(If(clientId, ""), link)
            End SyncLock
            Return link
        End Function

        ''' <summary>Sends a line to the link with the client id, as the method server does with sensorgram data.</summary>
        Friend Sub SendToClient(ByVal clientId As String, ByVal line As String)
            Dim link As ComLink = FindLink(clientId)
            If link IsNot Nothing Then link.PostStdout(line)
        End Sub

        ''' <summary>Sends an event line "F&lt;ms&gt;;&lt;id&gt;;&lt;parameters&gt;" to the running evpump processes.</summary>
        Friend Sub SendEvent(ByVal cycleTime As Double, ByVal id As Integer, ByVal parameters As String)
            Dim line As String = String.Format(CultureInfo.InvariantCulture, "F{0};{1};{2}", CLng(cycleTime * 1000), id, parameters)
            SyncLock _eventPumps
                For Each pump As Job In _eventPumps
                    pump.Output(line)
                Next
            End SyncLock
        End Sub

        Friend Function Download(ByVal pcFile As String, ByVal os9File As String, ByVal append As Boolean) As Integer
            If Not File.Exists(pcFile) Then Return ExitNotFound
            Dim data() As Byte = File.ReadAllBytes(pcFile)
            SyncLock _filesLock
                Dim stored As String = StoredFile(os9File)
                If append AndAlso File.Exists(stored) Then data = File.ReadAllBytes(stored).Concat(data).ToArray()
                Directory.CreateDirectory(Path.GetDirectoryName(stored))
                File.WriteAllBytes(stored, data)
            End SyncLock
            Return 0
        End Function

        ''' <summary>Where the device keeps a file: its names ignore case.</summary>
        Private Function StoredFile(ByVal os9File As String) As String
            Return Path.Combine(_stateFile & ".files", Uri.EscapeDataString(os9File.ToLowerInvariant()))
        End Function

        Friend Function Upload(ByVal os9File As String, ByVal pcFile As String, ByVal append As Boolean) As Integer
            Dim data() As Byte = Nothing
            SyncLock _filesLock
                Dim stored As String = StoredFile(os9File)
                If Not File.Exists(stored) Then Return ExitNoFile
                data = File.ReadAllBytes(stored)
            End SyncLock
            If append AndAlso File.Exists(pcFile) Then data = File.ReadAllBytes(pcFile).Concat(data).ToArray()
            File.WriteAllBytes(pcFile, data)
            Return 0
        End Function

#End Region

#Region " State used by the method server "

        Friend ReadOnly Property Docked As Boolean
            Get
                Return _docked
            End Get
        End Property

        Friend Sub SetFlow(ByVal rate As Integer)
            _flow = rate
        End Sub

        ''' <summary>The flow cells in the flow path, as "1,2"; empty when none is selected.</summary>
        Friend Property FlowPath As String
            Get
                Return _flowPath
            End Get
            Set(ByVal value As String)
                _flowPath = value
            End Set
        End Property

        Friend ReadOnly Property AnalysisTemperature As Double
            Get
                Return _analysis.Actual
            End Get
        End Property

#End Region

#Region " Commands "

        ''' <summary>Runs a command line (several when separated by line feeds) on the job's thread and
        ''' returns the exit code of the first that fails, or 0.</summary>
        Friend Function Execute(ByVal job As Job) As Integer
            Dim lines() As String = job.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If lines.Length = 0 Then Return ExitNotFound
            For Each line As String In lines
                Dim words As List(Of String) = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).ToList()
                If words.Count = 0 Then Continue For
                Dim target As ComLink = If(words.Count > 1, FindLink(words(words.Count - 1)), Nothing)
                If target IsNot Nothing Then
                    job.Target = target
                    words.RemoveAt(words.Count - 1)
                End If
                LoadState()
                Dim exitcode As Integer = Run(job, words(0).ToLowerInvariant(), words.Skip(1).ToList())
                SaveState()
                If exitcode <> 0 Then Return exitcode
            Next
            Return 0
        End Function

        Private Function Run(ByVal job As Job, ByVal command As String, ByVal args As List(Of String)) As Integer
            Select Case command
                Case "sequence"
                    Dim name As String = args.FirstOrDefault(Function(arg) Not arg.StartsWith("-"))
                    If name Is Nothing Then Return ExitBadArgument
                    Return RunSequence(job, Path.GetFileNameWithoutExtension(name).ToLowerInvariant())
                Case "dock"
                    Return Dock(job, If(args.FirstOrDefault(), "").ToUpperInvariant())
                Case "devstate"
                    Return DevState(job, args)
                Case "evpump"
                    Return EventPump(job)
                Case "standby"
                    Return Standby(job, args)
                Case "config"
                    Return Configuration(job, args)
                Case "rawdata"
                    Return RawData(job, args)
                Case "led_set"
                    Return LedSet(args)
                Case "blulg"
                    If args.Count = 0 Then Return ExitBadArgument
                    _light = If(args(0).Trim("0"c) = "", "D"c, "L"c)
                    Return 0
                Case "temp_o"
                    Return Temperature(job, _analysis, args)
                Case "temp_t"
                    Return Temperature(job, _rack, args)
                Case "reset"
                    If _degasser = "E"c Then _degasser = "P"c
                    If _vacuum = "E"c Then _vacuum = "P"c
                    Return If(job.Sleep(1), 0, ExitKilled)
                Case "wr"
                    Return WriteRegister(job, args)
                Case "degas", "vacuum"
                    If args.Count = 0 OrElse (args(0) <> "0" AndAlso args(0) <> "1") Then Return ExitBadArgument
                    If command = "degas" Then _degasser = If(args(0) = "1", "P"c, "O"c) Else _vacuum = If(args(0) = "1", "P"c, "O"c)
                    Return 0
            End Select
            Return ExitNotFound
        End Function

        Private Function RunSequence(ByVal job As Job, ByVal name As String) As Integer
            Select Case name
                Case "init"
                    If Not job.Sleep(1) Then Return ExitKilled
                    job.Output("Instrument ID is " & (20000 + _port).ToString(CultureInfo.InvariantCulture) & ", simulated S200")
                    SyncLock _config
                        For Each setting As KeyValuePair(Of String, String) In _config
                            job.Output(setting.Key & "=" & setting.Value)
                        Next
                    End SyncLock
                    job.Output("61: Thermostat: " & If(_analysis.Active, "ACTIVE", "OFF"))
                    If _trayLoaded Then
                        _rack1Id = RackId(job.Link.AppRootDir, "rack_1_file")
                        _rack2Id = RackId(job.Link.AppRootDir, "rack_2_file")
                    End If
                    job.Output("R1=" & _rack1Id.ToString(CultureInfo.InvariantCulture))
                    job.Output("R2=" & _rack2Id.ToString(CultureInfo.InvariantCulture))
                Case "term"
                    If Not job.Sleep(2) Then Return ExitKilled
                    _flow = 0
                    _standby = "N"c
                Case "dockprim"
                    If Not _docked Then Return ExitNoChip
                    _flowPath = String.Join(",", Enumerable.Range(1, FlowCells))
                    _flow = 100
                    If Not job.Sleep(5) Then Return ExitKilled
                    _flow = 5
                Case "undock"
                    If Not job.Sleep(2) Then Return ExitKilled
                    _docked = False
                    _flowPath = ""
                    _flow = 0
                Case "insrck"
                    If Not job.Sleep(2) Then Return ExitKilled
                    _rack1Id = RackId(job.Link.AppRootDir, "rack_1_file")
                    _rack2Id = RackId(job.Link.AppRootDir, "rack_2_file")
                    _trayLoaded = True
                    job.Output("R1=" & _rack1Id.ToString(CultureInfo.InvariantCulture))
                    job.Output("R2=" & _rack2Id.ToString(CultureInfo.InvariantCulture))
                Case "ejectrck"
                    If Not job.Sleep(2) Then Return ExitKilled
                    _trayLoaded = False
                    _rack1Id = 31
                    _rack2Id = 31
                Case Else
                    ' dockprep, RunPrep, RunEnd and the other sequences do their work without output.
                    If Not job.Sleep(1) Then Return ExitKilled
            End Select
            Return 0
        End Function

        ''' <summary>The id (ID= line) of the rack file configured under the key, 31 for no rack, 0 for an unknown file.</summary>
        Private Function RackId(ByVal rootDir As String, ByVal key As String) As Integer
            Dim name As String = Path.GetFileNameWithoutExtension(Setting(key))
            If name = "" Then Return 31
            Dim rackFile As String = Path.Combine(rootDir, "System", name & ".rack")
            If File.Exists(rackFile) Then
                For Each line As String In File.ReadAllLines(rackFile)
                    Dim parts() As String = line.Split("="c)
                    If parts.Length = 2 AndAlso parts(0).Trim().Equals("ID", StringComparison.OrdinalIgnoreCase) Then Return CInt(Number(parts(1)))
                Next
            End If
            Return 0
        End Function

        Private Function Dock(ByVal job As Job, ByVal direction As String) As Integer
            Select Case direction
                Case "D"
                    If _docked Then Return 0
                    If Not CassetteInserted Then Return ExitNoCassette
                    If Not job.Sleep(3) Then Return ExitKilled
                    _docked = True
                Case "U"
                    If Not job.Sleep(2) Then Return ExitKilled
                    _docked = False
                    _flowPath = ""
                Case Else
                    Return ExitBadArgument
            End Select
            Return 0
        End Function

        ''' <summary>wr chipa|dock register [values]: the chip insertion band (0x0002 home, 0x0003 direction
        ''' steps), the chip port (0x0008 open, 0x0009 close) and the optical unit (dock 0x0010 0x0200 up, 0x0100 down).</summary>
        Private Function WriteRegister(ByVal job As Job, ByVal args As List(Of String)) As Integer
            If args.Count < 2 Then Return ExitBadArgument
            Dim values As List(Of Integer) = args.Skip(2).Select(Function(arg) CInt(Number(arg))).ToList()
            Select Case (args(0).ToLowerInvariant() & " " & args(1).ToLowerInvariant())
                Case "chipa 0x0002"
                    _bandPosition = 0
                Case "chipa 0x0003"
                    If values.Count < 2 Then Return ExitBadArgument
                    _bandPosition += If(values(0) = 1, values(1), -values(1))
                Case "chipa 0x0008", "chipa 0x0009"
                Case "dock 0x0010"
                    If args.Count < 3 Then Return ExitBadArgument
                    _docked = args(2).Equals("0x0100", StringComparison.OrdinalIgnoreCase)
                Case Else
                    Return ExitBadArgument
            End Select
            Return If(job.Sleep(0.5), 0, ExitKilled)
        End Function

        ''' <summary>Reports the states named by letters, as ';'-separated items; with -dN it repeats every
        ''' N seconds with the items that changed, until ended.</summary>
        Private Function DevState(ByVal job As Job, ByVal args As List(Of String)) As Integer
            Dim letters As String = If(args.FirstOrDefault(Function(arg) Not arg.StartsWith("-")), "abcdefgpstuv")
            Dim delay As Double = Number(If(args.FirstOrDefault(Function(arg) arg.StartsWith("-d")), "-d0").Substring(2))
            Dim reported As New Dictionary(Of String, String)
            Do
                Dim items As New List(Of String)
                For Each letter As Char In letters
                    For Each item As String In StateItems(letter)
                        ' The reference items ("aR..", "tR..") are reported apart from the actual values.
                        Dim key As String = item.Substring(0, If(item.Length > 1 AndAlso item(1) = "R"c AndAlso "at".Contains(Char.ToLowerInvariant(letter)), 2, 1))
                        If Not reported.ContainsKey(key) OrElse reported(key) <> item Then items.Add(item)
                        reported(key) = item
                    Next
                Next
                If items.Count > 0 Then job.Output(String.Join(";", items) & ";")
                If delay <= 0 Then Return 0
                If Not job.Sleep(delay) Then Return ExitKilled
                LoadState()
            Loop
        End Function

        Private Function StateItems(ByVal letter As Char) As String()
            Select Case Char.ToLowerInvariant(letter)
                Case "a"c
                    Return {letter & "R" & Format1(_rack.Target), letter & Format1(_rack.Actual)}
                Case "t"c
                    Return {letter & "R" & Format1(_analysis.Target), letter & Format1(_analysis.Actual)}
                Case "s"c
                    Return {letter & If(Not _analysis.Active, "O", If(_analysis.Stable, "S", "U"))}
                Case "b"c, "r"c
                    Return {letter & _flow.ToString(CultureInfo.InvariantCulture)}
                Case "c"c
                    Return {letter & "0"}
                Case "d"c
                    Return {letter & If(_docked, "D", "U")}
                Case "l"c
                    Return {letter & If(CassetteInserted, "C", "O")}
                Case "y"c
                    Return {letter & If(CassetteInserted AndAlso _bandPosition > 0, "I", "O")}
                Case "e"c
                    Return {letter & _light}
                Case "f"c
                    Return {letter & If(_flowPath = "", "U", _flowPath)}
                Case "g"c
                    Return {letter & _degasser}
                Case "p"c
                    Return {letter & If(_trayLoaded, "I", "O")}
                Case "u"c
                    Return {letter & Buffer}
                Case "v"c
                    Return {letter & If(Setting("use_vacuum").Equals("true", StringComparison.OrdinalIgnoreCase), _vacuum, "O"c)}
            End Select
            Return {}
        End Function

        ''' <summary>Passes the run events of the instrument to the link until ended.</summary>
        Private Function EventPump(ByVal job As Job) As Integer
            SyncLock _eventPumps
                _eventPumps.Add(job)
            End SyncLock
            While job.Sleep(3600)
            End While
            SyncLock _eventPumps
                _eventPumps.Remove(job)
            End SyncLock
            Return ExitKilled
        End Function

        ''' <summary>standby s starts standby, e ends it, m reports the state ("S" and N/S/R/E), with -dN repeatedly
        ''' and then, while running, the seconds left ("T") until standby_time seconds from its start end it.</summary>
        Private Function Standby(ByVal job As Job, ByVal args As List(Of String)) As Integer
            Select Case If(args.FirstOrDefault(), "").ToLowerInvariant()
                Case "s"
                    _standbyStart = Clock()
                    Return ChangeStandby(job, "S"c, "R"c)
                Case "e"
                    If _standby = "N"c Then
                        job.Output("SN")
                        Return 0
                    End If
                    Return ChangeStandby(job, "E"c, "N"c)
                Case "m"
                    Dim delay As Double = Number(If(args.FirstOrDefault(Function(arg) arg.StartsWith("-d")), "-d0").Substring(2))
                    Dim reported As Char = _standby
                    job.Output("S" & reported)
                    While delay > 0
                        If Not job.Sleep(delay) Then Return ExitKilled
                        Dim left As Double = Number(Setting("standby_time")) - (Clock() - _standbyStart)
                        If _standby = "R"c AndAlso left <= 0 Then _standby = "N"c : _flow = 0
                        If _standby <> reported Then
                            reported = _standby
                            job.Output("S" & reported)
                        End If
                        If reported = "R"c Then job.Output("T" & Math.Ceiling(left).ToString(CultureInfo.InvariantCulture))
                    End While
                    Return 0
            End Select
            Return ExitBadArgument
        End Function

        Private Function ChangeStandby(ByVal job As Job, ByVal passing As Char, ByVal final As Char) As Integer
            _standby = passing
            job.Output("S" & passing)
            If Not job.Sleep(2) Then Return ExitKilled
            _standby = final
            _flow = If(final = "R"c, 5, _flow)
            job.Output("S" & final)
            Return 0
        End Function

        ''' <summary>config -a lists all settings; config key prints key=value; config key=value sets it.</summary>
        Private Function Configuration(ByVal job As Job, ByVal args As List(Of String)) As Integer
            Dim items As List(Of String) = args.Where(Function(arg) Not arg.Equals("config", StringComparison.OrdinalIgnoreCase) AndAlso Not arg.StartsWith("-")).ToList()
            Dim exitcode As Integer = 0
            SyncLock _config
                If items.Count = 0 Then
                    For Each setting As KeyValuePair(Of String, String) In _config
                        job.Output(setting.Key & "=" & setting.Value)
                    Next
                End If
                For Each item As String In items
                    Dim equals As Integer = item.IndexOf("="c)
                    If equals > 0 Then
                        _config(item.Substring(0, equals)) = item.Substring(equals + 1)
                    ElseIf _config.ContainsKey(item) Then
                        job.Output(item & "=" & _config(item))
                    Else
                        exitcode = ExitNotFound
                    End If
                Next
            End SyncLock
            Return exitcode
        End Function

        Private Function Setting(ByVal key As String) As String
            SyncLock _config
                Return If(_config.ContainsKey(key), _config(key), "")
            End SyncLock
        End Function

        ''' <summary>The dip (reflectance over the detector pixels) of each diode row, normalised or with -u
        ''' raw: "row,pixels=v;v;..." followed by continuation lines of 16 values.</summary>
        Private Function RawData(ByVal job As Job, ByVal args As List(Of String)) As Integer
            Dim raw As Boolean = args.Contains("-u")
            Dim rows As IEnumerable(Of Integer) = Enumerable.Range(1, FlowCells)
            Dim row As Integer
            If args.Any(Function(arg) Integer.TryParse(arg, row)) Then rows = {row}
            If Not job.Sleep(1) Then Return ExitKilled
            Dim intensity As Double = Number(Setting("intensity")) / 0.5
            For Each diodeRow As Integer In rows
                Dim values As New List(Of String)
                For pixel As Integer = 0 To DipPixels - 1
                    Dim reflectance As Double = 1
                    If _docked Then reflectance -= 0.8 * 16 / ((pixel - (24 + 2 * diodeRow)) ^ 2 + 16)
                    Dim light As Double = If(raw, (2000 + 1500 * Math.Exp(-((pixel - 32) / 20.0) ^ 2)) * intensity, 1000)
                    values.Add(CInt(reflectance * light).ToString(CultureInfo.InvariantCulture))
                Next
                job.Output(diodeRow.ToString(CultureInfo.InvariantCulture) & "," & DipPixels.ToString(CultureInfo.InvariantCulture) & "=" & String.Join(";", values.Take(16)))
                For first As Integer = 16 To DipPixels - 1 Step 16
                    job.Output(String.Join(";", values.Skip(first).Take(16)))
                Next
            Next
            ' The device ends the data with a prompt line ("%"), which the readers skip or end on.
            job.Output("%END_OF_DATA")
            Return 0
        End Function

        ''' <summary>led_set c sets the LED to its configured last current; led_set &lt;fraction&gt; [-d] sets the
        ''' light intensity, the configuration's intensity (a fraction, as config intensity=0.5 sets it).</summary>
        Private Function LedSet(ByVal args As List(Of String)) As Integer
            Dim fraction As Double
            If args.Count = 0 Then Return ExitBadArgument
            If args(0).Equals("c", StringComparison.OrdinalIgnoreCase) Then Return If(Setting("led_last_current") = "", ExitNotFound, 0)
            If Not Double.TryParse(args(0), NumberStyles.Float, CultureInfo.InvariantCulture, fraction) OrElse fraction < 0 OrElse fraction > 1 Then Return ExitBadArgument
            SyncLock _config
                _config("intensity") = fraction.ToString(CultureInfo.InvariantCulture)
            End SyncLock
            Return 0
        End Function

        ''' <summary>temp_x &lt;degrees&gt; sets the reference, with -w it also waits until the temperature is
        ''' stable; temp_x -i reports reference and actual value.</summary>
        Private Function Temperature(ByVal job As Job, ByVal thermostat As Thermostat, ByVal args As List(Of String)) As Integer
            If args.Contains("-i") Then
                job.Output("R" & Format1(thermostat.Target))
                job.Output(Format1(thermostat.Actual))
                Return 0
            End If
            Dim value As Double
            ' "d" sets the thermostat's default temperature from the configuration.
            If args.Contains("d") Then args.Add(Setting(If(thermostat Is _analysis, "therm_o_default", "therm_t_default")))
            If Not args.Any(Function(arg) Double.TryParse(arg, NumberStyles.Float, CultureInfo.InvariantCulture, value)) Then Return ExitBadArgument
            If value < 4 OrElse value > 45 Then Return ExitBadArgument
            thermostat.Target = value
            If args.Contains("-w") Then
                While Not thermostat.Stable
                    If Not job.Sleep(1) Then Return ExitKilled
                End While
            End If
            Return 0
        End Function

        Private Shared Function Format1(ByVal value As Double) As String
            Return value.ToString("0.0", CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Number(ByVal text As String) As Double
            Dim value As Double
            Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value)
            Return value
        End Function

#End Region

    End Class

    ''' <summary>A temperature controller that moves the actual value towards the reference at 0.5 °C per second.</summary>
    Friend Class Thermostat
        Private Const Rate As Double = 0.5
        Private _from As Double
        Private _target As Double
        Private _since As Double

        Friend Sub New(ByVal temperature As Double)
            _from = temperature
            _target = temperature
            Active = True
        End Sub

        Friend Property Active As Boolean

        Friend Property Target As Double
            Get
                Return _target
            End Get
            Set(ByVal value As Double)
                SyncLock Me
                    _from = Actual
                    _target = value
                    _since = Instrument.Clock()
                    Active = True
                End SyncLock
            End Set
        End Property

        Friend ReadOnly Property Actual As Double
            Get
                SyncLock Me
                    Dim moved As Double = (Instrument.Clock() - _since) * Rate
                    If moved >= Math.Abs(_target - _from) Then Return _target
                    Return _from + Math.Sign(_target - _from) * moved
                End SyncLock
            End Get
        End Property

        Friend ReadOnly Property Stable As Boolean
            Get
                Return Actual = _target
            End Get
        End Property
    End Class

End Namespace
