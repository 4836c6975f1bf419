' Checks that dialogs tracked by DialogBoxManager close through CloseDialog. A CloseableBaseForm
' subclass runs its override and leaves the manager's collection. A common dialog shown through
' CloseableCommonDialog returns Abort when it is closed that way.
Imports Solrato.Windows.Forms

' The forms of these tests and the report tests share one UI; they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CloseableBaseFormTests

    Private Class WorkingDialog
        Inherits CloseableBaseForm

        ''' <summary>
        ''' Set by the override so the test can see that CloseDialog reached it.
        ''' </summary>
        Public WorkStopped As Boolean

        Public Overrides Sub OnCloseDialog()
            WorkStopped = True
            MyBase.OnCloseDialog()
        End Sub
    End Class

    <Fact>
    Public Sub TopDialog_ClosesThroughItsOverride_AndLeavesTheCollection()
        ' The manager is a shared instance, so MainForm is set again in each test.
        Dim manager As DialogBoxManager = DialogBoxManager.Instance
        Using main As New Form(), dialog As New WorkingDialog()
            manager.MainForm = main
            dialog.Show()
            Assert.Same(dialog, manager.GetTopForm())

            ' The dialog is closed through the collection's top form, not through the local
            ' reference.
            manager.FormsCollection.GetTopForm().CloseDialog()

            Assert.True(dialog.WorkStopped)
            Assert.False(dialog.Visible)
            Assert.Equal(0, manager.FormsCollection.Count)
            Assert.Same(main, manager.GetTopForm())
        End Using
    End Sub

    <Fact>
    Public Sub CommonDialog_ClosedThroughCloseDialog_ReturnsAbort()
        ' A Windows Forms timer ticks on the UI thread while the modal dialog runs its message
        ' loop, so it can close the dialog from inside that loop.
        Dim closer As New Timer() With {.Interval = 300}
        AddHandler closer.Tick,
            Sub()
                closer.Stop()
                DialogBoxManager.Instance.FormsCollection.GetTopForm().CloseDialog()
            End Sub
        Using owner As New Form(), dialog As New OpenFileDialog()
            closer.Start()
            Assert.Equal(DialogResult.Abort, CloseableCommonDialog.ShowCommonDialog(owner, dialog))
        End Using
        ' Once the common dialog has closed, it is no longer tracked.
        Assert.Equal(0, DialogBoxManager.Instance.FormsCollection.Count)
    End Sub

End Class
