' Parses one method command line into a command name, an optional time-reference marker and
' offset, and an ordered parameter list. It then loads that command's formulas from the
' instrument's command configuration and evaluates them to derive time, buffer, S3 reagent and
' water consumption. The constructor runs ParseCommand and then GetFormulas. CalculateTimeBuffer
' later binds an evaluator, publishes the parameters as PRM1, PRM2… variables and evaluates the
' formulas in order, so later formulas can use earlier results by name. On success it removes
' those variables again. Unknown names resolve to "__"-prefixed string tokens, and configuration
' sections are cached in a dictionary shared by all instances.
#Region "Imports"
Imports System.Text
Imports System.Configuration
Imports System.Globalization
Imports System.Reflection
Imports System.Collections.Generic
Imports Solrato.Collections
Imports Solrato.Math.ExpressionEvaluator
#End Region

Namespace MethodParsing


    ''' <summary>
    ''' Represents the smallest parsable information piece. Holds one command with all related parameters.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class MethodCommand
        Inherits RunItem
        Implements IComparable

#Region "Fields"

        ''' <summary>
        ''' Shared by all instances and reassigned by every constructor call.
        ''' </summary>
        Private Shared _log As log4net.ILog        '#Log

        ''' <summary>
        ''' Serves both as the key prefix in _parameterList (PRM1, PRM2…) and as the evaluator
        ''' variable names that AddParameters defines, so formulas refer to parameters as PRM1, PRM2
        ''' and so on.
        ''' </summary>
        Protected Const PARAMETER_PREFIX As String = "PRM"

        ''' <summary>
        ''' Only these four formula names are mapped to outputs in Calculate; any other formula,
        ''' such as Calc1, only lives as an intermediate evaluator variable.
        ''' </summary>
        Protected Const TIME_FORMULA As String = "Time"
        Protected Const BUFFER_FORMULA As String = "Buffer"
        Protected Const S3_FORMULA As String = "S3Reagent"
        Protected Const WATER_FORMULA As String = "Water"
        ''' <summary>
        ''' Keyed by section name and never cleared; a Nothing result is stored too, so a missing
        ''' section is not queried a second time.
        ''' </summary>
        Private Shared _cachedSections As New Dictionary(Of String, String)

        ''' <summary>
        ''' Holds the whole line until ParseCommand overwrites it with the bare command name;
        ''' _commandLine keeps the original text.
        ''' </summary>
        Protected _command As String
        Protected _commandLine As String
        Protected _executeTime As Integer
        ''' <summary>
        ''' Keys are PRM1, PRM2… in parse order; AddParameters reads entries by zero-based position.
        ''' </summary>
        Protected _parameterList As OrderedCollection
        '
        Protected _timeConsumption As Integer
        ''' <summary>
        ''' These stay zero until CalculateTimeBuffer runs and then hold its last results.
        ''' </summary>
        Protected _bufferConsumption As Integer
        Protected _s3Consumption As Integer
        Protected _waterConsumption As Integer
        '
        Protected _evaluator As ExpressionEvaluator = Nothing
        '
        Protected _timeReferenceReset As Boolean
        ''' <summary>
        ''' Signed offset taken from a leading numeric token; zero when the line has none.
        ''' </summary>
        Protected _timeFromReference As Integer
        '
        Protected _formulas As List(Of FormulaContainer)
        ''' <summary>
        ''' Appended to the command name to form the section to load, for example command Inject
        ''' reads section "Inject Formulas".
        ''' </summary>
        Protected Const SECTION_SUFFIX As String = " Formulas"


#End Region

#Region "Constructors"
        ''' <summary>
        ''' Instantiates a new command based on the command line string. The command line is parsed, and the command name
        ''' and parameters are extracted.
        ''' </summary>
        ''' <param name="commandLine">the command in the format of: [*][-][NNNNN] mmm.mmm</param>
        ''' <remarks></remarks>
        Sub New(ByVal executeTime As Integer, ByVal commandLine As String)
            _log = Solrato.LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            _command = commandLine
            _commandLine = commandLine
            _executeTime = executeTime
            _parameterList = New OrderedCollection

            If _log.IsDebugEnabled Then
                _log.Debug("------------------------------------------------------------")
                _log.Debug("Create new MethodCommand: " & commandLine)
                _log.Debug("Execution time: " & _executeTime)
            End If

            ' Any parse failure, including ones raised by string indexing, is rewrapped as
            ' FailedToParseCommand carrying the original line and the inner exception.
            Try
                Me.ParseCommand()
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToParseCommand, New String() {commandLine}, e)
            End Try

            If _log.IsDebugEnabled Then
                _log.Debug("Command: " & _command)
                _log.Debug("Parameters:")
                For Each key As String In _parameterList.Keys
                    _log.Debug("   " & key & "=" & CStr(_parameterList.Item(key)))
                Next
            End If

            'Preparing formulas
            _formulas = New List(Of FormulaContainer)
            ' Must follow ParseCommand, because GetFormulas looks up configuration by the parsed
            ' command name rather than the full line.
            Me.GetFormulas()

            'Only for debug purposes
            If _log.IsDebugEnabled Then
                ' Only the four mapped formulas are logged; Calc entries are skipped by the
                ' Select.
                For Each formula As FormulaContainer In _formulas
                    Select Case formula.name
                        Case Is = TIME_FORMULA
                            _log.Debug("   Time formula : " & formula.command)
                        Case Is = BUFFER_FORMULA
                            _log.Debug("  Buffer formula: " & formula.command)
                        Case Is = S3_FORMULA
                            _log.Debug("S3 reag formula : " & formula.command)
                        Case Is = WATER_FORMULA
                            _log.Debug("  Water formula : " & formula.command)
                    End Select
                Next
            End If
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the original evaluator (not cloned)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property Evaluator() As ExpressionEvaluator
            Get
                ' Nothing until CalculateTimeBuffer has run; afterwards it is the evaluator passed
                ' to the last call.
                Return _evaluator
            End Get
        End Property

        ''' <summary>
        ''' Gets the command as string.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ItemString() As String
            Get
                Return _commandLine
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the execute time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ExecuteTime() As Integer
            Get
                Return _executeTime
            End Get
            Set(ByVal Value As Integer)
                _executeTime = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the original command line
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CommandLine() As String
            Get
                Return _commandLine
            End Get
        End Property

        ''' <summary>
        ''' Gets the command name. Commands are case insensitive.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CommandName() As String
            Get
                ' Upper-cased on every read, so checks such as the "END" test in CompareTo ignore
                ' case.
                Return _command.ToUpper
            End Get
        End Property

        ''' <summary>
        ''' Gets the parameter with a combined index: 1 = Time ...
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property GetArgument(ByVal index As Integer, ByVal evaluator As ExpressionEvaluator) As String
            Get
                Dim t As Token = Nothing
                Try

                    ' If the evaluator holds a variable named "__" plus the stored value, its
                    ' number is returned with invariant formatting (e.g. 2.5 as "2.5"); otherwise
                    ' the raw text is returned. Any exception, such as a bad index or a Nothing
                    ' evaluator, yields Nothing.
                    Dim value As String = _parameterList(index)
                    If evaluator.Variables.GetVariableValue(String.Concat("__", value), t) Then
                        Return t.GetNumber(Nothing).ToString(NumberFormatInfo.InvariantInfo)
                    Else
                        Return value
                    End If

                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the parameter name with a combined index: 1 = Time ...
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property GetParameterName(ByVal index As Integer) As String
            Get
                Try
                    ' Returns the stored value text at that index, or Nothing when the lookup
                    ' throws.
                    Return _parameterList(index)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the amount of S3 reagent consumed during this command
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property S3Consumption() As Integer
            Get
                Return _s3Consumption
            End Get
        End Property

        ''' <summary>
        ''' Gets the amount of water reagent consumed during this command
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property WaterConsumption() As Integer
            Get
                Return _waterConsumption
            End Get
        End Property

        ''' <summary>
        ''' The buffer consumption.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BufferConsumption() As Integer
            Get
                Return _bufferConsumption
            End Get
        End Property

        ''' <summary>
        ''' The time consumption
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TimeConsumption() As Integer
            Get
                Return _timeConsumption
            End Get
        End Property

        ''' <summary>
        ''' The time index, from a reset reference point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TimeFromReference() As Integer
            Get
                Return _timeFromReference
            End Get
        End Property

        ''' <summary>
        ''' The reference point was set during parsing (specified by preceding * )
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ReferencePoint() As Boolean
            Get
                Return _timeReferenceReset
            End Get
        End Property


#End Region

#Region "Public Methods"

        Public Overrides ReadOnly Property PaletteId() As Integer
            Get

            End Get
        End Property

        ''' <summary>
        ''' Sorts commands according to execution time.
        ''' </summary>
        ''' <param name="command"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function CompareTo(ByVal command As Object) As Integer Implements System.IComparable.CompareTo
            Dim comparison As Integer

            ' DirectCast throws InvalidCastException when the other object is not a MethodCommand.
            Dim cmp2 As MethodCommand = DirectCast(command, MethodCommand)
            ' Another command named END always compares as later, so a sorted list ends with it
            ' whatever its time; comparing an instance with itself falls through to the time
            ' difference, giving 0.
            If cmp2 IsNot Me AndAlso cmp2.CommandName.Equals("END") Then
                comparison = -1
            Else
                ' Orders by time difference, e.g. 100 against 250 gives -150, placing this command
                ' first.
                comparison = _executeTime - cmp2.ExecuteTime
            End If

            Return comparison
        End Function

        ''' <summary>
        ''' Gets the calculated buffer, S3, water usage and execution time
        ''' </summary>
        ''' <param name="buffer"></param>
        ''' <param name="time"></param>
        ''' <param name="s3"></param>
        ''' <param name="water"></param>
        ''' <remarks></remarks>
        Public Overloads Sub CalculateTimeBuffer(ByRef buffer As Integer, ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer, ByVal expressionEvaluator As ExpressionEvaluator)
            ' Kept so Calculate, AddParameters and the unknown-variable handler all work on the
            ' same evaluator, and so the Evaluator property can expose it afterwards.
            Me._evaluator = expressionEvaluator

            ' Calculate resets all four outputs to zero first, so values passed in by the caller
            ' are discarded.
            Me.Calculate(buffer, time, s3, water)

            _timeConsumption = time
            _bufferConsumption = buffer
            _s3Consumption = s3
            _waterConsumption = water
        End Sub

        Public Overrides Sub CalculateTimeBuffer(ByRef buffer As Integer, ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
            ' A fresh evaluator has no variables from other commands, so unresolved parameters
            ' fall back to their literal text or "__" placeholders.
            Me.CalculateTimeBuffer(buffer, time, s3, water, New ExpressionEvaluator)
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Builds a display string of the command name followed by each parameter the evaluator
        ''' knows under UnknownVariablePrefix plus its value; parameters without such a variable are
        ''' left out. A string containing "POSITION#" in any case is shown as "pos", and numbers use
        ''' ToString with the current culture. For command Inject with parameter A bound to 5 the
        ''' result is "Inject 5".
        ''' </summary>
        Friend Function CommandWithParameters(ByVal evaluator As ExpressionEvaluator) As String

            Dim sb As New StringBuilder
            sb.Append(_command)
            Dim t As Token = Nothing
            Dim posCheck As Boolean
            Dim val As String
            For Each val In _parameterList
                If evaluator.Variables.GetVariableValue(ExpressionEvaluator.UnknownVariablePrefix & val, t) Then
                    If t.IsString Then
                        If posCheck Then
                            sb.Append(" ")
                            sb.Append("pos")
                        Else
                            If t.GetString(Nothing).ToUpper.IndexOf("POSITION#") > -1 Then
                                sb.Append(" ")
                                sb.Append("pos")
                            Else
                                sb.Append(" ")
                                sb.Append(t.GetString(Nothing))
                            End If
                        End If
                    Else
                        sb.Append(" ")
                        sb.Append(t.GetNumber(Nothing).ToString())
                    End If
                End If
            Next

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Gets the integer value of a token
        ''' </summary>
        ''' <param name="t">Token</param>
        ''' <returns>Integer value</returns>
        ''' <remarks></remarks>
        Private Shared Function GetTokenValue(ByVal t As Token) As Integer
            ' Rounds up toward positive infinity: 2.1 gives 3 and -2.9 gives -2. Numeric strings
            ' go through Val and Ceiling; Nothing gives 0, and a non-numeric string reaches the
            ' end of the function and returns the Integer default of 0.
            If t IsNot Nothing Then
                If t.IsNumber Then
                    Return CType(System.Math.Ceiling(t.GetNumber(Nothing)), Integer)
                Else
                    If IsNumeric(t.GetString(Nothing)) Then
                        Return CType(System.Math.Ceiling(Val(t.GetString(Nothing))), Integer)
                    End If
                End If
            Else
                Return 0
            End If
        End Function

        Private Sub Calculate(ByRef buffer As Integer, ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)

            ' Reset first, so a command with no formulas reports zero for every quantity.
            buffer = 0
            time = 0
            s3 = 0
            water = 0

            If _formulas.Count = 0 Then Return

            Dim command As String = _command

            Dim f As FormulaContainer = Nothing

            ' Attached only for this calculation; the Finally block detaches it so a shared
            ' evaluator does not keep calling back into this instance.
            AddHandler _evaluator.UnknownVariable, AddressOf UnknownVariableEventHandler

            Try

                ' Must run before evaluation because the formulas refer to parameters as PRM1,
                ' PRM2….
                AddParameters()
                'Calculating all formulas (calc1, calc2, buffer, s3reag, water)
                For Each f In _formulas
                    ' Order matters: each result is stored under its formula name before the next
                    ' formula runs. For example, with PRM1 = 3, Calc1 = PRM1*2 gives 6, and then
                    ' Time = Calc1+4 gives 10.
                    f.result = _evaluator.Evaluate(f.command)

                    If f.result.IsNumber Then
                        _evaluator.SetVariableValue(f.name, f.result.GetNumber(Nothing))
                    Else
                        _evaluator.SetVariableValue(f.name, f.result.GetString(Nothing))
                    End If
                Next

                'Calculating the Buffer, Time...
                For Each f In _formulas
                    ' Formula results are converted to integers only here, after every formula has
                    ' been evaluated.
                    Select Case f.name
                        Case Is = BUFFER_FORMULA
                            buffer = GetTokenValue(f.result)
                        Case Is = TIME_FORMULA
                            time = GetTokenValue(f.result)
                        Case Is = S3_FORMULA
                            s3 = GetTokenValue(f.result)
                        Case Is = WATER_FORMULA
                            water = GetTokenValue(f.result)
                        Case Else
                            'Not a object expression
                    End Select
                    ' Formula variables and, below, the PRM variables are removed so they do not
                    ' carry over to the next command using the same evaluator; when an exception
                    ' is thrown these removals are skipped.
                    _evaluator.Variables.RemoveVariable(f.name)
                Next
                RemoveParameters()
            Catch ex As ExpressionEvaluatorException
                ' Every failure is reported as FailedToCalculateSubFormula, naming the command and
                ' the formula being processed when it occurred.
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateSubFormula, _
                                                New String() {"command: " & command, "formula: " & f.name}, ex)
            Catch cfgEx As ConfigurationErrorsException
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateSubFormula, _
                                                New String() {"command: " & command, "formula: " & f.name}, cfgEx)
            Catch ex As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToCalculateSubFormula, _
                                                New String() {"command: " & command, "formula: " & f.name}, ex)
            Finally
                RemoveHandler _evaluator.UnknownVariable, AddressOf UnknownVariableEventHandler
            End Try

        End Sub

        Private Enum CalculationType
            Buffer = 0
            Time = 1
            S3 = 2
            Water = 3
        End Enum

        Private Sub AddParameters()
            Dim i As Integer
            Dim val As String
            Dim t As Token = Nothing
            ' Position i, counted from 1, defines PRM<i>. If the evaluator already holds
            ' UnknownVariablePrefix plus the value, that number, or the prefixed string, is
            ' copied. Otherwise an invariant float parse gives a number ("2.5" gives 2.5, "1e3"
            ' gives 1000), and any other text becomes UnknownVariablePrefix plus the text.
            For i = 1 To _parameterList.Count
                val = _parameterList(i - 1)

                If _evaluator.Variables.GetVariableValue(ExpressionEvaluator.UnknownVariablePrefix & val, t) Then
                    If t.IsNumber Then
                        _evaluator.SetVariableValue(PARAMETER_PREFIX & i.ToString, t.GetNumber(Nothing))
                    Else
                        _evaluator.SetVariableValue(PARAMETER_PREFIX & i.ToString, ExpressionEvaluator.UnknownVariablePrefix & t.GetString(Nothing))
                    End If
                Else
                    Dim parameterDouble As Double
                    If Double.TryParse(val, NumberStyles.Float, NumberFormatInfo.InvariantInfo, parameterDouble) Then
                        _evaluator.SetVariableValue(PARAMETER_PREFIX & i.ToString, parameterDouble)
                    Else
                        _evaluator.SetVariableValue(PARAMETER_PREFIX & i.ToString, ExpressionEvaluator.UnknownVariablePrefix & val)
                    End If
                End If
            Next
        End Sub

        Private Sub RemoveParameters()
            Dim i As Integer
            For i = 1 To _parameterList.Count
                ' Failures are swallowed so one missing variable does not stop removal of the
                ' rest.
                Try
                    _evaluator.Variables.RemoveVariable(PARAMETER_PREFIX & i.ToString)
                Catch ex As Exception
                    'Do not throw here
                End Try

            Next
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Parses the command lines.
        ''' Examples: *-12345 Inject 
        ''' *Inject "File Name"
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ParseCommand()
            Dim cmdLine As String
            cmdLine = _command
            ' A leading "*" sets the reference-reset flag and is stripped together with the
            ' whitespace after it.
            If cmdLine.StartsWith("*") Then
                cmdLine = cmdLine.Substring(1)
                cmdLine = cmdLine.Trim()
                _timeReferenceReset = True
            End If
            ' A leading "-" or digit is read as the time offset up to the first space, e.g. "*-120
            ' Inject A" gives reset, offset -120 and remainder "Inject A". With no space,
            ' Substring(0, -1) throws; an empty line makes Char.IsNumber throw. In both cases the
            ' constructor reports FailedToParseCommand.
            If cmdLine.StartsWith("-") Or Char.IsNumber(cmdLine, 0) Then
                Dim spacePos As Integer = cmdLine.IndexOf(" ")
                _timeFromReference = Solrato.S200.SharedModules.NumberConverter.String2Integer(cmdLine.Substring(0, spacePos))
                cmdLine = cmdLine.Substring(spacePos)
                cmdLine = cmdLine.Trim
            End If
            Dim stringParser As New StringParser(cmdLine, System.Globalization.NumberFormatInfo.InvariantInfo)
            stringParser.WindToNonWhiteSpaceChar()
            ' The name is either a quoted string or the next whitespace-delimited item; if neither
            ' reads, the remaining text is reported as UnableToParseName.
            If Not (stringParser.TryGetQuotedString(_command) OrElse _
                    stringParser.TryGetWhiteSpaceQuotedItem(_command)) Then
                ' command name validation has occured by RegEx
                Throw New MethodParserException(MethodParserExceptionType.UnableToParseName, _
                                                New String() {stringParser.GetRestOfString()})
            End If
            stringParser.WindToNonWhiteSpaceChar()
            Dim paramGroupStartSeen As Boolean = False
            Dim i As Integer = 1
            ' Each pass reads one item. A single leading % is skipped before reading, and a
            ' leading % left on the value is stripped afterwards.
            While Not stringParser.IsEndReached

                Dim parameterValue As String = ""
                If stringParser.CurrentChar.Equals("%"c) Then
                    stringParser.NextChar()
                End If
                If Not stringParser.TryGetQuotedString(parameterValue) Then
                    If stringParser.TryGetWhiteSpaceQuotedItem(parameterValue) Then
                        ' A bare item starting with "-" that does not parse as a number is treated
                        ' as an option marker and dropped without taking a PRM number, so "-5" is
                        ' kept as a parameter while "-x" is not.
                        If parameterValue.StartsWith("-") AndAlso Not Double.TryParse(parameterValue, Nothing) Then
                            paramGroupStartSeen = True
                            GoToNextWhitespace(stringParser)
                        End If
                    End If
                End If
                stringParser.WindToNonWhiteSpaceChar()
                If parameterValue.StartsWith("%") Then parameterValue = parameterValue.Substring(1)
                ' Only non-empty values are stored, so an empty quoted string consumes no PRM
                ' number.
                If Not paramGroupStartSeen AndAlso parameterValue.Length > 0 Then
                    Me._parameterList.Add(String.Concat(PARAMETER_PREFIX, i.ToString), parameterValue)
                    i += 1
                End If
                paramGroupStartSeen = False
            End While
        End Sub

        Private Sub GoToNextWhitespace(ByVal parser As StringParser)
            ' Advances to the next whitespace character, or stops at the end of the text.
            While Not Char.IsWhiteSpace(parser.CurrentChar)
                If parser.IsEndReached Then Exit While
                parser.NextChar()
            End While
        End Sub

        Private Shared Function GetSection(ByVal section As String) As String
            ' Looks in the cache before calling the configuration; the first lookup for a name,
            ' even one returning Nothing, fills the cache for all instances.
            If _cachedSections.ContainsKey(section) Then
                Return _cachedSections(section)
            End If
            Dim result As String = _
                InstrumentManager.Instance.CommandConfiguration.GetSection(section)
            _cachedSections(section) = result
            Return result
        End Function
        ''' <summary>
        ''' retrieve the sub formulas
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub GetFormulas()
            Dim cfg As CommandConfiguration = InstrumentManager.Instance.CommandConfiguration
            Dim section As String = GetSection(_command & SECTION_SUFFIX)
            ' Without the section the formula list stays empty, and Calculate returns zeros.
            If section IsNot Nothing Then

                Dim currentIndex As Integer = 1
                Dim SpaceIndex As Integer
                ' Reads settings Calc1, Calc2… until one is missing, so a gap stops the scan:
                ' Calc3 is ignored when Calc2 is absent. The text after the first space becomes
                ' the formula with every % removed, e.g. "A %PRM1%*2" gives "PRM1*2". An entry
                ' with no text after a space is skipped but still advances the index.
                Dim formulizedCalc As String = _
                     cfg.GetSetting(_command, "Calc" & currentIndex, True)

                While formulizedCalc IsNot Nothing
                    SpaceIndex = formulizedCalc.IndexOf(" "c)
                    If SpaceIndex <> -1 AndAlso SpaceIndex + 1 < formulizedCalc.Length Then
                        Me._formulas.Add(New FormulaContainer("Calc" & currentIndex, _
                                formulizedCalc.Substring(SpaceIndex + 1).Replace("%", "")))
                    End If
                    currentIndex += 1
                    formulizedCalc = cfg.GetSetting(_command, "Calc" & currentIndex, True)
                End While

                ' Each section line not starting with ";" and holding "=" adds a formula named by
                ' the text before the first "="; these follow the Calc formulas and can use their
                ' results. Lines split on LF only, and names are compared exactly as written with
                ' Time, Buffer, S3Reagent and Water.
                For Each line As String In section.Split(vbLf.ToCharArray)
                    If Not line.StartsWith(";") Then
                        SpaceIndex = line.IndexOf("="c)
                        If SpaceIndex <> -1 Then
                            _formulas.Add(New FormulaContainer(line.Substring(0, SpaceIndex), _
                                line.Substring(SpaceIndex + 1)))
                        End If
                    End If
                Next

            End If
            cfg = Nothing
        End Sub

        ''' <summary>
        ''' Handles the unknown variables. The unknown variable will be left unchanged when calculating the result
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub UnknownVariableEventHandler(ByVal sender As Object, ByVal e As UnknownVariableEventArgs)
            ' A name not yet prefixed is answered with the string token "__" plus the name, so
            ' evaluation continues with the name as a placeholder. A name already starting with
            ' "__" is not wrapped again; it raises MethodParserException of type UnknownVariable
            ' instead.
            If Not e.Name.StartsWith("__") Then
                e.ReturnValue = New Token("__" & e.Name)
            Else
                Dim name As String = e.Name

                Throw New MethodParserException(MethodParserExceptionType.UnknownVariable, _
                                                    New String() {"Variable """ & name & """ missing value"})
            End If
        End Sub

#End Region

#Region "internal classes"
        ''' <summary>
        ''' Holds one formula: its name, which is also the evaluator variable name, the expression
        ''' text, and the result token set by Calculate; the result stays Nothing until then, and
        ''' GetTokenValue turns Nothing into 0.
        ''' </summary>
        Protected Class FormulaContainer
            Public name As String
            Public command As String
            Public result As Token

            Public Sub New(ByVal fName As String, ByVal fCommand As String)
                name = fName
                command = fCommand
            End Sub
        End Class

#End Region

    End Class


End Namespace
