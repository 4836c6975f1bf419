' BatchEvaluator extends ExpressionEvaluator to run a report-definition script, parsed into a
' CommandBlock, against an optional ResultFile. The constructors register array and string
' functions, plus GetItem bound to the result file's report points. Run resets per-run state,
' opens the log, runs the root block and always closes the log. While the block runs, script
' commands call back into the Friend members: to log, to build a tree of ResultItems, to keep
' array variables and to report progress. CreateMatchingBatchEvaluator picks a script by running
' candidates, and SaveVariables writes the collected results once a run has finished.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Linq
Imports Solrato.Math.ExpressionEvaluator

Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Imports Solrato.Framework
Imports System.Text

''' <summary>
''' Main class for batch interpreter/evaluator
''' </summary>
Public Class BatchEvaluator
    Inherits ExpressionEvaluator

    ''' <summary>
    ''' Set by the shared constructor to a folder under the user's local application data; the
    ''' shared constructor also creates that folder.
    ''' </summary>
    Private Shared _workDirectory As String
    ''' <summary>
    ''' Each instance copies this into _logFileName when it is constructed, so a later change
    ''' affects only instances created after it.
    ''' </summary>
    Private Shared _defaultLogFileName As String

    ''' <summary>
    ''' Stays Nothing when the instance is built from a file name alone; set through
    ''' AttachToResultFile.
    ''' </summary>
    Private _resultFile As ResultFile
    Private _reportDefinitionFileName As String = ""
    ''' <summary>
    ''' Parsed once in the constructor; each Run executes it again from the start.
    ''' </summary>
    Private _rootCommandBlock As CommandBlock
    ''' <summary>
    ''' Open only during Run, and Nothing at all other times; Log and LogInput do nothing while it
    ''' is Nothing.
    ''' </summary>
    Private _logStream As StreamWriter
    Private _logFileName As String

    ''' <summary>
    ''' Keys are compared case-insensitively with the invariant culture, and each entry is also
    ''' registered as an evaluator function under the same name.
    ''' </summary>
    Private _arrayVariables As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    ''' <summary>
    ''' Cleared at the start of each Run; its CurrentVariableFormat is applied when values are
    ''' stored in result items.
    ''' </summary>
    Private _formattedVariables As VariableValues

    ''' <summary>
    ''' Reset by Run from the script's protocol selection; the script changes it through
    ''' SetFoundMatchingProtocol.
    ''' </summary>
    Private _foundMatchingProtocol As Boolean

    Private _enableProgressEvents As Boolean
    ''' <summary>
    ''' Reset to zero by Run and raised by one on each UpdateRunProgress call.
    ''' </summary>
    Private _executedLineCount As Integer
    Public Event RunProgress(ByVal sender As Object, ByVal e As RunProgressEventArgs)

    Private _abortRun As Boolean = False
    ''' <summary>
    ''' Guards _abortRun so that AbortRun, called from another thread, and Aborted see a consistent
    ''' flag.
    ''' </summary>
    Private _abortRunSync As New Object

    ''' <summary>
    ''' The root has no parent and an empty name; _currentResultItem starts at the root and moves
    ''' through SetCurrentResultItem.
    ''' </summary>
    Private _rootResultItem As ResultItem
    Private _currentResultItem As ResultItem

    Private _useAllVariablesAsResults As Boolean = False
    ''' <summary>
    ''' Holds the Regex objects built by AddSkipResultId and checked by SetCurrentResultItemValue.
    ''' </summary>
    Private _skipResultIdRegexArray As New ArrayList()


#Region " Log file "

    Public Property LogFileName() As String
        Get
            Return _logFileName
        End Get
        Set(ByVal Value As String)
            _logFileName = Value
        End Set
    End Property


