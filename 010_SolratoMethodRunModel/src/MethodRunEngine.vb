' Builds the MDL code text for a method run one cycle at a time, and separately reads and writes
' author and description metadata as XML. RunMethod must be called first with MethodList set: it
' produces the start code, which ends with an "APPEND LINES" line and "END". Each later AppendLine
' call then returns the code for the next runnable cycle, and finally the method-finished code
' once. Custom commands are stored under keys built from the current cycle index and the command
' id. They move from pending to started, may wait for a report point, and end when exited or when
' their subsequence reports ready. All `$(...)` and `%name` placeholder handlers read the shared
' `_currentCycle`, so they always resolve against the cycle most recently produced by AppendLine.
Imports log4net
Imports System.Xml
Imports System.Text
Imports System.Collections.Specialized
Imports Solrato.MethodRun.Util
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Holds an author and a description that are read from, and written to, a "metadata" child element
''' of a given XML node.
''' </summary>
Public Class MethodMetaData
    Private Const _METADATA_SECTION_NAME As String = "metadata"
    Private Const _AUTHOR_ELEMENT_NAME As String = "author"
    Private Const _DESCRIPTION_ELEMENT_NAME As String = "description"

    Private _author As String
    Private _description As String

    Public Property Author() As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Throws ModelException if the node has no "metadata" child. Inside that section only "author"
    ''' and "description" elements are used, and a repeated element overwrites the earlier one. A
    ''' field whose element is missing keeps its previous value.
    ''' </summary>
    Public Sub Load(ByVal node As XmlNode)
        Dim metadataSection As XmlNode = node.SelectSingleNode(_METADATA_SECTION_NAME)

        If metadataSection Is Nothing Then
            Throw New ModelException("METADATA_SECTION_DOES_NOT_EXIST")
        End If

        For Each metadataInSection As XmlNode In metadataSection
            If metadataInSection.Name.Equals(_AUTHOR_ELEMENT_NAME) Then
                _author = metadataInSection.InnerText
            ElseIf metadataInSection.Name.Equals(_DESCRIPTION_ELEMENT_NAME) Then
                _description = metadataInSection.InnerText
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always appends a new "metadata" element with author before description, and never removes an
    ''' existing one. Saving twice into the same node therefore gives two sections, and Load reads
    ''' only the first.
    ''' </summary>
    Public Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim metaDataElement As XmlElement = method.CreateElement(_METADATA_SECTION_NAME)
        node.AppendChild(metaDataElement)

        ' Keeps the section element because metaDataElement is reused for each child element
        ' below.
        Dim metaDataParent As XmlElement = metaDataElement

        metaDataElement = method.CreateElement(_AUTHOR_ELEMENT_NAME)
        metaDataElement.InnerText = _author
        metaDataParent.AppendChild(metaDataElement)

        metaDataElement = method.CreateElement(_DESCRIPTION_ELEMENT_NAME)
        metaDataElement.InnerText = _description
        metaDataParent.AppendChild(metaDataElement)

    End Sub
End Class

