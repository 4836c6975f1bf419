Public Delegate Function EvaluatorFunction(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token

''' <summary>
''' A function that expressions can call by name. It takes at least minimumParameters
''' parameters, more only if moreParametersAllowed. Unless acceptsNA is set, a call with an NA
''' parameter returns that NA without running the function; the NA of an unknown name is passed
''' on, so that the function can take it as a name.
''' </summary>
Public Class FunctionDelegate

    Private _name As String
    Private _function As EvaluatorFunction
    Private _minimumParameters As Integer
    Private _moreParametersAllowed As Boolean
    Private _acceptsNA As Boolean

    Public Sub New(ByVal name As String, ByVal [function] As EvaluatorFunction, ByVal minimumParameters As Integer, ByVal moreParametersAllowed As Boolean, Optional ByVal acceptsNA As Boolean = False)
        _name = name
        _function = [function]
        _minimumParameters = minimumParameters
        _moreParametersAllowed = moreParametersAllowed
        _acceptsNA = acceptsNA
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>Other failures than ExpressionEvaluatorException are wrapped as OperationFailed.</summary>
    Friend Function Invoke(ByVal caller As ExpressionEvaluator, ByVal parameters As TokenArray) As Token
        If parameters.Count < _minimumParameters Then
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.TooFewParameters, New String() {_name})
        ElseIf parameters.Count > _minimumParameters AndAlso Not _moreParametersAllowed Then
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.TooManyParameters, New String() {_name})
        End If
        If Not _acceptsNA Then
            For Each t As Token In parameters
                If t.IsNA AndAlso Not t.Unknown Then Return t
            Next
        End If
        Try
            Return _function(caller, parameters)
        Catch ex As ExpressionEvaluatorException
            Throw
        Catch ex As Exception
            Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.OperationFailed, ex)
        End Try
    End Function

End Class

''' <summary>
''' The functions of an evaluator, by name without regard to case. It starts with the statistical
''' functions of <see cref="Functions"/>.
''' </summary>
Public Class FunctionTable

    Private _functions As New Dictionary(Of String, FunctionDelegate)(StringComparer.InvariantCultureIgnoreCase)

    Friend Sub New()
        AddOrOverrideFunction(New FunctionDelegate("Average", AddressOf Functions.Average, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Concat", AddressOf Functions.Concat, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Intercept", AddressOf Functions.Intercept, 2, True))
        AddOrOverrideFunction(New FunctionDelegate("IsNumber", AddressOf Functions.IsNumber, 1, False, True))
        AddOrOverrideFunction(New FunctionDelegate("Max", AddressOf Functions.Max, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Min", AddressOf Functions.Min, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Median", AddressOf Functions.Median, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Slope", AddressOf Functions.Slope, 2, True))
        AddOrOverrideFunction(New FunctionDelegate("StDev", AddressOf Functions.StDev, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("StDevP", AddressOf Functions.StDevP, 1, True))
        AddOrOverrideFunction(New FunctionDelegate("Sum", AddressOf Functions.Sum, 1, True))
    End Sub

    Public Sub AddOrOverrideFunction(ByVal [function] As FunctionDelegate)
        _functions([function].Name) = [function]
    End Sub

    Public Function ContainsFunction(ByVal name As String) As Boolean
        Return _functions.ContainsKey(name)
    End Function

    Friend Function TryGetFunction(ByVal name As String, ByRef [function] As FunctionDelegate) As Boolean
        Return _functions.TryGetValue(name, [function])
    End Function

End Class
