' Drives a pulsed ligand injection toward a target response level on one flow cell. The
' constructor reads tuning values from the chip file, then the alias file, then the wizard
' definition, and range-checks most of them. PreConcentrationEvaluation reads five
' pre-concentration report points and either ends the program as binding too fast or too slow, or
' derives a first pulse volume. HandleLigandPulse is then called once per pulse: it reads the
' report point named after the previous pulse and either stops with a ready reason or starts
' another pulse through StartNextPulse. Pulse count, remaining ligand, last volume and responses
' are instance state carried between these calls, and decisions are appended to a buffer returned
' by GetLoggedData.
Imports System.Text
Imports Solrato.IO
Imports Solrato.LogManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement

Friend Class AimForTargetLevel

    ''' <summary>
    ''' Keeps a per-instance text trace of the run, separate from log4net, so the caller can fetch
    ''' everything through GetLoggedData after the command ends.
    ''' </summary>
    Private Class AimForLogger
        Private _loggedData As StringBuilder

        Public Sub New()

            ' Create data log stringbuilder
            _loggedData = New StringBuilder(4096)
        End Sub

        Public Sub Log(ByVal data As String)
            ' Write to logdata
            _loggedData.Append(data)
            ' Lines are separated by a bare line feed, not CR+LF, so anything splitting the
            ' returned text should split on LF.
            _loggedData.Append(vbLf)
        End Sub

        Public Function GetLoggedData() As String
            Return _loggedData.ToString
        End Function
    End Class

    ''' <summary>
    ''' Holds the four report point values the algorithm uses, taken either from live result data or
    ''' from the fake data file; _faked only changes how the point prints in the log.
    ''' </summary>
    Private Class AimForRPoint

        Public Name As String
        Public Time As Double
        Public AbsResp As Double
        Public Slope As Double

        Private _faked As Boolean

        Public Sub New(ByVal reportPoint As ReportPointItem)
            Name = reportPoint.Name
            Time = reportPoint.Time
            AbsResp = reportPoint.AbsoluteResponse
            Slope = reportPoint.Slope
            _faked = False
        End Sub

        ''' <summary>
        ''' Reads "&lt;name&gt;.Time", "&lt;name&gt;.AbsResp" and "&lt;name&gt;.Slope" from section
        ''' "Flowcell N", defaulting to 10, 10000 and 0.01, and writes each value back, so a missing
        ''' key is added to the fake file with its default after the first read.
        ''' </summary>
        Public Sub New(ByVal fromFile As IniFile, ByVal name As String, ByVal flowCell As Integer)
            Dim section As String = "Flowcell " & flowCell.ToString
            Me.Name = name
            Me.Time = fromFile.GetDouble(section, name & ".Time", 10.0)
            fromFile.SetDouble(section, name & ".Time", Me.Time)
            Me.AbsResp = fromFile.GetDouble(section, name & ".AbsResp", 10000.0)
            fromFile.SetDouble(section, name & ".AbsResp", Me.AbsResp)
            Me.Slope = fromFile.GetDouble(section, name & ".Slope", 0.01)
            fromFile.SetDouble(section, name & ".Slope", Me.Slope)
            _faked = True
        End Sub

        Public Overrides Function ToString() As String
            Dim SB As New StringBuilder
            ' Faked points are tagged so a log from a test run cannot be mistaken for a real
            ' measurement.
            If _faked Then
                SB.Append("**FAKED** ")
            End If
            SB.Append("Name=")
            SB.Append(Me.Name)
            SB.Append(" Time=")
            SB.Append(Me.Time.ToString)
            SB.Append(" AbsResp=")
            SB.Append(Me.AbsResp.ToString)
            SB.Append(" Slope=")
            SB.Append(Me.Slope.ToString)
            Return SB.ToString
        End Function
    End Class

#Region " Private members "
    ''' <summary>
    ''' Shared by all instances: set only by CheckIfFakeDataShouldBeUsed and read by every
    ''' GetReportPoint, so the choice lasts until that method runs again.
    ''' </summary>
    Private Shared _useFakeData As Boolean
    Private Shared _fakeDataFile As IniFile  ' Used when testing

    Private _cycle As Cycle
    Private _flowCell As Integer = -1 ' Flow cell to use for LigandCoupling
    ''' <summary>
    ''' The -1 values are placeholders; the constructor replaces every configured one or throws
    ''' before the object can be used.
    ''' </summary>
    Private _targetLevel As Integer = -1
    Private _flowRate As Integer = -1
    Private _safetyFactor As Double = -1
    Private _minTargetLevelFactor As Double = -1
    Private _maxLigandVolume As Integer = -1
    Private _maxFirstVolume As Integer = -1
    Private _acceptedTargetLevelDifference As Integer = -1
    Private _maxPulseCount As Integer = -1
    Private _maxPulseVolumeIncreaseFactor As Double = -1
    Private _ligandVialPosition As String = "#NA"
    ''' <summary>
    ''' Must be set before the first HandleLigandPulse call, because that call reads the baseline
    ''' response from the report point with this name.
    ''' </summary>
    Private _pulseStartReportPoint As String = ""
    ' Volume for first pulse
    Private _firstVolume As Integer = 1
    ''' <summary>
    ''' Starts at MaxLigandVol in the constructor and drops by each pulse volume plus
    ''' LigandInjectCommand.PulseOverfillVolume in StartNextPulse; HandleLigandPulse stops when it
    ''' is too low for another pulse.
    ''' </summary>
    Private _remainingLigandVolume As Integer = -1
    ''' <summary>
    ''' Zero means no pulse has been started yet; HandleLigandPulse uses this to tell the first call
    ''' from later ones, and StartNextPulse increments it, which also names the next "PulseN" report
    ''' point.
    ''' </summary>
    Private _pulseCount As Integer = 0
    Private _lastVolume As Integer = 0
    ''' <summary>
    ''' Absolute response read just before the latest pulse was started, so the next reading minus
    ''' this value is the increase that pulse produced.
    ''' </summary>
    Private _lastResponse As Double = 0.0
    Private _baselineResponse As Double = 0.0

    Private _useChip As Chip
    Private _chipFile As IniFile
    Private _aliasFile As IniFile

    ''' <summary>
    ''' Newline-separated names of the chip file, the alias file if there is one, and the wizard
    ''' definition; passed into every setting exception so the message can point at the files
    ''' involved.
    ''' </summary>
    Private _configFileList As String

    Private Const _AIMFORCONFIG_SECTION As String = "AimForConfig"
    Private Const _FLOW_KEY As String = "Flow"
    Private Const _SAFETYFACTOR_KEY As String = "SafetyFactor"
    Private Const _MINTARGETLEVELFACTOR_KEY As String = "MinTargetLevelFactor"
    Private Const _MAXLIGANDVOLUME_KEY As String = "MaxLigandVol"
    Private Const _MAXFIRSTVOLUME_KEY As String = "MaxFirstVol"
    Private Const _ACCEPTEDTARGETLEVELDIFFERENCE_KEY As String = "AcceptedTargetLevelDiff"
    Private Const _MAXPULSECOUNT_KEY As String = "MaxPulseCount"
    Private Const _MAXPULSEVOLUMEINCREASEFACTOR_KEY As String = "MaxPulseVolIncFactor"

    ''' <summary>
    ''' Shared, but assigned again by each constructor; Log dereferences it, so no instance logging
    ''' can happen before a constructor has run.
    ''' </summary>
    Private Shared _log As log4net.ILog
    Private _aimForLog As New AimForLogger

