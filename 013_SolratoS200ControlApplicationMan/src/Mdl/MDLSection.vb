Imports System.Globalization

Imports Solrato.Exceptions
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms.RackTray

Namespace Mdl

    ' Public class for a section within the existing document.

    Public Class MDLSection
        Private _HAFACTORS_FUNCTION As String = "HAFACTOR"

#Region "Constructors"

        ' <summary>
        ' Creates a new instance of MDLSection.
        ' </summary>
        Public Sub New(ByVal cmdConfiguration As CommandConfiguration, ByVal needles As NeedlesConfiguration, _
                       ByVal methodLines As String)
            MyBase.New()
            ' Both configurations must be set before the loop, because LoadPosition and
            ' EvaluatePosition read them while lines are parsed.
            _cmdConfiguration = cmdConfiguration
            _needles = needles
            ' CRLF must be replaced before a lone CR. The other order would turn each CRLF into
            ' two line breaks and insert an empty method line.
            methodLines = methodLines.Replace(vbCrLf, vbLf)
            methodLines = methodLines.Replace(vbCr, vbLf)
            Dim lines() As String = methodLines.Split(vbLf)
            For Each line As String In lines
                ' Every line is loaded in order, including blank ones, which add an empty method
                ' line. At load time a line can therefore only use variables defined above it.
                LoadLine(line.Trim())
            Next line
        End Sub


        ' <summary>
        ' Creates a new instance of MDLSection.
        ' </summary>
        Public Sub New(ByVal methodLines As String)
            ' Uses the instrument manager's current command and needle configuration.
            Me.New(InstrumentManager.Instance.CommandConfiguration, InstrumentManager.Instance.NeedlesConfiguration, _
                       methodLines)
        End Sub

#End Region

#Region "Private Members"

        Private _methodLines As String
        Private _variables As New MDLMethodVariableList
        Private _positions As New MDLSectionPositionVariableList
        Private _times As New Collection

        ' Fields for parsing
        Private _cmdConfiguration As CommandConfiguration
        Private _needles As NeedlesConfiguration

#End Region

#Region "Properties"

        ' <summary>
        ' Returns a string containing the parsed method lines from this section.
        ' </summary>
        Public Function MethodLines() As String
            ' Each loaded method line ends with a line feed. This is Nothing if every line was an
            ' assignment.
            Return _methodLines
        End Function

        ' <summary>
        ' Returns the variables defined for this section.
        ' </summary>
        Public Property Variables() As MDLMethodVariableList
            Get
                Return _variables
            End Get
            Protected Set(ByVal value As MDLMethodVariableList)
                _variables = value
            End Set
        End Property

        ' <summary>
        ' Returns all positions that are defined for this section.
        ' </summary>
        Public ReadOnly Property Positions() As MDLSectionPositionVariableList
            Get
                Return _positions
            End Get
        End Property

#End Region

