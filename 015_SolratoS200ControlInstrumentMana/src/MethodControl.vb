Imports System.IO
Imports System.Text
Imports Solrato.LogManagement
Imports Solrato.IO
Imports Solrato.S200.Control.InstrumentManagement.Arg

''' <summary>
''' Internal class for handling the method client interface.
''' </summary>
''' <remarks>Should only be used by InstrumentManager.</remarks>
Public Class MethodControl

#Region " Member Variables "

    ''' <summary>
    ''' The Methodserver interface class
    ''' </summary>
    Friend WithEvents methodClient As New BMethodLink
    Private WithEvents _runPreparationCommunicationLink As New BCommunicationLink

    ''' <summary>
    ''' Keyed by temp file path, holding the TempFile for as long as the server may use that
    ''' file.
    ''' </summary>
    Private _tempFiles As New Hashtable
    ''' <summary>
    ''' Keyed by temp file path, mapping each sub-sequence file to the caller's id.
    ''' </summary>
    Private _subSequenceIds As New Hashtable

    ''' <summary> The run data link to activate during pre run checks </summary>
    Friend runData As New RunDataLink

    Private _appendStandby As Boolean
    Private _errorFoundInTest As Boolean
    Private _testReady As Boolean
    ''' <summary>
    ''' Zero means the count reported by the method test is used.
    ''' </summary>
    Private _numberOfCycles As Integer

    Private _prerunReady As Boolean
    Private _prerunErrorFound As Boolean
    Private _prerunErrorLine As Integer

    Private _adjustReady As Boolean
    ''' <summary>
    ''' Created per cycle in methodClient_CycleStartEvent. It collects keywords and the chart
    ''' title for that cycle.
    ''' </summary>
    Private _myCycleEventArgs As InternalCycleEventArgs
    Private _aborted As Boolean

    ''' <summary>
    ''' This log is cleared by StartMethod and after it is appended to the method at run end.
    ''' </summary>
    Private _subSequenceLog As New StringBuilder
    Private _currentCycle As Integer

    Private _dumpFileName As String

    ''' <summary> 
    ''' Maximum number of points in the curve when knt-mode is set to dynamic. 
    ''' </summary>
    Private _maxCurvePoints As Integer = 432000
    Private _maxCurveHours As Integer = 24

    ''' <summary>
    ''' Logger
    ''' </summary>
    Private Shared _log As log4net.ILog

    ''' <summary>
    ''' Number of curve points that sets the method server in dynamic mode.
    ''' </summary>
    Friend Const MAXCURVEPOINTS_DYNAMIC_FLAG As Integer = 1966

#End Region

#Region " Properties "

    ''' <summary> 
    ''' Maximum number of points in the curve when knt-mode is set to dynamic. 
    ''' </summary>
    Public ReadOnly Property MaxCurvePoints() As Integer
        Get
            Return _maxCurvePoints
        End Get
    End Property

    ''' <summary> 
    ''' Maximum curve time in hours when knt-mode is set to dynamic. 
    ''' </summary>
    Public ReadOnly Property MaxCurveHours() As Integer
        Get
            Return _maxCurveHours
        End Get
    End Property

    ''' <summary>
    ''' Used to set up the com-port where the methodserver and method controller 
    ''' will communicate with the instrument.
    ''' </summary>
    Friend WriteOnly Property ComPort() As Integer
        Set(ByVal value As Integer)
            ' The method link and the run preparation link are always set to the same port.
            Me.methodClient.ComPort = value
            Me._runPreparationCommunicationLink.ComPort = value
        End Set
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Creates a new methodcontrol object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        _appendStandby = False

    End Sub

#End Region

#Region " Events "

    Public Event RunReadyEvent(ByVal sender As Object, ByVal e As RunReadyEventArgs)
    Public Event CycleStartEvent(ByVal sender As Object, ByVal e As CycleEventArgs)
    Public Event CycleEndEvent(ByVal sender As Object, ByVal e As CycleEventArgs)
    Public Event TraceEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CleanWorkSpaceEvent(ByVal sender As Object, ByVal e As CleanWorkSpaceEventArgs)
    Public Event RunStartEvent(ByVal sender As Object, ByVal e As RunEventArgs)
    Public Event AppendLinesEvent(ByVal sender As Object, ByRef e As AppendLinesEventArgs)
    Public Event HideMessageEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event SubSequenceReadyEvent(ByVal sender As Object, ByVal e As SubSequenceReadyEventArgs)
    Public Event ErrorBoxEvent(ByVal sender As Object, ByRef e As ErrorBoxEventArgs)
    Public Event OS9ErrorBoxEvent(ByVal sender As Object, ByRef e As OS9ErrorBoxEventArgs)
    Public Event SequenceErrorBoxEvent(ByVal sender As Object, ByRef e As SequenceErrorBoxEventArgs)
    Public Event ShowMessageEvent(ByVal sender As Object, ByVal e As ShowMessageEventArgs)
    Public Event ShowAlertEvent(ByVal sender As Object, ByVal e As ShowAlertEventArgs)
    Public Event ExecuteApplicationEvent(ByVal sender As Object, ByVal e As ExecuteApplicationEventArgs)
    Public Event PlaySoundEvent(ByVal sender As Object, ByVal e As PlaySoundEventArgs)
    Public Event SetScaleEvent(ByVal sender As Object, ByVal e As SetScaleEventArgs)
    Public Event FileTagCommand(ByVal sender As Object, ByVal e As FileTagCommandEventArgs)

#End Region

