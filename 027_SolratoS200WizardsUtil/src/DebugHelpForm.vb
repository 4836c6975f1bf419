' Shows debug information about a method run in tabs: one tab per block, one per cycle type, or a
' single global tab, chosen by radio buttons. The chosen view and the report-point option are
' stored back in RunInformation, and the constructor reads them to pick the starting view. Each
' radio or check box change and the refresh button call UpdateInformation, which discards all tabs
' and builds new ones from MethodManager's lists and the text that RunInformation returns. One
' font is created on first use, shared by every text box and released when the form is disposed.
Imports Solrato.MethodRun.Model

Partial Friend Class DebugHelpForm
    ''' <summary>
    ''' Radio button captions; the constructor appends the item count, such as "Blocks 3" when three
    ''' blocks exist.
    ''' </summary>
    Private Const BLOCK_TEXT As String = "Blocks"
    Private Const CYCLE_TYPES_TEXT As String = "Cycle Types"
    Public Delegate Function StringFunction() As String
    Private _infoFont As System.Drawing.Font

    ''' <summary>
    ''' Text boxes only borrow the shared font, so the form releases it once here.
    ''' </summary>
    Private Sub DebugHelpForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _infoFont IsNot Nothing Then
            _infoFont.Dispose()
            _infoFont = Nothing
        End If
    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Me.Close()

        Catch ex As Exception
            ' Errors are shown in the common exception dialog instead of escaping the event
            ' handler; the other handlers follow the same pattern.
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _refreshButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _refreshButton.Click
        Try
            Me.UpdateInformation()

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Friend Sub New(ByVal dialogText As String)
        Me.InitializeComponent()
        ' The tab control is built here when the designer code did not create one. This must come
        ' before the radio buttons are checked below, because checking one can raise its
        ' CheckedChanged handler, which rebuilds the tabs through UpdateInformation.
        If _infoTabControl Is Nothing Then
            _infoTabControl = New System.Windows.Forms.TabControl
            Me.Panel1.Controls.Add(_infoTabControl)
            _infoTabControl.Dock = System.Windows.Forms.DockStyle.Fill
            _infoTabControl.ImageList = _imageList
        End If
        If RunInformation.ViewBlocks Then
            _blocksRadioButton.Checked = True
        Else
            _cycleTypeRadioButton.Checked = True
        End If
        _showReportPointsCheckBox.Checked = RunInformation.ViewReportPoints
        _blocksRadioButton.Text = BLOCK_TEXT & " " & MethodManager.Instance.FetchAllBlocks().Count
        _cycleTypeRadioButton.Text = CYCLE_TYPES_TEXT & " " & MethodManager.Instance.FetchAllCycles.Count
        Me.Text = dialogText
    End Sub

    Private Sub UpdateInformation()
        Dim newTab As System.Windows.Forms.TabPage
        Dim infoText As System.Windows.Forms.TextBox
        Dim text As String = ""
        _infoTabControl.SuspendLayout()
        ' Tabs are removed from the end so the remaining indices stay valid, and each one is
        ' disposed because removing it alone does not free it or its text box.
        For i As Integer = _infoTabControl.TabPages.Count - 1 To 0 Step -1
            Dim oldTab As System.Windows.Forms.TabPage = _infoTabControl.TabPages(i)
            _infoTabControl.TabPages.RemoveAt(i)
            oldTab.Dispose()
        Next i
        _infoTabControl.TabPages.Clear()
        ' One font is shared by every text box this form builds.
        If _infoFont Is Nothing Then
            _infoFont = New System.Drawing.Font("Lucida Console", 10, System.Drawing.FontStyle.Regular)
        End If
        Dim fnt As System.Drawing.Font = _infoFont
        If _blocksRadioButton.Checked Then

            ' Each entry's Key identifies the block to RunInformation, and its Value becomes the
            ' tab caption.
            For Each item As DictionaryEntry In Solrato.MethodRun.Model.MethodManager.Instance.FetchAllBlocks()
                newTab = New System.Windows.Forms.TabPage(CType(item.Value, String))
                _infoTabControl.TabPages.Add(newTab)

                infoText = New System.Windows.Forms.TextBox
                newTab.Controls.Add(infoText)
                infoText.Multiline = True
                infoText.Dock = System.Windows.Forms.DockStyle.Fill
                infoText.ScrollBars = System.Windows.Forms.ScrollBars.Both
                infoText.Font = fnt
                With infoText
                    ' A False result marks the tab with image 0 from the form's image list; the
                    ' text is shown either way.
                    If Not (RunInformation.GetBlockInfo(CType(item.Key, String), text)) Then
                        newTab.ImageIndex = 0
                    End If
                    ' The last two line breaks and the text after each of them are cut before
                    ' display.
                    text = RemoveLastRows(text)
                    .Text = text
                End With
            Next

        ElseIf _cycleTypeRadioButton.Checked Then

            For Each item As DictionaryEntry In Solrato.MethodRun.Model.MethodManager.Instance.FetchAllCycles()
                newTab = New System.Windows.Forms.TabPage(CType(item.Value, String))
                _infoTabControl.TabPages.Add(newTab)

                infoText = New System.Windows.Forms.TextBox
                newTab.Controls.Add(infoText)
                infoText.Multiline = True
                infoText.Dock = System.Windows.Forms.DockStyle.Fill
                infoText.ScrollBars = System.Windows.Forms.ScrollBars.Both
                infoText.Font = fnt
                With infoText
                    ' The report-point check box decides whether the cycle text includes report
                    ' points.
                    If Not (RunInformation.GetCycleTypeInfo(CType(item.Key, String), _showReportPointsCheckBox.Checked, text)) Then
                        newTab.ImageIndex = 0
                    End If
                    text = RemoveLastRows(text)
                    .Text = text
                End With
            Next

        ElseIf _globalSettingsRadioButton.Checked Then

            newTab = New System.Windows.Forms.TabPage("Global")
            _infoTabControl.TabPages.Add(newTab)

            infoText = New System.Windows.Forms.TextBox
            newTab.Controls.Add(infoText)

            infoText.Multiline = True
            infoText.Dock = System.Windows.Forms.DockStyle.Fill
            infoText.ScrollBars = System.Windows.Forms.ScrollBars.Both
            infoText.Font = fnt
            With infoText
                ' Global text is shown untrimmed, unlike block and cycle text.
                If Not (RunInformation.GetGlobalInfo(text)) Then
                    newTab.ImageIndex = 0
                End If
                .Text = text
            End With
        End If

        _infoTabControl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Cuts the text at its last line break, then at the break before that, so at most two trailing
    ''' segments are dropped. For "a", newline, "b", newline, "c", the first pass stops before "c"
    ''' and the second before "b", giving "a". Text ending in a line break loses that break and its
    ''' last line. Text with no line break is returned unchanged.
    ''' </summary>
    Private Shared Function RemoveLastRows(ByVal text As String) As String
        Dim newLength As Integer = text.Length

        Dim lastIndex As Integer
        For i As Integer = 0 To 1
            ' The backward search only finds a break lying wholly at or before newLength, so the
            ' second pass cannot match the break the first one found.
            lastIndex = text.LastIndexOf(Environment.NewLine, newLength)
            If lastIndex > -1 Then
                newLength = lastIndex
            Else
                Exit For
            End If
        Next i

        Return text.Substring(0, newLength)
    End Function

    Private Sub _blocksRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _blocksRadioButton.CheckedChanged
        Try
            ' Both radio handlers store whether Blocks is checked, so the saved view is correct
            ' whichever button raised the event. A switch between these two buttons raises both
            ' handlers, so the tabs are rebuilt twice.
            RunInformation.ViewBlocks = _blocksRadioButton.Checked
            UpdateInformation()

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _cycleTypeRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cycleTypeRadioButton.CheckedChanged
        Try
            RunInformation.ViewBlocks = _blocksRadioButton.Checked
            UpdateInformation()

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _showReportPointsCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _showReportPointsCheckBox.CheckedChanged
        Try
            ' Only the cycle-type view reads this setting when the tabs are rebuilt.
            RunInformation.ViewReportPoints = _showReportPointsCheckBox.Checked
            UpdateInformation()

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub


End Class
