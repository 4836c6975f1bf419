' Parses an instrument method text into a run list of cycles and commands, and estimates how much
' time, buffer, S3 reagent and water the run will use. The public ParseMethod first lets
' InstrumentManager adjust the text and resets every total. The private ParseMethod then gathers
' the DEFINE APROG and DEFINE SPROG blocks into a table keyed by name and hands the MAIN section
' to ParseMain. ParseMain walks MAIN line by line: APROG and SPROG calls become Cycle items built
' from that table, other lines become MethodCommand items, and each item's estimates are added to
' instance totals that the properties expose. An evaluator held by the instance carries the
' current FLOW value from each cycle to later commands, and a LOOP line abandons the estimates.
' Until ParseMethod runs, the totals are zero and the run list is empty.
Imports Solrato.LogManagement
Imports System.Reflection
Imports System.Windows.Forms

Namespace MethodParsing

    ''' <summary>
    ''' Represents a method parser.
    ''' </summary>
    Public Class MethodParser

        Implements IDisposable

        ''' <summary>
        ''' The loggers are Shared fields, so every new instance fetches them again. The A to D keys
        ''' are added here because ParseMain and GetAdjustedBufferConsumption index the dictionary
        ''' by those keys, and using += on a key that is not present throws.
        ''' </summary>
        Public Sub New()

            _log = Solrato.LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            _debugInfolog = Solrato.LogManagement.LogManager.GetLogger("DebugInformationLogFileAppender")

            _runList = New ArrayList()
            _aprogList = New Hashtable()

            _bufferConsumption = New Dictionary(Of String, Integer)()
            _bufferConsumption.Add("A", 0)
            _bufferConsumption.Add("B", 0)
            _bufferConsumption.Add("C", 0)
            _bufferConsumption.Add("D", 0)
        End Sub

#Region "Public Properties"

#Region "Public Properties"

#Region "Public Properties"

        ''' <summary>
        ''' Sums only the buffer volume counted while BUFFERSELECT mode was active, then scales it
        ''' by four. For example, an accumulated 250 is returned as 1000.
        ''' </summary>
        Public ReadOnly Property ImmobilizationBufferConsumption() As Integer
            Get
                Return _immobilizationBufferConsumption * 4 ' uL buffer/s3 is consumed by each needle
            End Get
        End Property

        ''' <summary>
        ''' Returns the list of all run items that make up the run
        ''' </summary>
        Public ReadOnly Property RunList() As ArrayList
            Get
                ' Returns the live list rather than a copy. Each ParseMethod call clears and
                ' refills it with Cycle and MethodCommand items in the order they appear in MAIN.
                Return _runList
            End Get
        End Property

        ''' <summary>
        ''' Returns s3 consumption.
        ''' </summary>
        Public ReadOnly Property S3Consumption() As Integer

            Get
                ' Sum of the S3 volumes reported for every counted MAIN line during the last
                ' parse.
                Return _s3Consumption
            End Get

        End Property

        ''' <summary>
        ''' Returns water consumption.
        ''' </summary>
        Public ReadOnly Property WaterConsumption() As Integer

            Get
                ' Sum of the water volumes reported for every counted MAIN line during the last
                ' parse.
                Return _waterConsumption
            End Get

        End Property

        ''' <summary>
        ''' Returns the buffer consumption.
        ''' </summary>
        Public ReadOnly Property BufferConsumption() As Dictionary(Of String, Integer)

            Get
                ' Returns the live dictionary. After a LOOP line this field is replaced by a new
                ' zeroed dictionary, so a reference obtained earlier keeps the values it had
                ' before the parse was abandoned.
                Return _bufferConsumption
            End Get

        End Property

        ''' <summary>
        ''' Returns the time consumption.
        ''' </summary>
        Public ReadOnly Property TimeConsumption() As Integer
            Get
                ' Sum of the run times of all counted MAIN lines, both cycles and generic
                ' commands. At most one CUSTCMD_Wait4Temp per parse is excluded, as ParseMain
                ' describes.
                Return _timeConsumption
            End Get
        End Property

        ''' <summary>
        ''' Returns the run time of the longest cycle.
        ''' </summary>
        Public ReadOnly Property MaxEstimatedSensorgramRunTime() As Integer
            Get
                ' Only APROG cycles update this maximum. SPROG items and generic commands add to
                ' TimeConsumption but never raise it.
                Return _maxEstimatedSensorgramRunTime
            End Get
        End Property

#End Region

