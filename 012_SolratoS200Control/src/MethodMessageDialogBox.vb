' Shows one modeless message window over the main form, built at run time from a template whose
' lines each start with a command letter: labels, title, countdown, beeps and buttons. ShowMessage
' closes any window already open, then builds, lays out, centres and shows a new one. The shared
' field holds that window so HideMessage or the window's own close can clear it. Each button
' carries an integer in its Tag, and a click passes it to the instrument manager. A half-second
' timer refreshes a countdown label until the ready time passes.
Imports Solrato.Windows.Forms
Imports Solrato.S200.Control.InstrumentManagement

Public Class MethodMessageDialogBox

    ''' <summary>
    ''' Holds the single open window, so a new message replaces the old one instead of stacking on
    ''' it.
    ''' </summary>
    Private Shared _instance_st As MethodMessageDialogBox

    Public Shared Sub ShowMessage(ByVal template As String)
        HideMessage()
        _instance_st = New MethodMessageDialogBox
        _instance_st.FormatAccordingToTemplate(template)
        _instance_st.Owner = mainForm_gb
        ' Centring runs after the template has resized the client area, so it uses the final
        ' height.
        _instance_st.CenterForm(mainForm_gb)
        _instance_st.Show()
    End Sub

    Public Shared Sub HideMessage()
        If _instance_st Is Nothing Then Exit Sub

        _instance_st.Close()
        _instance_st = Nothing
    End Sub