#Region "Methods"

        ' <summary>
        ' Replace instances of find with replacement in the method lines.
        ' </summary>
        Public Sub ReplaceInLines(ByVal find As String, ByVal replacement As String, Optional ByVal ignoreCase As _
                                                                                               Boolean = True)
            ' For strings, VB treats Nothing as equal to "", so this also skips a section with no
            ' method lines.
            If _methodLines <> "" Then
                ' By default ignoreCase selects CompareMethod.Text, so "VOL" also matches "vol".
                _methodLines = _
                    Replace(_methodLines, find, replacement, , , IIf(ignoreCase, CompareMethod.Text, CompareMethod.Binary))
            End If
        End Sub


        ' <summary>
        ' Adds a method variable to the document.
        ' </summary>
        Public Sub AddVariable(ByVal name As String, ByVal value As String)
            Dim var As New MDLMethodVariable(name, value)
            If _variables.ContainsVariable(name) Then
                ' An existing name keeps its object; only its value is overwritten.
                _variables.Item(name).Value = value
            Else
                _variables.Add(var)
            End If
        End Sub


        ' <summary>
        ' Retrieves a method variable from the document. Returns Nothing if the the variable can not be retrieved,
        ' otherwise the variable.
        ' </summary>
        Public Function GetVariable(ByVal name As String) As MDLMethodVariable
            If _variables.ContainsVariable(name) Then
                Dim variable As MDLMethodVariable = _variables.Item(name)
                ' Evaluation can fail without an exception. The returned variable may then still
                ' have NeedsEvaluation set and hold "$(...)" text.
                If variable.NeedsEvaluation Then
                    EvaluateVariable(variable)
                End If
                Return variable
            Else
                Return Nothing
            End If
        End Function


        ' <summary>
        ' Retrieves the value for a method variable, without having to concern if if needs evaluation.
        ' Returns Nothing if the the variable can not be retrieved, otherwise the variable.
        ' </summary>
        Public Function GetVariableValue(ByVal name As String) As String
            If _variables.ContainsVariable(name) Then
                Dim variable As MDLMethodVariable = _variables.Item(name)
                If variable.NeedsEvaluation Then
                    EvaluateVariable(variable)
                End If
                ' Can return text with unresolved references if evaluation fails.
                Return variable.Value
            Else
                Return Nothing
            End If
        End Function


        ' <summary>
        ' Substitutes variable values in the method lines for this section and removes variables
        ' if bRemoveVariables is true.
        ' </summary>
        Public Sub SubstituteVariables(ByVal bRemoveVariables As Boolean)
            Dim variable As MDLMethodVariable

            ' Both calls throw MDLException on the first variable or position that cannot be
            ' evaluated, before any method text is changed.
            EvaluateVariables()
            EvaluatePositions()

            For Each variable In _variables
                If Not variable.NeedsEvaluation Then
                    If _methodLines <> "" Then
                        ' Names match case-insensitively: "$(vol)" in the text is replaced by the
                        ' value of VOL.
                        _methodLines = Replace(_methodLines, "$(" & variable.Name & ")", variable.Value, , , _
                            CompareMethod.Text)
                    End If
                End If
            Next

            If bRemoveVariables Then
                _variables = New MDLMethodVariableList
            End If
        End Sub


        ' <summary>
        ' Retrieves a position variable from this section. Returns Nothing if the the variable can not be retrieved,
        ' otherwise the variable.
        ' </summary>
        Public Function GetPositionVariable(ByVal name As String) As MDLSectionPositionVariable
            If _positions.ContainsVariable(name) Then
                Dim variable As MDLSectionPositionVariable = _positions.Item(name)
                If variable.NeedsEvaluation Then
                    ' Nothing is returned both for an unknown name and for a position that cannot
                    ' be evaluated yet.
                    If Not EvaluatePosition(variable) Then
                        Return Nothing
                    End If
                End If

                Return variable
            Else
                Return Nothing
            End If
        End Function


        ' <summary>
        ' Sets an index to use for all default positions in all position variables in this section.
        ' Positive index makes positions use default positions at that index. Negative index makes
        ' positions always use their currently specified position instead of a default position (i.e.
        ' not primed as default position).
        ' </summary>
        ' <remarks>
        ' Positions may have more than one default position, and in that case the positions will
        ' use the default position at the specified index if the index is positive. If the index
        ' is positive but larger than the number of default positions, the last default position
        ' will be used.
        ' </remarks>
        Public Sub UseDefaultPosition(ByVal index As Integer)
            For Each variable As MDLSectionPositionVariable In _positions
                ' Evaluation is tried first so the default positions come from the parsed
                ' definition. Its result is not checked.
                If variable.NeedsEvaluation Then
                    EvaluatePosition(variable)
                End If
                variable.UseDefaultPosition(index)
            Next
        End Sub


        ' <summary>
        ' Retrieves the default position for the method variable name.
        ' </summary>
        ' <remarks>Returns Nothing if the variable not found</remarks>
        Public Function GetDefaultPosition(ByVal name As String, Optional ByVal index As Integer = -1) As String
            Dim defaultPosition As String = Nothing
            If _positions.ContainsVariable(name) Then
                Dim variable As MDLSectionPositionVariable = _positions.Item(name)
                If variable.NeedsEvaluation Then
                    If Not EvaluatePosition(variable) Then
                        Return Nothing
                    End If
                End If

                ' A non-negative index reads the default position at that index and then re-applies
                ' the variable's own current default index.
                If index >= 0 Then
                    Dim ind As Integer = variable.GetDefaultPositionIndex
                    variable.UseDefaultPosition(index)
                    defaultPosition = variable.DefaultPosition
                    variable.UseDefaultPosition(ind)
                Else
                    defaultPosition = variable.DefaultPosition
                End If
                Return defaultPosition
            Else
                Return Nothing
            End If
        End Function


        ' <summary>
        ' Substitutes variable values in the method lines for this section and removes variables.
        ' If variables can not be evaluated they will be left there.
        ' </summary>
        Friend Sub SubstituteVariables()
            Dim variable As MDLMethodVariable
            Dim variablesLeft As New MDLMethodVariableList

            EvaluateVariables()

            For Each variable In _variables
                If Not variable.NeedsEvaluation Then
                    If _methodLines <> "" Then
                        _methodLines = Replace(_methodLines, "$(" & variable.Name & ")", variable.Value, , , _
                            CompareMethod.Text)
                    End If
                Else
                    variablesLeft.Add(variable)
                End If
            Next
            ' Only variables that still need evaluation remain afterwards.
            _variables = variablesLeft
        End Sub


        ' <summary>
        ' Evaluates and substitutes variables values where possible.
        ' </summary>
        Friend Sub EvaluateVariables()
            Dim variable As MDLMethodVariable

            For Each variable In _variables
                If variable.NeedsEvaluation Then
                    ' Throws on the first variable that cannot be resolved; the value passed with
                    ' the exception still holds the unsubstituted text.
                    If Not EvaluateVariable(variable) Then
                        Throw New MDLException(MDLExceptionType.VariableSubstititionFailed, New String() {variable.Name, _
                            variable.Value})
                    End If
                End If
            Next
        End Sub


        ' <summary>
        ' Evaluates all positions in the method.
        ' </summary>
        Friend Sub EvaluatePositions()
            Dim position As MDLSectionPositionVariable
            For Each position In _positions
                If position.NeedsEvaluation Then
                    If Not EvaluatePosition(position) Then
                        Throw New MDLException(MDLExceptionType.VariableSubstititionFailed, New String() {position.Name, _
                            position.Definition})
                    End If
                End If
            Next
        End Sub

