Imports Solrato.S200.Control.InstrumentManagement.InstrumentManager.CommandUtility
Imports System.String

Imports Solrato.S200.Control.InstrumentManagement.InstrumentState
Imports Solrato.Windows.Forms.RackTray

Public Class RackControl

    ''' <summary>
    ''' Facilitates all communication with the rack
    ''' </summary>
    ''' <remarks></remarks>
    Friend WithEvents rackCommunicationLink As New BCommunicationLink

    ''' <summary>
    ''' Facilitates communication with the rack led command
    ''' </summary>
    ''' <remarks></remarks>
    Friend WithEvents rackLedCommunicationLink As New BCommunicationLink

    Private _instrumentState As InstrumentState
    Private Shared _log As log4net.ILog


    ''' <summary>
    ''' Receives exitcode from the communication thread.
    ''' </summary>
    ''' <remarks>Used as an interim to the thread safe InstrumentManger.LastExitcode</remarks>
    Private _rackBaseError As Integer

    Private _rack1 As String
    Private _rack2 As String
    Private _rackS As String


    Private Const RACK_1_COMMAND As String = "config rack_1_file"
    Private Const RACK_2_COMMAND As String = "config rack_2_file"
    Private Const RACK_S_COMMAND As String = "config rack_s_file"      ' QC WASH STATION

    Private Const RACK_1_NAME As String = "rack_1_file"
    Private Const RACK_2_NAME As String = "rack_2_file"
    Private Const RACK_S_NAME As String = "rack_s_file"      ' QC WASH STATION

    Private Const NO_RACK As String = "None"
    Private Const RACKS_INFO_FILE As String = "racktrays.ini"

    Public Sub New()
        ' The logger is shared, so every new instance assigns it again for the same type.
        _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ''' <summary>
    ''' Upload the current rack base configuration and publish racks are enabled  in the app
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UploadRackBase()

        'Set control comport
        rackCommunicationLink.ComPort = InstrumentManager.Instance.comPort
        rackCommunicationLink.CapturedStdout = ""
        rackCommunicationLink.StdoutCapture = True
        rackCommunicationLink.QueueSpawn = "config " & RACK_1_NAME & " " & RACK_2_NAME

        ' This waits with no time limit, pumping UI messages every 50 ms.
        Do Until Not rackCommunicationLink.Busy
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop

        ' Exit code 2 is accepted here as well as 0, and parsing continues. Any other code
        ' throws before the output is read.
        If rackCommunicationLink.LastExitcode() <> 0 AndAlso _
                rackCommunicationLink.LastExitcode <> 2 Then      ' rack error could be delt with by care
            Throw New InstrumentException(rackCommunicationLink.LastExitcode())
        End If

        ' grouping the result string just in case in future more rack can be added
        Dim strRack As String = rackCommunicationLink.CapturedStdout
        rackCommunicationLink.StdoutCapture = False
        rackCommunicationLink.ComPort = 0

        ' return only one Rack from the group
        Dim pos, endPos As Integer
        Dim rack1 As String
        Dim rack2 As String
        ' This expects output of the form name=value. with a dot after the value. For example
        ' "rack_1_file=abc.rack" yields "abc". A missing name gives an empty string.
        pos = strRack.IndexOf(RACK_1_NAME)
        If pos > -1 Then
            pos = strRack.IndexOf("=", pos)
            endPos = strRack.IndexOf(".", pos)
            rack1 = strRack.Substring(pos + 1, endPos - pos - 1)

        Else : rack1 = ""
        End If

        pos = strRack.IndexOf(RACK_2_NAME)
        If pos > -1 Then
            pos = strRack.IndexOf("=", pos)
            endPos = strRack.IndexOf(".", pos)
            rack2 = strRack.Substring(pos + 1, endPos - pos - 1)

        Else : rack2 = ""
        End If

        ' SetRack inserts Rack Details into the INSTRUMENT_STATE table
        With InstrumentManager.Instance.InstrumentState
            ' The normal and prerun rack bases are given the same uploaded racks.
            .RackBase.SetRack(RackBase.RackPositionId.R1, rack1)
            .RackBase.SetRack(RackBase.RackPositionId.R2, rack2)

            .RackBaseForPrerun.SetRack(RackBase.RackPositionId.R1, rack1)
            .RackBaseForPrerun.SetRack(RackBase.RackPositionId.R2, rack2)
        End With

    End Sub

    ''' <summary>
    ''' Downloads the rack configuration to the instrument
    ''' </summary>
    ''' <param name="rackBase">Configuration to download</param>
    ''' <remarks>
    '''     <para>Throws InstrumentException on instrument errors</para>
    ''' </remarks>
    Public Sub DownloadRackBase(ByVal rackBase As RackBase)

        Dim sb As New System.Text.StringBuilder
        Dim timeout As DateTime = Nothing
        Dim rack As Solrato.Windows.Forms.RackTray.Rack

        With InstrumentManager.Instance.myInstrumentConfiguration

            ' An unsupported R1 rack reports UnsupportedReagentRack and an unsupported R2 rack
            ' reports UnsupportedSampleRack. Both checks run before any port is set.
            If Not rackBase(RackBase.RackPositionId.R1).IsEmpty AndAlso Not .IsRackSupported(rackBase(RackBase.RackPositionId.R1).ShortName) Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnsupportedReagentRack)
            End If

            If Not rackBase(RackBase.RackPositionId.R2).IsEmpty AndAlso Not .IsRackSupported(rackBase(RackBase.RackPositionId.R2).ShortName) Then
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnsupportedSampleRack)
            End If

        End With

        rackCommunicationLink.ComPort = InstrumentManager.Instance.comPort


        rack = rackBase(RackBase.RackPositionId.R1)
        ' This builds one command for both positions, for example "config rack_1_file=abc.rack
        ' config rack_2_file=.rack". An empty position still sends "=.rack".
        sb.Append(RACK_1_COMMAND)
        sb.Append("=")
        If Not rack.IsEmpty Then
            sb.Append(rack.ShortName)
            UsageLog.LogUsage("Rack:" & rack.ShortName, LogClass.USAGE, LogType.COUNT)
        End If
        sb.Append(".rack")

        rack = rackBase(RackBase.RackPositionId.R2)
        sb.Append(" ")
        sb.Append(RACK_2_COMMAND)
        sb.Append("=")
        If Not rack.IsEmpty Then
            sb.Append(rack.ShortName)
            UsageLog.LogUsage("Rack:" & rack.ShortName, LogClass.USAGE, LogType.COUNT)
        End If
        sb.Append(".rack")

        timeout = Now.Add(New TimeSpan(0, 0, 30))
        ' The field is overwritten by the exit code event, so it is cleared before the new
        ' command starts.
        _rackBaseError = 0 'Reset exitcode

        rackCommunicationLink.Spawn = sb.ToString

        ' This waits at most 30 seconds and keeps the UI pumping while waiting.
        Do While (InstrumentManager.IsBusy(rackCommunicationLink) And (DateTime.Compare(timeout, Now) > 0))
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop

        rackCommunicationLink.ComPort = 0

        ' The timeout is checked before the exit code, so a command that outlives the deadline
        ' is reported as a timeout.
        If DateTime.Compare(timeout, Now) <= 0 Then
            If _log.IsErrorEnabled Then
                _log.Error("RackControl.RackBase timed out")
            End If
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.TimeoutDownloadingRackConfiguration)
        End If


        If rackCommunicationLink.LastExitcode <> 0 Then
            If _log.IsErrorEnabled Then
                _log.Error("RackControl.RackBase failed. Exitcode=" & rackCommunicationLink.LastExitcode.ToString)
            End If
            Throw New InstrumentException(rackCommunicationLink.LastExitcode)
        End If

        ' The state is only updated after the instrument accepted the configuration. Both the
        ' normal and the prerun copies get the same racks.
        With InstrumentManager.Instance.InstrumentState
            .RackBase.SetRack(RackBase.RackPositionId.R1, rackBase(RackBase.RackPositionId.R1).ShortName)
            .RackBase.SetRack(RackBase.RackPositionId.R2, rackBase(RackBase.RackPositionId.R2).ShortName)

            .RackBaseForPrerun.SetRack(RackBase.RackPositionId.R1, rackBase(RackBase.RackPositionId.R1).ShortName)
            .RackBaseForPrerun.SetRack(RackBase.RackPositionId.R2, rackBase(RackBase.RackPositionId.R2).ShortName)
        End With

    End Sub

    ''' <summary>
    ''' Inserts a rack in the front of the instrument.
    ''' </summary>
    ''' <remarks>
    '''     <para>Throws instrument exception if the rack is inserted incorrectly.</para>
    '''     <para>Updates the instrumentState so that the correct rack ID is present after inserting a rack.</para>
    ''' </remarks>
    Public Sub InsertRack(ByVal rackBase As RackBase)
        Dim bc As BCommunicationLink
        Dim instrStdo() As String = Nothing
        Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState
        Dim timeout As DateTime
        Dim i As Integer

        ' Set control comport
        rackCommunicationLink.ComPort = InstrumentManager.Instance.comPort

        state.SetRackTrayLoaded(False)
        ' Ids are cleared before talking to the instrument so that ids from an earlier insert
        ' never survive a failed one.
        state.Rack1Id = -1
        state.Rack2Id = -1
        _log.Debug("Insert rack executed")

        ' bc is only a local alias of rackCommunicationLink. Setting it to Nothing later
        ' leaves the link itself in place.
        bc = rackCommunicationLink

        bc.StdoutCapture = True
        bc.CapturedStdout = ""
        ' The tray sensor is read first so that a bad sensor state ("pE...") or an unseated
        ' rack ("pB...") stops the insert before the sequence runs.
        bc.Spawn = "devstate p"
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop While bc.Busy

        If bc.CapturedStdout Like "pE*" Then
            ' Error reading sensor state
            Throw New InstrumentException(InstrumentExceptionType.InvalidRackTraySensorState)

        ElseIf bc.CapturedStdout Like "pB*" Then
            ' Sensor state indicates that the rack is not seated correctly
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.RackNotInPosition)

        End If

        bc.CapturedStdout = ""
        bc.QueueSpawn = "sequence -q InsRck.seq"

        ' Asks for Rack
        Dim ts As TimeSpan = New TimeSpan(0, 3, 0) ' 3 minutes
        ' The insert sequence may wait for the user, so it gets 3 minutes.
        timeout = Now.Add(ts)
        'Wait for answer
        While InstrumentManager.IsBusy(rackCommunicationLink) And (DateTime.Compare(timeout, Now) > 0)
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While

        'Read data at standard output
        Dim exec As Boolean = False
        ' On abort or lost connection nothing is thrown. The tray stays marked unloaded with
        ' both ids at -1, and any non-empty rack in the expected setup then fails the match
        ' below with WrongRackInserted.
        If InstrumentManager.Instance.Aborted Or bc.ConnectionState <> BCommunicationLinkConnectionState.Connected Then
            _log.Error("Connection lost or command aborted")
        Else
            'errors
            If bc.LastExitcode <> 0 Then
                _log.Error("Insert rack error=" & bc.LastExitcode)
                Throw New InstrumentException(bc.LastExitcode)
            End If
            ' The exit code is checked before the timeout, so an instrument error is reported
            ' even when the wait also ran out.
            If DateTime.Compare(timeout, Now) <= 0 Then
                ' if timout exceeds
                _log.Error("RackControl.InsertRack - Timeout")
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.InsertRackTimeout)
            End If
            ' Output is split on line feed only, one key per line.
            instrStdo = bc.CapturedStdout.Split(Chr(10))
            exec = True

        End If
        bc = Nothing
        UsageLog.LogUsage("InsertRack", LogClass.USAGE, LogType.COUNT)

        If exec Then
            For i = LBound(instrStdo) To UBound(instrStdo)
                ' Matching is case-insensitive on the first three characters, and the value
                ' starts at character 4. For example "r1=12" gives 12. A non-numeric value
                ' makes CType throw InvalidCastException.
                Select Case UCase(Left(instrStdo(i), 3))
                    Case "R1="
                        state.Rack1Id = CType(Mid(instrStdo(i), 4), Integer)
                        _log.Debug("Rack1=" & state.Rack1Id.ToString)
                    Case "R2="
                        state.Rack2Id = CType(Mid(instrStdo(i), 4), Integer)
                        _log.Debug("Rack2=" & state.Rack2Id.ToString)
                End Select
            Next
            ' The -1 set before the sequence acts as the "not read" marker, so a missing R1=
            ' or R2= line ends here with FailedToReadRackId. If both are missing, rack 1 is
            ' reported.
            If state.Rack1Id = -1 OrElse state.Rack2Id = -1 Then
                ' we have to check the reading 
                ' And throw error
                Dim whichRack As String

                If state.Rack1Id = -1 Then
                    whichRack = "1"

                Else : whichRack = "2"
                End If
                _log.Error("POS v did not return rack id for Rack=" & whichRack)
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToReadRackId)

            End If

            ' A read id of 31 is stored as 0, so later comparisons against IdNumber see 0 for
            ' that position.
            If state.Rack1Id = 31 Then
                state.Rack1Id = 0
            End If

            If state.Rack2Id = 31 Then
                state.Rack2Id = 0
            End If
            state.SetRackTrayLoaded(True)

        End If

        ' Throw if the rack inserted does not match the expected.
        If Not rackBase Is Nothing Then

            ' When the R1 rack type is unknown, the R1 rack's id is compared with the id read
            ' for rack 2, R2 is not checked, and the configuration is not downloaded.
            If rackBase((RackBase.RackPositionId.R1)).RackType = RackType.Unknown Then
                ' Only the id read for rack 2 is checked
                If Not rackBase(RackBase.RackPositionId.R1).IsEmpty() AndAlso _
                    rackBase(RackBase.RackPositionId.R1).IdNumber <> state.Rack2Id Then

                    Throw New InstrumentManagerException(InstrumentManagerExceptionType.WrongRackInserted)
                End If

            Else
                ' check R2 and R1 for id 
                If Not rackBase(RackBase.RackPositionId.R2).IsEmpty AndAlso _
                    rackBase(RackBase.RackPositionId.R2).IdNumber <> state.Rack2Id Then

                    Throw New InstrumentManagerException(InstrumentManagerExceptionType.WrongRackInserted)

                ElseIf Not rackBase(RackBase.RackPositionId.R1).IsEmpty AndAlso _
                   rackBase(RackBase.RackPositionId.R1).IdNumber <> state.Rack1Id Then

                    Throw New InstrumentManagerException(InstrumentManagerExceptionType.WrongRackInserted)
                End If
                ' The configuration is sent only after both ids match, and only on this
                ' branch.
                DownloadRackBase(rackBase)

            End If
        End If


        ' Reset the comPort to 0
        rackCommunicationLink.ComPort = 0

    End Sub

    ''' <summary>
    ''' Executes the eject rack command
    ''' </summary>
    ''' <remarks>Requires that an aborter is set</remarks>
    Public Sub EjectRack()
        If _log.IsDebugEnabled Then _log.Debug("Eject rack command executed")
        rackCommunicationLink.ComPort = InstrumentManager.Instance.comPort

        'Ask for rack eject
        rackCommunicationLink.QueueSpawn = "sequence -q EjectRck.seq"

        'Wait for answer
        Dim ts As TimeSpan = New TimeSpan(0, 5, 0) '5 minutes
        Dim timeout As DateTime = Now.Add(ts)
        ' The loop ends on abort, on completion or after 5 minutes.
        Do While Not (InstrumentManager.Instance.Aborted) And (rackCommunicationLink.Busy) And (DateTime.Compare(Now, timeout) < 0)
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop

        ' On abort nothing is logged as usage and nothing is thrown.
        If InstrumentManager.Instance.Aborted = False Then
            UsageLog.LogUsage("EjectRack", LogClass.USAGE, LogType.COUNT)
            'errors
            If rackCommunicationLink.Busy Then
                _log.Error("Failed to eject rack")
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToEjectRack)
            End If

            If rackCommunicationLink.LastExitcode <> 0 Then
                _log.Error("Instrument error while ejecting rack")
                Throw New InstrumentException(rackCommunicationLink.LastExitcode)
            End If
            rackCommunicationLink.ComPort = 0
        End If
    End Sub

    ''' <summary>
    ''' Checks that the given rack configuration match the one currently in the instrument.
    ''' </summary>
    ''' <param name="rackBase">The rackBase configuration to check</param>
    ''' <returns>True if the configuration match, otherwise false</returns>
    ''' <remarks>Remember to update instrumentStated by calling UpdateInstrumentState before you run this function</remarks>
    Public Function CheckRackBase(ByVal rackBase As RackBase) As Boolean
        ' Two empty positions always match, even when no tray is loaded.
        If rackBase(RackBase.RackPositionId.R1).IsEmpty AndAlso rackBase(RackBase.RackPositionId.R2).IsEmpty Then
            Return True
        End If

        Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState

        ' Ids are only meaningful after a completed insert, so an unloaded tray never matches
        ' a non-empty setup.
        If Not state.RackTrayLoaded Then
            Return False
        End If

        ' This is the same rule as in InsertRack: an unknown R1 type means the R1 id must
        ' match the id read for rack 2.
        If rackBase(RackBase.RackPositionId.R1).RackType = RackType.Unknown Then
            If rackBase(RackBase.RackPositionId.R1).IsEmpty OrElse _
               rackBase(RackBase.RackPositionId.R1).IdNumber = state.Rack2Id Then
                ' ok.
            Else
                Return False
            End If
        Else
            If Not rackBase(RackBase.RackPositionId.R1).IsEmpty AndAlso _
                       rackBase(RackBase.RackPositionId.R1).IdNumber <> state.Rack1Id Then

                Return False

            ElseIf Not rackBase(RackBase.RackPositionId.R2).IsEmpty AndAlso _
                rackBase(RackBase.RackPositionId.R2).IdNumber <> state.Rack2Id Then

                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Sets the illumination percent that internally is represented by two values
    ''' </summary>
    ''' <param name="percent">The illumination percent</param>
    ''' <remarks></remarks>
    Friend Sub SetRackIlluminationIntensity(ByVal percent As Integer)
        Dim command As String

        ' Set comHandler port
        rackLedCommunicationLink.ComPort = InstrumentManager.Instance.comPort


        ' Each band of 10 percent maps to a two-digit code. For example 55 gives "22".
        ' Anything below 10, including negatives, gives "00", and 90 or more gives "44".
        Select Case percent
            Case 10 To 19
                command = "01"
            Case 20 To 29
                command = "10"
            Case 30 To 39
                command = "11"
            Case 40 To 49
                command = "21"
            Case 50 To 59
                command = "22"
            Case 60 To 69
                command = "32"
            Case 70 To 79
                command = "33"
            Case 80 To 89
                command = "43"
            Case Is < 10
                command = "00"
            Case Else
                command = "44"
        End Select

        rackLedCommunicationLink.Spawn = "blulg " & command

        ' Reset comPort to 0
        rackLedCommunicationLink.ComPort = 0

    End Sub

    ''' <summary>
    ''' Eventhandler handling the exitcode coming from the communication thread.
    ''' The exitcode is used to determine if the Rackbase commands completes succesfully
    ''' </summary>
    ''' <param name="Exitcode">Integer representing the exitcode.</param>
    ''' <remarks></remarks>
    Private Sub rackCommunicationLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles rackCommunicationLink.ExitcodeEvent
        'Just relay the exitcode.  If change to 2=Realign Done, then RackControl.RackBase and RackControl.UploadRackBase should
        'handle normal occurence of exitcode 2 as success, but not User initiated abort with exit code 2
        _rackBaseError = Exitcode
    End Sub
End Class
