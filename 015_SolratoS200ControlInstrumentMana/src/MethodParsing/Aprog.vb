' Parses one APROG text into a list of MethodCommand objects, then sums the time, buffer, S3 and
' water consumption of those commands for a given set of parameter values. The constructor
' evaluates the configured rflow and washpump formulas and then runs ParseAProg. ParseAProg joins
' continued lines and reads the name, the declared parameters, the timing mode and the commands.
' CalculateTimeBuffer takes values in the order the parameters were declared: it stores them,
' declares them as "__"-prefixed variables in the shared evaluator, runs Calculate and removes
' those variables again. Calculate first fixes each command's execute time in file order, then
' walks the commands in sorted order to add up consumption and track FLOW.
Option Strict Off
Imports log4net
Imports Solrato.Collections
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.S200.SharedModules

Namespace MethodParsing
    ''' <summary>
    ''' Class representing APROG in runfile.
    ''' Calculates instrument consumption for commands based on given evaluator paremeters
    ''' </summary>
    Friend Class Aprog
#Region "Variables"
        Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        ''' <summary>
        ''' Separate logger whose debug level decides whether per-command consumption records are
        ''' sent to ConsumptionDebugger.
        ''' </summary>
        Private Shared _debugInfoLog As ILog = Solrato.LogManagement.LogManager.GetLogger("DebugInformationLogFileAppender")

        Private _name As String ' APROG name
        Private _code As String
        ''' <summary>
        ''' Commands in file order, filled by ParseAProg; Calculate sets their execute times on
        ''' every call, and Cycle.Clone reads them to record statistics.
        ''' </summary>
        Private _commands As ArrayList = New ArrayList

        ''' <summary>
        ''' Declared parameter names with their current values, addressed by position; ParseAProg
        ''' seeds each with "NotDefined" and SaveParameterValues overwrites them on every call.
        ''' </summary>
        Private _parameters As OrderedCollection = New OrderedCollection
        ''' <summary>
        ''' One evaluator is shared by the constructor formulas, the parameter variables and the
        ''' FLOW variable; per-call variables are removed after each calculation so they do not
        ''' carry over into the next one.
        ''' </summary>
        Private _evaluator As ExpressionEvaluator = New ExpressionEvaluator
        ''' <summary>
        ''' Set by a mode line that carries the no-timing flag; when True, report points do not get
        ''' the accumulated RPOFS offset added.
        ''' </summary>
        Private _noTiming As Boolean
        ''' <summary>
        ''' Last FLOW argument seen by Calculate; a call that contains no FLOW command leaves the
        ''' previous value in place.
        ''' </summary>
        Private _lastFlowRate As Integer

        Private Const _SECTION_MAIN_FORMULAS As String = "Main formulas"
        Private Const _KEY_RFLOW As String = "rflow"
        Private Const _KEY_WASHPUMP As String = "washpump"
        Private _rFlow As String
        Private _washPump As String

        Private _rFlowValue As Double
        Private _washPumpValue As Double
#End Region

#Region "Properties"
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property LastFlowRate() As Integer
            Get
                Return _lastFlowRate
            End Get
        End Property

        Friend ReadOnly Property Commands() As ArrayList
            Get
                Return _commands
            End Get
        End Property
#End Region

#Region "Public methods"
        ''' <summary>
        ''' Totals are added onto the values passed in, not reset, so callers must start them at
        ''' zero. buffer must already hold every buffer key the commands charge. Any failure is
        ''' wrapped as FailedToCalculateAProgConsumption, and the Finally block removes the
        ''' parameter variables in that case too.
        ''' </summary>
        Public Sub CalculateTimeBuffer(ByVal parameterValues As ArrayList, ByRef buffer As Dictionary(Of String, Integer), ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
            Try
                SaveParameterValues(parameterValues)
                AddParameters()
                Calculate(buffer, time, s3, water)
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateAProgConsumption, {"AProg: " & _name}, e)
            Finally
                ' Removal runs after success as well, so the statistics recorded inside Calculate
                ' still see the parameters, but later users of the evaluator do not.
                RemoveParameters()
            End Try
        End Sub

        Public Sub New(ByVal aprog As String)
            ' Create internal aprog representation
            ' -> Extract parameter list and commands
            _code = aprog
            ' Both formulas come from the "Main formulas" section; the literal strings are the
            ' values passed as defaults.
            _rFlow = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting(_SECTION_MAIN_FORMULAS, _KEY_RFLOW, "0.1*26.7", True)
            _washPump = InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting(_SECTION_MAIN_FORMULAS, _KEY_WASHPUMP, "0.05*51.7", True)

            Try
                'Calculate value of RFlow and Washpump
                Dim token As Token = _evaluator.Evaluate(_rFlow)
                ' A failure in either evaluation stops construction with
                ' FailedToCalculateRFlowWashPump, naming both formula texts.
                _rFlowValue = token.GetNumber(Nothing)
                token = _evaluator.Evaluate(_washPump)
                _washPumpValue = token.GetNumber(Nothing)
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateRFlowWashPump, {"RFlow: " & _rFlow & ", WashPump: " & _washPump}, e)
            End Try

            Try
                ' Parsing runs only after the formulas succeed; a parse error is reported with
                ' _name, which is still unset if the failure happens before the name line is read.
                ParseAProg()
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToParseAProg, {_name}, e)
            End Try
        End Sub
#End Region

#Region "Private methods"
        ''' <summary>
        ''' Copies values by position. parameterValues needs at least as many items as there are
        ''' declared parameters, otherwise ArrayList indexing throws; extra items are ignored.
        ''' </summary>
        Private Sub SaveParameterValues(ByVal parameterValues As ArrayList)
            For i As Integer = 0 To _parameters.Count - 1
                _parameters(i) = parameterValues(i)
            Next
        End Sub

        ''' <summary>
        ''' A value that parses as a plain signed decimal in the current culture becomes a numeric
        ''' variable, e.g. "-2.5" gives -2.5 where the decimal separator is a point. Text such as
        ''' "1e3" stays a string, because neither exponent nor leading whitespace styles are
        ''' allowed.
        ''' </summary>
        Private Sub AddParameters()
            Dim i As Integer
            ' Declared outside the Try so that the error message can report the value being
            ' processed when the failure happened.
            Dim value As String = ""

            Try
                'Declere and init parameters
                Dim number As Double
                For i = 0 To _parameters.Count - 1
                    value = CType(_parameters(i), String)
                    If [Double].TryParse(value, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Nothing, number) Then
                        _evaluator.SetVariableValue("__" & CStr(_parameters.Keys(i)), number)
                    Else
                        _evaluator.SetVariableValue("__" & CStr(_parameters.Keys(i)), value)
                    End If
                Next i
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateAProgConsumption, {"parameter " & i.ToString & ": " & CStr(_parameters.Keys(i)) & "=" & value}, e)
            End Try
        End Sub

        ''' <summary>
        ''' Each removal is tried on its own and its errors are swallowed, so one failing name does
        ''' not stop the rest. This runs from a Finally block, where a throw would hide the original
        ''' exception.
        ''' </summary>
        Private Sub RemoveParameters()
            Dim i As Integer
            For i = 0 To _parameters.Count - 1
                Try
                    If _evaluator.Variables.ContainsVariable("__" & CStr(_parameters.Keys(i))) Then
                        _evaluator.Variables.RemoveVariable("__" & CStr(_parameters.Keys(i)))
                    End If
                Catch ex As Exception
                    'Do nothing
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Works in two passes: the first assigns ExecuteTime to every command in file order and
        ''' sets report points aside; the second walks the remaining commands in sorted order, lets
        ''' each compute its own consumption and adds it to the ByRef totals.
        ''' </summary>
        Private Sub Calculate(ByRef buffer As Dictionary(Of String, Integer), ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
            Dim i As Integer ' Loop command
            Dim command As MethodCommand
            Dim lastCommand As MethodCommand = Nothing
            Dim strValue As String

            Dim commandBuffer As Integer
            Dim commandTime As Integer
            Dim commandS3 As Integer
            Dim commandWater As Integer

            ' Add time dependent commands to sorted collections
            Dim sortedCommands As New SortedCollection
            ' Report points keyed by file index; their consumption is not summed, they only push
            ' the END command's execute time past their finish.
            Dim reportPoints As New Hashtable

            ' Create new command for debug info
            Dim currentCommand As ConsumptionDebugger.Command = Nothing

            ' Default start variables
            _evaluator.Variables.SetVariableValue("FLOW", 0.0)

            ' Execute time of the most recent reference point; TimeFromReference offsets are
            ' measured from it.
            Dim aProgTime As Integer = 0
            ' Sum of RPOFS arguments since the last reference point, e.g. RPOFS 5 and then RPOFS 3
            ' give 8 to add to the next RPOINT.
            Dim previousRPofs As Integer = 0
            sortedCommands.BeginUpdate()
            For i = 0 To _commands.Count - 1
                command = CType(_commands(i), MethodCommand)
                ' Remember RPOFS value
                If command.CommandName.Equals("RPOFS") Then
                    ' The argument is evaluated with the current variables; a Nothing result
                    ' leaves the offset unchanged.
                    strValue = command.GetArgument(0, _evaluator)
                    If Not strValue Is Nothing Then
                        previousRPofs += NumberConverter.String2Integer(strValue)
                    End If
                End If
                ' Set execute time for the command
                If lastCommand Is Nothing Then
                    ' The first command starts at its own reference offset.
                    command.ExecuteTime = command.TimeFromReference
                Else
                    ' Only set references time to Sync command finish time
                    If lastCommand.ReferencePoint Then aProgTime = lastCommand.ExecuteTime
                    ' Example: the previous command starts at 10 and takes 5, and the reference is
                    ' at 0. TimeFromReference 20 gives Max(20, 15) = 20; with 0 the command starts
                    ' right after, at 15. A command never starts before the previous one ends. The
                    ' TimeConsumption used here is what each command already holds, because the
                    ' second pass is what recomputes it.
                    If command.TimeFromReference > 0 Then
                        command.ExecuteTime = System.Math.Max(aProgTime + command.TimeFromReference, lastCommand.ExecuteTime + lastCommand.TimeConsumption)
                    Else
                        command.ExecuteTime = lastCommand.ExecuteTime + lastCommand.TimeConsumption
                    End If
                End If
                ' Add RPofs to execute time for Report Point commands
                If Not _noTiming AndAlso command.CommandName.Equals("RPOINT") Then
                    command.ExecuteTime += previousRPofs
                End If
                ' Make sure previous RPofs value is reset after reference point
                If command.ReferencePoint Then previousRPofs = 0
                ' Keys are file indexes, so every command gets a distinct key in either
                ' collection.
                If command.CommandName.Equals("RPOINT") Then
                    reportPoints.Add(i.ToString, New ReportPointCommand(command))
                Else
                    sortedCommands.Add(i.ToString, command)
                End If
                lastCommand = command
            Next
            sortedCommands.EndUpdate()

            ' Calculate time and buffer for ordered commands
            sortedCommands.Sort()
            ' Latest report point finish seen so far; starts at 0 and only grows.
            Dim lastReportPoint As Integer
            For i = 0 To sortedCommands.Count - 1
                command = CType(sortedCommands.Item(i), MethodCommand)
                ' A BUFFER command switches which key of buffer receives consumption, and the
                ' chosen name stays in effect for the commands that follow.
                If command.CommandName.Equals("BUFFER") Then _globalUsedBuffer = command.GetParameterName(0)
                ' The command computes with the evaluator that now holds the parameters and the
                ' current FLOW; the totals are read back from its properties, not from the ByRef
                ' locals.
                command.CalculateTimeBuffer(commandBuffer, commandTime, commandS3, commandWater, _evaluator)

                ' Reading a missing key throws KeyNotFoundException, so buffer must be pre-filled
                ' with every name a BUFFER command can select.
                buffer(_globalUsedBuffer) += command.BufferConsumption
                time += command.TimeConsumption
                s3 += command.S3Consumption
                water += command.WaterConsumption

                ' Create new command for debug info
                If _debugInfoLog.IsDebugEnabled Then
                    ' Debug records list only non-zero time and buffer; S3 and water are not
                    ' recorded.
                    currentCommand = New ConsumptionDebugger.Command(command.CommandLine, Nothing)
                    If command.TimeConsumption > 0 Then
                        currentCommand.AddConsumption("Time", command.TimeConsumption)
                    End If
                    If command.BufferConsumption > 0 Then
                        currentCommand.AddConsumption("Buffer " & _globalUsedBuffer, command.BufferConsumption)
                    End If
                End If

                ' On END the execute time is raised to the latest report point finish. For
                ' example, report points finishing at 40 and 55, with the previous command ending
                ' at 50, give 55.
                If command.CommandName.Equals("END") Then
                    _log.Debug("")
                    _log.Debug("Report points:")
                    For Each rPoint As ReportPointCommand In reportPoints.Values
                        If lastReportPoint < rPoint.FinishedTime Then
                            lastReportPoint = rPoint.FinishedTime
                        End If
                        If _log.IsDebugEnabled Then
                            _log.Debug("         Name: " & rPoint.CommandLine)
                            _log.Debug(" Execute time: " & rPoint.ExecuteTime)
                            _log.Debug("  Window time: " & rPoint.ReportPointWindow)
                            _log.Debug("Finished time: " & rPoint.FinishedTime)
                            _log.Debug("")
                        End If
                    Next
                    ' lastCommand here is the previously visited sorted command, or the last
                    ' command in file order when END comes first.
                    command.ExecuteTime = System.Math.Max(lastReportPoint, lastCommand.ExecuteTime + lastCommand.TimeConsumption)
                End If

                If Not lastCommand Is Nothing Then
                    Dim delta As Integer = command.ExecuteTime - (lastCommand.ExecuteTime + lastCommand.TimeConsumption)
                End If

                If _debugInfoLog.IsDebugEnabled Then
                    ConsumptionDebugger.Instance.AddCommand(currentCommand)
                End If

                If _log.IsDebugEnabled Then
                    _log.Debug((i + 1).ToString & ": " & command.CommandName)
                    _log.Debug("Cycle time: " & command.ExecuteTime.ToString)
                    _log.Debug("                  Command time: " & command.TimeConsumption)
                    _log.Debug("                Command buffer: " & command.BufferConsumption)
                    _log.Debug("               Command s3 reag: " & command.S3Consumption)
                    _log.Debug("                 Command water: " & command.WaterConsumption)
                    _log.Debug("-------------------------------------------------------" & vbLf)
                End If
                ' FLOW updates the evaluator only after this command's own calculation, so the new
                ' rate affects the commands that follow in sorted order.
                If command.CommandName.Equals("FLOW") Then
                    strValue = command.GetArgument(0, _evaluator)
                    If Not strValue Is Nothing Then
                        _lastFlowRate = NumberConverter.String2Integer(strValue)
                        _evaluator.Variables.SetVariableValue("FLOW", CDbl(_lastFlowRate))
                        If _log.IsDebugEnabled Then _log.Debug("APprog: Base flow= " & _lastFlowRate.ToString)
                    End If
                End If
                lastCommand = command

                ' Statistics are recorded while the parameter variables are still declared, so
                ' they resolve to this call's values.
                MethodParser.UppdateMethodStatistics(command.CommandWithParameters(_evaluator))

            Next

            If _log.IsDebugEnabled Then
                _log.Debug("")
                _log.Debug("   Total time: " & time.ToString)
                _log.Debug(" Total buffer: " & buffer.ToString)
                _log.Debug("Total S3 reag: " & s3.ToString)
                _log.Debug("  Total water: " & water.ToString)
                _log.Debug(ControlChars.Lf)
            End If
            ' Removed after a successful run; every call sets FLOW to 0.0 again at its start.
            _evaluator.Variables.RemoveVariable("FLOW")
        End Sub

        ''' <summary>
        ''' Fills _commands and _parameters from _code. A command is added for name lines, report
        ''' points and ordinary lines. Blank lines, remarks, mode lines, parameter lines and the
        ''' four ignored command kinds add none.
        ''' </summary>
        Private Sub ParseAProg()
            Dim command As MethodCommand = Nothing  ' Temporary store for commands
            Dim i As Integer        ' Loop counter
            Dim line As String      ' Current APROG line
            Dim word As String = ""  ' Current word of the line
            Dim aProg() As String

            ' Clean code so all line breaks are \n
            Dim tempAprog As String
            ' CRLF is replaced before lone CR, so that one CRLF becomes one line break instead of
            ' two.
            tempAprog = _code.Replace(ControlChars.CrLf, ControlChars.Lf)
            tempAprog = tempAprog.Replace(ControlChars.Cr, ControlChars.Lf)

            If _log.IsDebugEnabled Then
                _log.Debug("------------------------------------")
                _log.Debug("------------------------------------")
                _log.Debug("Parsing APROG" & vbLf & tempAprog)
            End If

            ' Remove remarks and blank lines
            aProg = tempAprog.Split(vbLf)

            ' Go through each line of code and look for important commands
            Dim aProgTime As Integer = 0
            ' i is also advanced inside the loop when continuation lines are consumed, so those
            ' lines are skipped here.
            For i = 0 To aProg.Length - 1
                line = aProg(i).Trim  ' Remove trailling spaces

                ' Concatenate lines if extended line syntax used
                While i + 1 <= aProg.Length - 1 AndAlso aProg(i + 1).TrimStart().StartsWith(_IDENTIFIER_ROW_EXTENSION)
                    ' The next line is appended without its leading whitespace and "...". Incrementing
                    ' i stops it being parsed again as a line of its own.
                    line += aProg(i + 1).TrimStart().Substring(3)
                    i += 1
                End While

                ' The remark check is case-sensitive, unlike the identifier checks, which go
                ' through StringStartsWith.
                If Not line.Equals("") AndAlso Not line.StartsWith(_IDENTIFIER_REMARK) Then

                    ' Look for identifiers
                    If StringStartsWith(line, _IDENTIFIER_DEFINE) Then
                        ' Look for program name
                        Dim parser As StringParser = New StringParser(line, Globalization.NumberFormatInfo.InvariantInfo)
                        ' The first name read is the define identifier and gets overwritten. The
                        ' second becomes the command text, and the quoted or whitespace-delimited
                        ' item after it becomes the APROG name.
                        parser.WindToNonWhiteSpaceChar()
                        parser.TryGetName(word)
                        parser.WindToNonWhiteSpaceChar()
                        parser.TryGetName(word)
                        command = New MethodCommand(0, word)
                        parser.WindToNonWhiteSpaceChar()
                        parser.TryGetWhiteSpaceQuotedItem(_name)
                    ElseIf Not StringStartsWith(line, _COMMAND_CUSTOMCOMMAND) AndAlso _
                        Not StringStartsWith(line, _COMMAND_KEYWORD) AndAlso _
                        Not StringStartsWith(line, _COMMAND_CAPTION) AndAlso _
                        Not StringStartsWith(line, _COMMAND_INJECTID) Then
                        ' -----------------------------------------------------------------------------------------------------------
                        ' ******************************** Ignore all theese commands: ******************************
                        ' -----------------------------------------------------------------------------------------------------------
                        ' CUSTCMD
                        ' KEYWORD
                        ' CAPTION
                        ' INJECTID
                        ' -----------------------------------------------------------------------------------------------------------

                        If StringStartsWith(line, _COMMAND_MODE) Then
                            ' Only ever sets the flag; a later mode line without it leaves an
                            ' earlier True in place.
                            If StringContains(line, _FLAG_NOTIMING) Then _noTiming = True
                        ElseIf StringStartsWith(line, _COMMAND_REPORTPOINT) Then
                            ' Report points get their time from their own line instead of the
                            ' running APROG time.
                            command = New MethodCommand(CalculateRPointFinishTime(line), line)
                        ElseIf StringStartsWith(line, _IDENTIFIER_PARAMETER) Then
                            Dim parameterLine() As String
                            ' Splitting on single spaces turns repeated spaces into empty words,
                            ' which the length check then skips.
                            parameterLine = line.Split(" ".ToCharArray)
                            For Each word In parameterLine
                                If word.Length > 1 AndAlso word.StartsWith(_IDENTIFIER_PARAMETER_PREFIX) Then
                                    ' One prefix character is dropped, and every parameter starts
                                    ' as "NotDefined" until CalculateTimeBuffer supplies its
                                    ' value.
                                    _parameters.Add(word.Substring(1), "NotDefined")
                                End If
                            Next
                        Else
                            ' aProgTime is never changed in this method, so every ordinary command
                            ' is created with 0.
                            command = New MethodCommand(aProgTime, line)
                        End If
                    End If
                End If

                ' Only add commands to list
                If Not command Is Nothing Then
                    ' command is cleared after it is added, so each source line adds at most one
                    ' command.
                    _commands.Add(command)
                    command = Nothing
                End If
            Next

            If _log.IsDebugEnabled Then
                _log.Debug("------------------------------------")
                _log.Debug("------------------------------------")
            End If

        End Sub

        ''' <summary>
        ''' Reads the first space-separated token as h:min or as a whole number and then adds 3. For
        ''' example, "1:30" gives 60 + 30 + 3 = 93 and "-0:15" gives -15 + 3 = -12; any other token
        ''' gives 0 + 3 = 3.
        ''' </summary>
        Private Function CalculateRPointFinishTime(ByVal line As String) As Integer
            Dim result As Integer
            Dim params As String() = line.Trim.Split(" ".ToCharArray)

            'Parse timing
            If StringContains(params(0), ":") Then
                'Calculate time from h:min
                Dim parts() As String
                parts = params(0).Split(":".ToCharArray)

                ' The minus applies to the whole time, so "-1:30" gives -90, not -60 + 30.
                If parts(0).StartsWith("-") Then
                    result = 60 * NumberConverter.String2Integer(parts(0).Substring(1))
                    result += NumberConverter.String2Integer(parts(1))
                    result = 0 - result
                Else
                    result = 60 * NumberConverter.String2Integer(parts(0))
                    result += NumberConverter.String2Integer(parts(1))
                End If
            ElseIf IsNumeric(params(0)) Then
                result = NumberConverter.String2Integer(params(0))
            Else
                result = 0
            End If

            'Check if there is a custom window
            Dim customWIndowPos As Integer = line.ToUpper.IndexOf(_COMMAND_REPORTPOINT_CUSTOM_WINDOW)
            Dim customWindow As String = ""
            ' A custom window found after the start of the line replaces the timing entirely and
            ' no 3 is added. The item's first two characters are dropped, and the rest is halved
            ' and rounded up: a remaining 7 gives Ceiling(3.5) = 4.
            If customWIndowPos > 0 Then
                'Found custom window
                'Try to parse command line
                Dim parser As StringParser = New StringParser(line.Substring(customWIndowPos), Globalization.NumberFormatInfo.InvariantInfo)
                ' The quoted form is tried first, then a whitespace-delimited item; if neither
                ' parses, UnableToParseName is thrown.
                If Not parser.TryGetQuotedString(customWindow) Then
                    If Not parser.TryGetWhiteSpaceQuotedItem(customWindow) Then
                        Throw New MethodParserException(MethodParserExceptionType.UnableToParseName, parser.GetRestOfString)
                    End If
                End If
                Try
                    result = CInt(System.Math.Ceiling(CType(customWindow.Substring(2), Integer) / 2))
                Catch e As Exception
                    Throw New MethodParserException(MethodParserExceptionType.InvalidStringContent, {customWindow}, e)
                End Try
            Else
                result += 3 'Add 3 as buffer
            End If

            Return result
        End Function

        ''' <summary>
        ''' Both helpers compare case-insensitively by upper-casing both strings with the current
        ''' culture.
        ''' </summary>
        Private Function StringContains(ByVal source As String, ByVal target As String) As Boolean
            Return source.ToUpper.IndexOf(target.ToUpper) >= 0
        End Function
        Private Function StringStartsWith(ByVal source As String, ByVal target As String) As Boolean
            Return source.ToUpper.StartsWith(target.ToUpper)
        End Function
#End Region

    End Class

End Namespace