#End Region

#Region "Private Methods"

        ' <summary>
        ' Loads a line of method
        ' </summary>
        ' <param name="line">Line from document</param>
        ' <remarks>Only supports one method variable per line.</remarks>
        Private Sub LoadLine(ByVal line As String)
            Dim firstHalf, secondHalf As String
            Dim equalIndex, whitespaceIndex As Integer

            ' line should be trimmed already
            line = line.Replace(vbTab, " ")

            ' Look for = and substitute variables
            equalIndex = InStr(line, "=")
            whitespaceIndex = InStr(line, " ")
            ' An "=" counts as an assignment only when it comes before the first space, and tabs
            ' were turned into spaces above. So "VOL=5" defines a variable, while "VOL =5" or
            ' "MOVE X=5" is kept as a method line.
            If equalIndex > 0 And (equalIndex < whitespaceIndex Or whitespaceIndex <= 0) Then
                firstHalf = Left$(line, equalIndex - 1)
                line = Trim(Mid$(line, equalIndex + 1))

                ' The prefix check is case-insensitive; the name is whatever follows "POS:", with
                ' its case unchanged.
                If Left$(UCase$(firstHalf), 4) = "POS:" Then
                    LoadPosition(Mid$(firstHalf, 5), line)
                ElseIf UCase$(Left$(firstHalf, 5)) = "TIME:" Then
                    ' As MDLSections are used over and over and they are not aware of the specific
                    ' methods execution plan, we can not substitute any variables (which results in
                    ' that they will be left inside the section).
                    firstHalf = UCase$(Mid$(firstHalf, 6))
                    ' Time definitions are kept unsubstituted, keyed by the upper-cased name after
                    ' "TIME:". Collection.Add throws if that key already exists, so each TIME:
                    ' name may appear only once.
                    _times.Add(line, firstHalf)
                Else
                    LoadVariable(firstHalf, line)
                End If
            Else
                ' Only variables defined on earlier lines can be substituted here. References to
                ' later or unknown names stay as "$(name)" text until SubstituteVariables runs.
                SubstitutePossibleQuotedVariables(line)
                _methodLines = _methodLines & RTrim(line) & vbLf
            End If

        End Sub

        ' <summary>
        ' Loads a position and substitutes variables if possible.
        ' </summary>
        ' <param name="name">Name of the position variable</param>
        ' <param name="definition">Definition of the position variable</param>
        Private Sub LoadPosition(ByVal name As String, ByVal definition As String)
            Dim position As MDLSectionPositionVariable

            If _positions.ContainsKey(name) = False Then
                ' No other position variable with the same name, just add it and try to evaluate it.
                position = New MDLSectionPositionVariable(name, definition, _needles)
                ' A first definition that cannot be evaluated yet is still stored, marked as
                ' needing evaluation.
                EvaluatePosition(position)
                _positions.Add(position)
            Else
                ' Must keep track on how many variables having same name, we can't add that
                ' MDLSectionPositionVariable name to the collection with dublicate keys. Just add the
                ' to the volumne.
                Dim curPosition As MDLSectionPositionVariable
                ' A repeated POS: name does not add a second entry; its volume is added to the
                ' first one. Both definitions must evaluate now, so a repeated position cannot
                ' refer to a variable defined on a later line; otherwise InvalidVolume is thrown.
                Dim newPosition As New MDLSectionPositionVariable(name, definition, _needles)
                EvaluatePosition(newPosition)
                curPosition = _positions.Item(name)
                If curPosition.NeedsEvaluation = False AndAlso newPosition.NeedsEvaluation = False Then
                    curPosition.AddToPosition(newPosition.Volume)
                Else
                    Throw New InvalidArgumentException(InvalidArgumentExceptionType.InvalidVolume)
                End If
            End If
        End Sub


        ' <summary>
        ' Loads a variable and substitutes variables if possible.
        ' </summary>
        ' <param name="name">Name of the method variable</param>
        ' <param name="definition">Definition of the method variable</param>
        Private Sub LoadVariable(ByVal name As String, ByVal definition As String)
            Dim variable As New MDLMethodVariable(name, definition)

            EvaluateVariable(variable)

            ' Add the variable, no other will be "overwritten"
            _variables.Add(variable)
        End Sub


        ' <summary>
        ' Evaluates (substitute variables) a method variable.
        ' </summary>
        ' <returns>True if variable could be evaluated</returns>
        Protected Function EvaluateVariable(ByVal variable As MDLMethodVariable) As Boolean
            Const maxRecursion As Integer = 10
            ' Static locals in an instance method are kept per instance, so this counts how deeply
            ' evaluations are nested on this section. A variable that refers to itself, directly
            ' or through other variables, throws once the depth passes maxRecursion instead of
            ' recursing until the stack overflows. A chain that is not cyclic but is nested deeper
            ' than that also throws.
            Static recursion As Integer

            If recursion > maxRecursion Then
                ' No need to try to evaluate any more, a variable refers to itself (directly or indirectly)
                Throw New MDLException(MDLExceptionType.VariableSubstititionFailedRecursion, New String() {variable.Value})
            End If
            recursion += 1
            Try
                Dim value As String = variable.Value

                ' A "$" not followed by "(" or "[" is ordinary text and needs no substitution.
                If InStr(value, "$") > 0 AndAlso (InStr(value, "$(") > 0 Or InStr(value, "$[") > 0) Then
                    If SubstituteQuotedVariables(value) Then
                        ' The substituted text replaces the stored value, so once evaluated the
                        ' variable no longer holds its references.
                        variable.Value = value
                    Else
                        ' On failure the value keeps its original text, so a later call can retry once
                        ' the missing variables exist.
                        variable.NeedsEvaluation = True
                        Return False
                    End If
                End If

                variable.NeedsEvaluation = False

                Return True
            Finally
                recursion -= 1
            End Try
        End Function


        ' <summary>
        ' Evaluates (substitute variables) a position.
        ' </summary>
        ' <returns>True if the position could be evaluated</returns>
        Private Function EvaluatePosition(ByVal position As MDLSectionPositionVariable) As Boolean
            ' Substitution works on a copy, and Definition keeps the original text, so the
            ' position can be evaluated again.
            Dim value As String = position.Definition

            If SubstituteQuotedVariables(value) Then
                position.ParsePositionDefinition(value, _cmdConfiguration, _needles)
            Else
                position.NeedsEvaluation = True
                Return False
            End If

            position.NeedsEvaluation = False
            Return True
        End Function


        ' <summary>
        ' Unknown variable handler for the expression evaluator
        ' </summary>
        Private Sub CalculatorUnknownVariableHandler(ByVal sender As Object, ByVal e As UnknownVariableEventArgs)
            ' Names used bare inside $[ ], without $( ), are looked up as section variables. If
            ' the name is unknown or cannot be evaluated, ReturnValue is left unset.
            If _variables.ContainsVariable(e.Name) Then
                Dim variable As MDLMethodVariable = _variables.Item(e.Name)
                If variable.NeedsEvaluation Then
                    EvaluateVariable(variable)
                End If
                If variable.NeedsEvaluation = False Then
                    ' Val reads the leading number with "." as the decimal separator regardless of
                    ' culture. It yields 0 for text that does not start with a number: "2.5ml"
                    ' gives 2.5 and "abc" gives 0.
                    Try
                        ' trying with conversion to double
                        Dim token As New Token(Val(variable.Value))
                        e.ReturnValue = token
                    Catch ex As Exception
                        'Don't set token, the calculator will try to convert it to double
                        'If that fails it throws an error
                    End Try
                End If
            End If
        End Sub


        ' <summary>
        ' Evaluates all nested calls to $( ), $[ ].
        ' </summary>
        ' <returns>True if all variables could be evaluated</returns>
        Protected Function SubstituteQuotedVariables(ByRef Value As String) As Boolean
            Dim curPos, endPos As Integer
            Dim subValue, expressionValue, stringValue As String

            Dim strRet As String = Value

            ' Every failing path returns before Value is assigned, so when this returns False the
            ' caller's string is unchanged.
            SubstituteQuotedVariables = False

            ' Evaluate all $( variables )

            expressionValue = ""
            ' $( ) references are expanded before $[ ] expressions, so an expression can use them
            ' as text. With A = 3, "$[$(A)*2]" becomes "$[3*2]" and then "6". The first ")" closes
            ' a reference, so names cannot contain ")".
            curPos = InStr(strRet, "$(")
            Do While curPos > 0
                expressionValue = expressionValue & Left$(strRet, curPos - 1)
                strRet = Mid$(strRet, curPos + 2)
                endPos = InStr(strRet, ")")
                ' A "$(" with no ")" after it throws instead of returning False, so malformed text
                ' is never retried.
                If endPos > 0 Then
                    subValue = Left$(strRet, endPos - 1)
                    Dim variable As MDLMethodVariable = GetVariable(subValue)

                    ' An unknown name is not an error here. The caller keeps the variable marked
                    ' as needing evaluation, so a definition loaded later can still resolve it.
                    If variable Is Nothing Then
                        Return False
                    End If
                    If variable.NeedsEvaluation Then
                        EvaluateVariable(variable)
                    End If
                    If variable.NeedsEvaluation Then
                        Return False
                    Else
                        expressionValue = expressionValue & variable.Value
                    End If
                    strRet = Mid$(strRet, endPos + 1)
                Else
                    ' Bad input
                    Throw New InvalidArgumentException(InvalidArgumentExceptionType.UnbalancedParantheses, New String() {Value})
                End If
                curPos = InStr(strRet, "$(")
            Loop

            strRet = expressionValue & strRet


            ' Evaluate all $[ math expressions ]

            expressionValue = ""
            curPos = InStr(strRet, "$[")

            If curPos > 0 Then
                ' $[ math expression ] to evaluate
                Dim evaluator As New ExpressionEvaluator
                ' Setting unknown variable handler for the calculator
                AddHandler evaluator.UnknownVariable, AddressOf Me.CalculatorUnknownVariableHandler

                Do While curPos > 0
                    expressionValue = expressionValue & Left$(strRet, curPos - 1)
                    strRet = Mid$(strRet, curPos + 2)
                    endPos = InStr(strRet, "]")
                    If endPos > 0 Then
                        ' Evaluate expression
                        subValue = Left$(strRet, endPos - 1)
                        Dim token As Token

                        ' Any evaluator error, including a name the unknown-variable handler could
                        ' not resolve, makes the whole substitution fail. The result is formatted
                        ' with the invariant culture, so the decimal separator is always ".",
                        ' giving "2.5" rather than "2,5".
                        Try
                            ' Evaluate the expression and get back a Token
                            token = evaluator.Evaluate(subValue)
                        Catch ex As Exception
                            'Error in the expression never the less including an unknown variable
                            Return False
                        End Try

                        ' Get a string from the token
                        stringValue = token.GetString(NumberFormatInfo.InvariantInfo)
                        expressionValue = expressionValue & stringValue
                        strRet = Mid$(strRet, endPos + 1)
                    Else
                        'Bad input 
                        Throw New InvalidArgumentException(InvalidArgumentExceptionType.UnbalancedParantheses, New String() {Value})
                    End If
                    curPos = InStr(strRet, "$[")
                Loop
                ' Removing unknown variable handler
                RemoveHandler evaluator.UnknownVariable, AddressOf Me.CalculatorUnknownVariableHandler
            End If
            Value = expressionValue & strRet
            Return True
        End Function


        ' <summary>
        ' Evaluates all possible nested calls to $( ), $[ ].
        ' </summary>
        Protected Sub SubstitutePossibleQuotedVariables(ByRef Value As String)
            ' This is the lenient counterpart of SubstituteQuotedVariables. Unknown or unevaluated
            ' references stay as "$(name)" and failing expressions stay as "$[...]", so they can
            ' be resolved later. Unbalanced brackets still throw.
            Dim curPos, endPos As Integer
            Dim subValue, expressionValue, stringValue As String
            Dim strRet As String

            strRet = Value

            expressionValue = ""
            curPos = InStr(strRet, "$(")
            Do While curPos > 0
                expressionValue = expressionValue & Left$(strRet, curPos - 1)
                strRet = Mid$(strRet, curPos + 2)
                endPos = InStr(strRet, ")")
                If endPos > 0 Then
                    subValue = Left$(strRet, endPos - 1)
                    Dim variable As MDLMethodVariable = GetVariable(subValue)
                    If variable Is Nothing Then
                        expressionValue = expressionValue & "$(" & subValue & ")"
                        strRet = Mid$(strRet, endPos + 1)
                    Else
                        If variable.NeedsEvaluation Then
                            EvaluateVariable(variable)
                        End If
                        If variable.NeedsEvaluation Then
                            expressionValue = expressionValue & "$(" & subValue & ")"
                            strRet = Mid$(strRet, endPos + 1)
                        Else
                            expressionValue = expressionValue & variable.Value
                            strRet = Mid$(strRet, endPos + 1)
                        End If
                    End If
                Else
                    Throw New InvalidArgumentException(InvalidArgumentExceptionType.UnbalancedParantheses, New String() {Value})
                End If
                curPos = InStr(strRet, "$(")
            Loop

            strRet = expressionValue & strRet

            ' Evaluate all $[ math expressions ]

            expressionValue = ""
            curPos = InStr(strRet, "$[")

            If curPos > 0 Then
                Dim evaluator As New ExpressionEvaluator
                AddHandler evaluator.UnknownVariable, AddressOf Me.CalculatorUnknownVariableHandler

                Do While curPos > 0
                    expressionValue = expressionValue & Left$(strRet, curPos - 1)
                    strRet = Mid$(strRet, curPos + 2)
                    endPos = InStr(strRet, "]")
                    If endPos > 0 Then
                        subValue = Left$(strRet, endPos - 1)
                        Try
                            stringValue = evaluator.Evaluate(subValue).GetString(NumberFormatInfo.InvariantInfo)
                        Catch ex As Exception
                            ' An expression that still contains an unresolved "$(name)" fails here
                            ' and is kept verbatim, reference included.
                            stringValue = "$[" & subValue & "]"
                        End Try
                        expressionValue = expressionValue & stringValue
                        strRet = Mid$(strRet, endPos + 1)
                    Else
                        Throw New InvalidArgumentException(InvalidArgumentExceptionType.UnbalancedParantheses, New String() {Value})
                    End If
                    curPos = InStr(strRet, "$[")
                Loop
            End If
            Value = expressionValue & strRet
        End Sub

#End Region

    End Class

End Namespace
