' Provides functions that report expressions can call: string slicing, searching, trimming and
' case changes, date formatting, and saving values or the whole result file. Each function gets
' the calling evaluator and a TokenArray of arguments, reads them through the evaluator's
' NumberFormat, and returns a single Token. String positions are 1-based, as seen by the
' expression author, and are turned into 0-based .NET indexes inside each function. SaveVar and
' SaveResultFile work only when the caller is a BatchEvaluator, because they cast it directly to
' reach the current result item, the result file and the log.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Globalization
Imports Solrato.Math.ExpressionEvaluator

Module CustomFunctions

    ''' <summary>
    ''' Returns a substring from a 1-based position, optionally limited to a length. For example,
    ''' ("report", 3) gives "port" and ("report", 3, 2) gives "po". A position past the end of the
    ''' text is rejected with a SyntaxException before any slicing happens.
    ''' </summary>
    Function Mid(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim text As String = parameterArray(0).GetString(caller.NumberFormat)
        Dim pos As Integer = CInt(parameterArray(1).GetNumber(caller.NumberFormat))
        Dim len As Integer
        ' A position equal to text.Length + 1 is not caught here, and with two arguments it
        ' returns an empty string, because Substring accepts an index equal to the length.
        If pos > text.Length Then
            Throw New SyntaxException("Mid position (" & pos.ToString & ") > text length (" & text.Length & ")")
        End If

        Select Case parameterArray.Count
            Case 2
                'cint just took care of rounding
                Return New Token(text.Substring(pos - 1)) 'adjust to 0-based indexing
            Case 3
                len = CInt(parameterArray(2).GetNumber(caller.NumberFormat))
                ' Substring throws when pos - 1 + len runs past the end of the text. That error is
                ' turned into a SyntaxException that reports both numbers.
                Try
                    Return New Token(text.Substring(pos - 1, len)) 'adjust to 0-based indexing
                Catch ex As Exception
                    Throw New SyntaxException("Mid position (" & pos.ToString & ") + length (" & len.ToString & ") >= text length (" & text.Length & ")")
                End Try
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select
    End Function

    ''' <summary>
    ''' Takes the first len characters. For example, ("report", 3) gives "rep". Substring throws
    ''' when len is negative or greater than the text length.
    ''' </summary>
    Function Left(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim text As String = parameterArray(0).GetString(caller.NumberFormat)
        Dim len As Integer = CInt(parameterArray(1).GetNumber(caller.NumberFormat))

        Return New Token(text.Substring(0, len))
    End Function

    ''' <summary>
    ''' Takes the last len characters by starting at Length - len. For example, ("report", 2) gives
    ''' "rt". If len is greater than the length, the start index is negative and Substring throws.
    ''' </summary>
    Function Right(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim text As String = parameterArray(0).GetString(caller.NumberFormat)
        Dim len As Integer = CInt(parameterArray(1).GetNumber(caller.NumberFormat))

        Return New Token(text.Substring(text.Length - len))
    End Function

    Function StringLength(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim text As String
        text = parameterArray(0).GetString(caller.NumberFormat)
        ' The length goes back as a numeric Token, so it can be used directly in arithmetic.
        Return New Token(text.Length)
    End Function

    Function LCase(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Return New Token(parameterArray(0).GetString(caller.NumberFormat).ToLower(caller.CultureInfo))
    End Function

    Function UCase(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Return New Token(parameterArray(0).GetString(caller.NumberFormat).ToUpper(caller.CultureInfo))
    End Function

    ''' <summary>
    ''' Capitalises only the first character of the whole string, not the first letter of each word.
    ''' The text is first made all upper case, then everything after the first character is made
    ''' lower case, so "hELLO wORLD" becomes "Hello world".
    ''' </summary>
    Function PCase(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim value As String = parameterArray(0).GetString(caller.NumberFormat).ToUpper(caller.CultureInfo)
        ' A one-character string is simply upper-cased, and an empty string is returned unchanged.
        If value.Length > 1 Then
            value = value.Substring(0, 1) & value.Substring(1).ToLower(caller.CultureInfo)
        End If

        Return New Token(value)
    End Function

    ''' <summary>
    ''' Finds the first match of the second argument and gives a 1-based position, or -1 when it is
    ''' not found. The optional third argument is a 1-based start, and the optional fourth is how
    ''' many characters to search. For example, ("abcabc", "c") gives 3, and ("abcabc", "c", 4)
    ''' searches from index 3 and gives 6.
    ''' </summary>
    Function InStr(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim pos As Integer
        Dim text As String
        Dim subStr As String
        Dim startFrom As Integer

        text = parameterArray(0).GetString(caller.NumberFormat)
        subStr = parameterArray(1).GetString(caller.NumberFormat)
        Select Case parameterArray.Count
            Case 2
                pos = text.IndexOf(subStr)
            Case 3
                startFrom = CInt(parameterArray(2).GetNumber(caller.NumberFormat)) - 1
                pos = text.IndexOf(subStr, startFrom)
            Case 4
                startFrom = CInt(parameterArray(2).GetNumber(caller.NumberFormat)) - 1
                Dim searchLen As Integer = CInt(parameterArray(3).GetNumber(caller.NumberFormat))
                pos = text.IndexOf(subStr, startFrom, searchLen)
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select

        ' Only a real match is shifted to 1-based, so "not found" stays -1 rather than becoming 0.
        If pos <> -1 Then
            pos += 1
        End If

        Return New Token(pos)
    End Function

    ''' <summary>
    ''' Works like InStr but finds the last match. With a start argument, the search runs backwards
    ''' from that 1-based position, and the optional count covers characters before it. For example,
    ''' ("abcabc", "c") gives 6, and ("abcabc", "c", 5) searches back from index 4 and gives 3.
    ''' </summary>
    Function InStrR(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim pos As Integer
        Dim text As String
        Dim subStr As String
        Dim startFrom As Integer

        text = parameterArray(0).GetString(caller.NumberFormat)
        subStr = parameterArray(1).GetString(caller.NumberFormat)
        Select Case parameterArray.Count
            Case 2
                pos = text.LastIndexOf(subStr)
            Case 3
                startFrom = CInt(parameterArray(2).GetNumber(caller.NumberFormat)) - 1
                pos = text.LastIndexOf(subStr, startFrom)
            Case 4
                startFrom = CInt(parameterArray(2).GetNumber(caller.NumberFormat)) - 1
                Dim searchLen As Integer = CInt(parameterArray(3).GetNumber(caller.NumberFormat))
                pos = text.LastIndexOf(subStr, startFrom, searchLen)
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select

        If pos <> -1 Then
            pos += 1
        End If

        Return New Token(pos)
    End Function

    ''' <summary>
    ''' Removes the given characters from both ends. With one argument, only spaces and tabs are
    ''' removed. With two, every character of the second string counts as a trim character, so
    ''' ("--a-b--", "-") gives "a-b".
    ''' </summary>
    Function Trim(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim rejected() As Char
        Select Case parameterArray.Count
            Case 1
                rejected = New [Char]() {" "c, ControlChars.Tab}
            Case 2
                rejected = parameterArray(1).GetString(caller.NumberFormat).ToCharArray
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select

        Return New Token(parameterArray(0).GetString(caller.NumberFormat).Trim(rejected))
    End Function

    ''' <summary>
    ''' Works like Trim but only removes characters from the start.
    ''' </summary>
    Function LTrim(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim rejected() As Char
        Select Case parameterArray.Count
            Case 1
                rejected = New [Char]() {" "c, ControlChars.Tab}
            Case 2
                rejected = parameterArray(1).GetString(caller.NumberFormat).ToCharArray
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select

        Return New Token(parameterArray(0).GetString(caller.NumberFormat).TrimStart(rejected))
    End Function

    ''' <summary>
    ''' Works like Trim but only removes characters from the end.
    ''' </summary>
    Function RTrim(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim rejected() As Char
        Select Case parameterArray.Count
            Case 1
                rejected = New [Char]() {" "c, ControlChars.Tab}
            Case 2
                rejected = parameterArray(1).GetString(caller.NumberFormat).ToCharArray
            Case Else
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End Select

        Return New Token(parameterArray(0).GetString(caller.NumberFormat).TrimEnd(rejected))
    End Function

    ''' <summary>
    ''' Formats a number taken as an OLE Automation date with a .NET format string. An optional
    ''' third Boolean argument picks the culture: False uses the invariant culture, while True or no
    ''' third argument uses the current culture.
    ''' </summary>
    Function FormatDateTime(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim oaDate As Double
        Dim format As String

        oaDate = parameterArray(0).GetNumber(caller.NumberFormat)
        format = parameterArray(1).GetString(caller.NumberFormat)
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        ' Only too many arguments is checked here. With fewer than two, the indexing above has
        ' already failed.
        If parameterArray.Count > 3 Then
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End If

        If parameterArray.Count = 3 AndAlso Not parameterArray(2).GetBoolean Then
            culture = CultureInfo.InvariantCulture
        End If

        Return New Token(DateTime.FromOADate(oaDate).ToString(format, culture))
    End Function

    ''' <summary>
    ''' Stores the second argument under the given name, prefixed with a backslash, in the current
    ''' result item, and logs it. It returns the same Token, so the call can sit inside a larger
    ''' expression and still pass its value through.
    ''' </summary>
    Function SaveVar(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim name As String
        Dim value As Token

        name = parameterArray(0).GetString(caller.NumberFormat)
        value = parameterArray(1)
        Dim evaluator As BatchEvaluator = DirectCast(caller, BatchEvaluator)
        evaluator.SetCurrentResultItemValue("\" & name, value, True)
        evaluator.Log("SaveVar/Result: " & name & " = " & value.GetString(evaluator.NumberFormat))

        Return value
    End Function

    ''' <summary>
    ''' These three constants set up the save dialog and give the extension that is added to every
    ''' result file name SaveResultFile builds.
    ''' </summary>
    Const CAPTION_SAVE_RESULT_FILE As String = "Save Report Editor Result File"
    Const DEFAULTEXT_SAVE_RESULT_FILE As String = ".reblr"
    Const FILTER_SAVE_RESULT_FILE As String = "Report editor result file (*.reblr)|*.reblr"

    ''' <summary>
    ''' Saves the evaluator's ResultFile and returns the path used. With no argument, the name comes
    ''' from the report definition file; with "?", the user picks it in a dialog; any other text is
    ''' used as the name. Cancelling the dialog returns "#NA" and saves nothing.
    ''' </summary>
    Function SaveResultFile(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim fileName As String
        Dim evaluator As BatchEvaluator = DirectCast(caller, BatchEvaluator)

        If parameterArray.Count = 0 Then
            'if omitted default to the same as the rtf
            fileName = BatchEvaluator.WorkDirectory
            If evaluator.ReportDefinitionFileName IsNot Nothing AndAlso evaluator.ReportDefinitionFileName.Length > 0 Then
                fileName = Path.Combine(fileName, Path.GetFileNameWithoutExtension(evaluator.ReportDefinitionFileName))
            Else
                fileName = Path.Combine(fileName, "untitled")
            End If
            fileName += DEFAULTEXT_SAVE_RESULT_FILE
        ElseIf parameterArray.Count = 1 Then
            fileName = parameterArray(0).GetString(caller.NumberFormat)
            If fileName.Trim = "?" Then
                Dim dlg As New SaveFileDialog
                ' Static keeps this folder between calls, so each dialog opens where the previous
                ' one left the current directory.
                Static guiInitialPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)   ' NOTE! The full initial path cannot be used since that overrides the default document type selection.
                With dlg
                    .Filter = FILTER_SAVE_RESULT_FILE
                    .InitialDirectory = guiInitialPath
                    .OverwritePrompt = True
                    ' With RestoreDirectory False, the dialog may change
                    ' Environment.CurrentDirectory. That changed directory is then remembered as
                    ' the next starting folder in both branches below.
                    .RestoreDirectory = False
                    .Title = CAPTION_SAVE_RESULT_FILE
                    .DefaultExt = DEFAULTEXT_SAVE_RESULT_FILE
                    .AddExtension = True
                End With

                If dlg.ShowDialog <> DialogResult.OK Then
                    guiInitialPath = Environment.CurrentDirectory
                    dlg.Dispose()
                    Return Token.CreateNA("#NA")
                Else
                    guiInitialPath = Environment.CurrentDirectory
                    fileName = dlg.FileName
                    dlg.Dispose()
                End If
            Else
                ' A bare name with no slash or backslash is placed in the My Documents folder. Any
                ' path containing a separator is used as given, relative or absolute.
                If fileName.IndexOfAny("\/".ToCharArray) = -1 Then
                    fileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), fileName)
                End If
                ' The extension check ignores case, so "Out.REBLR" is kept as it is, while "Out"
                ' becomes "Out.reblr".
                If Not fileName.ToLower.EndsWith(".reblr") Then
                    fileName += DEFAULTEXT_SAVE_RESULT_FILE
                End If
            End If
        Else
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End If

        evaluator.ResultFile.SaveAs(fileName)
        evaluator.Log("Save result file as: " & fileName)
        Return New Token(fileName)
    End Function

    ''' <summary>
    ''' Returns True only for a not-available Token, such as the "#NA" values that failed
    ''' assignments and a cancelled SaveResultFile produce.
    ''' </summary>
    Function IsNA(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Return New Token(parameterArray(0).IsNA)
    End Function

End Module
