Imports System.Text
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util

Partial Public Class MethodManagerTests

    ''' <summary>
    ''' A report point placed on an enhancement's injection end, as the method builder's report
    ''' point grid places it: the subset is the part of the referable key after the colon.
    ''' </summary>
    <Fact>
    Public Sub AReportPointAtTheEndOfAnEnhancementInjectionIsInTheMdl()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Enhance")
        Dim commandId As String = cycle.InsertCommand(classes("Enhancement"))
        Dim injectionEnd As String = CStr(cycle.GetRefereableCommandParts().Item(0).Key)
        Dim subSet As String = injectionEnd.Split(":"c)(1)
        Assert.False(String.IsNullOrEmpty(cycle.AddReportPoint("Bound", 10, CycleAdapter.TypeBeforeAfter.afterInject, CycleAdapter.TypeStartEnd.injectEnd, commandId, "Enhancement", subSet, 5, CycleAdapter.TypeBaseLine.no, "")))

        Dim message As New StringBuilder
        MethodManager.Instance.VerifyMethod(message, VerificationMode.templateMode)
        Assert.DoesNotContain("Bound", message.ToString())
        Assert.Contains("""Bound""", GenerateMdl())
    End Sub

End Class