#End Region

    Public ReadOnly Property ResultFile() As ResultFile
        Get
            Return _resultFile
        End Get
    End Property

    Public ReadOnly Property ReportDefinitionFileName() As String
        Get
            Return _reportDefinitionFileName
        End Get
    End Property

    Public ReadOnly Property FormattedVariableValues() As VariableValues
        Get
            Return _formattedVariables
        End Get
    End Property

    Public ReadOnly Property Results() As ResultItem
        Get
            Return _rootResultItem
        End Get
    End Property

    Public Property EnableProgressEvents() As Boolean
        Get
            Return _enableProgressEvents
        End Get
        Set(ByVal Value As Boolean)
            _enableProgressEvents = Value
        End Set
    End Property

    Public ReadOnly Property Aborted() As Boolean
        Get
            SyncLock _abortRunSync
                Return _abortRun
            End SyncLock
        End Get
    End Property

    Friend ReadOnly Property FoundMatchingProtocol() As Boolean
        Get
            Return _foundMatchingProtocol
        End Get
    End Property

    Friend Property UseAllVariablesAsResults() As Boolean
        Get
            Return _useAllVariablesAsResults
        End Get
        Set(ByVal Value As Boolean)
            _useAllVariablesAsResults = Value
        End Set
    End Property

    ''' <summary>
    ''' static directory which is in common application datas and used for the TempFolderName in the RTF Report Generator add-ins
    ''' workDirectory can be changed with a call to static property. But then TempFolderName must be cleaned manually. (See method override of BiaReportWrapper in BiaEvalWrapper)
    ''' </summary>
    Public Shared Property WorkDirectory() As String
        Get
            Return _workDirectory
        End Get
        Set(ByVal Value As String)
            ' The default log is moved only if it lies in the current work directory, compared
            ' case-insensitively, so this test must run before _workDirectory is overwritten. For
            ' example, a work directory C:\A with log C:\A\BatchEvaluator.log, changed to D:\B,
            ' gives D:\B\BatchEvaluator.log; a log kept elsewhere stays unchanged.
            If (_defaultLogFileName IsNot Nothing AndAlso _defaultLogFileName.Length > 0) AndAlso (String.Compare(Path.GetDirectoryName(_defaultLogFileName), _workDirectory, True) = 0) Then
                _defaultLogFileName = Path.Combine(Value, Path.GetFileName(_defaultLogFileName))
            End If
            _workDirectory = Value
        End Set
    End Property

    Public Shared Property DefaultLogFileName() As String
        Get
            Return _defaultLogFileName
        End Get
        Set(ByVal Value As String)
            _defaultLogFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Searches depth-first: it tries the .brd files of a directory first, then recurses into each
    ''' subdirectory. A candidate is run in full only if its script contains a protocol selection,
    ''' and the first one whose run sets FoundMatchingProtocol is returned. Nothing means that no
    ''' file matched.
    ''' </summary>
    Public Shared Function CreateMatchingBatchEvaluator(ByVal resultFile As ResultFile, ByVal searchDirectory As String) As BatchEvaluator
        For Each file As String In System.IO.Directory.GetFiles(searchDirectory, "*.brd")
            Dim evaluator As BatchEvaluator = New BatchEvaluator(file, resultFile)
            If evaluator.ContainsProtocolSelection Then
                evaluator.Run()
                If evaluator.FoundMatchingProtocol Then
                    Return evaluator
                End If
            End If
        Next
        For Each subDirectory As String In System.IO.Directory.GetDirectories(searchDirectory)
            Dim evaluator As BatchEvaluator = CreateMatchingBatchEvaluator(resultFile, subDirectory)
            If evaluator IsNot Nothing Then
                Return evaluator
            End If
        Next
        Return Nothing
    End Function

    Shared Sub New()

        ' CreateDirectory does nothing if the folder already exists, so running this on every
        ' start is harmless.
        _workDirectory = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "Solrato\RTFReportGenerator")
        Directory.CreateDirectory(_workDirectory)

        _defaultLogFileName = Path.Combine(_workDirectory, "BatchEvaluator.log")
    End Sub

    Friend Sub New()
        MyBase.New()
        ' A null or empty log name makes Run skip logging entirely.
        _logFileName = _defaultLogFileName
        _formattedVariables = New VariableValues(Me)
        ' Several names share one implementation (Average/Avg, Intercept/Icpt, Median/Med,
        ' StDev/Sd, Len/Length), so scripts may use either spelling.
        Functions.AddOrOverrideFunction(New FunctionDelegate("Average", AddressOf ArrayFunctions.Average, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Avg", AddressOf ArrayFunctions.Average, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Concat", AddressOf ArrayFunctions.Concat, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Intercept", AddressOf ArrayFunctions.Intercept, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Icpt", AddressOf ArrayFunctions.Intercept, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Max", AddressOf ArrayFunctions.Max, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Min", AddressOf ArrayFunctions.Min, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Median", AddressOf ArrayFunctions.Median, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Med", AddressOf ArrayFunctions.Median, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Slope", AddressOf ArrayFunctions.Slope, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("StDev", AddressOf ArrayFunctions.StDev, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Sd", AddressOf ArrayFunctions.StDev, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("StDevP", AddressOf ArrayFunctions.StDevP, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Sum", AddressOf ArrayFunctions.Sum, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Count", AddressOf ArrayFunctions.Count, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("RemoveBadValues", AddressOf ArrayFunctions.RemoveBadValues, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Pack", AddressOf ArrayFunctions.Pack, 1, False))

        Functions.AddOrOverrideFunction(New FunctionDelegate("Mid", AddressOf CustomFunctions.Mid, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Left", AddressOf CustomFunctions.Left, 2, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Right", AddressOf CustomFunctions.Right, 2, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Len", AddressOf CustomFunctions.StringLength, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Length", AddressOf CustomFunctions.StringLength, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("LCase", AddressOf CustomFunctions.LCase, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("UCase", AddressOf CustomFunctions.UCase, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("PCase", AddressOf CustomFunctions.PCase, 1, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("InStr", AddressOf CustomFunctions.InStr, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("InStrR", AddressOf CustomFunctions.InStrR, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("Trim", AddressOf CustomFunctions.Trim, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("LTrim", AddressOf CustomFunctions.LTrim, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("RTrim", AddressOf CustomFunctions.RTrim, 1, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("FormatDateTime", AddressOf CustomFunctions.FormatDateTime, 2, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("SaveVar", AddressOf CustomFunctions.SaveVar, 2, False))
        Functions.AddOrOverrideFunction(New FunctionDelegate("SaveResultFile", AddressOf CustomFunctions.SaveResultFile, 0, True))
        Functions.AddOrOverrideFunction(New FunctionDelegate("IsNA", AddressOf CustomFunctions.IsNA, 1, False, True))

        _rootResultItem = New ResultItem(Nothing, "")
        _currentResultItem = _rootResultItem

        _useAllVariablesAsResults = False

    End Sub

    ''' <summary>
    ''' Constructor for batch interpreter
    ''' </summary>
    Public Sub New(ByVal reportDefinitionFileName As String)
        Me.New()
        _reportDefinitionFileName = reportDefinitionFileName

        ' Reads as code page 1252 unless a byte order mark is found, because
        ' detectEncodingFromByteOrderMarks is True.
        Using theFile As StreamReader = New StreamReader(reportDefinitionFileName, System.Text.Encoding.GetEncoding(1252), True)
            _rootCommandBlock = New CommandBlock(theFile)
        End Using
    End Sub

    Public Sub New(ByVal reportDefinitionFileName As String, ByVal resultFile As ResultFile)
        Me.New()
        _reportDefinitionFileName = reportDefinitionFileName
        ' Attaching here registers GetItem for this result file before the script is parsed.
        Me.AttachToResultFile(resultFile)
        Using theFile As StreamReader = New StreamReader(reportDefinitionFileName, System.Text.Encoding.GetEncoding(1252), True)
            _rootCommandBlock = New CommandBlock(theFile)
        End Using
    End Sub

    ''' <summary>
    ''' The reader is not disposed here; the caller keeps ownership of textStream.
    ''' </summary>
    Public Sub New(ByVal textStream As TextReader, ByVal resultFile As ResultFile)
        Me.New()
        Me.AttachToResultFile(resultFile)
        _rootCommandBlock = New CommandBlock(textStream)
    End Sub

    ''' <summary>
    ''' Script commands are written with a "&gt;" prefix, while LogInput writes its text unmarked,
    ''' which keeps the two apart in the log.
    ''' </summary>
    Friend Sub Log(ByVal text As String)
        If _logStream Is Nothing Then Return
        _logStream.Write(">")
        _logStream.WriteLine(text)
    End Sub

    Friend Sub LogInput(ByVal text As String)
        If _logStream Is Nothing Then Return
        _logStream.WriteLine(text)
    End Sub

    ''' <summary>
    ''' The script runs over this result file: its tags select the protocol, SaveResultFile
    ''' saves it, and GetItem(column, n, lookup column, value, ...) reads the n-th matching
    ''' report point, e.g. GetItem("AbsResp", 2, "Id", "Check").
    ''' </summary>
    Friend Sub AttachToResultFile(ByVal resultFile As ResultFile)
        _resultFile = resultFile
        ' The delegate is bound to this result file's ReportPoints, so a later attach replaces
        ' GetItem with one for the new file.
        If resultFile IsNot Nothing Then Functions.AddOrOverrideFunction(New FunctionDelegate("GetItem", AddressOf resultFile.ReportPoints.GetItem, 4, True))
    End Sub

    Friend Sub SetFoundMatchingProtocol(ByVal match As Boolean)
        _foundMatchingProtocol = match
    End Sub

    Friend Function SetCurrentResultItem(ByVal path As String) As ResultItem
        ' A path starting with "." is resolved relative to the current item, and any other path is
        ' resolved from the root; the item found or created becomes the new current item.
        If path.StartsWith(".") Then
            _currentResultItem = _currentResultItem.GetOrCreateResultItem(path)
        Else
            _currentResultItem = _rootResultItem.GetOrCreateResultItem(path)
        End If
        Return _currentResultItem
    End Function

    Friend Sub SetCurrentResultItemValue(ByVal name As String, ByVal value As Token, Optional ByVal force As Boolean = False)
        ' Unless force is set, a name that matches any skip pattern is silently dropped and
        ' nothing is stored.
        If Not force Then
            For Each regex As Regex In _skipResultIdRegexArray
                If regex.IsMatch(name) Then
                    Return
                End If
            Next
        End If
        _currentResultItem.GetOrCreateResultItem(name, value, _formattedVariables.CurrentVariableFormat)
    End Sub

    Friend Sub AddSkipResultId(ByVal id As String)
        ' create a regexp based on the wildcards * and # in the id and 
        ' store it for later use in SetCurrentResultItemValue
        Dim rid As String = System.Text.RegularExpressions.Regex.Escape(id.Trim)
        ' Regex.Escape has turned each * into \*, and an escaped star at either end becomes an
        ' anchor. For example, "*Temp" gives "Temp\Z" (names ending in Temp), "Temp*" gives
        ' "\ATemp" (names starting with Temp), and "A*B" gives "A.*B", which matches anywhere in
        ' the name. An id without stars matches any name containing it, and matching is
        ' case-sensitive.
        If (rid.StartsWith("\*")) Then
            rid = rid.Substring(2) + "\Z"
        ElseIf (rid.EndsWith("\*")) Then
            rid = "\A" + rid.Substring(0, rid.Length - 2)
        End If
        rid = rid.Replace("\*", ".*")
        _skipResultIdRegexArray.Add(New Regex(rid))
    End Sub

    ''' <summary>
    ''' The order matters: clear the abort flag and formatted variables, set the protocol match
    ''' state, open the log, then run the block. The log is closed even if the script throws, and
    ''' the exception still reaches the caller.
    ''' </summary>
    Public Sub Run()

        SyncLock _abortRunSync
            _abortRun = False
        End SyncLock

        _formattedVariables.Clear()

        ' When the script selects protocols, a match must be found during the run; otherwise the
        ' script applies to every protocol.
        If _rootCommandBlock.Protocols.ContainsKey("Protocols") Then
            _foundMatchingProtocol = False
        Else
            ' Script cannot match selection, all protocols will be run
            _foundMatchingProtocol = True
        End If

        If (_logFileName Is Nothing) OrElse (_logFileName.Length = 0) Then
            _logStream = Nothing
        Else
            ' Overwrites any existing log, because append is False.
            _logStream = New StreamWriter(_logFileName, False, System.Text.Encoding.GetEncoding(1252))
        End If

        Try
            _executedLineCount = 0
            _rootCommandBlock.Run(Me)
        Finally
            If _logStream IsNot Nothing Then
                _logStream.Close()
                _logStream = Nothing
            End If
        End Try

    End Sub

    Public Sub AbortRun()
        SyncLock _abortRunSync
            _abortRun = True
        End SyncLock
    End Sub

    Public Sub SaveVariables(ByVal fileName As String, ByVal fileType As VariableFileType)
        Try
            Select Case fileType
                ' Writes "[var]" and then one name=value line for each direct child of the root
                ' item, with values formatted using invariant number formatting and trimmed.
                ' Nested result items are not written in this format.
                Case VariableFileType.BiaRepCompatibleVariableIniFile
                    Using writer As StreamWriter = New StreamWriter(fileName, False, System.Text.Encoding.GetEncoding(1252))
                        writer.WriteLine("[var]")
                        ' root.SubItems is list of all results added via SaveVar()
                        For Each ri As ResultItem In _rootResultItem.SubItems
                            writer.Write(ri.Name)
                            writer.Write("="c)
                            writer.WriteLine(ri.GetFormattedValue(NumberFormatInfo.InvariantInfo).Trim)
                        Next
                    End Using

                ' Writes the whole result tree, starting from the root item, as XML.
                Case VariableFileType.HierarchicalResultsAsXml
                    Dim resultDoc As XmlDocument = New XmlDocument()
                    resultDoc.AppendChild(resultDoc.CreateXmlDeclaration("1.0", "iso8859-1", String.Empty))
                    resultDoc.AppendChild(_rootResultItem.CreateXmlNode(resultDoc))
                    resultDoc.Save(fileName)

            End Select
        Catch ex As Exception
            ' Any failure, including I/O errors, is wrapped in an RTFReportException of type
            ' FailedToSaveVariableFile; a fileType not handled above writes nothing.
            Throw New RTFReportException(RTFReportExceptionType.FailedToSaveVariableFile, ex)
        End Try
    End Sub


    Friend Function GetOrCreateArrayVariable(ByVal name As String) As ArrayVariable
        ' An existing array is returned without a conflict check, because its own function
        ' registration would otherwise collide with its name.
        If _arrayVariables.ContainsKey(name) Then
            Return DirectCast(_arrayVariables(name), ArrayVariable)
        Else
            Dim variable As ArrayVariable = New ArrayVariable(name)
            ' A new name that is already registered as a function is rejected before anything is
            ' registered or stored.
            If Functions.ContainsFunction(name) Then
                Throw New Solrato.Math.ExpressionEvaluator.SyntaxException(String.Concat("Cannot use array variable name '", name, "' because it conflicts with a function name"))
            End If
            Functions.AddOrOverrideFunction(New FunctionDelegate(name, AddressOf variable.GetArrayValueFunction, 1, True))
            _arrayVariables(name) = variable
            Return variable
        End If
    End Function

    Friend Sub SetArrayVariable(ByVal variable As ArrayVariable)
        ' Unlike GetOrCreateArrayVariable, this replaces any function or array of the same name
        ' without a conflict check.
        Functions.AddOrOverrideFunction(New FunctionDelegate(variable.Name, AddressOf variable.GetArrayValueFunction, 1, True))
        _arrayVariables(variable.Name) = variable
    End Sub

    Friend Function TryGetArrayVariable(ByVal name As String, ByRef variable As ArrayVariable) As Boolean
        If _arrayVariables.ContainsKey(name) Then
            variable = DirectCast(_arrayVariables(name), ArrayVariable)
            Return True
        End If
        Return False
    End Function

    Friend Function TryGetArrayVariable(ByVal token As Token, ByRef variable As ArrayVariable) As Boolean
        ' Only tokens flagged both Unknown and IsNA are looked up, with their string text used as
        ' the name; any other token returns False and leaves variable unchanged.
        If token.Unknown AndAlso token.IsNA Then
            Dim name As String = token.GetString(Nothing)
            If _arrayVariables.ContainsKey(name) Then
                variable = DirectCast(_arrayVariables(name), ArrayVariable)
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function IsArrayVariable(ByVal name As String) As Boolean
        Return _arrayVariables.ContainsKey(name)
    End Function

    Friend Function ContainsProtocolSelection() As Boolean
        ' No block means nothing was parsed, so no protocol selection can exist.
        If _rootCommandBlock Is Nothing Then
            Return False
        End If
        Return _rootCommandBlock.Protocols.ContainsKey("Protocols")
    End Function

    Friend Sub UpdateRunProgress()
        ' The count goes up on every call, even when events are off, so a later event reports the
        ' true total of executed lines.
        _executedLineCount += 1
        If _enableProgressEvents Then
            RaiseEvent RunProgress(Me, New RunProgressEventArgs(_executedLineCount))
        End If
    End Sub
End Class