#Region " Instrument Manager internal methods "

    ''' <summary>
    ''' Returns suitable curve size depending on sampling rate
    ''' </summary>
    Friend Function GetCurveDefaultLength(ByVal deltaX As Integer) As Integer
        ' Points for _maxCurveHours at one point every deltaX milliseconds (3,600,000 ms per
        ' hour), capped at _maxCurvePoints. With deltaX 1000 and 24 hours: 24 * 3600 = 86,400,
        ' under the 432,000 cap. With deltaX 100: 24 * 36,000 = 864,000, so 432,000 is
        ' returned. CInt rounds half to even, so deltaX 7 gives 514,286 per hour. A deltaX of
        ' zero makes the division infinite and CInt throws OverflowException. A product above
        ' Integer.MaxValue also throws.
        Dim retVal As Integer
        ' Calculate number of points in maxCurveHours
        retVal = _maxCurveHours * CInt(3600000 / deltaX)
        ' Limit with _maxCurvePoints
        If (retVal > _maxCurvePoints) Then
            retVal = _maxCurvePoints
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' If a method is running the method server will be stopped.
    ''' </summary>
    Friend Sub StopMethod()
        ' StoppingMethod is cleared again by InitializeRun and by methodClient_RunReadyEvent.
        Me.methodClient.MethodLinkStop()
        ' Double check MethodRunning
        InstrumentManager.Instance.InstrumentState.StoppingMethod = True
    End Sub

    ''' <summary>
    ''' Aborts the running method.
    ''' </summary>
    Friend Sub Abort()
        ' The flag is set before Abort so the run ready event that follows reports the run as
        ' aborted.
        _aborted = True
        Me.methodClient.Abort()
    End Sub

    ''' <summary>
    ''' Jumps to a specified label in a method. 
    ''' </summary>
    ''' <param name="labelId">The labelId in the method that it should jump to.</param>
    ''' <remarks></remarks>
    Friend Sub GotoLabelId(ByVal labelId As Integer)
        Me.methodClient.GotoLabelId(labelId)
    End Sub

    ''' <summary>
    ''' Setup the racks for prerun
    ''' </summary>
    Friend Sub SetupRacksForPrerun()
        ' The prerun setup reads the racks from RackBaseForPrerun. SetupRacksForRun reads them
        ' from RackBase.
        Me.methodClient.RackMode = 3 'all racks mode = 3
        With InstrumentManager.Instance.InstrumentState
            Me.methodClient.Rack1 = .RackBaseForPrerun(RackBase.RackPositionId.R1).ShortName
            Me.methodClient.Rack2 = .RackBaseForPrerun(RackBase.RackPositionId.R2).ShortName
        End With
        'rackS has name = instrument.ini
        Me.methodClient.RackS = InstrumentManager.Instance.InstrumentConfiguration.ReagentStationName
    End Sub

    ''' <summary>
    ''' Setup the racks for run
    ''' </summary>
    Friend Sub SetupRacksForRun()
        Me.methodClient.RackMode = 3 'all racks mode = 3
        With InstrumentManager.Instance.InstrumentState
            Me.methodClient.Rack1 = .RackBase(RackBase.RackPositionId.R1).ShortName
            Me.methodClient.Rack2 = .RackBase(RackBase.RackPositionId.R2).ShortName
        End With
        'rackS has name = instrument.ini
        Me.methodClient.RackS = InstrumentManager.Instance.InstrumentConfiguration.ReagentStationName
    End Sub

    ''' <summary>
    ''' Sets up a number of parameters for the running and preparation of methods.
    ''' </summary>
    Friend Sub ConfigureMethodServer()

        ' A DefaultCrvDX of 1000 is one point per second. That is the deltaX for which 24
        ' hours gives 86,400 points in GetCurveDefaultLength.
        Me.methodClient.DefaultCrvDX = 1000
        Me.methodClient.DefaultCrvMean = True
        ' This is a flag value that switches the server to dynamic mode, not a point count.
        ' The limits used are _maxCurvePoints and _maxCurveHours.
        Me.methodClient.DefaultNoCrvPts = MAXCURVEPOINTS_DYNAMIC_FLAG  ' Dynamic mode. 
        Me.methodClient.InstrumentType = InstrumentManager.Instance.InstrumentConfiguration.InstrumentType

        Me.methodClient.SystemDirectory = InstrumentManager.Instance.PathToSystem

        ' search path for sequences.
        Me.methodClient.SearchPath = InstrumentManager.Instance.PathToIFCOptions & ";" & _
            InstrumentManager.Instance.PathToSystem

        ' Spotter/Jetstream commands has access to the MaxPoints values in commands.ini
        Me._maxCurvePoints = CInt(InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting(
                "Sensorgram Command", "MaxPts", _maxCurvePoints.ToString, True))
        ' The current values are passed as defaults, so a missing setting keeps what was
        ' loaded before. A non-numeric setting makes CInt throw.
        Me._maxCurveHours = CInt(InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting(
                "Sensorgram Command", "MaxHours", _maxCurveHours.ToString, True))
    End Sub

    ''' <summary>
    ''' Reload command configuration
    ''' </summary>
    Friend Sub ReloadMethodServerCommandConfiguration()
        Dim file As New TempFile("IM~")

        ' ConfigureMethodServer sets the search path to the options and system folders. The
        ' next line narrows it to the system folder only for the first dummy prerun.
        ConfigureMethodServer()
        ' Before reload the commands we need to change the search path
        Me.methodClient.SearchPath = InstrumentManager.Instance.PathToSystem

        ' Start dummy prerun to reload commands
        Me.SaveMethodInFile("MAIN" & vbLf & vbLf & "END", file.TempFileName)
        Me.methodClient.MethodFile = file.TempFileName
        Me._prerunReady = False
        Me.methodClient.Prerun()

        ' No timeout. This blocks until methodClient_PrerunReadyEvent sets the flag. DoEvents
        ' keeps the message loop turning while waiting, so other UI events can run inside this
        ' call.
        Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop Until Me._prerunReady

        ' Start second dummy prerun (otherwise OS9ErrorBoxEvent (-723) is faulty raised)
        ConfigureMethodServer()
        ' Calling ConfigureMethodServer again restores the full search path and the defaults
        ' before the second prerun. The flag is cleared before Prerun so a ready event from
        ' the first prerun cannot end this wait.
        Me._prerunReady = False
        Me.methodClient.Prerun()

        Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop Until Me._prerunReady
        Me.methodClient.MethodFile = ""

        file.Dispose()
    End Sub

    ''' <summary>
    ''' Initializes a new run.
    ''' </summary>
    ''' <param name="data">The data manager for the new run.</param>
    Friend Sub InitializeRun(ByVal data As Solrato.Data.ControlDataManagement.DataManager)

        ' A busy method server is refused before any run state is reset.
        If Me.methodClient.AppBusy Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.MethodServerBusy)
        End If

        InstrumentManager.Instance.InstrumentState.ResetDegasserRestartCount()
        InstrumentManager.Instance.InstrumentState.ResetVacuumUnitRestartCount()

        InstrumentManager.Instance.InstrumentState.StoppingMethod = False

        Me._aborted = False

        ' With Nothing, runData keeps the data of the previous run.
        If data IsNot Nothing Then
            runData.InitiateNewRun(data)
        End If

    End Sub

    ''' <summary>
    ''' Start a method. Creates a new run out of the provided data. See also 
    ''' StopMethod for how to stop an ongoing run.
    ''' </summary> 
    ''' <param name="method">Method string to be executed.</param>
    ''' <param name="numberOfCycles">Number of cycles to run. 0 or 1 for a single run. </param>
    ''' <remarks></remarks>
    Friend Sub StartMethod(ByVal method As String, ByVal numberOfCycles As Integer)

        Dim methodTempFile As New TempFile("IM~")

        Me.SetupRacksForRun()
        ' Zero lets methodClient_TestReadyEvent replace the count with the cycle count
        ' reported by the test. Any other value is kept as given.
        Me._numberOfCycles = numberOfCycles
        Me._subSequenceLog = New System.Text.StringBuilder
        Me._currentCycle = 0

        ' The dump file name includes the com port, so each port writes its own result file
        ' under the application data folder.
        Me._dumpFileName = System.IO.Path.Combine(InstrumentManager.Instance.PathToApplicationData, _
                "Dump" & InstrumentManager.Instance.comPort.ToString & ".dmp")
        ' A failed delete stops the start, so an existing file is never read as the dump of
        ' this run when it ends.
        If (File.Exists(Me._dumpFileName)) Then
            Try
                File.Delete(Me._dumpFileName)
            Catch ex As SystemException
                ExceptionManagement.ExceptionManager.Instance.LogException(ex)
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
            End Try
        End If
        methodClient.ResultFile = Me._dumpFileName

        Me.SaveMethodInFile(method, methodTempFile.TempFileName)
        Me.methodClient.MethodFile = methodTempFile.TempFileName

        ' test before trying to run
        ' The ready flag is cleared before Test is called. methodClient_TestReadyEvent
        ' sets it and copies the error result.
        Me._testReady = False
        Me.methodClient.Test()
        Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop Until Me._testReady
        ' On a test error the method state stays unchanged and the temp file is not registered
        ' for the run.
        If Me._errorFoundInTest Then
            Me.methodClient.MethodFile = ""
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.SyntaxErrorInMethod)
        End If

        ' Update MethodState
        InstrumentManager.Instance.State.MethodState = MethodState.RUN
        ' The TempFile is kept in _tempFiles while the server runs from it.
        ' methodClient_RunReadyEvent removes it by the same MethodFile path. Hashtable.Add
        ' throws if that path is already a key.
        Me._tempFiles.Add(methodTempFile.TempFileName, methodTempFile)

        ' RunPrep.seq is queued only after Run has been issued. methodClient_RunReadyEvent
        ' queues RunEnd.seq when the connection state is 3.
        methodClient.Run()
        ' Start loading instrument values.
        Me._runPreparationCommunicationLink.QueueSpawn = "sequence -q RunPrep.seq"
        ' Start reading in the physical values using getvaluex.spu
        InstrumentManager.Instance.InstrumentConfiguration.Bioconf.BeginLoadAllValuesFromInstrument()
    End Sub

    ''' <summary>
    ''' Prerun a method to detect sntax errors.
    ''' </summary>
    ''' <param name="method">The method to prerun.</param>
    ''' <param name="errorFound">True if syntax error is found.</param>
    ''' <param name="errorLine">The line containing the error.</param>
    ''' <param name="commentedMethod">A string containing comments to the method code.</param>
    Friend Sub PrerunMethod(ByVal method As String, ByRef errorFound As Boolean, _
                            ByRef errorLine As Integer, ByRef commentedMethod As String)

        Dim file As New TempFile("IM~")
        If Me.methodClient.AppBusy Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.MethodServerBusy)
        End If

        Me.SetupRacksForPrerun()
        Me.SaveMethodInFile(method, file.TempFileName)
        Me.methodClient.MethodFile = file.TempFileName
        Me._prerunReady = False
        Me.methodClient.Prerun()

        Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop Until Me._prerunReady

        errorFound = Me._prerunErrorFound
        errorLine = Me._prerunErrorLine
        ' The result is read back from the same temp file after the prerun. Whatever the
        ' server wrote into that file is what the caller receives.
        commentedMethod = Me.LoadMethodFromFile(file.TempFileName)
        Me.methodClient.MethodFile = ""
    End Sub

    ''' <summary>
    ''' Adjust a method prior to execution.
    ''' </summary>
    ''' <param name="method">The method to adjust.</param>
    ''' <param name="seconds">True if using seconds as the time base.</param>
    ''' <param name="adjustedMethod">A string containing the adjusted method.</param>
    Friend Sub AdjustMethod(ByVal method As String, ByVal seconds As Boolean, ByRef adjustedMethod As String)
        Dim file As New TempFile("IM~")

        _log.Debug("Adjusting method, secondsMode=" & seconds.ToString())

        ' check for running methods
        If Me.methodClient.AppBusy Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.MethodServerBusy)
        End If

        If seconds Then
            ' Seconds mode maps to AdjustMode 0 and any other time base maps to 1.
            Me.methodClient.AdjustMode = 0
        Else
            Me.methodClient.AdjustMode = 1
        End If

        Me.SaveMethodInFile(method, file.TempFileName)
        Me.methodClient.MethodFile = file.TempFileName
        Me._adjustReady = False
        Me.methodClient.Adjust()

        Do
            Application.DoEvents()
            ' Same blocking wait as prerun and test, polled every 10 ms instead of 100.
            System.Threading.Thread.Sleep(10)
        Loop Until Me._adjustReady

        adjustedMethod = Me.LoadMethodFromFile(file.TempFileName)
        Me.methodClient.MethodFile = ""
    End Sub

    ''' <summary>
    ''' Runs a sub-sequence in the context of an running method.
    ''' </summary>
    ''' <param name="id">The id of the sub-sequence.</param>
    ''' <param name="sequence">The sub-sequence to execute.</param>
    ''' <param name="sequenceType">Either entry, break or background</param>
    Friend Function RunSubSequence(ByVal id As String, ByVal sequence As String, _
                ByVal sequenceType As SubSequenceType) As Boolean

        ' The sub-sequence is logged before it is started. It stays in the log, and so in the
        ' finished method, even when RunSubSeq fails.
        Dim file As New TempFile("IM~")
        ' Save sub-sequences in the sub-sequence log
        _subSequenceLog.AppendFormat("! Cycle={0}, Timestamp={1}", _currentCycle, Now.ToString("dd-MMM-yy HH:mm:ss"))
        _subSequenceLog.Append(Environment.NewLine)
        _subSequenceLog.Append(sequence)
        _subSequenceLog.Append(Environment.NewLine)
        _subSequenceLog.Append(Environment.NewLine)

        Me.SaveMethodInFile(sequence, file.TempFileName)
        ' Both tables are keyed by the temp file path. methodClient_SubSequenceReadyEvent gets
        ' that path back from the server and uses it to find the id.
        Me._tempFiles.Add(file.TempFileName, file)
        Me._subSequenceIds.Add(file.TempFileName, id)

        Try
            Me.methodClient.RunSubSeq(file.TempFileName, sequenceType)
        Catch ex As Exception
            ' Roll back both entries so a failed start leaves no key behind. False tells the
            ' caller the sub-sequence was not started.
            Me._tempFiles.Remove(file.TempFileName)
            Me._subSequenceIds.Remove(file.TempFileName)
            Return False
        End Try

        Return True
    End Function