#Region "MethodMessageDialog Intialization Code"

    Public Sub New()
        InitializeComponent()
    End Sub 'New

    Private _buttonArray As New ArrayList
    Private _minuteMode As Boolean
    Private _readyTime As Date
    '-----------------------------------------------------------------------------------------------

    Private Sub FormatAccordingToTemplate(ByVal template As String)
        Try
            ' Lines split on line feed only, so a carriage return from CRLF text stays at the end
            ' of the line's text.
            Dim lines As String() = template.Split(vbLf)
            Dim currLine As String
            Dim commandLetter As String
            Dim buttonSize As New Size(75, 23)
            Dim i As Integer, labelNextY As Integer
            ' The window's height is grown from this starting value and is never made smaller than
            ' the designer height.
            Dim maxY As Integer = ClientSize.Height
            Dim labelLocation As New Point(8, 8)
            ' Buttons stack down the right edge, each 31 pixels below the last (23 high plus 8
            ' gap), so they sit at Y 8, 39, 70 and so on.
            Dim buttonLocation As New Point(ClientSize.Width - 8 - buttonSize.Width, 8)
            For Each currLine In lines
                If currLine.Trim() = "" Then Continue For
                ' The first character, in either case, picks the command, and the rest of the line
                ' is its argument.
                commandLetter = currLine.Substring(0, 1).ToUpper
                currLine = currLine.Substring(1)
                Select Case commandLetter
                    Case "L", "C", "R"
                        Dim lbl As New Label
                        lbl.Text = currLine
                        lbl.Location = labelLocation
                        lbl.Height = 16
                        lbl.Width = ClientSize.Width - 16
                        ' Labels stack in 16-pixel rows from Y 8, independent of the button
                        ' column.
                        labelLocation.Y = labelLocation.Y + lbl.Height
                        Select Case commandLetter
                            Case "L"
                                lbl.TextAlign = ContentAlignment.MiddleLeft
                            Case "C"
                                lbl.TextAlign = ContentAlignment.MiddleCenter
                            Case "R"
                                lbl.TextAlign = ContentAlignment.MiddleRight
                        End Select
                        Controls.Add(lbl)
                        labelNextY = lbl.Location.Y + lbl.Height
                        If labelNextY > maxY Then maxY = labelNextY
                    Case "T"
                        Me.Text = currLine
                    Case "K"
                        ' The first character of the argument is always dropped, with M or m
                        ' choosing minute mode, so "KM300" sets a ready time 300 seconds ahead and
                        ' shows 5.
                        If currLine.StartsWith("M") OrElse currLine.StartsWith("m") Then
                            _minuteMode = True
                        Else
                            _minuteMode = False
                        End If
                        _readyTime = Date.Now.AddSeconds(CInt(currLine.Substring(1)))
                        _countDownLabel.Visible = True
                        _countDownTimer.Interval = 500
                        _countDownTimer.Start()
                        ' An immediate tick fills the label before the first 500 ms interval
                        ' passes.
                        _countDownTimer_Tick(Nothing, Nothing)
                    Case "D"
                        ' Dir
                        ' Not supported
                    Case "A"
                        For i = 1 To CType(currLine, Integer)
                            Beep()
                        Next
                    Case "B"
                        Dim b As New Button
                        b.Location = buttonLocation
                        b.Size = buttonSize
                        buttonLocation.Y += (b.Size.Height + 8)
                        ' Only the first comma splits, so the caption may contain commas:
                        ' "B12,Retry" gives Tag 12 and text Retry.
                        Dim split As String() = currLine.Split(",".ToCharArray(), 2)
                        b.Tag = CType(split(0), Integer)
                        b.Text = split(1)
                        AddHandler b.Click, AddressOf GenericClickHandler
                        Controls.Add(b)
                        _buttonArray.Add(b)
                        labelNextY = b.Top + b.Height
                        If labelNextY > maxY Then maxY = labelNextY
                End Select
            Next currLine
            ' The new height is the lowest bottom edge of any label or button, plus an 8-pixel
            ' margin.
            ClientSize = New Size(ClientSize.Width, maxY + 8)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------
    Private Sub CenterForm(ByVal parent As Form)
        StartPosition = FormStartPosition.Manual
        Dim formLocation As New System.Drawing.Point
        ' Integer division centres the form on the parent's outer bounds.
        formLocation.X = parent.Left + (parent.Width \ 2 - Width \ 2)
        formLocation.Y = parent.Top + (parent.Height \ 2 - Height \ 2)
        Location = formLocation
    End Sub

    '-----------------------------------------------------------------------------------------------
    Private Sub _countDownTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _countDownTimer.Tick
        Try
            Dim timeRemaining As TimeSpan = _readyTime.Subtract(Date.Now)
            ' Clamping at zero and stopping the timer leaves the display at 0:00 (or 0 in minute
            ' mode).
            If timeRemaining < TimeSpan.Zero Then
                timeRemaining = TimeSpan.Zero
                _countDownTimer.Stop()
            End If
            If _minuteMode Then
                ' CInt rounds to the nearest minute, so 89 seconds remaining shows 1.
                _countDownLabel.Text = CInt(timeRemaining.TotalMinutes).ToString("0")
            Else
                ' For example, 3725 seconds shows 1:02:05 and 125 seconds shows 2:05.
                If timeRemaining.Hours >= 1 Then
                    _countDownLabel.Text = timeRemaining.Hours.ToString() & ":" & _
                  timeRemaining.Minutes.ToString("00") & ":" & timeRemaining.Seconds.ToString("00")
                Else
                    _countDownLabel.Text = timeRemaining.Minutes.ToString() & ":" & timeRemaining.Seconds.ToString("00")
                End If
            End If
        Catch ex As Exception
            _countDownTimer.Stop()
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        Try
            _countDownTimer.Stop()
            For Each currentButton As Button In _buttonArray
                RemoveHandler currentButton.Click, AddressOf GenericClickHandler
            Next currentButton
            ' Clearing the field here covers a close by the user as well as one by HideMessage.
            _instance_st = Nothing
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        Finally
            ' The base close runs even if the cleanup above fails.
            MyBase.OnClosed(e)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------
    Private Sub GenericClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' The Tag is the integer from the B line, and the window stays open after the click.
            InstrumentManager.Instance.GotoMDLMethodLabelId(CInt(CType(sender, Button).Tag))
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

End Class