Public Class MethodRunEngine
    Private _log As ILog
    Private Shared _Instance As MethodRunEngine
    Private _methodList As CycleRunList
    ''' <summary>
    ''' Index into cycleInstanceList of the cycle whose code was last produced. It is -1 before the
    ''' first AppendLine, and it keys every running custom command.
    ''' </summary>
    Private _currentCycle As Integer
    ''' <summary>
    ''' Running custom commands keyed as "cycle_id"; for example, command 7 started during cycle
    ''' index 2 is stored under "2_7".
    ''' </summary>
    Private _runningCustomCommands As KeyValueList
    ''' <summary>
    ''' Id of the custom command started last; OnNewRPoint and the timer retry act only on this
    ''' command.
    ''' </summary>
    Private _customCommandId As Integer
    ''' <summary>
    ''' Ensures the method-finished code is handed out only once per run; later calls get an empty
    ''' string.
    ''' </summary>
    Private _methodFinishedCodeReturned As Boolean
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the thread that created it, through its message loop,
    ''' so the retry runs on that thread.
    ''' </summary>
    Private WithEvents _reportPointTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Result passed to OnSubSeqReady. Only subSeqOk makes it end the custom command with exitCmd.
    ''' </summary>
    Public Enum SubSeqError
        subSeqOk = 0
        subSeqCompile = 1
        subSeqRun = 2
        subSeqInitCmdSet = 3
    End Enum

    ''' <summary>
    ''' Creates the single engine on first access; the constructor is private, so this is the only
    ''' way to get one.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As MethodRunEngine
        Get
            If _Instance Is Nothing Then
                _Instance = New MethodRunEngine()
            End If
            Return _Instance
        End Get
    End Property

    Public Property MethodList() As CycleRunList
        Get
            Return _methodList
        End Get
        Set(ByVal value As CycleRunList)
            _methodList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when no list, or no cycle list, has been loaded.
    ''' </summary>
    Public ReadOnly Property MethodCycleCount() As Integer
        Get
            If _methodList IsNot Nothing AndAlso _methodList.cycleInstanceList IsNot Nothing Then
                Return _methodList.cycleInstanceList.Count
            Else
                Return 0
            End If
        End Get
    End Property

    Private Sub New()
        ' The timer must exist before Initialize runs, because the Tick handler relies on it.
        _reportPointTimer = New System.Windows.Forms.Timer()
        Initialize()
    End Sub

    Public Sub ResetCurrentCycleInMethod()
        _methodFinishedCodeReturned = False
        ' -1 makes the first increment in AppendLine land on cycle index 0.
        _currentCycle = -1
    End Sub

    ''' <summary>
    ''' Requires _methodList to be set. The cycle counter is not reset here, so callers use
    ''' Initialize or ResetCurrentCycleInMethod before a new run.
    ''' </summary>
    Public Function RunMethod() As StringBuilder
        Dim oneCode As New StringBuilder
        ' `\S*` is greedy, so "$(a)$(b)" with no space between matches as one token whose name
        ' becomes "a)$(b". Placeholders separated by whitespace match separately.
        Dim specialCharacters As New Regex("\$\(\S*\)", RegexOptions.IgnoreCase)
        Dim mainStartCodeMatch As New MatchEvaluator(AddressOf MainStartCodeMatchHandler)
        Dim mainStartCode As String

        _methodList.CreateAprogCode(oneCode)

        mainStartCode = _methodList.methodMainStartCode
        ' Fills placeholders from method-level variables only, through MainStartCodeMatchHandler.
        mainStartCode = specialCharacters.Replace(mainStartCode, mainStartCodeMatch)
        oneCode.Append(mainStartCode)

        oneCode.Append("APPEND LINES " & System.Environment.NewLine)
        oneCode.Append("END")

        _log.Debug("Start MDL-Code:  " & oneCode.ToString & "MDL-Code Stops")

        Return oneCode
    End Function

    ''' <summary>
    ''' Returns the code for the next runnable cycle, placed after the given lines. Example: with
    ''' three cycles where index 1 is flagged DoNotRunCycle, the call after cycle 0 steps to 1,
    ''' skips it, and returns the code for index 2.
    ''' </summary>
    Public Function AppendLine(ByVal lines As String) As String
        Dim mdlCodeCycle As CycleCode
        Dim cycleInstance As CycleInstance
        Dim cycleCode As String
        Dim specialCharacters As New Regex("\$\(\S*\)", RegexOptions.IgnoreCase)
        Dim callingCodeMatch As New MatchEvaluator(AddressOf CallingCodeMatchHandler)
        Dim codeBetweenCyclesMatch As New MatchEvaluator(AddressOf CodeBetweenCyclesMatchHandler)
        Dim initialSettingsCode As String
        Dim totalCode As String
        Dim doNotRunCurrentCycle As Boolean

        ' The loop stops at the first unflagged cycle or as soon as the index passes the end of
        ' the list.
        Do
            _currentCycle += 1

            If _currentCycle <= _methodList.cycleInstanceList.Count - 1 Then
                If _methodList.GetCycleInstance(_currentCycle).DoNotRunCycle Then
                    doNotRunCurrentCycle = True
                Else
                    doNotRunCurrentCycle = False
                End If
            Else
                doNotRunCurrentCycle = False
            End If
        Loop While doNotRunCurrentCycle


        ' Past the end, each further call still increments _currentCycle, but it only returns the
        ' finished code once and then "".
        If _currentCycle > _methodList.cycleInstanceList.Count - 1 Then
            'return a finished method code APPEND LINES
            If Not _methodFinishedCodeReturned Then
                _methodFinishedCodeReturned = True
                Return MethodManager.Instance.InstrumentSpecificMdlDll.GenerateMethodFinishedCode(MethodManager.Instance.MethodSettingsItem).ToString
            Else
                Return ""
            End If
        Else
            cycleInstance = _methodList.GetCycleInstance(_currentCycle)

            mdlCodeCycle = cycleInstance.cycleCodeReference

            ' The given lines are joined to the template before replacement, so placeholders in
            ' them are also resolved against the current cycle.
            cycleCode = lines & System.Environment.NewLine & mdlCodeCycle.callingCodeTemplate
            cycleCode = specialCharacters.Replace(cycleCode, callingCodeMatch)
            ' Only the calling code is wrapped; the initial settings code below is not passed
            ' through SplitLine.
            cycleCode = SplitLine(cycleCode)


            initialSettingsCode = cycleInstance.initialSettingsMDLCode

            If initialSettingsCode IsNot Nothing Then
                initialSettingsCode = specialCharacters.Replace(initialSettingsCode, codeBetweenCyclesMatch)
                ' The initial settings come first and are joined with no separator, so that code
                ' must supply its own trailing line break.
                totalCode = initialSettingsCode & cycleCode
            Else
                totalCode = cycleCode
            End If


            Return totalCode
        End If

    End Function

    ''' <summary>
    ''' Resets the cycle position and starts an empty custom-command list, but keeps _methodList;
    ''' Reset clears that as well.
    ''' </summary>
    Public Sub Initialize()
        ResetCurrentCycleInMethod()
        _methodFinishedCodeReturned = False
        _runningCustomCommands = New KeyValueList()
        _log = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ''' <summary>
    ''' Called when a report point arrives. If the last started command is waiting for one, it is
    ''' set back to pending and retried 500 ms later through the timer, since CustCommandStart only
    ''' acts on pending commands.
    ''' </summary>
    Public Sub OnNewRPoint()
        Dim runningCustComm As RunningCustomCommand
        Dim key As String

        key = _currentCycle.ToString & "_" & _customCommandId
        runningCustComm = CType(_runningCustomCommands.ItemValue(key), RunningCustomCommand)

        If runningCustComm IsNot Nothing AndAlso runningCustComm.status = RunningCustomCommand.customCommandStatus.waitForReportPoint Then
            runningCustComm.status = RunningCustomCommand.customCommandStatus.pending
            _reportPointTimer.Interval = 500
            _reportPointTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Marking a command ended stops the later branches in CustCommandStart from killing it or
    ''' running its code.
    ''' </summary>
    Public Sub OnCustCommandExit(ByVal customCommandId As Integer)
        Dim runningCustComm As RunningCustomCommand
        Dim key As String


        key = _currentCycle.ToString & "_" & customCommandId
        runningCustComm = CType(_runningCustomCommands.ItemValue(key), RunningCustomCommand)
        If runningCustComm IsNot Nothing Then
            runningCustComm.status = RunningCustomCommand.customCommandStatus.ended
        End If
    End Sub

    ''' <summary>
    ''' Registers the command under the current cycle, remembers its id for report-point retries,
    ''' and evaluates it at once.
    ''' </summary>
    Public Sub OnCustCommandStart(ByVal customCommandId As Integer, ByVal customCommandLines As String)
        Dim runningCustComm As New RunningCustomCommand(customCommandId, customCommandLines)
        Dim key As String

        key = _currentCycle.ToString & "_" & runningCustComm.customCommandId
        _runningCustomCommands.Add(key, runningCustComm)
        _customCommandId = customCommandId
        CustCommandStart(_customCommandId)
    End Sub

    ''' <summary>
    ''' Acts only on a pending command and sets it to started first, so repeated calls do nothing
    ''' until a report point makes it pending again. The chosen branch decides the outcome: end the
    ''' cycle (exitAprog), end the method (exitMethod), or run its MDL code as a subsequence. The
    ''' subsequence id is stored so OnSubSeqReady can match it.
    ''' </summary>
    Public Sub CustCommandStart(ByVal customCommandId As Integer)
        Dim cycleInstance As CycleInstance
        Dim custCommand As CustomCommandBranch
        Dim subSeq As String
        ' Matches "%" plus word characters; "%Flow" resolves the name "Flow", and a lone "%" gives
        ' an empty name.
        Dim specialCharacters As New Regex("%\w*", RegexOptions.IgnoreCase)
        Dim variableMatch As New MatchEvaluator(AddressOf CustCommandMatchHandler)
        Dim mdlCodeSection As String
        Dim runCustComm As RunningCustomCommand
        Dim evalInfo As CustomCommand.evaluationInfo
        Dim key As String

        key = _currentCycle.ToString & "_" & customCommandId
        runCustComm = CType(_runningCustomCommands.ItemValue(key), RunningCustomCommand)
        If runCustComm.status = RunningCustomCommand.customCommandStatus.pending Then
            runCustComm.status = RunningCustomCommand.customCommandStatus.started

            _log.Debug("CustCommandStart:  " & customCommandId & ",  " & runCustComm.customCommandLines)
            cycleInstance = _methodList.GetCycleInstance(_currentCycle)
            Try
                ' Passes the 1-based cycle number; for example, _currentCycle 0 is passed as 1.
                custCommand = cycleInstance.GetCustCommandBranch(runCustComm.customCommandLines, _currentCycle + 1, evalInfo)
                If custCommand Is Nothing Then
                    ' A wait result leaves the command in waitForReportPoint, so only OnNewRPoint
                    ' can restart its evaluation.
                    If evalInfo = CustomCommand.evaluationInfo.waitForReportPoint Then
                        _log.Debug("CustCommand wait for report point:  " & customCommandId)
                        runCustComm.status = RunningCustomCommand.customCommandStatus.waitForReportPoint
                        Exit Sub
                    Else
                        If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                            MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitMethod)
                            _log.Debug("CustCommand ExitMethod (couldn't fetch custCommandBranch object):  " & customCommandId)
                            Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure during evaluation ends the whole method unless the command has
                ' already ended.
                If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                    MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitMethod)
                End If
                _log.Error(ex.ToString)
                _log.Error("CustCommand ExitMethod (couldn't evaluate condition):  " & customCommandId)
                Exit Sub
            End Try

            If custCommand.customCommandBranchType = CustomCommandBranch.commandType.cycleEnd Then
                If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                    MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitAprog)
                End If
                _log.Debug("CustCommand ExitCycle:  " & customCommandId)
            ElseIf custCommand.customCommandBranchType = CustomCommandBranch.commandType.methodEnd Then
                If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                    MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitMethod)
                End If
                _log.Debug("CustCommand ExitMethod:  " & customCommandId)
            ElseIf custCommand.customCommandBranchType = CustomCommandBranch.commandType.stabilizationPeriod Then
                If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                    _log.Debug("CustCommand Command Sequence:  " & customCommandId)
                    mdlCodeSection = custCommand.mdlCode
                    mdlCodeSection = specialCharacters.Replace(mdlCodeSection, variableMatch)
                    _log.Debug("CustCommand mdlCode:  " & mdlCodeSection)
                    subSeq = MethodManager.Instance.ControlSoftwareAdapterReference.RunSubSeq(mdlCodeSection, IControlSoftwareAdapter.SubSeqType.aProg)
                    ' The returned id is what OnSubSeqReady later compares against codeSectionId.
                    runCustComm.customCommandFileName = subSeq
                End If
            ElseIf custCommand.customCommandBranchType = CustomCommandBranch.commandType.commandStructure Then
                If runCustComm.status <> RunningCustomCommand.customCommandStatus.ended Then
                    _log.Debug("CustCommand Command Sequence:  " & customCommandId)
                    mdlCodeSection = custCommand.mdlCode
                    ' A branch with no code, or empty code, ends the command with exitCmd and runs
                    ' nothing.
                    If mdlCodeSection Is Nothing Then
                        MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitCmd)
                        Exit Sub
                    ElseIf String.Compare(mdlCodeSection, "") = 0 Then
                        MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(customCommandId, 0, IControlSoftwareAdapter.ExitCode.exitCmd)
                        Exit Sub
                    End If
                    mdlCodeSection = specialCharacters.Replace(mdlCodeSection, variableMatch)
                    _log.Debug("CustCommand mdlCode:  " & mdlCodeSection)
                    subSeq = MethodManager.Instance.ControlSoftwareAdapterReference.RunSubSeq(mdlCodeSection, IControlSoftwareAdapter.SubSeqType.aProg)
                    runCustComm.customCommandFileName = subSeq
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Searches every running command in insertion order, not only those of the current cycle. It
    ''' uses an ordinal compare, and the first match is marked ended. A non-OK error code only marks
    ''' the command ended and does not kill it.
    ''' </summary>
    Public Sub OnSubSeqReady(ByVal codeSectionId As String, ByVal errorCode As SubSeqError)
        Dim runCustComm As RunningCustomCommand
        Dim i As Integer
        Dim custCommandId As Integer
        Dim found As Boolean = False

        For i = 0 To _runningCustomCommands.Count - 1 Step 1
            runCustComm = CType(_runningCustomCommands.Item(i).Value, RunningCustomCommand)
            If String.Compare(codeSectionId, runCustComm.customCommandFileName) = 0 Then
                custCommandId = runCustComm.customCommandId
                found = True
                runCustComm.status = RunningCustomCommand.customCommandStatus.ended
                Exit For
            End If
        Next

        If found AndAlso errorCode = SubSeqError.subSeqOk Then
            MethodManager.Instance.ControlSoftwareAdapterReference.CustomCommandKill(custCommandId, 0, IControlSoftwareAdapter.ExitCode.exitCmd)
        End If
    End Sub

    Public Sub Reset()
        ' Drops the method and all commands; Initialize then creates an empty command list, and
        ' MethodCycleCount becomes 0.
        _runningCustomCommands = Nothing
        _methodList = Nothing
        Initialize()
    End Sub

    Public Function GetCycleRunListAdapter() As CycleRunListAdapter
        ' Returns a new adapter over the current list on each call.
        Return New CycleRunListAdapter(_methodList)
    End Function

    ''' <summary>
    ''' Tries the sources in a fixed order: the cycle variable by name, then a keyword by the full
    ''' "$(...)" text, both quoted. Next comes the cycle variable value, which is inserted unquoted.
    ''' Anything unresolved is left as written.
    ''' </summary>
    Private Function CallingCodeMatchHandler(ByVal matchItem As Match) As String
        Dim cycleInstance As CycleInstance
        Dim variable As String
        Dim variableValue As String

        cycleInstance = _methodList.GetCycleInstance(_currentCycle)

        ' Strips "$(" and ")"; for "$(Temp)", of length 7, Substring(2, 4) gives "Temp".
        variable = matchItem.Value.Substring(2, matchItem.Value.Length - 3)

        variableValue = cycleInstance.GetVariableValue(variable)

        If variableValue IsNot Nothing Then
            ' For example, a value of 25 is inserted as "25", including the double quotes.
            variableValue = """" & variableValue & """"
            Return variableValue
        Else
            variableValue = cycleInstance.GetKeyWordValue(matchItem.Value)
            If variableValue IsNot Nothing Then
                variableValue = """" & variableValue & """"
                Return variableValue
            Else
                variableValue = cycleInstance.GetCycleVariableValue(variable)
                If variableValue IsNot Nothing Then
                    Return variableValue
                Else
                    Return matchItem.Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves only from method-level variables, because it runs before any cycle is selected.
    ''' </summary>
    Private Function MainStartCodeMatchHandler(ByVal matchItem As Match) As String
        Dim variable As String
        Dim variableValue As String

        variable = matchItem.Value.Substring(2, matchItem.Value.Length - 3)
        variableValue = _methodList.GetVariableValue(variable)

        If variableValue IsNot Nothing Then
            variableValue = """" & variableValue & """"
            Return variableValue
        Else
            Return matchItem.Value
        End If
    End Function

    ''' <summary>
    ''' Resolves from the values the current cycle provides for its initial settings code;
    ''' unresolved placeholders stay unchanged.
    ''' </summary>
    Private Function CodeBetweenCyclesMatchHandler(ByVal matchItem As Match) As String
        Dim cycleInstance As CycleInstance

        cycleInstance = _methodList.GetCycleInstance(_currentCycle)

        Dim variable As String
        Dim variableValue As String
        variable = matchItem.Value.Substring(2, matchItem.Value.Length - 3)
        variableValue = cycleInstance.GetVariableValueForCodeBetweenCycles(variable)

        If variableValue IsNot Nothing Then
            variableValue = """" & variableValue & """"
            Return variableValue
        Else
            Return matchItem.Value
        End If
    End Function

    Private Function CustCommandMatchHandler(ByVal matchItem As Match) As String
        Dim cycleInstance As CycleInstance = _methodList.GetCycleInstance(_currentCycle)
        ' Takes everything after the leading "%" as the variable name.
        Dim variable As String = matchItem.Value.Substring(1) ' remove the special character '%'
        Dim variableValue As String = cycleInstance.GetVariableValue(variable)

        If variableValue IsNot Nothing Then
            variableValue = """" & variableValue & """"
            Return variableValue
        Else
            Return matchItem.Value
        End If
    End Function

    Private Sub _reportPointTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reportPointTimer.Tick
        Try
            ' Stopping first makes each report point cause a single retry. Exceptions are logged
            ' here because nothing above the timer event would catch them.
            _reportPointTimer.Stop()
            CustCommandStart(_customCommandId)
        Catch ex As Exception
            _log.Error("MethodRunEngine._reportPointTimer_Tick exception = " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' splits the line into words and joins them again so that
    ''' no line exceeds the max letter limit per line
    ''' </summary>
    ''' <param name="line"> line to split </param>
    ''' <returns> concatenated line after being processed </returns>
    Private Shared Function SplitLine(ByVal line As String) As String
        ' Words are split only on spaces outside double quotes, so tabs and line breaks stay
        ' inside words and do not reset the length count. Words are rejoined with single spaces,
        ' and a new line starting with "... " is begun whenever adding the next word would reach
        ' 127 characters.
        Dim words As StringCollection = New StringCollection()
        Dim stringLength As Integer = line.Length
        Dim ignoreSpace As Boolean = False
        Dim startIndex As Integer = 0
        Dim index As Integer
        Dim word As String
        Dim newString As New StringBuilder()

        For index = 0 To stringLength - 1 Step 1
            ' Each double quote toggles quoting, so an unmatched quote keeps the rest of the line
            ' as one word.
            If line.Chars(index).Equals(""""c) Then
                'Ignore chars within ". If a space is detected but we are not ignoring the str.
                'then extract the word from the srting
                ignoreSpace = Not ignoreSpace
            ElseIf (line.Chars(index).Equals(" "c)) And Not ignoreSpace Then
                word = (line.Substring(startIndex, index - startIndex)).Trim()
                If word.Length > 0 Then	'Extrac words and add them to the collection
                    words.Add(word)
                End If
                ' The next word starts at this space, and Trim removes it later.
                startIndex = index
            End If
        Next
        'From startIndex to stringLength comes the last word.
        word = (line.Substring(startIndex, stringLength - startIndex)).Trim()
        If word.Length > 0 Then	'Extrac words and add them to the collection
            words.Add(word)
        End If

        For Each str As String In words
            If newString.Length = 0 Then
                ' The counter starts at the first word's length.
                stringLength = str.Length
                newString.Append(str)
            ElseIf (stringLength + str.Length + 1) < 127 Then
                newString.Append(" ")
                newString.Append(str)
                stringLength = stringLength + str.Length + 1
            Else
                newString.Append(System.Environment.NewLine)
                newString.Append("... ")
                newString.Append(str)
                ' The 4 counts the "... " prefix, so the example word leaves the new line at
                ' length 10.
                stringLength = 4 + str.Length
            End If
        Next
        Return newString.ToString()
    End Function

End Class
