Imports log4net
Imports Solrato.MethodRun.Model.CustomCommandBranch

''' <summary>
''' Holds one condition and the two branches it chooses between. GetCustCmdBranch evaluates the
''' condition for each cycle, and the result is not kept between calls.
''' </summary>
Friend Class CustomCommand
    Private _custCommandId As String 'technical ID of the command
    Private _condition As ConditionCommand 'condition which has to be evaluated
    Private _truePart As CustomCommandBranch 'command branch evaluated when condition is true
    Private _falsePart As CustomCommandBranch 'command branch evaluated when condition is false
    Private _log As ILog

    Friend Sub New(ByVal custCommandId As String, ByVal condition As ConditionCommand, _
                          ByVal truePart As CustomCommandBranch, ByVal falsePart As CustomCommandBranch)
        _custCommandId = custCommandId
        _condition = condition
        _truePart = truePart
        _falsePart = falsePart
    End Sub

    '-------------------------------------------------------------------------------------------------------- 
    'Name: custCommandId
    'Parameters:
    'input:
    'returns: value of private variable _custCommandId
    'function: encapsulates the private variable _custCommandId
    '-------------------------------------------------------------------------------------------------------- 
    Friend ReadOnly Property custCommandId() As String
        Get
            Return Me._custCommandId
        End Get
    End Property

    '-------------------------------------------------------------------------------------------------------- 
    'Name: getCustCmdBranch
    'Parameters:
    'input: currentCycle current method cycle index
    'output: evaluationInformation evaluation result
    'returns: command which will be executed
    'function: Returns branch depending on the condition result (true or false part)
    '-------------------------------------------------------------------------------------------------------- 
    Friend Function GetCustCmdBranch(ByVal currentCycle As Integer, ByRef evaluationInformation As evaluationInfo) As CustomCommandBranch
        ' The logger is fetched again on every call and is named after the declaring type.
        _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType)
        ' The parameter is ByRef, so it is reset first. Callers see noInfo unless a report
        ' point is missing.
        evaluationInformation = evaluationInfo.noInfo
        Dim cmdBranch As CustomCommandBranch = Nothing
        ' The condition is evaluated once, so the chosen branch and the wait flag come from
        ' the same result.
        Dim evalResult As ConditionCommand.evaluationStatus = _condition.EvaluateCondition(currentCycle)
        If evalResult = ConditionCommand.evaluationStatus.conditionTrue Then
            _log.Debug("The evaluation condition is true.")
            cmdBranch = Me._truePart
        ElseIf evalResult = ConditionCommand.evaluationStatus.conditionFalse Then
            _log.Debug("The evaluation condition is false.")
            cmdBranch = Me._falsePart
        ElseIf evalResult = ConditionCommand.evaluationStatus.missingReportPoint Then
            ' Nothing together with waitForReportPoint tells the caller to wait, not that the
            ' command has no branch.
            evaluationInformation = evaluationInfo.waitForReportPoint
            cmdBranch = Nothing
        Else
            ' Any other status also returns Nothing, but with noInfo, so callers can tell it
            ' apart from waiting.
            cmdBranch = Nothing
        End If
        Return cmdBranch
    End Function

    Public Enum evaluationInfo
        noInfo = 0
        waitForReportPoint = 1
    End Enum

End Class
