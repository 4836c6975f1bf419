' Each test starts a Forms timer that acts on any open MessageDialogBox while the modal MessageBox
' call pumps messages, then checks the returned DialogResult.
Imports Solrato.S200.Control

Public Class MessageDialogBoxTests

    <Fact>
    Public Sub AStandardBoxClosedWithoutAClickAnswersCancelOrNo()
        ' The close box closes the dialog as Close does, without a button click.
        Dim closer As New Timer() With {.Interval = 300}
        ' The timer keeps ticking across both calls, so each box in turn is closed about 300 ms
        ' after it opens.
        AddHandler closer.Tick, Sub() Application.OpenForms.OfType(Of MessageDialogBox)().ToList().ForEach(Sub(box) box.Close())
        closer.Start()
        Dim okCancel As DialogResult = MessageDialogBox.MessageBox(Nothing, "Start standby?", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        Dim yesNo As DialogResult = MessageDialogBox.MessageBox(Nothing, "Save changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        closer.Dispose()
        Assert.Equal({DialogResult.Cancel, DialogResult.No}, {okCancel, yesNo})
    End Sub

    <Fact>
    Public Sub AStandardBoxAnsweredWithEnterGivesTheDefaultButtonTheCallerChose()
        ' Enter clicks the box's accept button.
        Dim enter As New Timer() With {.Interval = 300}
        AddHandler enter.Tick, Sub() Application.OpenForms.OfType(Of MessageDialogBox)().ToList().ForEach(Sub(box) box.AcceptButton.PerformClick())
        enter.Start()
        ' With YesNo, Button2 is No, so an accept button that followed Button1 instead would
        ' answer Yes and fail the test.
        Dim reply As DialogResult = MessageDialogBox.MessageBox(Nothing, "Delete the cycle?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        enter.Dispose()
        Assert.Equal(DialogResult.No, reply)
    End Sub

End Class
