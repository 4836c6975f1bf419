' Represents instrument failures as exceptions carrying an integer error code that packs a module
' id (code \ 256) and a module exit code (code Mod 256), plus an optional sequence line. The
' constructors pick the base exception type from the arguments given, and those that carry a code
' log it to the usage log and to the current run's event data. Human-readable text is resolved
' lazily by InstrumentExitCodeLookup. It scans a lookup file line by line for "module:exit" keys,
' applies template and title directives, and substitutes the formatted code into the chosen
' message. Explanations registered through AddExplanationForExitCode wait in a shared map and are
' attached to the next lookup built for that code.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Solrato.ExceptionManagement
Imports System.Resources


#Region "InstrumentException"
''' <summary>
''' Exception for instrument errors; the code-based constructors record the code and log it as a
''' side effect of construction.
''' </summary>
Public Class InstrumentException
    Inherits SolratoException

    Friend Const OS9ERR_RACKTRAYSENSOR As Integer = &H12C01
    Friend Const OS9ERR_SPAWNFAILURE As Integer = &H12C02

    ''' <summary>
    ''' -1 means no sequence line or no code; FormatExitCode omits the line suffix for -1.
    ''' </summary>
    Private _line As Integer = -1
    Private _errorCode As Integer = -1

    Public ReadOnly Property Type() As InstrumentExceptionType
        Get
            ' Parses the base class's type string back into the enum, ignoring case; the
            ' constructors store the enum's ToString, so the round trip holds.
            Return CType([Enum].Parse(GetType(InstrumentExceptionType), MyBase.Type, True), InstrumentExceptionType)

        End Get
    End Property

    Public ReadOnly Property Line() As Integer
        Get
            Return _line
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

    Public ReadOnly Property ModuleId() As Integer
        Get
            ' Example: OS9ERR_RACKTRAYSENSOR = &H12C01 = 76801 gives 76801 \ 256 = 300 and 76801
            ' Mod 256 = 1. With the default -1, integer division gives 0 and Mod gives -1.
            Return _errorCode \ 256
        End Get
    End Property

    Public ReadOnly Property ModuleExitCode() As Integer
        Get
            Return _errorCode Mod 256
        End Get
    End Property

    Public Sub New(ByVal errorCode As Integer)
        ' OS9ErrorBox takes the raw code as its only message argument.
        MyBase.New(InstrumentExceptionType.OS9ErrorBox.ToString, New String() {errorCode.ToString})

        _errorCode = errorCode
        LogOS9ExitCode(errorCode)
    End Sub

    Public Sub New(ByVal errorCode As Integer, ByVal line As Integer)
        ' SequenceErrorBox takes the code and the sequence line as its two message arguments.
        MyBase.New(InstrumentExceptionType.SequenceErrorBox.ToString, New String() {errorCode.ToString, line.ToString})

        _errorCode = errorCode
        _line = line
        LogOS9ExitCode(errorCode)
    End Sub

    Public Sub New(ByVal type As InstrumentExceptionType)
        MyBase.New(type.ToString)

        ' Of the type-only constructions, only this type gets a code and is logged; any other type
        ' keeps _errorCode at -1.
        If type = InstrumentExceptionType.InvalidRackTraySensorState Then
            _errorCode = OS9ERR_RACKTRAYSENSOR

            LogOS9ExitCode(_errorCode)
        End If
    End Sub

    Public Sub New(ByVal type As InstrumentExceptionType, ByVal arguments As String())
        MyBase.New(type.ToString, arguments)
    End Sub

    Public Function GetExitCodeDescription() As String
        ' The lookup is created on first use by any of the four lookup methods and then reused.
        ' Creating it also takes any pending explanation registered for this code.
        If _exitCodeLookup Is Nothing Then
            _exitCodeLookup = New InstrumentExitCodeLookup(_errorCode, _line)
        End If

        Return _exitCodeLookup.Message
    End Function

    Public Function GetExitCodeTitle() As String
        If _exitCodeLookup Is Nothing Then
            _exitCodeLookup = New InstrumentExitCodeLookup(_errorCode, _line)
        End If

        Return _exitCodeLookup.Title
    End Function

    Public Function HasSoftwareDefinedExplanation() As Boolean
        If _exitCodeLookup Is Nothing Then
            _exitCodeLookup = New InstrumentExitCodeLookup(_errorCode, _line)
        End If

        Return _exitCodeLookup.HasSoftwareDefinedExplanation
    End Function

    Public Function GetSoftwareDefinedExplanation() As String
        If _exitCodeLookup Is Nothing Then
            _exitCodeLookup = New InstrumentExitCodeLookup(_errorCode, _line)
        End If

        Return _exitCodeLookup.SoftwareDefinedExplanation
    End Function

    ''' <summary>
    ''' Shadows, not Overrides: this version runs only when called through an InstrumentException
    ''' reference. It prints the exit code without the zero padding FormatExitCode uses.
    ''' </summary>
    Public Shadows Function ToString() As String
        If Type = InstrumentExceptionType.OS9ErrorBox Then
            Return [String].Format("Instrument error {0}:{1}{2}", ModuleId, ModuleExitCode, vbCrLf & vbCrLf & MyBase.ToString)
        ElseIf Type = InstrumentExceptionType.SequenceErrorBox Then
            Return [String].Format("Instrument error {0}:{1} @ line {2}{3}", ModuleId, ModuleExitCode, _line, vbCrLf & vbCrLf & MyBase.ToString)
        Else
            Return MyBase.ToString
        End If
    End Function

    Private _exitCodeLookup As InstrumentExitCodeLookup

    Private Sub LogOS9ExitCode(ByVal exitCode As Integer)
        UsageLog.LogOS9Exitcode(exitCode)
        ' Uses the InstrumentManager singleton's current method control item, so constructing a
        ' code-carrying exception writes an OS9ERROR event tagged "e" plus the decimal code.
        InstrumentManager.Instance.MethodControlItem.runData.AddEvent(RunDatabase.EventId.OS9ERROR, "e" + exitCode.ToString)
    End Sub
End Class
#End Region

#Region "InstrumentExitCodeLookup"
Public Class InstrumentExitCodeLookup

#Region "Private declarations"
    ''' <summary>
    ''' FindTheMatchingErrorMessage acts on the first key in file order that yields WildCard,
    ''' ModuleMatch or Exact, so file order sets priority, not the order of this enum.
    ''' </summary>
    Private Enum MatchType
        NoMatch
        WildCard
        ModuleMatch
        Exact
        AdditionalInfo
    End Enum
    ''' <summary>
    ''' Shared by all instances; each entry waits here until a lookup for the same code is
    ''' constructed.
    ''' </summary>
    Private Shared _pendingExitcodeExplanationMap As Hashtable = New Hashtable
#End Region

    Public Shared Sub AddExplanationForExitCode(ByVal exitCode As Integer, ByVal explanation As String)
        ' A later registration for the same code replaces an earlier one that has not yet been
        ' taken.
        _pendingExitcodeExplanationMap(exitCode) = explanation
    End Sub

#Region "Private fields"
    Private _exitCode As Integer
    Private _line As Integer = -1
    Private _additionalInformation As String = ""
    Private _template As String = ""
    Private _initialized As Boolean = False
    ''' <summary>
    ''' Default title; a "&lt;title&gt;" directive line or a &lt;title&gt;...&lt;/title&gt; tag in a
    ''' built message replaces it.
    ''' </summary>
    Private _title As String = "Instrument Exception"
    Private _message As String = Nothing
    Private _explanation As String = Nothing
#End Region

    Public ReadOnly Property ExitCode() As Integer
        Get
            Return _exitCode
        End Get
    End Property

    Public ReadOnly Property ModuleId() As Integer
        Get
            Return _exitCode \ 256
        End Get
    End Property

    Public ReadOnly Property ModuleExitCode() As Integer
        Get
            Return _exitCode Mod 256
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            ' The file is read only on the first Message or Title access. _initialized is set even
            ' when reading fails, so the failure text is cached too.
            If Not _initialized Then
                InitializeProperties()
            End If

            Return _message
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            If Not _initialized Then
                InitializeProperties()
            End If

            Return _title
        End Get
    End Property

    Public ReadOnly Property HasSoftwareDefinedExplanation() As Boolean
        Get
            ' Filled in the constructor, so this does not need the lookup file.
            Return _explanation IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property SoftwareDefinedExplanation() As String
        Get
            Return _explanation
        End Get
    End Property

    Public Sub New(ByVal exitCode As Integer, ByVal lineNumber As Integer)
        _exitCode = exitCode
        _line = lineNumber

        ' The explanation is removed once taken, so each registered explanation reaches exactly
        ' one lookup.
        If _pendingExitcodeExplanationMap.ContainsKey(exitCode) Then
            _explanation = CType(_pendingExitcodeExplanationMap(exitCode), String)
            _pendingExitcodeExplanationMap.Remove(exitCode)
        End If
    End Sub

    Public Shared Function GetMessage(ByVal exitCode As Integer, ByVal lineNumber As Integer) As String
        ' Each call builds a new instance and so reads the lookup file again.
        Return New InstrumentExitCodeLookup(exitCode, lineNumber).Message
    End Function

    Public Shared Function GetMessage(ByVal exitCode As Integer) As String
        Return New InstrumentExitCodeLookup(exitCode, -1).Message
    End Function

    Private Shared Function FormatExitCode(ByVal exitCode As Integer, Optional ByVal lineNumber As Integer = -1) As String
        Dim tmp As New StringBuilder()

        tmp.AppendFormat("{0}:{1:000}", exitCode \ 256, exitCode Mod 256)

        If lineNumber <> -1 Then
            tmp.AppendFormat(" @ line {0}", lineNumber)
        End If

        Return tmp.ToString
    End Function

    Private Function CaseInsensitiveReplace(ByVal message As String, ByVal find As String, ByVal replace As String) As String
        ' Start 1 with the default count replaces every occurrence; CompareMethod.Text makes the
        ' match case-insensitive. A Nothing result becomes "" for callers.
        message = Strings.Replace(message, find, replace, 1, , CompareMethod.Text)

        If message Is Nothing Then
            Return ""
        Else
            Return message
        End If
    End Function

    Private Function BuildMessage(ByVal messageTemplate As String) As String
        ' A Static local in an instance method, so the regex is built once per lookup instance.
        ' Because "." does not cross line breaks, the title must sit on one line.
        Static titleRegex As Regex = New Regex("<title>(?<title>.*)</title>", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

        ' The two-character sequence \n in file text becomes a real line break.
        Dim result As String = CaseInsensitiveReplace(messageTemplate, "\n", Environment.NewLine)
        result = CaseInsensitiveReplace(result, _EXITCODE_VARIABLE, FormatExitCode(_exitCode, _line))

        ' Template lines are also passed through this method, so a second <template> line gets
        ' wrapped in the template set before it.
        If _template <> "" Then
            result = CaseInsensitiveReplace(_template, _MESSAGE_VARIABLE, result)
        End If

        Dim titleMatch As Match
        titleMatch = titleRegex.Match(result)
        If titleMatch.Success Then
            _title = titleMatch.Groups("title").Value

            ' An empty <title></title> still overrides the default, using "Instrument Error".
            If _title.Length = 0 Then
                _title = "Instrument Error"
            End If

            ' The title tag is stripped so it does not show in the message body.
            result = titleRegex.Replace(result, "")
        End If

        Return result
    End Function

    Private Function GetMatchType(ByVal matchKey As String) As MatchType
        ' Keys look like "300:1", "300:*", "*:1", "*:*" or "+:1"; anything other than exactly one
        ' colon is a syntax error.
        Dim tmp() As String = matchKey.Split(":".ToCharArray)
        If tmp.Length <> 2 Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidInstrumentExitCodeLookupFileSyntax, New String() {matchKey})
        End If

        Dim module_id As String = tmp(0).Trim
        Dim module_exit_code As String = tmp(1).Trim

        ' "+" keys match on the exit code alone, whatever the module. CInt throws on non-numeric
        ' text, and the caller's handler turns that into a failure message.
        If module_id = "+" Then
            If CInt(module_exit_code) = ModuleExitCode Then
                Return MatchType.AdditionalInfo
            Else
                Return MatchType.NoMatch
            End If
        ElseIf module_id = "*" Then
            ' If the exit-code part does not match, no Return runs and the function yields the
            ' enum default, NoMatch.
            If module_exit_code = "*" OrElse CInt(module_exit_code) = ModuleExitCode Then
                Return MatchType.WildCard
            End If
        Else
            If CInt(module_id) = ModuleId Then
                If module_exit_code = "*" Then
                    Return MatchType.ModuleMatch
                ElseIf CInt(module_exit_code) = ModuleExitCode Then
                    Return MatchType.Exact
                Else
                    Return MatchType.NoMatch
                End If
            Else
                Return MatchType.NoMatch
            End If
        End If
    End Function

    Private Const _TEMPLATE_ID As String = "<template>"
    Private Const _TITLE_ID As String = "<title>"
    Private Const _MATCH_ANY As String = "*"
    Private Const _MATCH_ADDITIONALINFO As String = "+"
    Private Const _EXITCODE_VARIABLE As String = "$(ExitCode)"
    Private Const _MESSAGE_VARIABLE As String = "$(Message)"

    ''' <summary>
    ''' Computed once per process, from the application's startup folder.
    ''' </summary>
    Private Shared _errorLookupFileName_st As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "System", "InstrumentExitCode.Lookup")

    Private Function FindTheMatchingErrorMessage() As String
        ' Opened before the Try, so a missing file escapes to InitializeProperties' handler rather
        ' than the one below. The file is read as Windows-1252.
        Dim reader As New StreamReader(_errorLookupFileName_st, System.Text.Encoding.GetEncoding(1252))

        Const _COMMENT As String = ";"
        Const _COMMENT2 As String = "!"
        Const _EMPTY As String = ""

        Dim sep() As Char = " ".ToCharArray
        Dim lineNumber As Integer = 0
        Try
            Do
                Dim line As String = reader.ReadLine
                If line Is Nothing Then
                    Exit Do
                End If

                lineNumber += 1
                line = line.Trim

                ' After trimming, blank lines and lines starting with ";" or "!" are skipped.
                ' "<template>" sets the wrapping template, "<title>" sets the default title, and
                ' any other line is a key followed by text.
                If line.StartsWith(_COMMENT) OrElse line.StartsWith(_COMMENT2) OrElse line = _EMPTY Then
                    ' do nothing
                ElseIf line.ToLower.StartsWith(_TEMPLATE_ID) Then
                    ' parse template
                    _template = BuildMessage(line.Substring(_TEMPLATE_ID.Length).Trim)

                    ' Ensures a template always has a place for the message; without $(Message)
                    ' the message is appended at its end.
                    If _template.ToUpper.IndexOf(_MESSAGE_VARIABLE.ToUpper) = -1 Then
                        _template &= _MESSAGE_VARIABLE
                    End If
                ElseIf line.ToLower.StartsWith(_TITLE_ID) Then
                    ' parse default title
                    _title = line.Substring(_TITLE_ID.Length).Trim
                Else
                    ' find a match
                    Dim parts() As String
                    ' Splits at the first space only, so "300:1 Some text here" gives the key
                    ' "300:1" and the full remaining text. A line with no space gives one part and
                    ' is rejected.
                    parts = line.Split(sep, 2)
                    parts(0) = parts(0).Trim

                    If parts.Length <> 2 Then
                        Throw New InstrumentManagerException(InstrumentManagerExceptionType.InvalidInstrumentExitCodeLookupFileSyntax, New String() {_errorLookupFileName_st, [String].Format("@ line: {0}", lineNumber)})
                    End If

                    Select Case GetMatchType(parts(0))
                        Case MatchType.NoMatch
                            ' do nothing
                            Continue Do

                        Case MatchType.WildCard, MatchType.ModuleMatch
                            ' Wildcard and module-level matches append the text of the last
                            ' matching "+" line seen above them; exact matches do not.
                            Return BuildMessage(parts(1).TrimEnd(vbCrLf.ToCharArray) & " " & _additionalInformation)

                        Case MatchType.Exact
                            Return BuildMessage(parts(1))

                        Case MatchType.AdditionalInfo
                            ' A later matching "+" line replaces an earlier one, and the scan
                            ' continues.
                            _additionalInformation = parts(1)

                            Continue Do

                        Case Else
                            ' do nothing
                            Continue Do

                    End Select
                End If
            Loop While True

        Catch t As Exception
            ' Any exception during the scan, including the syntax errors thrown above, becomes a
            ' message that names the file line reached. The reader is still closed by Finally.
            Dim tmp As New StringBuilder("Instrument exit code: ")
            tmp.Append(FormatExitCode(_exitCode, _line))
            tmp.Append(Environment.NewLine)
            tmp.Append(Environment.NewLine)
            tmp.AppendFormat("Failed to parse instrument exit code @ line {0} in '{1}'", lineNumber, _errorLookupFileName_st)
            tmp.Append(Environment.NewLine)
            tmp.Append(Environment.NewLine)
            tmp.Append(t.ToString)

            Return tmp.ToString
        Finally
            reader.Close()
        End Try

        ' Reached only when the file ends without a match.
        Return [String].Format("Instrument exit code: {0}", FormatExitCode(_exitCode, _line))
    End Function

    Private Sub InitializeProperties()
        Try
            ' Catches failures that happen outside the scan's own handler, such as opening the
            ' file.
            _message = FindTheMatchingErrorMessage()
        Catch t As Exception
            Dim tmp As New StringBuilder("Instrument exit code: ")
            tmp.Append(FormatExitCode(_exitCode, _line))
            tmp.Append(Environment.NewLine)
            tmp.Append(Environment.NewLine)
            tmp.Append("Exit code lookup failure")
            tmp.Append(Environment.NewLine)
            tmp.Append(t.ToString)

            _message = tmp.ToString
        End Try

        _initialized = True
    End Sub
End Class
#End Region
