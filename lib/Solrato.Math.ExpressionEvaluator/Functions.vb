''' <summary>
''' The statistical functions every evaluator starts with, and IsNumber. Each statistical function
''' returns the first NA parameter if there is one. Too few values for a result give a number that is not finite (IsError).
''' Slope and Intercept take x and y values in turn: x1, y1, x2, y2, ...
''' </summary>
Public NotInheritable Class Functions

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so its members are reached
    ''' only as shared functions, such as the delegates that FunctionTable registers.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The numbers of the parameters, or Nothing with the first NA parameter in na.</summary>
    Private Shared Function GetNumbers(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray, ByRef na As Token) As List(Of Double)
        Dim numbers As New List(Of Double)
        ' FunctionDelegate.Invoke already returns an NA parameter that is not Unknown before
        ' calling in, so an NA met here is normally the NA of an unknown name; the statistical
        ' functions return it unchanged.
        For Each t As Token In parameterArray
            If t.IsNA Then
                na = t
                Return Nothing
            End If
            ' Each non-NA token is converted with the caller's NumberFormat, so the same text can
            ' give different numbers under different evaluators.
            numbers.Add(t.GetNumber(caller.NumberFormat))
        Next
        Return numbers
    End Function

    Private Shared Function SumOfSquaredDeviations(ByVal values As List(Of Double)) As Double
        ' The mean is computed once and reused for every deviation; for values 2, 4, 6 the mean is
        ' 4 and the result is 4 + 0 + 4 = 8.
        Dim mean As Double = values.Average()
        Return values.Sum(Function(v) (v - mean) * (v - mean))
    End Function

    Public Shared Function Average(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        ' Enumerable.Average throws on an empty list, so an empty call gives NaN instead, which
        ' callers see as IsError.
        Return New Token(If(values.Count = 0, Double.NaN, values.Average()))
    End Function

    Public Shared Function Sum(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        ' No empty-list guard is needed: the Sum of no values is 0.
        Return New Token(values.Sum())
    End Function

    Public Shared Function Max(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        ' Enumerable.Max throws on an empty list, hence the NaN guard, as for Min below.
        Return New Token(If(values.Count = 0, Double.NaN, values.Max()))
    End Function

    Public Shared Function Min(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        Return New Token(If(values.Count = 0, Double.NaN, values.Min()))
    End Function

    Public Shared Function Median(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        If values.Count = 0 Then Return New Token(Double.NaN)
        ' Sorting changes only the local list that GetNumbers built, not the parameters.
        values.Sort()
        ' Integer division picks the upper middle; for 1, 3, 5, 9 middle is 2 and the result is (3
        ' + 5) / 2 = 4, while for 1, 3, 5 it is values(1) = 3.
        Dim middle As Integer = values.Count \ 2
        If values.Count Mod 2 = 1 Then Return New Token(values(middle))
        Return New Token((values(middle - 1) + values(middle)) / 2)
    End Function

    ''' <summary>The sample standard deviation (n - 1).</summary>
    Public Shared Function StDev(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        ' With one value, n - 1 would be zero; for 2, 4, 6 the result is Sqrt(8 / 2) = 2.
        If values.Count < 2 Then Return New Token(Double.NaN)
        Return New Token(System.Math.Sqrt(SumOfSquaredDeviations(values) / (values.Count - 1)))
    End Function

    ''' <summary>The population standard deviation (n).</summary>
    Public Shared Function StDevP(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return na
        If values.Count = 0 Then Return New Token(Double.NaN)
        ' For 2, 4, 6 this gives Sqrt(8 / 3), about 1.633; a single value gives 0.
        Return New Token(System.Math.Sqrt(SumOfSquaredDeviations(values) / values.Count))
    End Function

    Public Shared Function Concat(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim text As New StringBuilder
        For Each t As Token In parameterArray
            ' Unlike the statistical functions, Concat returns any NA it meets, including the NA
            ' of an unknown name that Invoke let through.
            If t.IsNA Then Return t
            text.Append(t.GetString(caller.NumberFormat))
        Next
        Return New Token(text.ToString())
    End Function

    ''' <summary>True for a number, False for a string, boolean or NA, e.g. an argument a command line does not have.</summary>
    Public Shared Function IsNumber(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        ' IsNumber is registered with acceptsNA and exactly one parameter, so NA reaches here and
        ' index 0 always exists.
        Return New Token(parameterArray(0).IsNumber())
    End Function

    Public Shared Function Slope(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim slopeValue, interceptValue As Double
        If Not FitLine(caller, parameterArray, na, slopeValue, interceptValue) Then Return na
        Return New Token(slopeValue)
    End Function

    Public Shared Function Intercept(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        Dim na As Token = Nothing
        Dim slopeValue, interceptValue As Double
        If Not FitLine(caller, parameterArray, na, slopeValue, interceptValue) Then Return na
        Return New Token(interceptValue)
    End Function

    ''' <summary>Least-squares line through the (x, y) pairs. Returns False with na set for an NA parameter.</summary>
    Private Shared Function FitLine(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray, ByRef na As Token, ByRef slopeValue As Double, ByRef interceptValue As Double) As Boolean
        Dim values As List(Of Double) = GetNumbers(caller, parameterArray, na)
        If values Is Nothing Then Return False
        ' The values must come as whole x, y pairs; an odd count cannot be paired and raises an
        ' error instead of returning a value.
        If values.Count Mod 2 = 1 Then
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.FunctionCalledWithWrongNumberOfParameters)
        End If
        Dim n As Integer = values.Count \ 2
        Dim meanX, meanY, sxy, sxx As Double
        For i As Integer = 0 To n - 1
            ' The means are built by adding each term already divided by n; for pairs (1, 2), (2,
            ' 4), (3, 6) they come to meanX 2 and meanY 4.
            meanX += values(2 * i) / n
            meanY += values(2 * i + 1) / n
        Next
        For i As Integer = 0 To n - 1
            ' For the same pairs, sxy = 2 + 0 + 2 = 4 and sxx = 1 + 0 + 1 = 2.
            sxy += (values(2 * i) - meanX) * (values(2 * i + 1) - meanY)
            sxx += (values(2 * i) - meanX) * (values(2 * i) - meanX)
        Next
        ' Slope = 4 / 2 = 2 and intercept = 4 - 2 * 2 = 0 here. When every x equals the mean, sxx
        ' is zero and the Double division gives a value that is not finite instead of throwing.
        slopeValue = sxy / sxx
        interceptValue = meanY - slopeValue * meanX
        Return True
    End Function

End Class