#End Region

#Region " Public method "
    ''' <summary>
    ''' Captures flow cell and target level from the cycle, opens the chip and optional alias files,
    ''' then loads each AimForConfig value and throws ImmobilizationException with the file list,
    ''' the offending key and its allowed range as soon as one is out of range.
    ''' </summary>
    Public Sub New(ByVal cycle As Cycle)
        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        _cycle = cycle
        _flowCell = cycle.FlowCell
        _targetLevel = cycle.TargetLevel

        ' Initiate chip file and alias file
        _useChip = cycle.UseChip
        _chipFile = New IniFile(_useChip.FileName, False)
        _configFileList = _useChip.FileName
        ' An empty alias file name means no alias file; _aliasFile then stays Nothing and
        ' GetIniFileValue skips it.
        If _useChip.AliasFileName <> "" Then
            _aliasFile = New IniFile(_useChip.AliasFileName, False)
            _configFileList &= Chr(10) & _useChip.AliasFileName
        End If
        _configFileList &= Chr(10) & [Global].WizardDefinition_gb.FileName

        ' Get AimFor config values
        _flowRate = GetIntegerSetting(_AIMFORCONFIG_SECTION, _FLOW_KEY)
        ' The flow must be positive and inside the instrument's FlowSupport limits; it later
        ' converts seconds of contact time into volume, so a zero would also break
        ' GetMaxLigandContactTime.
        If (_flowRate <= 0) OrElse (_flowRate < FlowSupport.MinFlow) OrElse (_flowRate > FlowSupport.MaxFlow) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]Flow=" & _flowRate.ToString, _
                                              "Valid Range: (>0) " & FlowSupport.MinFlow.ToString & " - " & FlowSupport.MaxFlow.ToString})
        End If
        _safetyFactor = GetDoubleSetting(_AIMFORCONFIG_SECTION, _SAFETYFACTOR_KEY)
        If (_safetyFactor < 0.001) OrElse (_safetyFactor > 10.0) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]SafetyFactor=" & _safetyFactor.ToString, _
                                              "Valid Range: 0.001 - 10"})
        End If
        _minTargetLevelFactor = GetDoubleSetting(_AIMFORCONFIG_SECTION, _MINTARGETLEVELFACTOR_KEY)
        If (_minTargetLevelFactor < 0.001) OrElse (_minTargetLevelFactor > 1) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]MinTargetLevelFactor=" & _minTargetLevelFactor.ToString, _
                                              "Valid Range: 0.001 - 1"})
        End If
        _maxLigandVolume = GetIntegerSetting(_AIMFORCONFIG_SECTION, _MAXLIGANDVOLUME_KEY)
        If (_maxLigandVolume < 1) OrElse (_maxLigandVolume > 1000) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]MaxLigandVol=" & _maxLigandVolume.ToString, _
                                              "Valid Range: 1 - 1000"})
        End If
        ' MaxLigandVol is read and checked before MaxFirstVol because it is the upper bound of
        ' that range, and the remaining ligand starts at this full amount.
        _remainingLigandVolume = _maxLigandVolume
        _maxFirstVolume = GetIntegerSetting(_AIMFORCONFIG_SECTION, _MAXFIRSTVOLUME_KEY)
        If (_maxFirstVolume < 1) OrElse (_maxFirstVolume > _maxLigandVolume) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]MaxFirstVol=" & _maxFirstVolume.ToString, _
                                              "Valid Range: 1 - " & _maxLigandVolume.ToString})
        End If
        _acceptedTargetLevelDifference = GetIntegerSetting(_AIMFORCONFIG_SECTION, _ACCEPTEDTARGETLEVELDIFFERENCE_KEY)
        _maxPulseCount = GetIntegerSetting(_AIMFORCONFIG_SECTION, _MAXPULSECOUNT_KEY)
        _maxPulseVolumeIncreaseFactor = GetDoubleSetting(_AIMFORCONFIG_SECTION, _MAXPULSEVOLUMEINCREASEFACTOR_KEY)
        If (_maxPulseVolumeIncreaseFactor < 0.01) OrElse (_maxPulseVolumeIncreaseFactor > 1000.0) Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidAimForSetting, _
                                              New String() {_configFileList, _
                                              "[AimForConfig]MaxPulseVolIncFactor=" & _maxPulseVolumeIncreaseFactor.ToString, _
                                              "Valid Range: 0.01 - 1000"})
        End If

        ' Log headers for data file 
        _aimForLog.Log("")
        _aimForLog.Log("")
        _aimForLog.Log("-----------------------------------------------------------------------------------------------------")
        If _useFakeData Then
            Log("**Using faked response data**")
        End If
        Log("Flowcell=" & _flowCell.ToString)
        Log("TargetLevel=" & _targetLevel.ToString)
        Log("Chip=" & _useChip.Name)
        Log("Flow=" & _flowRate.ToString)
        Log("SafetyFactor=" & _safetyFactor.ToString)
        Log("MinTargetLevelFactor=" & _minTargetLevelFactor.ToString)
        Log("MaxLigandVol=" & _maxLigandVolume.ToString)
        Log("RemainingLigandVol=" & _remainingLigandVolume.ToString)
        Log("MaxFirstVol=" & _maxFirstVolume.ToString)
        Log("AcceptedTargetLevelDiff=" & _acceptedTargetLevelDifference.ToString)
        Log("MaxPulseCount=" & _maxPulseCount.ToString)
        Log("MaxPulseVolIncFactor=" & _maxPulseVolumeIncreaseFactor.ToString)
    End Sub

    Public ReadOnly Property MaxLigandVolume() As Integer
        Get
            Return _maxLigandVolume
        End Get
    End Property

    Public ReadOnly Property FlowRate() As Integer
        Get
            Return _flowRate
        End Get
    End Property

    Public Property LigandVialPosition() As String
        Get
            Return _ligandVialPosition
        End Get
        Set(ByVal value As String)
            _ligandVialPosition = value
        End Set
    End Property

    Public Property PulseStartReportPointName() As String
        Get
            Return _pulseStartReportPoint
        End Get
        Set(ByVal value As String)
            _pulseStartReportPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Offers fake report point data only when the service mode level is at least 4 and
    ''' "AimForFakeData.ini" exists next to the wizard definition; any answer other than No enables
    ''' it. It should run before an instance is built so the constructor can note fake data in the
    ''' trace.
    ''' </summary>
    Public Shared Sub CheckIfFakeDataShouldBeUsed(ByVal parentForm As System.Windows.Forms.Form)
        _useFakeData = False
        ' Fake data may be used for testing purposes
        If ControlSoftware.ServiceModeLevel >= 4 Then
            Dim fakeDataFileName As String = System.IO.Path.GetDirectoryName([Global].WizardDefinition_gb.FileName) & "\AimForFakeData.ini"
            If System.IO.File.Exists(fakeDataFileName) Then
                If ControlSoftware.MessageBox(parentForm, "Do you want to use fake data to test the aim for immobilization level algorithm?", _
                                              System.Windows.Forms.MessageBoxButtons.YesNo, _
                                              System.Windows.Forms.MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.No Then
                    _fakeDataFile = New IniFile(fakeDataFileName, True)
                    _useFakeData = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Estimates the first pulse volume from five report points named "PreConc1" to "PreConc5",
    ''' with all responses taken relative to the first. It ends the command normally with a
    ''' successful result, or ends the whole program when binding is too fast or too slow; on any
    ''' exception it shows the message and ends the command with an error code.
    ''' </summary>
    Public Sub PreConcentrationEvaluation(ByVal customCommand As CustomCommand)
        Try
            Log("--Preconcentration Evaluation--")
            Dim rp(4) As AimForRPoint
            Dim i As Integer
            ' Reset so that a value left over from an earlier evaluation cannot leak into the
            ' result.
            _firstVolume = 0
            Dim targetLevelDifference As Double
            Dim timeExtraNeeded As Integer

            ' Fetch report points
            For i = 0 To 4
                rp(i) = GetReportPoint("PreConc" & (i + 1).ToString)
            Next

            ' Abort if 2 first pre conc pulses generates value >= Target level           
            targetLevelDifference = (rp(1).AbsResp - rp(0).AbsResp) / 2.0 ' Calculate aver diff between the two first pre conc pulses
            If targetLevelDifference > _targetLevel Then
                ' To fast binding --> abort
                Log("**Binding too fast")
                LogCycleEvent(EV_AIMFOR_PRECONC_TOOHIGH, "")
                _cycle.Results(0).PreConcResult = PreConcResults.TooFast
                customCommand.Terminate(CustomCommandExitAction.ExitAProg)
                Exit Sub
            End If

            ' When the target is already passed by the last point, the volume is estimated from
            ' the contact time up to the first point that exceeds it; the bracket tests run from
            ' earliest to latest so the earliest crossing wins.
            If (rp(4).AbsResp - rp(0).AbsResp) > _targetLevel Then
                ' Target level reached before last RPoint (RPoint 5)
                Log("Target level reached during PreConc pulse")
                If (rp(1).AbsResp - rp(0).AbsResp) > _targetLevel Then
                    ' Target level reached before first RPoint (RPoint 2)
                    ' Approximate that Target level was reached at middle of pulse
                    _firstVolume = ((rp(1).Time - rp(0).Time) / 2.0) * _flowRate / 60 * _safetyFactor
                    Log("Target level reached between the two first RPoints")
                ElseIf (rp(2).AbsResp - rp(0).AbsResp) > _targetLevel Then
                    ' Target level reached before 2:nd RPoint (RPoint 3)
                    ' Approximate that Target level was reached at end of pulse
                    _firstVolume = ((rp(1).Time - rp(0).Time)) * _flowRate / 60 * _safetyFactor
                    Log("Target level reached between RPoint 1 and 3")
                ElseIf (rp(3).AbsResp - rp(0).AbsResp) > _targetLevel Then
                    ' Target level reached before 3:rd RPoint (RPoint 4)
                    ' Approximate that Target level was reached at end of pulse
                    _firstVolume = ((rp(2).Time - rp(0).Time)) * _flowRate / 60 * _safetyFactor
                    Log("Target level reached between RPoint 1 and 4")
                Else
                    ' Target level reached before last RPoint (RPoint 5)
                    ' Approximate that Target level was reached at end of pulse
                    _firstVolume = ((rp(3).Time - rp(0).Time)) * _flowRate / 60 * _safetyFactor
                    Log("Target level reached between first and last RPoint")
                End If
            Else
                ' Target level is not reached in last RPoint (RPoint 5)
                ' Find out if it is likely that it is possible to reach target level at the end of the pre conc pulse     
                If rp(4).Slope <= 0.0 Then
                    ' This should not happen, but.....
                    ' To slow pre-conc injection
                    timeExtraNeeded = GetMaxLigandContactTime() * 2 ' Just to make sure that it is a to long time
                    Log("Negative or zero slope at RPoint 5 -> will never reach Target Level")
                Else
                    ' Find out how much extra time is needed
                    ' the target level is reached at rp(4) + time extra (resp increase of rp.slope per second)
                    timeExtraNeeded = (_targetLevel - (rp(4).AbsResp - rp(0).AbsResp)) / rp(4).Slope
                    Log("Target level is not reached during PreConc pulse -- Extra time needed=" & timeExtraNeeded)
                End If
                ' Both conditions must hold: the rise must already be at least
                ' MinTargetLevelFactor of the target (0.5 * 1000 = 500 in the example above), and
                ' the measured time plus the extra time must fit within the contact time the whole
                ' ligand volume allows.
                If ((rp(4).AbsResp - rp(0).AbsResp) >= (_minTargetLevelFactor * _targetLevel)) And ((rp(4).Time - rp(0).Time + timeExtraNeeded) <= GetMaxLigandContactTime) Then
                    ' It is likely that it is possible to reach the target level
                    Log("It is likely that it is possible to reach the target level")
                    ' The volume covers the whole projected contact time; with 0 to 200 s
                    ' measured, 100 s extra, flow 10 and safety 1.2 it is 300 * 10/60 * 1.2 = 60.
                    _firstVolume = (timeExtraNeeded + rp(4).Time - rp(0).Time) * _flowRate / 60 * _safetyFactor
                Else
                    ' To slow pre concentration
                    Log("**Binding too slow")
                    LogCycleEvent(EV_AIMFOR_PRECONC_TOOLOW, "")
                    _cycle.Results(0).PreConcResult = PreConcResults.TooSlow
                    customCommand.Terminate(CustomCommandExitAction.ExitAProg)
                    Exit Sub
                End If
            End If

            ' Returns Volume that will give Target level
            Log("FirstVol=" & _firstVolume)
            ' Clamped into 1 to MaxFirstVol, so a tiny estimate still yields a pulse and a large
            ' one is capped; the value is passed on in the event as "v<volume>".
            _firstVolume = System.Math.Max(1, System.Math.Min(_firstVolume, _maxFirstVolume))
            Log("Adjused FirstVol=" & _firstVolume)
            LogCycleEvent(EV_AIMFOR_PRECONC_VALID, "v" & _firstVolume.ToString)
            _cycle.Results(0).PreConcResult = PreConcResults.Successful
            customCommand.Terminate(CustomCommandExitAction.ExitCommand)
        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(e)
            If customCommand.IsRunning Then
                customCommand.TerminateWithErrorCode(EXITCODE_MODULEID, PRECONCENTRATIONFAILED_EXITCODE)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called once per pulse. The first call records the baseline and starts the first pulse; later
    ''' calls read "PulseN" for the pulse just run and stop when the target is reached, the response
    ''' fell, the pulse limit is hit or ligand is short, otherwise they start a larger or smaller
    ''' next pulse.
    ''' </summary>
    Public Sub HandleLigandPulse(ByVal customCommand As CustomCommand)
        Try
            Dim rp As AimForRPoint
            Dim cycleCount As Integer = ControlSoftware.GetResultFile.Cycles.Count

            Dim nextVolume As Integer
            Log("PulseCount=" & _pulseCount.ToString)

            Log("Cycle=" & cycleCount.ToString & "  PulseCount=" & _pulseCount.ToString)
            If _pulseCount = 0 Then
                ' ----------------------------------
                ' Start HandleV1
                ' ----------------------------------
                ' If it is the first HandletV call the start of the first pre conc pulse
                ' Set _firstVolume if >  _maxPreConcVol

                Log("Start First Pulse --- Cycle=" & cycleCount.ToString & " FlowCell=" & _flowCell.ToString)
                ' Fetch AbsResp at start of first pre conc pulse
                rp = GetReportPoint(_pulseStartReportPoint)
                ' Baseline and last response both begin at the response before the first pulse, so
                ' later readings are measured against it.
                _baselineResponse = rp.AbsResp
                _lastResponse = _baselineResponse
                ' Execute first pulse
                _firstVolume = System.Math.Max(1, System.Math.Min(_firstVolume, _maxFirstVolume))
                StartNextPulse(_firstVolume, rp)
            Else
                ' StartNextPulse named the previous pulse "Pulse" plus the count it had just
                ' reached, so this reads the report point of the pulse that has just finished.
                rp = GetReportPoint("Pulse" & _pulseCount.ToString)
                ' The accepted difference lets a response just below target count as reached; for
                ' example, baseline 20000, reading 20960, accepted 50 and target 1000 give 960 +
                ' 50 = 1010, which ends the run.
                If rp.AbsResp - _baselineResponse + _acceptedTargetLevelDifference >= _targetLevel Then
                    ' ----------------------------------
                    ' Got target level -> Ready
                    ' ----------------------------------
                    Log("rp.AbsResp=" & rp.AbsResp & "  Baseline=" & _baselineResponse)
                    Log("AcceptedTargetLevelDiff=" & _acceptedTargetLevelDifference & "   TargetLevel=" & _targetLevel)
                    Log("Reached target level, Ready")
                    LogCycleEvent(EV_AIMFOR_REACHED, "")
                    _cycle.Results(0).AimForReadyReason = AimForReadyReasons.TargetLevelReached
                    customCommand.Terminate(CustomCommandExitAction.ExitCommand)
                Else
                    ' A fall is only trusted after the second pulse; a drop after the first pulse
                    ' moves on to the volume calculation instead.
                    If (rp.AbsResp - _lastResponse < 0) AndAlso (_pulseCount > 1) Then
                        ' -------------------------------------------------
                        ' Last pulse gave a response decrease -> Ready
                        ' First pulse can always decrease, use another strategy
                        ' -------------------------------------------------
                        Log("rp.AbsResp=" & rp.AbsResp & "  LastResponse=" & _lastResponse)
                        Log("Last pulse gave a response decrease, Ready")
                        LogCycleEvent(EV_AIMFOR_RESPONSEDECREASE, "")
                        _cycle.Results(0).AimForReadyReason = AimForReadyReasons.ResponseDecrease
                        customCommand.Terminate(CustomCommandExitAction.ExitCommand)
                    Else
                        ' Checked in this order: the pulse limit first, then whether the remaining
                        ' ligand can cover the minimum pulse plus overfill; either one ends the
                        ' run with its own ready reason.
                        If _pulseCount >= _maxPulseCount Then
                            ' ----------------------------------
                            ' Have done Max number of pulses -> Ready
                            ' ----------------------------------
                            Log("MaxPulseCount=" & _maxPulseCount.ToString)
                            Log("Maximum number of pulses reached, Ready")
                            LogCycleEvent(EV_AIMFOR_MAXNOPULSES, "")
                            _cycle.Results(0).AimForReadyReason = AimForReadyReasons.MaxNoPulses
                            customCommand.Terminate(CustomCommandExitAction.ExitCommand)
                        ElseIf (_remainingLigandVolume < LigandInjectCommand.MinPulseVolume + LigandInjectCommand.PulseOverfillVolume) Then
                            ' ----------------------------------
                            ' Not enough ligand remaining -> Ready
                            ' ----------------------------------
                            Log("RemainingLigandVol=" & _remainingLigandVolume)
                            Log("Dispenser syringe is empty, Ready")
                            LogCycleEvent(EV_AIMFOR_OUTOFLIGAND, "")
                            _cycle.Results(0).AimForReadyReason = AimForReadyReasons.OutOfLigand
                            customCommand.Terminate(CustomCommandExitAction.ExitCommand)
                        Else
                            ' ----------------------------------
                            ' Start next pulse with calculated volume
                            ' ----------------------------------
                            Log("rp.AbsResp=" & rp.AbsResp & "   LastResponse=" & _lastResponse & "   Baseline=" & _baselineResponse)
                            Dim lastResponseIncrease As Double = rp.AbsResp - _lastResponse
                            ' A zero or negative increase is replaced by 1 so the scaling below
                            ' never divides by zero or flips the sign of the volume.
                            If lastResponseIncrease <= 0 Then lastResponseIncrease = 1
                            Dim currentResponse As Double = rp.AbsResp - _baselineResponse
                            ' The next volume scales the last one by how many more such increases
                            ' the target needs; for example, last volume 10, target 1000, current
                            ' 400, increase 200 and safety 0.8 give 10 * (600 / 200) * 0.8 = 24,
                            ' stored as an Integer.
                            Log("LastResponseIncrease=" & lastResponseIncrease & "   CurrentResponse=" & currentResponse & "   TargetLevel=" & _targetLevel & "   LastVolume=" & _lastVolume & "  SafetyFactor=" & _safetyFactor)
                            ' Calculate new volume
                            nextVolume = _lastVolume * ((_targetLevel - currentResponse) / lastResponseIncrease) * _safetyFactor
                            Log("NextVolume=" & nextVolume)
                            ' Look to max pulse volume 
                            If nextVolume > _lastVolume * _maxPulseVolumeIncreaseFactor Then
                                ' Don't increase last volume more than MaxPulseVolumeIncreaseFactor
                                Log("NextVol too high, adjusted with MaxPulseVolIncFactor")
                                ' With an increase factor of 2 and a last volume of 10, any result
                                ' above 20 becomes 20, which limits the growth from one pulse to
                                ' the next.
                                nextVolume = _lastVolume * _maxPulseVolumeIncreaseFactor
                                Log("NextVolume adjusted=" & nextVolume)
                            End If

                            ' StartNextPulse applies the instrument and ligand limits and saves
                            ' this reading as the new last response.
                            StartNextPulse(nextVolume, rp)
                        End If
                    End If
                End If
            End If
        Catch e As Exception
            ControlSoftware.ShowExceptionMessage(e)
            If customCommand.IsRunning Then
                customCommand.TerminateWithErrorCode(EXITCODE_MODULEID, PULSESTARTFAILED_EXITCODE)
            End If
        End Try
    End Sub

    Public Function GetLoggedData() As String
        Return _aimForLog.GetLoggedData
    End Function
#End Region

#Region " Private function "

#Region "Cycle Event functions "
    ''' <summary>
    ''' Adds an event to the latest cycle, timed at the last x value of the first matching curve.
    ''' Exceptions are shown and not passed on, so a failed event never stops the pulse logic that
    ''' called it.
    ''' </summary>
    Private Sub LogCycleEvent(ByVal eventId As Integer, ByVal eventParameters As String)
        ' Add an event to the current Cycle
        Try
            ' Get Datamanager
            Dim dataManager As DataManager = ControlSoftware.GetResultFile
            Dim dataReader As DataReader = dataManager.GetDataReader
            ' Get cyclecount
            Dim cycleCount As String = dataManager.Cycles.Count.ToString
            ' Get Curve
            Dim curveList As ArrayList
            curveList = dataReader.GetCurves(New DataSelection(cycleCount, CurveReferenceSubtractionType.ReferenceSubtracted))
            ' A cycle that detects without a reference has none: its first active curve stamps the event.
            If curveList.Count = 0 Then curveList = dataReader.GetCurves(New DataSelection(cycleCount, CurveReferenceSubtractionType.Active))
            If curveList.Count = 0 Then
                ' Failed to get a curve to use in order to add event
                Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToFetchCurveWhileSettingCycleEvent)
            End If
            ' The first reference-subtracted curve is preferred, and only if there is none is the
            ' first active curve used, so the event time follows that curve.
            Dim curve As CurveItem = curveList.Item(0)
            ' Set Time stamp to last time in curve
            Dim cycle As CycleItem = dataManager.Cycles(dataManager.Cycles.Count.ToString)
            ' Add event
            dataManager.GetDataModifier.AddEvent(cycle, eventId, curve.BDataCurve.GetLastX, eventParameters)
        Catch e As Exception
            ' The exception is deliberately not rethrown, so callers go on to terminate or start
            ' pulses whatever happens here.
            ControlSoftware.ShowExceptionMessage(e)
        End Try
    End Sub