#End Region

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Adjusts the buffer consumption to amount in uL and add a safe margin of x%+50000
        ''' </summary>
        ''' <returns>A dictionary containing bufferId as key and adjusted volume as value.</returns>
        Public Function GetAdjustedBufferConsumption() As Dictionary(Of String, Integer)
            ' A separate dictionary is built so the raw totals in _bufferConsumption stay
            ' unchanged. A buffer with no consumption is left at 0 rather than receiving the
            ' margin.
            Dim adjustedBufferConsumption As New Dictionary(Of String, Integer)
            adjustedBufferConsumption.Add("A", 0)
            adjustedBufferConsumption.Add("B", 0)
            adjustedBufferConsumption.Add("C", 0)
            adjustedBufferConsumption.Add("D", 0)
            For Each bufferId As String In _bufferConsumption.Keys
                If _bufferConsumption(bufferId) > 0 Then
                    ' Adds 50000, divides by 100000, rounds up and multiplies by 100. For example,
                    ' 120000 gives 170000 / 100000 = 1.7, which rounds up to 2 and becomes 200. A
                    ' raw value of 30000 gives 0.8, which rounds up to 1 and becomes 100.
                    Dim buffConsDouble As Double = (_bufferConsumption(bufferId) + 50000) / 100000.0
                    adjustedBufferConsumption(bufferId) = CInt(System.Math.Ceiling(buffConsDouble) * 100.0)
                End If
            Next
            Return adjustedBufferConsumption
        End Function

        ''' <summary>
        ''' Only the text that AdjustMethod writes into modifiedMethod is parsed; the argument
        ''' itself is never read again here. Calling this after Dispose throws before parsing
        ''' starts, because the lists it clears are Nothing by then.
        ''' </summary>
        Public Sub ParseMethod(ByVal method As String)

            Dim modifiedMethod As String = ""
            InstrumentManager.Instance.AdjustMethod(method, True, modifiedMethod)

            _method = modifiedMethod
            ' _methodStats is Shared, so each parse replaces the collection for every instance.
            _methodStats = New Solrato.Collections.SortedCollection

            _mainEvaluator = New Solrato.Math.ExpressionEvaluator.ExpressionEvaluator()

            ' The loggers are Shared and Dispose on any instance sets them to Nothing, so they are
            ' fetched again here before they are used.
            If _log Is Nothing Then
                _log = Solrato.LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            End If
            If _debugInfolog Is Nothing Then
                _debugInfolog = Solrato.LogManagement.LogManager.GetLogger("DebugInformationLogFileAppender")
            End If

            ' Resetting all totals lets the same instance parse several methods without adding one
            ' method's totals to another's. MDLConstants._globalUsedBuffer is not reset, so a
            ' buffer chosen by an earlier parse still applies until a BUFFER command changes it.
            _aprogList.Clear()
            _runList.Clear()
            _timeConsumption = 0
            _maxEstimatedSensorgramRunTime = 0
            _s3Consumption = 0
            _waterConsumption = 0
            _immobilizationBufferConsumption = 0
            _bufferConsumption("A") = 0
            _bufferConsumption("B") = 0
            _bufferConsumption("C") = 0
            _bufferConsumption("D") = 0

            Try

                ' Any failure is wrapped as FailedToParseMethod, with the original exception as
                ' its inner exception. This includes MethodParserExceptions rethrown by the
                ' private overload.
                Me.ParseMethod()

            Catch exception As Exception

                Throw New MethodParserException(MethodParserExceptionType.FailedToParseMethod, exception)

            End Try

        End Sub

        Public Shared Sub UppdateMethodStatistics(ByVal command As String)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Raises ParseStarted and, once the MAIN section is reached, ParseFinished. A failure
        ''' while scanning definitions or locating MAIN escapes before the Try, so no ParseFinished
        ''' follows in that case.
        ''' </summary>
        Private Sub ParseMethod()

            ' Raise a notification event that parsing has started
            RaiseEvent ParseStarted(Me, New EventArgs())

            ' Line endings are reduced to a single LF so the searches for LF, END, LF and LF,
            ' MAIN, LF match whatever line endings the text used.
            _method = _method.Replace(vbCrLf, vbLf)
            _method = _method.Replace(vbCr, vbLf)
            ' Searches run on an upper-case copy to ignore case. Positions found there are applied
            ' to _method, since upper-casing keeps each character at the same index.
            Dim upperCaseMethod As String = _method.ToUpper()
            ' Scan for any APROGS an add to AProg list
            Dim aprogStartPosition As Integer = upperCaseMethod.IndexOf("DEFINE APROG")
            ' Each block runs from its DEFINE APROG keyword to the next line that holds only END.
            ' If no such line is found, the end position is -1, the computed length becomes
            ' negative and Substring throws.
            While aprogStartPosition > -1
                ' Find the matching END
                Dim aprogEndPosition As Integer = upperCaseMethod.IndexOf(vbLf + "END" + vbLf, aprogStartPosition)
                ' The length adds 1 for the LF before END and 3 for END itself. If DEFINE starts
                ' at 0 and that LF is at 40, the block is characters 0 to 43 and ends with END,
                ' without the trailing LF.
                Dim text As String = _method.Substring(aprogStartPosition, (aprogEndPosition + "END".Length + 1) - aprogStartPosition)
                ' Create the AProg instance
                Dim currentAprog As New Aprog(text)
                ' Add it to the list.
                _aprogList.Add(currentAprog.Name, currentAprog)

                ' Find the next.
                aprogStartPosition = upperCaseMethod.IndexOf("DEFINE APROG", aprogEndPosition)
            End While

            ' Scan for any SPROGS and add to APRog list
            Dim sprogStartPosition As Integer = upperCaseMethod.IndexOf("DEFINE SPROG")
            ' SPROG definitions go into the same table as APROG definitions, so names must be
            ' unique across both kinds.
            While sprogStartPosition > -1
                ' Find the matching END
                Dim sprogEndPosition As Integer = upperCaseMethod.IndexOf(vbLf + "END" + vbLf, sprogStartPosition)
                Dim text As String = _method.Substring(sprogStartPosition, (sprogEndPosition + "END".Length + 1) - sprogStartPosition)
                ' Create the AProg instance
                Dim currentAprog As New Aprog(text)
                ' Add it to the list.
                _aprogList.Add(currentAprog.Name, currentAprog)

                ' Find the next.
                sprogStartPosition = upperCaseMethod.IndexOf("DEFINE SPROG", sprogEndPosition)
            End While

            ' Ok, it's time to analyze the main section. First find it:
            Dim mainStartIndex As Integer = upperCaseMethod.IndexOf(vbLf + "MAIN" + vbLf)
            ' The LF-wrapped form is tried first. The bare form handles a MAIN that starts at the
            ' very beginning of the text with no LF before it.
            If mainStartIndex = -1 Then
                mainStartIndex = upperCaseMethod.IndexOf("MAIN" + vbLf)
            End If
            ' If MAIN was not found at all, mainStartIndex is -1 and this IndexOf throws. That
            ' happens outside the Try, so the failure reaches the public ParseMethod directly.
            Dim mainEndIndex As Integer = upperCaseMethod.IndexOf(vbLf + "END" + vbLf, mainStartIndex)

            ' There might not be a trailing vbLf
            If mainEndIndex = -1 Then
                ' LastIndexOf finds the final END when the text stops right after it. The
                ' substring below then ends exactly at the end of the text.
                mainEndIndex = upperCaseMethod.LastIndexOf(vbLf + "END")
            End If

            ' When the LF-wrapped form matched, the section begins with that LF. This gives an
            ' empty first line, which ParseMain skips.
            _methodMainSection = _method.Substring(mainStartIndex, (mainEndIndex + "END".Length + 1) - mainStartIndex)
            Try
                Me.ParseMain(_methodMainSection)
            Catch ex As MethodParserException
                ' Only the totals are reset below. Items already added to the run list before the
                ' LOOP line stay there, and parsing of MAIN stops at that line.
                If ex.Type = MethodParserExceptionType.LoopFoundInMethod Then
                    MessageBox.Show("The LOOP command is not implemented for time and buffer consumption calculations. " & Microsoft.VisualBasic.vbLf & "Estimated Time and Buffer consumption will not be calculated for this method. " & Microsoft.VisualBasic.vbLf & Microsoft.VisualBasic.vbLf & "This will, however, not affect the method. It will run as expected.", "Time and Buffer consumption", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    _timeConsumption = 0
                    _maxEstimatedSensorgramRunTime = 0
                    _s3Consumption = 0
                    _waterConsumption = 0
                    _immobilizationBufferConsumption = 0

                    ' A new dictionary is created, with the same four keys, instead of zeroing the
                    ' existing one.
                    _bufferConsumption = New Dictionary(Of String, Integer)
                    _bufferConsumption.Add("A", 0)
                    _bufferConsumption.Add("B", 0)
                    _bufferConsumption.Add("C", 0)
                    _bufferConsumption.Add("D", 0)
                Else
                    ' An exception thrown from a Catch block is not caught by the sibling Catch
                    ' below. Other MethodParserException types therefore keep their own type here.
                    Throw
                End If
            Catch exception As Exception

                ' Exceptions of any other type are wrapped as FailedToParseMain.
                Throw New MethodParserException(MethodParserExceptionType.FailedToParseMain, exception)

            Finally
                ' Raise a notification event that parsing has finished
                RaiseEvent ParseFinished(Me, New EventArgs())

            End Try

        End Sub

        ''' <summary>
        ''' The locals sensorgramRunTime, s3Volume, water and bufferVolume persist across lines and
        ''' are added to the instance totals once per counted line. The values left in them by the
        ''' last CalculateTimeBuffer call are the ones that are added.
        ''' </summary>
        Private Sub ParseMain(ByVal main As String)

            Dim lines() As String
            Dim line As String = ""

            Dim aprogName As String = ""
            Dim aprogParameters As ArrayList
            Dim currentRunItem As Cycle
            Dim identicalCycle As Cycle = Nothing
            Dim runningIndex As Integer

            Dim currentMethodCommand As MethodCommand = Nothing

            Dim bufferVolume As Integer
            Dim sensorgramRunTime As Integer
            Dim s3Volume As Integer
            Dim water As Integer
            ' Holds one cycle's buffer use per buffer key. Its contents after CalculateTimeBuffer
            ' are added to the A to D totals.
            Dim buffCons As New Dictionary(Of String, Integer)
            Dim useSensorgramRunTime As Boolean = False

            Dim consumptionCommand As New ConsumptionDebugger.Command("", Nothing)

            buffCons.Add("A", 0)
            buffCons.Add("B", 0)
            buffCons.Add("C", 0)
            buffCons.Add("D", 0)

            ' Replace vbCrLf:s with vbLf
            main = main.Replace(vbCrLf, vbLf)
            ' Replace vbCr:s with vbLf
            main = main.Replace(vbCr, vbLf)

            runningIndex = 0

            ' FLOW starts at 0 and is updated to each cycle's last flow rate. Generic commands
            ' that follow are evaluated with the flow left by the most recent cycle.
            _mainEvaluator.SetVariableValue("FLOW", 0.0)
            If _log.IsDebugEnabled Then
                _log.Debug("------------------------------------")
                _log.Debug("************************************")
                _log.Debug("Parsing MAIN" + Microsoft.VisualBasic.vbLf + main)
            End If
            If _log.IsDebugEnabled Then
                _log.Debug("MAIN flow rate:0")
            End If

            ' The debugger is only filled while debug logging is on. It is cleared here and again
            ' after the totals are written, so each parse logs only its own lines.
            If _debugInfolog.IsDebugEnabled Then
                ConsumptionDebugger.Instance.Clear()
            End If

            'Scan for buffer immobilization
            Dim bufferImmobilization As Boolean
            ' Starts False, so buffer volumes count towards the A to D buffers until a
            ' BUFFERSELECT command appears.
            Dim ix As Integer
            ' MAIN is split on LF only. The ix index is also moved forward inside the loop when
            ' continuation lines are consumed.
            lines = main.Split(CChar(vbLf))
            For ix = 0 To lines.Length - 1
                line = lines(ix)

                ' Trim white space.
                line = line.Trim()

                ' Only look at lines with a length of more than 0 characters
                ' and that doesn't start with "!" (comment)
                If line.Length > 0 AndAlso Not line.StartsWith("!") Then

                    ' Check if this line continues on the next real line.
                    While ((ix + 1 <= lines.Length - 1)) AndAlso (lines(ix + 1).TrimStart(New Char(-1) {}).StartsWith("..."))
                        ' A following line that begins with "..." is appended without its three
                        ' dots and without its leading whitespace. For example, the line APROG "C"
                        ' 1 followed by the line "... 2" becomes APROG "C" 1 2.
                        line = (line & lines(ix + 1).TrimStart(New Char(-1) {}).Substring(3))
                        ix = (ix + 1)
                    End While
                    ' The LOOP command is not implemented for time consumption or buffer consumption calculations.
                    ' The estimated run time will not be shown and the time goal will have to be met within 5-20%
                    If line.ToUpper.StartsWith("LOOP") Then
                        ' Checked after continuations are joined. Any line starting with LOOP, in
                        ' any case, stops the estimate.
                        Throw New MethodParserException(MethodParserExceptionType.LoopFoundInMethod)
                    End If
                    If _debugInfolog.IsDebugEnabled Then
                        ' A new debug record is created per line only when debug logging is on.
                        ' Otherwise the empty record created at the start is never used.
                        consumptionCommand = New ConsumptionDebugger.Command(line, "Main")
                    End If

                    ' Check if this a command used by cycles and sensorgrams or if it's a
                    ' generic method command. 
                    If line.ToUpper.StartsWith("APROG") Then
                        ' This is a cycle
                        runningIndex += 1
                        ' runningIndex counts only APROG and SPROG lines, starting at 1, and is
                        ' passed both to listeners and to the new Cycle.
                        RaiseEvent CalculatingConsumption(Me, New MethodParsingEventArgs(runningIndex))


                        ' Fetch the AProg name and eventual AProg parameters
                        ' AProg name is always enclosed in double quotes. AProg parameter strings are enclosed
                        ' in single quotes. Any parameter that is of type integer may or may not be enclosed
                        ' with quotes.
                        aprogParameters = New ArrayList()
                        ' Fills aprogName and aprogParameters. The lookup below uses aprogName as
                        ' an exact Hashtable key.
                        Me.ParseAProgCall(line, aprogName, aprogParameters)

                        ' Hashtable returns Nothing for a missing key, and that case is reported
                        ' as UnknownAProg with the name attached.
                        Dim currentAprog As Aprog = CType(_aprogList(aprogName), Aprog)
                        If currentAprog Is Nothing Then

                            Throw New MethodParserException(MethodParserExceptionType.UnknownAProg, New String() {aprogName})

                        End If


                        ' Create cycle instance from the template in Aprog and this method.
                        currentRunItem = New Cycle(line, runningIndex, currentAprog, aprogParameters)

                        ' The cycle is added to the list before its consumption is calculated.
                        ' Later SPROG lines can then find it through FindIdenticalCycle.
                        _runList.Add(currentRunItem)

                        ' Calculate the time and buffer consumption for this Cycle
                        currentRunItem.CalculateTimeBuffer(buffCons, sensorgramRunTime, s3Volume, water)

                        ' Calculate the Buffer consumption for this AProg
                        If _maxEstimatedSensorgramRunTime < sensorgramRunTime Then
                            ' Keeps the longest single APROG cycle run time seen in MAIN.
                            _maxEstimatedSensorgramRunTime = sensorgramRunTime
                        End If
                        ' Adds this cycle's buffer use to the running totals, key by key.
                        _bufferConsumption("A") += buffCons("A")
                        _bufferConsumption("B") += buffCons("B")
                        _bufferConsumption("C") += buffCons("C")
                        _bufferConsumption("D") += buffCons("D")

                        If _debugInfolog.IsDebugEnabled Then
                            If buffCons("A") > 0 Then consumptionCommand.AddConsumption("Buffer A", buffCons("A"))
                            If buffCons("B") > 0 Then consumptionCommand.AddConsumption("Buffer B", buffCons("B"))
                            If buffCons("C") > 0 Then consumptionCommand.AddConsumption("Buffer C", buffCons("C"))
                            If buffCons("D") > 0 Then consumptionCommand.AddConsumption("Buffer D", buffCons("D"))

                        End If

                        ' Update evaluator values
                        _mainEvaluator.SetVariableValue("FLOW", CDbl(currentRunItem.LastFlowRate))
                        If _log.IsDebugEnabled Then
                            _log.Debug("MAIN flow rate:" & currentRunItem.LastFlowRate.ToString())
                        End If

                    ElseIf line.ToUpper.StartsWith("SPROG") Then
                        ' This is a sensorgram
                        runningIndex += 1
                        RaiseEvent CalculatingConsumption(Me, New MethodParsingEventArgs(runningIndex))


                        ' Fetch the AProg name and eventual AProg parameters
                        ' AProg name is always enclosed in double quotes. AProg parameter strings are enclosed
                        ' in single quotes. Any parameter that is of type integer may or may not be enclosed
                        ' with quotes.
                        aprogParameters = New ArrayList()
                        Me.ParseAProgCall(line, aprogName, aprogParameters)

                        Dim currentAprog As Aprog = CType(_aprogList(aprogName), Aprog)
                        If currentAprog Is Nothing Then

                            Throw New MethodParserException(MethodParserExceptionType.UnknownAProg, New String() {aprogName})

                        End If

                        ' Check if has already run an identical cycle or sensorgram.
                        If FindIdenticalCycle(currentAprog, aprogParameters, identicalCycle) Then
                            ' An SPROG call whose program and parameters match an earlier cycle is
                            ' cloned from that cycle instead of being built from its template.
                            currentRunItem = identicalCycle.Clone(line, runningIndex, aprogParameters)
                        Else
                            ' Create cycle instance from the template in Aprog and this method.
                            currentRunItem = New Cycle(line, runningIndex, currentAprog, aprogParameters)
                        End If

                        ' Unlike the APROG branch, this branch does not update
                        ' MaxEstimatedSensorgramRunTime.
                        _runList.Add(currentRunItem)

                        ' Calculate the time and buffer consumption for this Cycle
                        currentRunItem.CalculateTimeBuffer(buffCons, sensorgramRunTime, s3Volume, water)

                        ' Calculate the Buffer consumption for this AProg
                        _bufferConsumption("A") += buffCons("A")
                        _bufferConsumption("B") += buffCons("B")
                        _bufferConsumption("C") += buffCons("C")
                        _bufferConsumption("D") += buffCons("D")

                        If _debugInfolog.IsDebugEnabled Then
                            If buffCons("A") > 0 Then consumptionCommand.AddConsumption("Buffer A", buffCons("A"))
                            If buffCons("B") > 0 Then consumptionCommand.AddConsumption("Buffer B", buffCons("B"))
                            If buffCons("C") > 0 Then consumptionCommand.AddConsumption("Buffer C", buffCons("C"))
                            If buffCons("D") > 0 Then consumptionCommand.AddConsumption("Buffer D", buffCons("D"))

                        End If

                        ' Update evaluator values
                        _mainEvaluator.SetVariableValue("FLOW", CDbl(currentRunItem.LastFlowRate))
                        If _log.IsDebugEnabled Then
                            _log.Debug("MAIN flow rate:" & currentRunItem.LastFlowRate.ToString())
                        End If

                    Else
                        If line.ToUpper.StartsWith("CUSTCMD") Then
                            ' Joins the first two tokens with an underscore, so the command name
                            ' includes the custom command. For example, CUSTCMD Wait4Temp 37
                            ' becomes CUSTCMD_Wait4Temp 37. Repeated spaces between the remaining
                            ' tokens collapse to one.
                            Dim tokens() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            If tokens.Length >= 2 Then
                                line = tokens(0) + "_" + tokens(1)
                                For i As Integer = 2 To tokens.Length - 1
                                    line = line & " " & tokens(i)
                                Next
                            End If
                        End If
                        ' This could be any method command or the cycle variable assignments,
                        ' or END_LOOP.
                        currentMethodCommand = New MethodCommand(0, line)
                        ' Generic commands get index 0. Only cycles receive a running index.
                        _runList.Add(currentMethodCommand)

                        UppdateMethodStatistics(currentMethodCommand.CommandName)

                        If currentMethodCommand.CommandName.Equals("BUFFER") Then
                            ' The first parameter of a BUFFER command selects which key receives
                            ' later buffer volumes. A name other than A, B, C or D makes the +=
                            ' lookup below throw.
                            MDLConstants._globalUsedBuffer = currentMethodCommand.GetParameterName(0)
                        End If
                        ' Uses _mainEvaluator so that expressions in the command see the current
                        ' FLOW value.
                        currentMethodCommand.CalculateTimeBuffer(bufferVolume, sensorgramRunTime, s3Volume, water, _mainEvaluator)

                        ' useSensorgramRunTime is never reset, so only the first CUSTCMD_Wait4Temp
                        ' in MAIN is excluded from the totals. Any later one is counted normally.
                        If String.Compare(currentMethodCommand.CommandName, "CUSTCMD_Wait4Temp", True) = 0 AndAlso useSensorgramRunTime = False Then
                            ' Custom command monitoring temperature. This command has no way of knowing how long time
                            ' it might take to reach target temperature so we dont count it.
                            bufferVolume = 0
                            sensorgramRunTime = 0
                            s3Volume = 0
                            water = 0
                            useSensorgramRunTime = True
                        End If

                        ' Matches any command name whose first seven characters are standby,
                        ' ignoring case. Its buffer volume is dropped, but its time, S3 and water
                        ' still count.
                        If String.Compare(currentMethodCommand.CommandName, 0, "standby", 0, 7, True) = 0 Then
                            bufferVolume = 0
                        End If

                        ' These two commands switch whether later buffer volumes count as
                        ' immobilization buffer or as A to D buffer.
                        If currentMethodCommand.CommandName.Equals(_BUFFER_IMMOBILIZATION_MODE) Then
                            bufferImmobilization = True
                        ElseIf currentMethodCommand.CommandName.Equals(_BUFFER_1_4_MODE) Then
                            bufferImmobilization = False
                        End If

                        If bufferImmobilization = True Then
                            _immobilizationBufferConsumption += bufferVolume
                        Else
                            ' With no BUFFER command seen in this or an earlier parse, buffer use
                            ' is charged to A.
                            If MDLConstants._globalUsedBuffer Is Nothing Then
                                _bufferConsumption("A") += bufferVolume
                            Else
                                _bufferConsumption(MDLConstants._globalUsedBuffer) += bufferVolume
                            End If
                        End If

                    End If

                    ' Calculate the time consumption for this AProg
                    _timeConsumption += sensorgramRunTime
                    ' Adds the line's time, S3 and water for cycles and generic commands alike.
                    ' Skipped lines (empty, comment or LOOP) never reach this point.
                    _s3Consumption += s3Volume
                    _waterConsumption += water
                    If _debugInfolog.IsDebugEnabled Then
                        If sensorgramRunTime > 0 Then consumptionCommand.AddConsumption("Time", sensorgramRunTime)
                        ConsumptionDebugger.Instance.AddCommand(consumptionCommand)
                    End If
                End If
            Next

            ' Writes the totals to the class logger only. The consumption debugger output goes to
            ' the separate debug log below.
            If _log.IsDebugEnabled Then

                _log.Debug("        Total time consumption:" & _timeConsumption)
                _log.Debug("    Max cycel time consumption:" & _maxEstimatedSensorgramRunTime)
                _log.Debug("      Total buffer consumption: A:" & _bufferConsumption("A") & " B:" & _bufferConsumption("B") & " C:" & _bufferConsumption("C") & " D:" & _bufferConsumption("D"))
                _log.Debug("Total immob buffer consumption:" & _immobilizationBufferConsumption)
                _log.Debug("  Total S3 reagent consumption:" & _s3Consumption)
                _log.Debug("       Total water consumption:" & _waterConsumption & vbLf)
                _log.Debug("************************************")
                _log.Debug("------------------------------------")

            End If


            ' A final TOTAL record holds only the non-zero totals. The collected text is written
            ' to the debug log, and the debugger is then cleared.
            If _debugInfolog.IsDebugEnabled Then
                consumptionCommand = New ConsumptionDebugger.Command("", "TOTAL")
                If _timeConsumption > 0 Then
                    consumptionCommand.AddConsumption("Time", _timeConsumption)
                End If
                If _maxEstimatedSensorgramRunTime > 0 Then
                    consumptionCommand.AddConsumption("Max cycle time", _maxEstimatedSensorgramRunTime)
                End If
                If _bufferConsumption("A") > 0 Then
                    consumptionCommand.AddConsumption("Buffer A", _bufferConsumption("A"))
                End If
                If _bufferConsumption("B") > 0 Then
                    consumptionCommand.AddConsumption("Buffer B", _bufferConsumption("B"))
                End If
                If _bufferConsumption("C") > 0 Then
                    consumptionCommand.AddConsumption("Buffer C", _bufferConsumption("C"))
                End If
                If _bufferConsumption("D") > 0 Then
                    consumptionCommand.AddConsumption("Buffer D", _bufferConsumption("D"))
                End If
                ConsumptionDebugger.Instance.AddCommand(consumptionCommand)
                _debugInfolog.Debug("Estimated time and buffer consumptions for run:" & Microsoft.VisualBasic.vbCrLf & ConsumptionDebugger.Instance.GetDebugInfo() & Microsoft.VisualBasic.vbCrLf)
                ConsumptionDebugger.Instance.Clear()
            End If

            If Not currentMethodCommand Is Nothing Then

                currentMethodCommand = Nothing

            End If


        End Sub

        ''' <summary>
        ''' Returns the first earlier Cycle in the run list of the same AProg whose parameters
        ''' CompareStringLists treats as equal.
        ''' </summary>
        Private Function FindIdenticalCycle(ByVal aprog As Aprog, ByVal AProgParameters As ArrayList, ByRef identicalCycle As Cycle) As Boolean

            ' Scans the whole run list in order and returns the first match. identicalCycle is
            ' left unchanged when no match is found.
            For Each item As RunItem In _runList
                ' Requires the exact type Cycle, so a subclass of Cycle is never matched.
                ' MethodCommand items are skipped.
                If item.GetType().Equals(GetType(Cycle)) Then
                    Dim foundCycle As Cycle = CType(item, Cycle)
                    ' The AProg must be the same instance from the table, not merely one with an
                    ' equal name.
                    If foundCycle.AProg Is aprog AndAlso CompareStringLists(AProgParameters, foundCycle.ParameterList) Then
                        identicalCycle = foundCycle
                        Return True
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Returns False when the counts differ or when any element is not a String. Only positions
        ''' where the first list holds a numeric string are compared. For example, ("5","abc") and
        ''' ("5","xyz") are equal, while ("5") and ("6") are not.
        ''' </summary>
        Private Function CompareStringLists(ByVal List1 As ArrayList, ByVal List2 As ArrayList) As Boolean

            If List1.Count <> List2.Count Then Return False
            For i As Integer = 0 To List1.Count - 1
                If Not List1(i).GetType().Equals(GetType(String)) OrElse Not List2(i).GetType().Equals(GetType(String)) Then Return False
                ' IsNumeric is tested on the first list only. A numeric string against a
                ' non-numeric one at the same position fails the Equals check and returns False.
                If IsNumeric(List1(i)) AndAlso Not CType(List1(i), String).Equals(CType(List2(i), String)) Then Return False
            Next
            Return True
        End Function

        Private Sub ParseAProgCall(ByVal line As String, ByRef name As String, ByRef parameters As ArrayList)
            ' Parses with invariant number formatting, so results do not depend on the machine's
            ' culture.
            Dim strParser As New StringParser(line.Trim(), Globalization.NumberFormatInfo.InvariantInfo)
            Dim aprogParameter As String

            strParser.WindToNonWhiteSpaceChar()

            aprogParameter = ""
            ' The first token is the APROG or SPROG keyword. It is read only to move past it, and
            ' its value is discarded.
            If Not strParser.TryGetQuotedString(aprogParameter) AndAlso Not strParser.TryGetName(aprogParameter) Then

                Throw New MethodParserException(MethodParserExceptionType.FailedToParseAProgCall, New String() {line})

            End If

            strParser.WindToNonWhiteSpaceChar()

            ' Get the name
            name = ""
            ' The name may be quoted or a bare name. If neither can be read, the call fails with
            ' FailedToParseAProg.
            If Not strParser.TryGetQuotedString(name) AndAlso Not strParser.TryGetName(name) Then

                Throw New MethodParserException(MethodParserExceptionType.FailedToParseAProg, New String() {line})

            Else

                strParser.WindToNonWhiteSpaceChar()

                ' Now, check if there are any parameters
                aprogParameter = ""
                ' If no parameter can be read right after the name, the call is taken to have
                ' none, even if other text remains.
                If strParser.TryGetQuotedString(aprogParameter) OrElse strParser.TryGetWhiteSpaceQuotedItem(aprogParameter) Then

                    ' There are parameters
                    While strParser.GetRestOfString().Length > 0

                        ' Each pass adds the item read in the previous step. This continues while
                        ' text remains after it.
                        parameters.Add(aprogParameter)

                        strParser.WindToNonWhiteSpaceChar()

                        aprogParameter = ""

                        ' A leftover piece that is neither quoted nor whitespace-delimited fails
                        ' the call, and that rest of the line is reported.
                        If Not strParser.TryGetQuotedString(aprogParameter) AndAlso Not strParser.TryGetWhiteSpaceQuotedItem(aprogParameter) Then

                            Throw New MethodParserException(MethodParserExceptionType.FailedToParseAProgCall, New String() {strParser.GetRestOfString()})

                        End If


                    End While

                    ' Adds the final item, which the loop exits before adding. Every item read is
                    ' therefore added exactly once.
                    parameters.Add(aprogParameter)

                End If

            End If


        End Sub

#End Region

#Region "Private Constants"

        Friend Const VARIABLE_PREFIX As String = "__"

        ''' <summary>
        ''' Command names that turn immobilization accounting off and on, compared case-sensitively
        ''' against MethodCommand.CommandName.
        ''' </summary>
        Private Const _BUFFER_1_4_MODE As String = "BUFFSELRESET"
        Private Const _BUFFER_IMMOBILIZATION_MODE As String = "BUFFERSELECT"

#End Region

#Region "Private Members"

        ''' <summary>
        ''' Shared by all instances, so the constructor, ParseMethod and Dispose on any instance all
        ''' affect the same logger references.
        ''' </summary>
        Private Shared _log As log4net.ILog
        Private Shared _debugInfolog As log4net.ILog

        Private _method As String
        Private _methodMainSection As String
        Private _methodModifiedMainSection As String

        ''' <summary>
        ''' Raw sum, before the factor of four applied by ImmobilizationBufferConsumption.
        ''' </summary>
        Private _immobilizationBufferConsumption As Integer

        Private _bufferConsumption As Dictionary(Of String, Integer)
        Private _timeConsumption As Integer
        Private _maxEstimatedSensorgramRunTime As Integer
        Private _s3Consumption As Integer
        Private _waterConsumption As Integer

        ''' <summary>
        ''' Maps a definition name to its Aprog, for both APROG and SPROG blocks. It is refilled on
        ''' each parse.
        ''' </summary>
        Private _aprogList As Hashtable
        Private _runList As ArrayList

        Private _mainEvaluator As Math.ExpressionEvaluator.ExpressionEvaluator 'ECS Script-Evaluator for MAIN
        Private Shared _methodStats As Solrato.Collections.SortedCollection

#End Region

#Region "Event Handlers"

        Public Event ParseStarted(ByVal sender As Object, ByVal args As EventArgs)
        Public Event ParseFinished(ByVal sender As Object, ByVal args As EventArgs)
        ''' <summary>
        ''' Raised once per APROG or SPROG line, carrying that line's running index, before its
        ''' consumption is calculated.
        ''' </summary>
        Public Event CalculatingConsumption(ByVal sender As Object, ByVal args As MethodParsingEventArgs)
        Public Event VerifyingPosition(ByVal sender As Object, ByVal args As MethodParsingEventArgs)

#End Region

#Region "IDisposable Implementation"

        Private disposedValue As Boolean = False
        ''' <summary>
        ''' Clears and drops the collections, the evaluator and the Shared fields. Because the
        ''' loggers and _methodStats are Shared, disposing one instance sets them to Nothing for
        ''' every instance.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Not _log Is Nothing Then
                        _log = Nothing
                    End If
                    If Not _debugInfolog Is Nothing Then
                        _debugInfolog = Nothing
                    End If
                    If Not _bufferConsumption Is Nothing Then
                        _bufferConsumption.Clear()
                        _bufferConsumption = Nothing
                    End If
                    If Not _aprogList Is Nothing Then
                        _aprogList.Clear()
                        _aprogList = Nothing
                    End If
                    If Not _runList Is Nothing Then
                        _runList.Clear()
                        _runList = Nothing
                    End If
                    If Not _mainEvaluator Is Nothing Then
                        _mainEvaluator = Nothing
                    End If
                    If Not _methodStats Is Nothing Then


                        _methodStats = Nothing

                    End If

                End If
            End If
            ' Set even when disposing is False, so a later call does nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose

            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean)
            ' before the call to GC.SuppressFinalize.
            Dispose(True)
            ' Dispose(True) has already released everything, so finalization is suppressed.
            GC.SuppressFinalize(Me)

        End Sub

#End Region

    End Class

End Namespace