#End Region

#Region " Members "

    Private Sub SaveMethodInFile(ByVal method As String, ByVal filename As String)
        Try
            ' Written in code page 1252 and overwriting any existing file. Characters outside
            ' that code page are not kept.
            Dim fw As StreamWriter = New StreamWriter(filename, False, System.Text.Encoding.GetEncoding(1252))
            Try
                fw.Write(method)
            Finally
                fw.Close()
            End Try
        Catch ex As SystemException
            ' Only SystemException is wrapped, and IO and access errors fall under it. Other
            ' exceptions pass through unwrapped.
            ExceptionManagement.ExceptionManager.Instance.LogException(ex)
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
        End Try
    End Sub

    Private Function LoadMethodFromFile(ByVal filename As String) As String
        Try
            ' A byte order mark in the file overrides the 1252 code page.
            Dim fr As StreamReader = New StreamReader(filename, System.Text.Encoding.GetEncoding(1252), True)
            Try
                Return fr.ReadToEnd
            Finally
                fr.Close()
            End Try
        Catch ex As SystemException
            ExceptionManagement.ExceptionManager.Instance.LogException(ex)
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
        End Try
    End Function

    ' Report Point should be marked as finished
    Private Sub ReportPointFinished(ByVal id As Integer)
        _log.Debug("ReportPointFinished. " & id)
        Me.methodClient.FinishRPoint(id)
    End Sub

    ' Triggered from cyclerunitem if "Report Pt finished" occurs. Unlock a prog
    Private Sub UnlockAProg()
        Me.methodClient.LockAProg(False)
    End Sub

