' Each fact drives a real editor form in the test process and reaches its non-public controls and
' handlers through reflection. A Windows Forms timer ticks on the UI thread while the command's
' modal loop pumps messages, so it can act on dialogs the command opens. The closer records each
' closed dialog's type name in _closed, and the facts assert on that list afterwards.
Imports System.Reflection

''' <summary>
''' The method editor's own commands and a method's alert, run inside the test process on their
''' forms: Replace All of the find and replace dialog, Comment Selection, and the alert dialog of
''' a method's template. A timer closes the message or exception dialog that a command opens, and
''' keeps which it was.
''' </summary>
Public Class MethodEditorTests

    ''' <summary>
    ''' Instance and Static together let the same flags reach the static singleton field and the
    ''' form's instance properties and handlers.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>
    ''' xUnit creates a new class instance for each fact, so this list starts empty in every test.
    ''' </summary>
    Private ReadOnly _closed As New List(Of String)

    ''' <summary>A control of the form: the designer's WithEvents members are properties.</summary>
    Private Function Field(ByVal owner As Object, ByVal name As String) As Object
        ' An unknown name makes GetProperty return Nothing, and GetValue then throws, which fails
        ' the test.
        Return owner.GetType().GetProperty(name, Hidden).GetValue(owner)
    End Function

    ''' <summary>Runs the command, closing each message or exception dialog it opens.</summary>
    Private Sub RunClosingDialogs(ByVal command As Action)
        ' This timer only ticks while a message loop runs, either the test's own or a modal
        ' dialog's loop inside the command.
        Dim closer As New Timer() With {.Interval = 300}
        AddHandler closer.Tick,
            Sub()
                ' The list is copied first because Close changes OpenForms during the loop.
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    ' Dialogs are matched by type name, so any type whose name ends in MessageBox
                    ' counts too.
                    If form.GetType().Name = "MessageDialogBox" OrElse form.GetType().Name.EndsWith("MessageBox") OrElse form.GetType().Name = "ExceptionDialogBox" Then
                        _closed.Add(form.GetType().Name)
                        form.Close()
                    End If
                Next
            End Sub
        closer.Start()
        Try
            command()
        Finally
            ' Stopping in Finally keeps the timer from ticking after a command that throws.
            closer.Stop()
            closer.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReplaceAllWithALongerTermReplacesEveryMatchOfShortWordsOneSpaceApart()
        Using parent As New Form(), editor As New TextBox() With {.Multiline = True}
            parent.Controls.Add(editor)
            parent.Show()
            ' Matches at 0, 2 and 4 each grow by two characters, so the later ones move to 4 and 8
            ' and give "bbb bbb bbb".
            editor.Text = "a a a"
            editor.SelectionStart = 0
            editor.SelectionLength = 0
            Solrato.S200.Control.FindAndReplaceDialogBox.ShowReplaceDialogBox(parent, editor)
            ' The dialog is read from a private static field, so GetValue takes Nothing as its
            ' target.
            Dim dialog As Form = CType(GetType(Solrato.S200.Control.FindAndReplaceDialogBox).GetField("_instance_st", Hidden).GetValue(Nothing), Form)
            CType(Field(dialog, "_findWhatComboBox"), ComboBox).Text = "a"
            CType(Field(dialog, "_replaceWithComboBox"), ComboBox).Text = "bbb"

            RunClosingDialogs(Sub() CType(Field(dialog, "_replaceAllButton"), Button).PerformClick())
            dialog.Close()

            Assert.Equal("bbb bbb bbb", editor.Text)
            ' A plain message from Replace All may be closed; only an exception dialog fails the
            ' test.
            Assert.DoesNotContain("ExceptionDialogBox", _closed)
        End Using
    End Sub

    <Fact>
    Public Sub CommentSelectionWithTheCaretAtTheEndOfALineCommentsThatLine()
        Using methodForm As New Solrato.S200.Control.MethodForm()
            ' Looked up on Control, so the base parameterless Show runs.
            GetType(Control).GetMethod("Show", Type.EmptyTypes).Invoke(methodForm, Nothing)
            Dim editor As TextBox = CType(Field(methodForm, "_methodTextBox"), TextBox)
            editor.Text = "Inject R21 30" & vbCrLf & "Pause"
            ' The caret sits at 13, the end of the first line just before its CrLf.
            editor.SelectionStart = "Inject R21 30".Length
            editor.SelectionLength = 0

            RunClosingDialogs(Sub() methodForm.GetType().GetMethod("_commentSelectionMenuItem_Click", Hidden).Invoke(methodForm, {Nothing, EventArgs.Empty}))

            Assert.Empty(_closed)
            ' Splitting on both CrLf and Lf accepts either line ending.
            Assert.Equal({"!Inject R21 30", "Pause"}, editor.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None))
        End Using
    End Sub

    <Fact>
    Public Sub AMethodAlertShowsEachTextLineOnALineOfItsOwn()
        Dim shown As New List(Of String)
        ' DoModal blocks, so this timer reads the alert; it stops on finding it, so it reads only
        ' once.
        Dim player As New Timer() With {.Interval = 300}
        AddHandler player.Tick,
            Sub()
                Dim alert As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.GetType().Name = "MethodAlertDialogBox")
                If alert Is Nothing Then Return
                player.Stop()
                For Each label As Label In alert.Controls.OfType(Of Label)().OrderBy(Function(l) l.Top)
                    shown.Add(label.Top & ":" & label.Text)
                Next
                alert.Controls.OfType(Of Button)().First(Function(button) button.Text = "&Continue").PerformClick()
            End Sub
        Using parent As New Form()
            parent.Show()
            Dim alertType As Type = GetType(Solrato.S200.Control.MethodForm).Assembly.GetType("Solrato.S200.Control.MethodAlertDialogBox", True)
            Dim arguments As Object() = {parent, "TAlert" & vbLf & "LCheck the buffer bottle" & vbLf & "LThen press Continue", 0, 0}
            player.Start()
            ' DoModal is static, so Invoke takes Nothing, and clicking Continue returns OK.
            Assert.Equal(DialogResult.OK, alertType.GetMethod("DoModal", Hidden).Invoke(Nothing, arguments))
            player.Dispose()
        End Using
        ' Only the two lines with the L prefix become labels, shown without it.
        Assert.Equal(2, shown.Count)
        Assert.EndsWith(":Check the buffer bottle", shown(0))
        Assert.EndsWith(":Then press Continue", shown(1))
        ' Different Top values show that the two texts are on separate lines.
        Assert.NotEqual(shown(0).Split(":"c)(0), shown(1).Split(":"c)(0))
    End Sub

End Class
