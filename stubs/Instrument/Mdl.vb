' Stands in for the method compiler of the method server BMethLnk: reads an MDL method (DEFINE
' APROG/SPROG ... END programs and the MAIN section calling them), reports the first error line,
' schedules the commands of a program in time and adjusts the time notation.

Namespace SimulatedInstrument

    Friend Class MdlException
        Inherits Exception

        Friend ReadOnly Line As Integer

        Friend Sub New(ByVal line As Integer, ByVal message As String)
            MyBase.New(message)
            Me.Line = line
        End Sub
    End Class

    ''' <summary>One statement; continuation lines ("...") are joined to it.</summary>
    Friend Class MdlLine
        Friend ReadOnly Number As Integer
        Friend ReadOnly Text As String
        Friend ReadOnly Words As List(Of String)
        ''' <summary>The comment ("! ...") just before the statement, e.g. the solution an injection takes.</summary>
        Friend Comment As String = ""

        Friend Sub New(ByVal number As Integer, ByVal text As String)
            Me.Number = number
            Me.Text = text
            Words = Tokenize(text)
        End Sub

        Friend ReadOnly Property Keyword As String
            Get
                Return Words(0).ToUpperInvariant()
            End Get
        End Property

        ''' <summary>Splits on blanks; double or single quotes keep blanks inside an item and are removed.</summary>
        Friend Shared Function Tokenize(ByVal text As String) As List(Of String)
            Dim words As New List(Of String)
            Dim word As New System.Text.StringBuilder()
            Dim quote As Char = Nothing
            Dim quoted As Boolean
            For Each c As Char In text
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing Else word.Append(c)
                ElseIf c = """"c OrElse c = "'"c Then
                    quote = c
                    quoted = True
                ElseIf Char.IsWhiteSpace(c) Then
                    If word.Length > 0 OrElse quoted Then words.Add(word.ToString())
                    word.Clear()
                    quoted = False
                Else
                    word.Append(c)
                End If
            Next
            If word.Length > 0 OrElse quoted Then words.Add(word.ToString())
            Return words
        End Function

        ''' <summary>A time of the method: seconds, or minutes:seconds, with an optional sign.</summary>
        Friend Shared Function TryParseTime(ByVal text As String, ByRef seconds As Double) As Boolean
            Dim negative As Boolean = text.StartsWith("-")
            Dim parts() As String = text.TrimStart("-"c).Split(":"c)
            Dim value As Double
            seconds = 0
            If parts.Length > 2 Then Return False
            For Each part As String In parts
                If Not Double.TryParse(part, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, value) Then Return False
                seconds = seconds * 60 + value
            Next
            If negative Then seconds = -seconds
            Return True
        End Function
    End Class

    ''' <summary>A command of a program with its time: "[*] [time] COMMAND arguments".</summary>
    Friend Class MdlStep
        Friend ReadOnly Line As Integer
        Friend ReadOnly Command As String
        Friend ReadOnly Args As List(Of String)
        ''' <summary>Seconds from the last reference point, when the line gives a time.</summary>
        Friend ReadOnly Offset As Double?
        ''' <summary>The command starts a new reference point ("*").</summary>
        Friend ReadOnly Reference As Boolean
        Friend ReadOnly Comment As String
        Friend Start As Double
        ''' <summary>The seconds a report point averages (and fits its slope) over when its RPOINT gives no -w.</summary>
        Friend Const ReportPointWindow As String = "5"

        Friend Sub New(ByVal line As MdlLine, ByVal parameters As Dictionary(Of String, String))
            Me.Line = line.Number
            Comment = line.Comment
            Dim words As New List(Of String)(line.Words)
            If words(0) = "*" OrElse words(0).StartsWith("*") Then
                Reference = True
                If words(0) = "*" Then words.RemoveAt(0) Else words(0) = words(0).Substring(1)
            End If
            Dim seconds As Double
            If words.Count > 0 AndAlso (words(0).StartsWith("-") OrElse Char.IsDigit(words(0)(0))) Then
                If Not MdlLine.TryParseTime(words(0), seconds) Then Throw New MdlException(line.Number, "Invalid time " & words(0))
                Offset = seconds
                words.RemoveAt(0)
            End If
            If words.Count = 0 Then Throw New MdlException(line.Number, "Command missing")
            Command = words(0).ToUpperInvariant()
            Args = words.Skip(1).Select(Function(word) Substitute(word, parameters)).ToList()
        End Sub

        Private Shared Function Substitute(ByVal word As String, ByVal parameters As Dictionary(Of String, String)) As String
            Dim name As String = word.TrimStart("%"c)
            If parameters IsNot Nothing AndAlso parameters.ContainsKey(name) Then Return parameters(name)
            Return word
        End Function

        ''' <summary>The numeric arguments, in order.</summary>
        Friend Function Numbers() As List(Of Double)
            Dim values As New List(Of Double)
            Dim value As Double
            For Each arg As String In Args
                If Double.TryParse(arg, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then values.Add(value)
            Next
            Return values
        End Function

        ''' <summary>An injection: its contact and dissociation time, from "volume flow [dissociation]"
        ''' (regeneration: "sample regeneration-volume flow"), or Nothing for other commands.</summary>
        Friend Function Injection() As Tuple(Of Double, Double)
            If Not (Command.EndsWith("INJECT") OrElse Command.EndsWith("REGEN") OrElse Command = "CARRYOVER") Then Return Nothing
            Dim values As List(Of Double) = Numbers()
            Dim regeneration As Boolean = Command.EndsWith("REGEN")
            ' SeqKInject predip position volume flow dissociation counter [-L]
            If Command = "SEQKINJECT" AndAlso Args.Count >= 5 Then values = Args.Skip(2).Take(3).Select(Function(arg) Val(arg)).ToList()
            If values.Count >= 3 AndAlso Not regeneration Then values = values.Skip(values.Count - 3).ToList() Else values.Add(0)
            If values.Count < 3 OrElse values(values.Count - 2) <= 0 Then Return Tuple.Create(60.0, 0.0)
            Dim volume As Double = values(values.Count - 3)
            Dim flow As Double = values(values.Count - 2)
            Return Tuple.Create(volume / flow * 60, If(regeneration, 0, values(values.Count - 1)))
        End Function

        ''' <summary>Seconds the command takes on the instrument.</summary>
        Friend Function Duration() As Double
            Dim times As Tuple(Of Double, Double) = Injection()
            If times IsNot Nothing Then Return times.Item1 + times.Item2
            If Command = "WAIT" Then Return Numbers().LastOrDefault()
            Return 0
        End Function

        Friend ReadOnly Property Name As String
            Get
                Return Args.FirstOrDefault(Function(arg) Not arg.StartsWith("-"))
            End Get
        End Property

        ''' <summary>The value of an option such as "-w10" or "-w 10", or Nothing.</summary>
        Friend Function OptionValue(ByVal key As String) As String
            For i As Integer = 0 To Args.Count - 1
                If Args(i).Equals(key, StringComparison.OrdinalIgnoreCase) AndAlso i + 1 < Args.Count Then Return Args(i + 1)
                If Args(i).StartsWith(key, StringComparison.OrdinalIgnoreCase) AndAlso Args(i).Length > key.Length Then Return Args(i).Substring(key.Length)
            Next
            Return Nothing
        End Function
    End Class

    Friend Class MdlProgram
        Friend ReadOnly Name As String
        Friend ReadOnly Parameters As New List(Of String)
        Friend ReadOnly Lines As New List(Of MdlLine)

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        ''' <summary>The commands with the arguments of a call and their start times; <paramref name="ending"/>
        ''' is the time the cycle ends, after the last command and the last report point window.</summary>
        Friend Function Schedule(ByVal values As IList(Of String), ByRef ending As Double) As List(Of MdlStep)
            Dim arguments As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To Parameters.Count - 1
                arguments(Parameters(i)) = values(i)
            Next
            Dim steps As List(Of MdlStep) = Lines.Select(Function(line) New MdlStep(line, arguments)).ToList()
            Dim reference As Double = 0
            Dim previousEnd As Double = 0
            Dim offset As Double = 0
            ending = 5
            For Each command As MdlStep In steps
                command.Start = If(command.Offset.GetValueOrDefault() > 0, Math.Max(reference + command.Offset.Value, previousEnd), previousEnd)
                Select Case command.Command
                    Case "RPOFS"
                        offset += command.Numbers().FirstOrDefault()
                    Case "RPOINT"
                        Dim window As Double
                        MdlLine.TryParseTime(If(command.OptionValue("-w"), MdlStep.ReportPointWindow), window)
                        ending = Math.Max(ending, reference + command.Offset.GetValueOrDefault() + offset + window + 1)
                    Case Else
                        If command.Reference Then
                            reference = command.Start
                            offset = 0
                        End If
                        previousEnd = command.Start + command.Duration()
                End Select
            Next
            ending = Math.Max(ending, previousEnd)
            Return steps
        End Function
    End Class

    Friend Class MdlMethod
        Friend ReadOnly Programs As New Dictionary(Of String, MdlProgram)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Main As New List(Of MdlLine)
        ''' <summary>The first line with an error, 0 when the method is correct.</summary>
        Friend ReadOnly ErrorLine As Integer
        Friend ReadOnly ErrorText As String = ""

        Friend Sub New(ByVal text As String)
            Try
                Parse(text)
                For Each statement As MdlLine In Main.Where(AddressOf IsCall)
                    Dim program As MdlProgram = Nothing
                    If statement.Words.Count < 2 OrElse Not Programs.TryGetValue(statement.Words(1), program) Then Throw New MdlException(statement.Number, "Unknown program")
                    If statement.Words.Count - 2 < program.Parameters.Count Then Throw New MdlException(statement.Number, "Parameters missing")
                    program.Schedule(statement.Words.Skip(2).ToList(), Nothing)
                Next
            Catch ex As MdlException
                ErrorLine = ex.Line
                ErrorText = ex.Message
            End Try
        End Sub

        Friend Shared Function IsCall(ByVal statement As MdlLine) As Boolean
            Return statement.Keyword = "APROG" OrElse statement.Keyword = "SPROG"
        End Function

        Friend Function ProgramOf(ByVal statement As MdlLine) As MdlProgram
            Return Programs(statement.Words(1))
        End Function

        Friend ReadOnly Property Cycles As Integer
            Get
                Return Main.Where(AddressOf IsCall).Count()
            End Get
        End Property

        ''' <summary>Seconds the cycles take; 0 for a method with an error.</summary>
        Friend Function EstimatedTime() As Double
            Dim total As Double
            If ErrorLine <> 0 Then Return 0
            For Each statement As MdlLine In Main.Where(AddressOf IsCall)
                Dim ending As Double
                ProgramOf(statement).Schedule(statement.Words.Skip(2).ToList(), ending)
                total += ending
            Next
            Return total
        End Function

        ''' <summary>The statements of the text, with continuation lines joined.</summary>
        Friend Shared Function Statements(ByVal text As String) As List(Of MdlLine)
            Dim lines() As String = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
            Dim result As New List(Of MdlLine)
            Dim comment As String = ""
            Dim i As Integer = 0
            While i < lines.Length
                Dim number As Integer = i + 1
                Dim line As String = lines(i).Trim()
                i += 1
                While i < lines.Length AndAlso lines(i).TrimStart().StartsWith("...")
                    line &= lines(i).TrimStart().Substring(3)
                    i += 1
                End While
                If line.StartsWith("!") Then
                    comment = line.TrimStart("!"c).Trim()
                ElseIf line <> "" Then
                    result.Add(New MdlLine(number, line) With {.Comment = comment})
                    comment = ""
                End If
            End While
            Return result
        End Function

        Private Sub Parse(ByVal text As String)
            Dim program As MdlProgram = Nothing
            Dim inMain As Boolean
            Dim mainSeen As Boolean
            Dim sectionLine As Integer
            Dim all As List(Of MdlLine) = Statements(text)
            For Each statement As MdlLine In all
                If program Is Nothing AndAlso Not inMain Then
                    sectionLine = statement.Number
                    If statement.Keyword = "MAIN" AndAlso Not mainSeen Then
                        inMain = True
                        mainSeen = True
                    ElseIf statement.Keyword = "DEFINE" AndAlso statement.Words.Count >= 3 AndAlso
                            {"APROG", "SPROG", "LOOP"}.Contains(statement.Words(1).ToUpperInvariant()) Then
                        program = New MdlProgram(statement.Words(2))
                        If Programs.ContainsKey(program.Name) Then Throw New MdlException(statement.Number, "Program defined twice")
                        Programs.Add(program.Name, program)
                    Else
                        Throw New MdlException(statement.Number, "DEFINE or MAIN expected")
                    End If
                ElseIf statement.Keyword = "END" AndAlso statement.Words.Count = 1 Then
                    program = Nothing
                    inMain = False
                ElseIf program Is Nothing Then
                    Main.Add(statement)
                ElseIf statement.Keyword = "PARAM" Then
                    program.Parameters.AddRange(statement.Words.Skip(1).Select(Function(word) word.TrimStart("%"c)).Where(Function(word) word <> ""))
                Else
                    program.Lines.Add(statement)
                End If
            Next
            If program IsNot Nothing OrElse inMain Then Throw New MdlException(sectionLine, "END missing")
            If Not mainSeen Then Throw New MdlException(If(all.Count = 0, 1, all.Last().Number), "MAIN missing")
        End Sub

        ''' <summary>Writes the times of the commands in seconds, or else as minutes:seconds.</summary>
        Friend Shared Function Adjust(ByVal text As String, ByVal seconds As Boolean) As String
            Dim lines() As String = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
            For i As Integer = 0 To lines.Length - 1
                Dim indent As String = lines(i).Substring(0, lines(i).Length - lines(i).TrimStart().Length)
                Dim words As List(Of String) = lines(i).Trim().Split(" "c).ToList()
                Dim index As Integer = If(words(0) = "*", 1, 0)
                Dim time As String = If(index < words.Count, words(index).TrimStart("*"c), "")
                Dim value As Double
                If time <> "" AndAlso (time.StartsWith("-") OrElse Char.IsDigit(time(0))) AndAlso MdlLine.TryParseTime(time, value) Then
                    Dim formatted As String
                    If seconds Then
                        formatted = value.ToString(CultureInfo.InvariantCulture)
                    Else
                        formatted = If(value < 0, "-", "") & (Math.Abs(value) \ 60).ToString(CultureInfo.InvariantCulture) & ":" &
                            (Math.Abs(value) Mod 60).ToString("00", CultureInfo.InvariantCulture)
                    End If
                    words(index) = words(index).Substring(0, words(index).Length - time.Length) & formatted
                    lines(i) = indent & String.Join(" ", words)
                End If
            Next
            Return String.Join(vbCrLf, lines)
        End Function
    End Class

End Namespace