#End Region

#Region " Method client event handlers "

    Private Sub methodClient_TestReadyEvent(ByVal errorFound As Boolean, _
       ByVal errorLine As Integer, _
       ByVal saveFlags As Integer, _
       ByVal noCycles As Integer, _
       ByVal estematedTime As Integer _
       ) Handles methodClient.TestReadyEvent
        _log.Debug("Test ready: " & errorFound.ToString())
        Me._errorFoundInTest = errorFound
        Me._testReady = True
        ' The server's cycle count is used only when StartMethod was given zero.
        If (Me._numberOfCycles = 0) Then
            Me._numberOfCycles = noCycles
        End If

    End Sub

    Private Sub methodClient_PrerunReadyEvent(ByVal errorFound As Boolean, _
       ByVal errorLine As Integer, _
       ByVal saveFlags As Integer, _
       ByVal noCycles As Integer, _
       ByVal estimatedTime As Integer _
       ) Handles methodClient.PrerunReadyEvent
        _log.Debug("Prerun ready: " & errorFound.ToString())
        Me._prerunErrorFound = errorFound
        Me._prerunErrorLine = errorLine
        Me._prerunReady = True
    End Sub

    Private Sub methodClient_AdjustReadyEvent() _
      Handles methodClient.AdjustReadyEvent
        _log.Debug("Adjust ready")
        Me._adjustReady = True
    End Sub

    Private Sub methodClient_RunReadyEvent(ByVal errorFound As Boolean, _
       ByVal ErrorLine As Integer, _
       ByVal SaveFlags As Integer, _
       ByVal LinkMeth As String _
       ) Handles methodClient.RunReadyEvent

        Dim method As String = Nothing

        _log.Debug("Run ready: Error=" & errorFound.ToString() & " Errorline=" & ErrorLine.ToString())

        ' End runprep
        If Me._runPreparationCommunicationLink.ConnectionState = BCommunicationLinkConnectionState.Connected Then
            Me._runPreparationCommunicationLink.QueueSpawn = "sequence -q RunEnd.seq"
        End If

        ' Start standby monitoring if method is finished before standby, cleaning etc.
        If Me._appendStandby Then
            InstrumentManager.Instance.StandByControlItem.StartStandby(False)
            Me._appendStandby = False
        End If

        Try
            ' Read the method before MethodFile is cleared below. If loading fails, method
            ' stays Nothing for FinalizeRun and the sub-sequence log is not appended.
            method = Me.LoadMethodFromFile(Me.methodClient.MethodFile)
            If _subSequenceLog.Length > 0 Then
                ' Every line break gets a "!" after its line feed, matching the "!" that
                ' starts each header line. The whole log, blank lines included, is therefore
                ' appended in that marked form. The replace changes the builder itself, which
                ' is why it is discarded right after.
                _subSequenceLog.Replace(vbLf, vbLf & "!")
                method = method & Environment.NewLine & Environment.NewLine
                method = method & _subSequenceLog.ToString
                _subSequenceLog = New System.Text.StringBuilder
            End If
        Catch ex As System.Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try

        Dim dumpfile As String = Nothing
        ' With no dump file, FinalizeRun receives Nothing for it.
        If File.Exists(Me._dumpFileName) Then
            Try
                dumpfile = Me.LoadMethodFromFile(Me._dumpFileName)
                ' Doubled carriage returns in the dump are collapsed, so "a" & vbCr & vbCr &
                ' vbLf becomes "a" & vbCrLf.
                dumpfile = dumpfile.Replace(vbCr & vbCr, vbCr)
            Catch ex As System.Exception
                InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
            End Try
        End If

        ' The temp file key is the MethodFile path, so it must be removed before MethodFile is
        ' cleared. Removing a missing key does nothing.
        Me._tempFiles.Remove(Me.methodClient.MethodFile)
        Me.methodClient.MethodFile = ""
        InstrumentManager.Instance.State.MethodState = MethodState.IDLE

        Me.runData.FinalizeRun(method, dumpfile)

        ' _aborted is reported, then cleared so the next run starts unaborted. InitializeRun
        ' clears it as well.
        RaiseEvent RunReadyEvent(Me, New RunReadyEventArgs(Me._aborted))
        Me._aborted = False

        InstrumentManager.Instance.InstrumentState.StoppingMethod = False
    End Sub

    ''' <summary>
    ''' Reset necessary run and sensorgram states
    ''' </summary>
    ''' <param name="errorCode"></param>
    Private Sub ResetAfterInstrumentError(ByVal errorCode As Integer)
        ' Codes 0, 2 and 3 leave run, sensorgram and standby state as they are. Every other
        ' code either restarts standby or calls RunErrorReset.
        Select Case errorCode
            Case 0
                ' Do nothing
            Case 2
                ' Do nothing
            Case 3
                ' Do nothing

            Case Else
                If Me.NeedToStartStandbyAfterInstrumentError(errorCode) Then
                    ' Stand by monitoring should be restarted after cleaning
                    InstrumentManager.Instance.StandByControlItem.StartStandby(False)
                Else
                    ' Methods and sensorgram should be halted if needed
                    InstrumentManager.Instance.RunErrorReset()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Check if stand by monitoring should be restarted
    ''' </summary>
    ''' <param name="exitCode"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use configuration file instead?
    ''' </remarks>
    Private Function NeedToStartStandbyAfterInstrumentError(ByVal exitCode As Integer) As Boolean
        ' The bits 8 to 15 of the exit code are the category and the low byte is the error.
        ' Higher bits are ignored. For example, &H8406 gives cat &H84 and err 6, so this
        ' returns True. &H8405 gives False, and &H4101 gives True whatever the error byte.
        Dim cat As Integer = (exitCode And &HFF00) \ (&H100)
        Dim err As Integer = exitCode And &HFF
        Select Case cat
            Case &H41, &H43, &H44, &H4E, &H94
                Return True
            Case &H84
                If err = 6 Then
                    Return True
                End If
                Return False
            Case Else
                Return False
        End Select
    End Function

    Private Sub methodClient_CycleStartEvent(ByVal cycle As Integer, _
       ByRef curveClientId As String _
       ) Handles methodClient.CycleStartEvent
        Try
            _log.Debug("Cycle start: " & cycle.ToString())
            ' The cycle number set here is written into the headers of the sub-sequence log.
            Me._currentCycle = cycle

            ' curveClientId will be returned to the method client
            curveClientId = Me.runData.SensorgramClientID

            ' _myCycleEventArgs is only set here. The keyword and chart title handlers use it,
            ' so those events arriving before the first cycle start find it Nothing.
            Dim cycleData As Solrato.Data.ControlDataManagement.CycleItem = Me.runData.InitiateNewCycle()
            Me._myCycleEventArgs = New InternalCycleEventArgs(cycleData)

            ' Add eventhandler to route report point event into the methodserver
            AddHandler Me.runData.CurrentCycle.ReportPointFinished, AddressOf Me.ReportPointFinished
            ' This pairs with the RemoveHandler calls in methodClient_CycleEndEvent. The
            ' LockAProg(True) set by the area and report point events is released through
            ' UnlockAprog.
            AddHandler Me.runData.CurrentCycle.UnlockAprog, AddressOf Me.UnlockAProg
        Catch ex As System.Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub methodClient_CycleStartReadyEvent(ByVal cycle As Integer _
       ) Handles methodClient.CycleStartReadyEvent
        Try
            _log.Debug("Cycle start ready: " & cycle.ToString())
            UsageLog.LogUsage("Cycles", LogClass.USAGE, LogType.TIMINGSTART Or LogType.COUNT)
            UsageLog.LogUsage("Cycle", LogClass.USAGE, LogType.TIMINGSTART Or LogType.COUNT _
                Or LogType.RUNPART)
            RaiseEvent CycleStartEvent(Me, New CycleEventArgs(cycle))
        Catch ex As System.Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub methodClient_FileTagEvent(ByVal tag As String) _
      Handles methodClient.FileTagEvent
        Try
            _log.Debug("Filetag: " & tag)
            ' Activate Filetag dialog
            Dim e As New FileTagCommandEventArgs(tag)
            RaiseEvent FileTagCommand(Me, e)
            ' If not handled by the guiclient, Filetag should be written to rundata
            If Not e.Handled Then
                Me.runData.AddFileTag(tag)
            End If
        Catch ex As System.Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub methodClient_AreaPointEvent(ByVal time_ms As Integer, _
       ByVal refPointIndex As Integer, _
       ByVal curveId As Integer, _
       ByVal length_ms As Integer, _
       ByVal interceptTime_ms As Integer, _
       ByVal offset As Double, _
       ByVal id As String _
       ) Handles methodClient.AreaPointEvent

        _log.Debug("APoint: " & id)

        ' The offset is narrowed from Double to Single.
        Me.runData.AddAreaPoint(id, refPointIndex, curveId, time_ms, length_ms, interceptTime_ms, CSng(offset))
        ' The lock set here is released by UnlockAProg when the cycle raises UnlockAprog.
        Me.methodClient.LockAProg(True)
    End Sub

    Private Sub methodClient_ReportPointEvent(ByVal time_ms As Integer, _
       ByVal RefPointIndex As Integer, _
       ByVal curveId As Integer, _
       ByVal window_ms As Integer, _
       ByVal baseline As Boolean, _
       ByVal Id As String, _
       ByVal uniqueId As Integer, _
       ByVal wait As Boolean) Handles methodClient.ReportPointEvent

        _log.Debug("RPoint: " & Id)

        ' Do not apply any efilter. Unfiltered data are used to calculate results for Report Points
        Me.runData.AddReportPoint(Id, uniqueId, wait, RefPointIndex, curveId, time_ms, window_ms, baseline)
        Me.methodClient.LockAProg(True)
    End Sub

    Private Sub methodClient_KeywordEvent(ByVal cycle As Integer, _
       ByVal SystemInfo As Boolean, _
       ByVal keyword As String, _
       ByVal value As String) _
       Handles methodClient.KeywordEvent

        ' There is no Try here, unlike the cycle start and end handlers. An exception from
        ' AddKeyword or from a Nothing _myCycleEventArgs goes back into the method client
        ' event.
        _log.Debug("Keyword: " & keyword & "-" & value & "(" & SystemInfo.ToString & ")")

        ' Create a pending keyword in the cycleItem (the pending keywords are written 
        ' to disk when the cycle is complete).
        Dim pK As Solrato.S200.Control.InstrumentManagement.RunData.PendingKeyword = _
            Me.runData.AddKeyword(keyword, value, SystemInfo)
        '
        ' Add the pending keyword to the cycle event args in order to enable data 
        ' validity control for calculations in the script that writes to a keyword
        ' (see CalculationBroker and CalculateKW)
        ' 
        Me._myCycleEventArgs.AddKeyword(pK)
    End Sub

    Private Sub methodClient_ChartTitleEvent(ByVal cycle As Integer, _
       ByVal WindowId As Integer, _
       ByVal Title As String) _
       Handles methodClient.ChartTitleEvent

        _log.Debug("Chart title: " & Title)

        ' Set the caption of the sensorgram.
        Me._myCycleEventArgs.ChartTitle = Title ' for IM.ChartTitleChange-event, used by UI client
        Me.runData.SetSensorgramCaption(WindowId, Title) ' for cycleItem (stored in result file)
    End Sub

    Private Sub methodClient_CleanWorkSpaceEvent(ByRef cancel As Boolean) _
       Handles methodClient.CleanWorkSpaceEvent

        _log.Debug("Clean workspace: " & cancel.ToString())

        ' Update MethodState
        InstrumentManager.Instance.State.MethodState = MethodState.RUN_APROG

        ' Activate cleanworkspace/clean to closeevent
        Dim e As New CleanWorkSpaceEventArgs
        RaiseEvent CleanWorkSpaceEvent(Me, e)
        ' The cancel value set by UI subscribers is handed back to the method server by
        ' reference.
        cancel = e.Cancel
    End Sub

    Private Sub methodClient_NewWindowEvent(ByVal cycle As Integer, ByVal windowId As Integer, ByVal title As String) Handles methodClient.NewWindowEvent
        Me.runData.AddWindow(windowId, title)

        _log.Debug("New window: " & windowId.ToString() & "-" & title)
    End Sub

    ''' <summary>
    ''' The handler only logs. refMode and cancel go back to the server as received.
    ''' </summary>
    Private Sub methodClient_QueryFlowcellEvent(ByRef refMode As String, ByRef cancel As Boolean) Handles methodClient.QueryFlowcellEvent
        _log.Debug("Query flowcell: " & refMode)

    End Sub

    ''' <summary>
    ''' Only logs. cancel goes back unchanged.
    ''' </summary>
    Private Sub methodClient_QueryRackEvent(ByVal Rack1List As String, ByVal Rack2List As String, ByVal RackSList As String, ByRef cancel As Boolean) Handles methodClient.QueryRackEvent
        _log.Debug("Query rack: " & Rack1List & "-" & Rack2List & "-" & RackSList)

    End Sub

    Private Sub methodClient_ReferenceModeEvent(ByVal setting As String) Handles methodClient.ReferenceModeEvent
        ' This needs a current cycle in runData. A reference mode event before the first cycle
        ' start has none.
        Me.runData.CurrentCycle.ReferenceSubtractionSettings = setting
        _log.Debug("Ref.mode: " & setting)

    End Sub

    Private Sub methodClient_RunStartEvent() Handles methodClient.RunStartEvent
        _log.Debug("Run start")
        ' _numberOfCycles may already have been replaced by the test's cycle count.
        RaiseEvent RunStartEvent(Me, New RunEventArgs(Me.runData.Data, _
            Me._numberOfCycles, Now))
    End Sub

    Private Sub methodClient_RefPointEvent(ByVal refPointIndex As Integer, ByVal time_ms As Integer) Handles methodClient.RefPointEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Ref.point: " & time_ms.ToString())
        End If
        Me.runData.AddReferencePoint(refPointIndex, time_ms)
    End Sub


    Private Sub methodClient_CycleEndEvent(ByVal cycle As Integer, ByVal saveFlags As Integer) Handles methodClient.CycleEndEvent
        Try
            If _log.IsDebugEnabled Then
                _log.Debug("Cycle end: " & cycle.ToString())
            End If

            ' Filtered data is flushed before the cycle is finished.
            Me.runData.FlushFilteredData()

            ' Update SensorgramState
            InstrumentManager.Instance.State.SensorgramState = SensorgramState.IDLE
            ' InvariantInfo keeps the stored temperature text independent of the user's number
            ' format.
            Me.runData.AddEvent(SharedModules.BiaEvent.EV_TEMPERATURE, "t" & InstrumentManager.Instance.InstrumentStateMonitor.ActualTemperature.ToString(Globalization.NumberFormatInfo.InvariantInfo))


            UsageLog.LogUsage("Cycles", LogClass.USAGE, LogType.TIMINGEND Or LogType.TIMINGEND_MAXTIME)
            UsageLog.LogUsage("Cycle", LogClass.USAGE, LogType.TIMINGEND Or LogType.TIMINGEND_MAXTIME _
                Or LogType.RUNPART)

            ' Remove eventhandler that route report point event into the methodserver
            RemoveHandler Me.runData.CurrentCycle.ReportPointFinished, AddressOf Me.ReportPointFinished
            RemoveHandler Me.runData.CurrentCycle.UnlockAprog, AddressOf Me.UnlockAProg

            ' Both RemoveHandler calls detach from CurrentCycle the handlers added in
            ' methodClient_CycleStartEvent. Keep them ahead of FinishCycle so they still refer
            ' to the cycle that took the AddHandler calls.
            Me.runData.FinishCycle()

            RaiseEvent CycleEndEvent(Me, New CycleEventArgs(cycle))
        Catch ex As System.Exception
            InstrumentManager.Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub methodClient_AppendLinesEvent(ByRef lines As String) Handles methodClient.AppendLinesEvent

        Dim e As New AppendLinesEventArgs(lines)
        If _log.IsDebugEnabled Then
            _log.Debug("Append lines")
        End If
        RaiseEvent AppendLinesEvent(Me, e)
        ' The AppendLinesEvent subscribers may change the lines. The result goes back to the
        ' server by reference.
        lines = e.Lines
    End Sub

    Private Sub methodClient_AlertEvent(ByVal template As String, ByRef replyButton As Integer, _
                                                ByRef gotoLableId As Integer) _
                                                Handles methodClient.AlertEvent
        Dim e As New ShowAlertEventArgs(template, replyButton, gotoLableId)
        If _log.IsDebugEnabled Then
            _log.Debug("Alert: " & template)
        End If
        RaiseEvent ShowAlertEvent(Me, e)
        ' The reply button and goto label chosen by the UI are returned to the server.
        replyButton = e.ReplyButton
        gotoLableId = e.GotoLabelId
    End Sub

    ''' <summary>
    ''' Runs a command in the context of an running method.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="commandLine"></param>
    ''' <param name="ExitAction">Terminate the method, since no response is received from
    ''' the command (in this context).</param>
    ''' <remarks></remarks>
    Private Sub methodClient_CustomCommandStartEvent(ByVal id As Integer, ByVal commandLine As String, _
                        ByRef ExitAction As Integer) _
                        Handles methodClient.CustomCommandStartEvent

        ' Custom command is started!
        CustomCommandManager.Instance.OnCustomCommandStart(id, commandLine)
        ' ExitAction is always 3, whatever the command line.
        ExitAction = 3

    End Sub

    ''' <summary>
    ''' Notifies that a custom command has finished or was aborted (could not 
    ''' be started for some reason).
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <param name="Premature"></param>
    ''' <param name="ExitCode"></param>
    ''' <remarks></remarks>
    Private Sub methodClient_CustomCommandExitEvent(ByVal Id As Integer, ByVal Premature As Boolean, _
                        ByVal ExitCode As Integer) _
                        Handles methodClient.CustomCommandExitEvent
        If _log.IsDebugEnabled Then
            _log.Debug(String.Format("CustCmd exit: id={0}, Premature={1}, ExitCode={2}", Id, Premature, ExitCode))
        End If
        ' Custom Command exit
        CustomCommandManager.Instance.OnCustomCommandExit(Id, Premature, ExitCode)
    End Sub

    Private Sub methodClient_ErrorBoxEvent(ByVal message As String, ByVal style As Integer, _
                ByRef replyButton As Integer) _
                Handles methodClient.ErrorBoxEvent
        Dim e As New ErrorBoxEventArgs(message, style, replyButton)
        If _log.IsErrorEnabled Then
            _log.Error("ErrorBox: " & message & "-" & style.ToString())
        End If
        RaiseEvent ErrorBoxEvent(Me, e)
        ' The reply chosen by the UI is returned to the server.
        replyButton = e.ReplyButton
    End Sub

    Private Sub methodClient_OS9ErrorBoxEvent(ByVal errorCode As Integer, ByRef replyButton As Integer) _
       Handles methodClient.OS9ErrorBoxEvent
        Dim e As New OS9ErrorBoxEventArgs(errorCode, replyButton)
        If _log.IsErrorEnabled Then
            _log.Error("OS9 error: " & errorCode.ToString())
        End If
        ' The run and standby state are reset before the dialog event is raised. This does not
        ' depend on the reply button the user picks.
        Me.ResetAfterInstrumentError(errorCode)
        RaiseEvent OS9ErrorBoxEvent(Me, e)
        replyButton = e.ReplyButton
    End Sub

    Private Sub methodClient_SequenceErrorBoxEvent(ByVal errorCode As Integer, ByVal errorLine As Integer, _
                ByVal report As Boolean, ByRef ReplyButtton As Integer) _
                Handles methodClient.SequenceErrorBoxEvent
        Dim e As New SequenceErrorBoxEventArgs(errorCode, errorLine, report, ReplyButtton)
        If _log.IsErrorEnabled Then
            _log.Error("Sequence error: " & errorCode.ToString() & "-" & _
                    errorLine.ToString() & "-" & report.ToString())
        End If
        ' Same reset as for OS9 errors, using the sequence error code.
        Me.ResetAfterInstrumentError(errorCode)
        RaiseEvent SequenceErrorBoxEvent(Me, e)
        ReplyButtton = e.ReplyButton
    End Sub

    Private Sub methodClient_ShowMessageEvent(ByVal template As String) Handles methodClient.ShowMessageEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Show message: " & template)
        End If
        RaiseEvent ShowMessageEvent(Me, New ShowMessageEventArgs(template))
    End Sub

    ''' <summary>
    ''' Start a windows process. Used for "edit *.spu"-commands from instrument verifier.
    ''' </summary>
    ''' <param name="commandLine"></param>
    ''' <param name="style"></param>
    ''' <param name="flags"></param>
    ''' <remarks></remarks>
    Private Sub methodClient_ExecuteEvent(ByVal commandLine As String, ByVal style As Integer, _
                                            ByVal flags As Integer) Handles methodClient.ExecuteEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Execute: " & commandLine)
        End If
        RaiseEvent ExecuteApplicationEvent(Me, New ExecuteApplicationEventArgs(commandLine, style, flags))
    End Sub

    ''' <summary>
    ''' Close system message box
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub methodClient_HideMessageEvent() Handles methodClient.HideMessageEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Hide message")
        End If
        RaiseEvent HideMessageEvent(Me, New System.EventArgs())
    End Sub

    Private Sub methodClient_PlaySoundEvent(ByVal sound As String, ByVal dwFlags As Integer) Handles methodClient.PlaySoundEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Play sound: " & sound)
        End If
        RaiseEvent PlaySoundEvent(Me, New PlaySoundEventArgs(sound, dwFlags))
    End Sub

    Private Sub methodClient_SubSequenceReadyEvent(ByVal file As String, ByVal SSErrorCode As Integer) Handles methodClient.SubSequenceReadyEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Subseq ready: " & file)
        End If
        Me._tempFiles.Remove(file)

        ' A path that is not a key yields Nothing, so the event is raised with a Nothing id.
        ' SSErrorCode is cast to SubSequenceErrorType without a range check.
        Dim id As String = DirectCast(Me._subSequenceIds(file), String)
        Me._subSequenceIds.Remove(file)

        RaiseEvent SubSequenceReadyEvent(Me, _
            New SubSequenceReadyEventArgs(id, CType(SSErrorCode, SubSequenceErrorType)))
    End Sub

    Private Sub methodClient_TraceEvent(ByVal traceString As String) _
       Handles methodClient.TraceEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Trace: " & traceString)
        End If
        Dim e As New TraceEventArgs(traceString)
        ' All trace notifications share TraceEvent. Subscribers tell them apart by the
        ' EventArgs type.
        RaiseEvent TraceEvent(Me, e)
    End Sub

    Private Sub methodClient_TraceListAddEvent(ByVal traceString As String, _
       ByVal markType As Integer _
       ) Handles methodClient.TraceListAddEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Tracelist add: " & traceString & "-" & markType.ToString)
        End If
        ' markType is cast to TraceMarkType without a range check.
        Dim e As New TraceListAddEventArgs(traceString, CType(markType, TraceMarkType))
        RaiseEvent TraceEvent(Me, e)
    End Sub

    Private Sub methodClient_TraceListClearEvent() _
       Handles methodClient.TraceListClearEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Tracelist clear")
        End If
        Dim e As New TraceListClearEventArgs
        RaiseEvent TraceEvent(Me, e)
    End Sub

    Private Sub methodClient_TraceListMarkEvent(ByVal markLine As Integer, _
       ByVal markType As Integer _
       ) Handles methodClient.TraceListMarkEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Tracelist mark: " & markLine.ToString() & "-" & markType.ToString)
        End If
        Dim e As New TraceListMarkEventArgs(markLine, CType(markType, TraceMarkType))
        RaiseEvent TraceEvent(Me, e)
    End Sub

    Private Sub methodClient_Prepare4DipEvent(ByRef dipClientId As String) _
       Handles methodClient.Prepare4DipEvent
        If _log.IsDebugEnabled Then
            ' Only logs. dipClientId goes back unchanged.
            _log.Debug("Prepare 4 dip: " & dipClientId)
        End If
    End Sub

    Private Sub methodClient_SetScaleEvent(ByVal cycle As Integer, ByVal windowId As Integer, ByVal axisId As Integer, _
                                           ByVal autoScale As Boolean, ByVal min As Double, ByVal max As Double, _
                                           ByVal autoTick As Boolean, ByVal rTick As Double, ByVal axisLabel As String) Handles methodClient.SetScaleEvent
        If _log.IsDebugEnabled Then
            _log.Debug("Set scale")
        End If
        RaiseEvent SetScaleEvent(Me, New SetScaleEventArgs(cycle, windowId, axisId, autoScale, min, max, _
                        autoTick, rTick, axisLabel))
    End Sub

#End Region

End Class
