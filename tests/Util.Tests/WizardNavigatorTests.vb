' Steps a three-step WizardNavigatorUserControl forward and back, checking the step number, the
' WizardStepChanged events raised, and how CanProceed with CanNotProceedBehaviour decides whether
' Next moves.
Imports WizardNavigator

Public Class WizardNavigatorTests

    Private Shared Sub StepAndWait(navigator As WizardNavigatorUserControl, increment As Boolean)
        navigator.SetWizardStep(increment)
        ' Each step is followed by a 250 ms pause before the assertions read the control's state.
        Threading.Thread.Sleep(250)
    End Sub

    <Fact>
    Public Sub StepChangesRaiseEventAndBlockedNextFollowsBehaviour()
        Using navigator As New WizardNavigatorUserControl()
            Dim seen As New List(Of Integer)
            AddHandler navigator.WizardStepChanged, Sub(s, e) seen.Add(e.StepNumber)
            navigator.NoOfWizardSteps = 3
            navigator.CanProceed = True
            StepAndWait(navigator, True)
            Assert.Equal(2, navigator.CurrentWizardStepBaseOne)
            Assert.Equal({1, 2}, seen.ToArray())

            navigator.CanProceed = False
            navigator.CanNotProceedBehaviour = BehaviourOnCanNotProceed.DISABLE_NEXT
            StepAndWait(navigator, True)
            Assert.Equal(2, navigator.CurrentWizardStepBaseOne)

            navigator.CanNotProceedBehaviour = BehaviourOnCanNotProceed.NO_ACTION
            ' With NO_ACTION a blocked Next still advances, reaching step 3 of 3.
            StepAndWait(navigator, True)
            Assert.True(navigator.IsLastStep)

            ' With step 2 marked hidden on backward movement, one Back from step 3 lands on step
            ' 1.
            navigator.SetHiddenStepsOnBackMovement(2)
            StepAndWait(navigator, False)
            Assert.True(navigator.IsFirstStep)
        End Using
    End Sub

End Class
