''' <summary>
''' Builds a modal alert from a line-based text template, where the first character of each line
''' picks what the rest of the line sets: the title, left, centre or right aligned text, the go and
''' stop button captions, a beep countdown, or extra buttons that carry goto label ids. DoModal
''' creates the form, runs Initialize on the template, shows it modally, then turns the closing
''' DialogResult into a reply button kind and a label id. Buttons made from B lines keep their label
''' id in Tag, and Button_Click reads it back into _gotoLabelId before closing with OK.
''' </summary>
Friend Class MethodAlertDialogBox

    ''' <summary>
    ''' Label id of the B-line button that closed the dialog; it stays 0 when the go button closes
    ''' it, because Initialize resets it.
    ''' </summary>
    Private _gotoLabelId As Integer
	Private _textLabels As New ArrayList
    Private _buttons As New ArrayList
	''' <summary>
	''' Remaining beep count kept as text, reparsed and rewritten on each timer tick.
	''' </summary>
	Private _timerCommand As String

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' gotoLabelId is written only on an OK close, so after an abort the caller's variable keeps
	''' its previous value.
	''' </summary>
	Public Shared Function DoModal(ByVal parent As Form, ByVal template As String, ByRef replyButton As Integer, ByRef gotoLabelId As Integer) As DialogResult
		Dim alertDialogBox As New MethodAlertDialogBox()

        'set the dialog box controls & size (see Initialize)
		alertDialogBox.Initialize(template)

        'display the dialog box
		alertDialogBox.ShowDialog(parent)

        'if we had a background Message think we should hide it now
        'Hopefully, we only want to hide the message if the process works.
        'If we get an abort we probably still want to show the message.
		MethodMessageDialogBox.HideMessage()
		' Stops the beep countdown once the modal loop has returned.
		alertDialogBox._timer.Enabled = False

		If (alertDialogBox.DialogResult = DialogResult.OK) Then
			gotoLabelId = alertDialogBox._gotoLabelId
            replyButton = TemplateBoxType.TemplateButton
		Else
            replyButton = TemplateBoxType.TemplateButtonAbort
		End If
        ' The result is read before Dispose so that the value is taken from the live form.
        Dim result As DialogResult = alertDialogBox.DialogResult
        alertDialogBox.Dispose()
        Return (result)
    End Function

    ''' <summary>
    ''' Each line is split on line feeds; its first character, uppercased, is the type and the rest
    ''' is the payload. An empty line gives an empty type, which matches no case and is skipped.
    ''' </summary>
    Private Sub Initialize(ByVal template As String)
        _gotoLabelId = 0
        _goButton.Visible = False
		_stopButton.Visible = False

        Me.Text = ""
		Dim tType As String
        Dim spacer As Integer
        Dim textLabelIndex As Integer
		Dim gotoLabelId As Long
		Dim hitAGo As Boolean
		Dim hitAStop As Boolean
        Dim buttonCount As Integer
        For Each templateLine As String In template.Split(vbLf.ToCharArray)
            If templateLine = "" Then
				tType = ""
			Else
				tType = templateLine.Substring(0, 1).ToUpper()
				templateLine = Mid(templateLine, 2)
			End If
			If tType.Equals("L") Or tType.Equals("C") Or tType.Equals("R") Then
                ' Labels are created only as needed. Each new one sits one label height below the
                ' last and pushes both standard buttons and the form down by the same amount: with
                ' a height of 23, the first label's Top is 23, the second's is 46, and the form
                ' grows by 46.
                If _textLabels.Count <= textLabelIndex Then
                    'Create a new text label.
                    Dim textLabel As New System.Windows.Forms.Label
                    textLabel.Parent = Me
                    _textLabels.Add(textLabel)
                    spacer = textLabel.Height
                    textLabel.Top = _textLabels.Count * spacer
                    textLabel.Visible = True
                    _goButton.Top = _goButton.Top + spacer
                    _stopButton.Top = _stopButton.Top + spacer
                    Me.Height = Me.Height + spacer
                End If
                CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).Text = templateLine
            End If
            Select Case tType
                Case "T"
                    Me.Text = templateLine
                Case "L"
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).Text = templateLine
                    textLabelIndex = textLabelIndex + 1
                Case "C"
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.MiddleCenter
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).Text = templateLine
                    textLabelIndex = textLabelIndex + 1
                Case "R"
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.MiddleRight
                    CType(_textLabels.Item(textLabelIndex), System.Windows.Forms.Label).Text = templateLine
                    textLabelIndex = textLabelIndex + 1
                Case "G"
                    _goButton.Text = templateLine
                    _goButton.Visible = True
                    hitAGo = True
                Case "S"
                    _stopButton.Text = templateLine
                    _stopButton.Visible = True
                    hitAStop = True
                Case "A"
					_timerCommand = templateLine
					' The A payload is the number of beeps, one per second.
					_timer.Interval = 1000
					_timer.Enabled = True
                Case "B"
                    ' B lines have the form "id,caption". For "12,Retry" the comma is at 3, so the
                    ' id is "12" and the caption is "Retry". Without a comma the id is 0 and the
                    ' whole line becomes the caption.
                    Dim firstComma As Integer = InStr(templateLine, ",")
					If firstComma > 0 Then
						gotoLabelId = CInt(Val(templateLine.Substring(0, firstComma - 1)))
					Else
						gotoLabelId = 0
					End If
                    If _buttons.Count <= buttonCount Then
                        'Create a new button to hold the result.
						Dim button As New System.Windows.Forms.Button
						button.Parent = Me
                        _buttons.Add(button)
                        AddHandler button.Click, AddressOf Button_Click
                        button.Visible = True
						button.Tag = Str(gotoLabelId)
                        button.Text = Trim(Mid(templateLine, firstComma + 1))
                        ' The first extra button keeps its default Top; each later one is placed
                        ' 60 below the bottom of the previous one.
                        If (buttonCount <> 0) Then
                            button.Top = CType(_buttons.Item(buttonCount - 1), System.Windows.Forms.Button).Top + CType(_buttons.Item(buttonCount - 1), System.Windows.Forms.Button).Height + 60
                        End If
					End If
                    buttonCount = buttonCount + 1
            End Select
        Next

        ' With no G or S line, B buttons alone close the dialog, so the unused button row is
        ' trimmed from the height. With no buttons at all, default Continue and Abort captions are
        ' shown so the dialog can still be closed.
        If Not hitAGo And Not hitAStop Then
            If _buttons.Count > 0 Then
                Me.Height = Me.Height - _goButton.Height
            Else
                _goButton.Text = "&Continue"
                _goButton.Visible = True
                _stopButton.Text = "&Abort"
                _stopButton.Visible = True
            End If
        End If
    End Sub

	''' <summary>
	''' For example, "3" beeps on three ticks (going to " 2", " 1", " 0"), and the fourth tick turns
	''' the timer off.
	''' </summary>
	Private Sub _timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
		Dim numSeconds As Integer
		Try
			numSeconds = CInt(Val(_timerCommand))
			If numSeconds > 0 Then
				Beep()
				numSeconds = numSeconds - 1
				_timerCommand = Str(numSeconds)
			Else
				_timer.Enabled = False
			End If
		Catch ex As System.Exception
			Beep()
			numSeconds = numSeconds - 1
			_timerCommand = Str(numSeconds)
		End Try
	End Sub

	'Handles all of the buttons whose tags hold goto label ids
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		'Send the command back to the caller.
		_gotoLabelId = CInt(Val(CType(sender, Button).Tag))
        ' Setting DialogResult on a modal form closes it, so DoModal resumes with OK.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' A Cancel result makes DoModal report TemplateButtonAbort.
    ''' </summary>
    Private Sub _stopButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stopButton.Click
        Try
            DialogResult = DialogResult.Cancel
        Catch ex As System.Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _goButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _goButton.Click
        Try
            DialogResult = DialogResult.OK
        Catch ex As System.Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