#End Region

#Region "Config  functions "
    ''' <summary>
    ''' An empty string stands for a missing key: the alias file is asked only when the chip file
    ''' gives nothing, and an empty result sends callers to the wizard definition.
    ''' </summary>
    Private Function GetIniFileValue(ByVal section As String, ByVal key As String) As String
        ' Try get value from chip file
        Dim result As String = _chipFile.GetString(section, key, "")
        If result = "" AndAlso Not _aliasFile Is Nothing Then
            ' Try get value from alias file
            result = _aliasFile.GetString(section, key, "")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Falls back to the wizard definition whenever the chip and alias files give an empty value.
    ''' </summary>
    Private Function GetStringSetting(ByVal section As String, ByVal key As String) As String
        ' Try get value from chip or alias file
        Dim result As String = GetIniFileValue(section, key)
        If result = "" Then
            ' Try get value from wizard definition file
            result = [Global].WizardDefinition_gb.GetString(section, key)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Takes the chip or alias file value when there is one and otherwise the wizard definition
    ''' value, which is returned without the checks below.
    ''' </summary>
    Private Function GetIntegerSetting(ByVal section As String, ByVal key As String) As Integer
        ' Try get value from chip or alias file
        Dim valueString As String = GetIniFileValue(section, key)
        If valueString = "" Then
            ' Try get value from wizard definition file
            Return [Global].WizardDefinition_gb.GetInteger(section, key)
        Else
            ' Convert to double and round to integer
            Dim doubleValue As Double
            ' NumberStyles.Integer takes only an optional sign, digits and surrounding white
            ' space, so "12.5" fails; a failure is turned into Double.MaxValue so the range check
            ' below reports it.
            If Double.TryParse(valueString, Globalization.NumberStyles.Integer, System.Globalization.NumberFormatInfo.InvariantInfo, doubleValue) = False Then
                doubleValue = Double.MaxValue
            End If
            If doubleValue < Int32.MinValue OrElse doubleValue > Int32.MaxValue Then
                Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidIntegerValueInChipFile, _
                                                  New String() {_configFileList, _
                                                  "[" & section & "]" & key & "=" & valueString})
            End If
            ' The value is a whole number here, so CInt only narrows it to Integer.
            Return CInt(doubleValue)
        End If
    End Function

    Private Function GetDoubleSetting(ByVal section As String, ByVal key As String) As Double
        ' Try get value from chip or alias file
        Dim valueString As String = GetIniFileValue(section, key)
        If valueString = "" Then
            ' Try get value from wizard definition file
            Return [Global].WizardDefinition_gb.GetDouble(section, key)
        Else
            ' Convert to double
            Dim doubleValue As Double
            ' NumberStyles.Float with the invariant culture means a dot is the only decimal
            ' separator, whatever the machine's locale is.
            If Double.TryParse(valueString, Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, doubleValue) = False Then
                Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidDoubleValueInChipFile, _
                                                  New String() {_configFileList, _
                                                  "[" & section & "]" & key & "=" & valueString})
            End If
            Return doubleValue
        End If
    End Function
#End Region

    ''' <summary>
    ''' Debug output goes to log4net only when debug logging is on, while the trace buffer gets
    ''' every line.
    ''' </summary>
    Private Sub Log(ByVal logData As String)
        If _log.IsDebugEnabled Then
            _log.Debug(logData)
        End If
        _aimForLog.Log(logData)
    End Sub

    ''' <summary>
    ''' Seconds needed to pass the whole ligand volume at the set flow; for example, 100 at flow 10
    ''' gives 100/10 * 60 = 600, rounded into an Integer.
    ''' </summary>
    Private Function GetMaxLigandContactTime() As Integer
        Return (_maxLigandVolume / _flowRate) * 60
    End Function

    ''' <summary>
    ''' Returns a named report point of the latest cycle, from live data or the fake file, and logs
    ''' it. Any failure, including a name with no report point, is wrapped in one exception that
    ''' carries the name and flow cell.
    ''' </summary>
    Private Function GetReportPoint(ByVal name As String) As AimForRPoint
        Try
            Dim result As AimForRPoint
            If _useFakeData Then
                result = New AimForRPoint(_fakeDataFile, name, _flowCell)
            Else
                ' Get Datamanager
                Dim dataManager As DataManager = ControlSoftware.GetResultFile
                Dim dataReader As DataReader = dataManager.GetDataReader
                ' The cycle key is the cycle count as text, meaning the newest cycle.
                Dim dataSelection As New DataSelection(dataManager.Cycles.Count.ToString)
                dataSelection.AddReportPoint(name)
                ' Only the first report point returned is used.
                Dim RP As ReportPointItem = dataReader.GetReportPoints(dataSelection)(0)
                result = New AimForRPoint(RP)
            End If
            Log("Fetched Report Point: " & result.ToString)
            Return result
        Catch e As Exception
            Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToFetchReportPoint, New String() {name, "Flowcell=" & _flowCell}, e)
        End Try

    End Function

    ''' <summary>
    ''' Clamps the volume to the instrument's pulse limits and the ligand left, updates the pulse
    ''' state and starts an APROG sub-sequence named "Pulse" plus the new count, which is the report
    ''' point the next HandleLigandPulse call reads.
    ''' </summary>
    Private Sub StartNextPulse(ByVal volume As Integer, ByVal rp As AimForRPoint)
        ' Controls volume is between limited values

        Log("StartNextPulse: volume=" & volume)
        ' For example, with a pulse range of 5 to 100, remaining 30 and overfill 10, a request of
        ' 150 becomes 100, then 20; a remaining of 12 would leave 2, which is below the minimum
        ' pulse but still at least 1.
        volume = System.Math.Max(LigandInjectCommand.MinPulseVolume, System.Math.Min(LigandInjectCommand.MaxPulseVolume, volume))
        ' Also look after limitations due to volume used to "push" the cannula down into the vial
        volume = System.Math.Min(volume, _remainingLigandVolume - LigandInjectCommand.PulseOverfillVolume)
        ' If volume is substracted with PulseOverfillVolume and turns out 0 or less than MinimumPulseVolume, 
        ' set the volume to 1 that is the value that "pushes" the cannula down into the vial
        volume = System.Math.Max(1, volume)
        Log("Adjusted Volume=" & volume)
        ' Save relevant data
        _remainingLigandVolume = _remainingLigandVolume - volume - LigandInjectCommand.PulseOverfillVolume
        ' The count is raised before the name is built so that the sub-sequence and its report
        ' point share the same "PulseN" name.
        _pulseCount = _pulseCount + 1
        _lastVolume = volume
        ' The reading taken before this pulse becomes the reference for the next increase and
        ' response decrease checks.
        _lastResponse = rp.AbsResp

        Log("RemainingLigandVolume=" & _remainingLigandVolume & "   PulseCount=" & _pulseCount)
        Log("LastResponse=" & _lastResponse)

        Dim nextPulseMdlLines As String
        ' Start a pulse that gives the Target Level response
        nextPulseMdlLines = LigandInjectCommand.GetPulseInjectMDLLines(_ligandVialPosition, volume, _flowRate, "Pulse" & _pulseCount.ToString)
        Log("Start pulse procedure:")
        Log(nextPulseMdlLines)
        ' A false return means the sub-sequence did not start; the exception carries the generated
        ' MDL lines so they can be inspected.
        If InstrumentManager.Instance.RunSubSequence("Pulse" & _pulseCount.ToString, nextPulseMdlLines, SubSequenceType.APROG) = False Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToStartPulseSubSequence, nextPulseMdlLines)
        End If
    End Sub
#End Region

End Class
