' Provides report functions that work on array variables held by the batch evaluator. Each
' statistical or text function first flattens its array arguments into plain values, then hands
' them to the matching core evaluator function. Slope and Intercept instead take two arrays and
' receive their values interleaved as x,y pairs. Count, RemoveBadValues and Pack inspect or
' rebuild a single array. RemoveBadValues and Pack store a freshly built array through
' SetArrayVariable, and keep the evaluator's formatted-text table in step by removing or renaming
' entries keyed as name(index).
Imports Solrato.Math.ExpressionEvaluator

Module ArrayFunctions

    ''' <summary>
    ''' Replaces each token that names an array variable with all of that array's values, in place,
    ''' and keeps other tokens as they are; with a holding three values, (a, 5) becomes four tokens.
    ''' Values come in hashtable order unless orderOfValuesIsImportant asks for index order.
    ''' </summary>
    Private Function ExpandArrayVariables( _
                                    ByVal caller As ExpressionEvaluator, _
                                    ByVal parameterArray As TokenArray, _
                                    Optional ByVal orderOfValuesIsImportant As Boolean = False) As TokenArray

        ' Array variables are looked up on the batch evaluator, so the caller must be convertible
        ' to one.
        Dim batchEvaluator As BatchEvaluator = caller
        Dim expandedParams As New TokenArray
        Dim arrayVar As ArrayVariable = Nothing

        For Each t As Token In parameterArray
            If batchEvaluator.TryGetArrayVariable(t, arrayVar) Then
                If orderOfValuesIsImportant Then
                    expandedParams.AddRange(arrayVar.GetAllValuesInSortedOrder)
                Else
                    expandedParams.AddRange(arrayVar.GetAllValues())
                End If
            Else
                expandedParams.Add(t)
            End If
        Next

        Return expandedParams
    End Function

    ''' <summary>
    ''' Turns exactly two array arguments into one interleaved list x1, y1, x2, y2 and so on for the
    ''' regression functions. Any other argument count, or either argument not being an array,
    ''' passes the parameters through unchanged for the core function to handle.
    ''' </summary>
    Private Function ExpandArrayVariablePairs( _
                            ByVal caller As ExpressionEvaluator, _
                            ByVal parameterArray As TokenArray) As TokenArray

        Dim batchEvaluator As BatchEvaluator = caller

        If parameterArray.Count <> 2 Then
            Return parameterArray
        End If

        Dim expandedParams As TokenArray

        '
        '	Get the arrayvariables, alway returns false if not an array
        '
        Dim arrX As ArrayVariable = Nothing
        Dim arrY As ArrayVariable = Nothing

        If Not batchEvaluator.TryGetArrayVariable(parameterArray(0), arrX) Then
            Return parameterArray
        End If
        If Not batchEvaluator.TryGetArrayVariable(parameterArray(1), arrY) Then
            Return parameterArray
        End If

        ' Pairing is done by single index strings, so both arrays must be one-dimensional and hold
        ' the same number of values.
        If arrX.NumberOfDimensions <> 1 OrElse arrY.NumberOfDimensions <> 1 Then
            Throw New RTFReportException(RTFReportExceptionType.OnlyOneDimensionalArraysAreSupportedInThisFunction)
        End If

        If arrX.Count <> arrY.Count Then
            Throw New RTFReportException(RTFReportExceptionType.ArraysMustBeOfSameLength)
        End If

        expandedParams = New TokenArray

        '   NEVER reverse the order of pairs
        For i As Integer = arrX.LowerBound(0) To arrX.UpperBound(0)
            Dim index As String = i.ToString
            ' Indexes are walked over X's bounds in ascending order, so pairs come out in index
            ' order. Gaps in X are skipped, but an index X holds and Y lacks throws. For example,
            ' X and Y both at 1 and 3 give x1, y1, x3, y3.
            If arrX.IsValueAvailable(index) Then
                If Not arrY.IsValueAvailable(index) Then
                    Throw New RTFReportException(RTFReportExceptionType.ArrayPairMustHaveIdenticalIndexes)
                End If
                ' Each pair is added as X then Y, so even positions hold X values and odd
                ' positions hold Y values.
                expandedParams.Add(arrX(index))
                expandedParams.Add(arrY(index))
            End If
        Next

        Return expandedParams
    End Function

    Public Function Average(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the average function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Average(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    ''' <summary>
    ''' Concat asks for index-sorted values because joined text depends on order; the numeric
    ''' aggregates in this module take values in hashtable order.
    ''' </summary>
    Public Function Concat(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the concat function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Concat(caller, ExpandArrayVariables(caller, parameterArray, True))
    End Function

    ''' <summary>
    ''' Intercept and Slope take two paired series rather than a flat list, so they go through
    ''' ExpandArrayVariablePairs.
    ''' </summary>
    Public Function Intercept(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the intercept function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Intercept(caller, ExpandArrayVariablePairs(caller, parameterArray))
    End Function

    Public Function Max(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the max function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Max(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    Public Function Min(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the min function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Min(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    Public Function Median(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the median function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Median(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    Public Function Slope( _
                        ByVal caller As ExpressionEvaluator, _
                        ByVal parameterArray As TokenArray) As Token
        '
        '	Use the slope function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Slope(caller, ExpandArrayVariablePairs(caller, parameterArray))
    End Function

    Public Function StDev(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the stdev function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.StDev(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    Public Function StDevP(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the stdevp function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.StDevP(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    Public Function Sum(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Use the sum function from the expressionevaluator core
        '
        Return Math.ExpressionEvaluator.Functions.Sum(caller, ExpandArrayVariables(caller, parameterArray, False))
    End Function

    ''' <summary>
    ''' Only the first parameter is looked at. The result is the number of stored values, not the
    ''' span between bounds, so an array with values at indexes 1 and 10 counts 2.
    ''' </summary>
    Public Function Count(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Count the current values in the array
        '
        Dim be As BatchEvaluator = caller
        Dim t As Token = parameterArray(0)

        Dim av As ArrayVariable = Nothing
        If be.TryGetArrayVariable(t, av) Then
            Return New Token(av.Count)
        End If

        Throw New SyntaxException(t.GetString & " is not an array variable")
    End Function

    '
    '	Remove array values that contains values w/ erros, the index is left blank without deleting
    '	Returns the number of values removed
    '
    Public Function RemoveBadValues( _
                                ByVal caller As ExpressionEvaluator, _
                                ByVal parameterArray As TokenArray) As Token
        Dim be As BatchEvaluator = caller
        Dim removedValueCount As Integer = 0
        Dim t As Token = parameterArray(0)

        Dim av As ArrayVariable = Nothing
        If be.TryGetArrayVariable(t, av) Then

            ' The good values are copied into a new array rather than deleted from av while it is
            ' being enumerated. Kept values keep their indexes, and the new array's bounds are
            ' recomputed from them.
            Dim nav As New ArrayVariable(av.Name)

            Dim ent As DictionaryEntry
            Dim tav As Token
            For Each ent In av

                tav = ent.Value
                If Not tav.IsNA() AndAlso Not tav.IsError() Then
                    nav(ent.Key) = tav
                Else
                    ' The formatted text of a dropped value is removed as well, so no text stays
                    ' keyed to the dropped name(index).
                    be.FormattedVariableValues.Remove(AssembleArrayVariableName(av, ent.Key))
                    removedValueCount += 1
                End If
            Next

            'Save the new array
            be.SetArrayVariable(nav)
        Else
            Throw New SyntaxException(t.GetString & " is not an array variable")
        End If

        Return New Token(removedValueCount)
    End Function

    ''' <summary>
    ''' Builds the name(index) key, for example sales and "2,3" give sales(2,3). This is the key
    ''' form used in the formatted-text table.
    ''' </summary>
    Private Function AssembleArrayVariableName(ByVal array As ArrayVariable, ByVal index As String) As String
        Dim buffer As New System.Text.StringBuilder(array.Name)
        buffer.Append("(")
        buffer.Append(index)
        buffer.Append(")")
        Return buffer.ToString
    End Function

    ''' <summary>
    ''' Copies a possibly sparse array into destinationArray with indexes renumbered from 1 and no
    ''' gaps. It recurses one dimension per call, carrying index prefixes such as "4," downward, and
    ''' returns True when anything was copied beneath this prefix.
    ''' </summary>
    Private Function CompactDimension( _
                    ByVal batchEvaluator As BatchEvaluator, _
                    ByVal sourceArray As ArrayVariable, _
                    ByVal destinationArray As ArrayVariable, _
                    ByVal currentDimension As Integer, _
                    ByVal sourceIndexPrefix As String, _
                    ByVal destinationIndexPrefix As String) As Boolean

        Dim i, j As Integer
        Dim varsAdded As Integer = 0
        Dim subVarAdded As Boolean

        If currentDimension = sourceArray.NumberOfDimensions - 1 Then
            Dim index, oldIndex As String
            '
            '	Compact the last dimension
            '
            For i = sourceArray.LowerBound(currentDimension) To sourceArray.UpperBound(currentDimension)

                If sourceArray.IsValueAvailable(sourceIndexPrefix & i.ToString) Then

                    varsAdded += 1

                    ' Destination indexes count from 1 within each prefix, so source values at 2,
                    ' 5 and 9 land at 1, 2 and 3.
                    index = destinationIndexPrefix & varsAdded.ToString

                    oldIndex = sourceIndexPrefix & i.ToString

                    destinationArray(index) = sourceArray(oldIndex)

                    ' Moved under a temporary key first; Pack gives it the final key once
                    ' every value has been moved, so no text is overwritten on the way. The
                    ' prefix is a visible character that starts no name: the table's
                    ' culture-aware key comparison ignores a null character.
                    batchEvaluator.FormattedVariableValues.Rename( _
                                    AssembleArrayVariableName(sourceArray, oldIndex), _
                                    "~" & AssembleArrayVariableName(destinationArray, index))
                End If
            Next

            Return varsAdded > 0

        Else

            For j = sourceArray.LowerBound(currentDimension) To sourceArray.UpperBound(currentDimension)

                ' The destination row number advances only when the sub-call copied something, so
                ' empty rows leave no gap: source rows 0, 1 and 2 with row 1 empty become rows 1
                ' and 2.
                subVarAdded = CompactDimension(batchEvaluator, _
                                sourceArray, destinationArray, _
                                currentDimension + 1, _
                                sourceIndexPrefix & j.ToString & ",", _
                                destinationIndexPrefix & (varsAdded + 1).ToString & ",")

                If subVarAdded Then varsAdded += 1

            Next

            Return varsAdded > 0
        End If

    End Function

    '
    '	Pack an array, works w/ Error, N/A and Null values
    '	Returns the number of existing values 
    '
    Public Function Pack(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token

        Dim be As BatchEvaluator = caller
        Dim t As Token = parameterArray(0)

        Dim av As ArrayVariable = Nothing
        If be.TryGetArrayVariable(t, av) Then
            Dim newArray As ArrayVariable = New ArrayVariable(av.Name)

            ' Packing starts at dimension 0 with empty prefixes. The Boolean result is not needed,
            ' because newArray.Count gives the returned count.
            CompactDimension(be, av, newArray, 0, "", "")

            ' Give the formatted text its final key now that all of it has been moved.
            For Each ent As DictionaryEntry In newArray
                be.FormattedVariableValues.Rename( _
                                "~" & AssembleArrayVariableName(newArray, ent.Key), _
                                AssembleArrayVariableName(newArray, ent.Key))
            Next

            ' The packed array replaces the original under the same name, with bounds taken from
            ' the renumbered indexes.
            be.SetArrayVariable(newArray)

            Return New Token(newArray.Count)

        End If
        Throw New SyntaxException(t.GetString & " is not an array variable")
    End Function

End Module
