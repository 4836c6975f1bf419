' On construction, verifies the current method in template mode and fills a read-only text box
' with the result. A valid method shows one message looked up from the message store. Otherwise
' the verification text collected in a StringBuilder is regrouped: heading lines start new blocks
' and detail lines are indented beneath them.
Imports System.Text
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model

Public Class ValidatingView

#Region "Constants  and declarations"

    ''' <summary>
    ''' Category and key passed together to the message store to fetch the text shown when
    ''' verification passes.
    ''' </summary>
    Private Const _VERIFICATION_VIEW As String = "verificationViewMessages"
    Private Const _VERIFICATION_OK As String = "verificationOK"

#End Region

    Public Sub New()
        ' Designer support
        InitializeComponent()
        ' Must follow InitializeComponent, because it writes to the designer-created text box.
        Initialize()
    End Sub

    ''' <summary>
    ''' Initializes the display control.
    ''' </summary>
    Private Sub Initialize()
        'get the verification result in a string formatted for display
        Dim sb As StringBuilder = New StringBuilder()
        Dim displaySb As StringBuilder = New StringBuilder()
        Dim violTextBoxDisplayString As String
        ' VerifyMethod writes its violation text into sb, which is only read when it returns
        ' False.
        Dim methodIsValid As Boolean = MethodManager.Instance.VerifyMethod(sb, VerificationMode.templateMode)
        If methodIsValid Then
            violTextBoxDisplayString = MessageManager.Instance.GetMessageText(_VERIFICATION_VIEW, _VERIFICATION_OK)
        Else
            'loop through each line returns by get verify message and 
            'remove unwanted items this is done so that the string can be
            'reformated to suit the view
            Dim lines As String() = sb.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.None)
            ' Splitting with StringSplitOptions.None keeps empty entries, for example from a
            ' trailing newline, and these are skipped below.
            For Each text As String In lines
                If Not String.IsNullOrEmpty(text) Then

                    ' Heading prefixes are matched case-insensitively. Each heading gets a blank
                    ' line before it unless nothing has been written yet, so two blocks read
                    ' heading, detail, blank line, heading.
                    If text.StartsWith("Sample compartment", True, System.Globalization.CultureInfo.CurrentCulture) Then
                        If displaySb.Length > 0 Then
                            displaySb.Append(Environment.NewLine)
                        End If

                    ElseIf text.StartsWith("Errors in assay step", True, System.Globalization.CultureInfo.CurrentCulture) Then
                        If displaySb.Length > 0 Then
                            displaySb.Append(Environment.NewLine)
                        End If
                    ElseIf text.StartsWith("Temperature after run", True, System.Globalization.CultureInfo.CurrentCulture) Then
                        If displaySb.Length > 0 Then
                            displaySb.Append(Environment.NewLine)
                        End If
                    ElseIf text.StartsWith("Assay Step ", True, System.Globalization.CultureInfo.CurrentCulture) Then
                        If displaySb.Length > 0 Then
                            displaySb.Append(Environment.NewLine)
                        End If
                    Else
                        ' Any line that matches no heading prefix counts as a detail.
                        displaySb.Append("      ") 'Add spaces to give a "tree" effect
                    End If

                    displaySb.Append(text & Environment.NewLine)
                End If
            Next
            violTextBoxDisplayString = displaySb.ToString()
        End If
        _ruleVioliationTextBox.Text = violTextBoxDisplayString
        _ruleVioliationTextBox.ReadOnly = True
        _ruleVioliationTextBox.BackColor = Color.White
        ' With wrapping off, each indented detail stays on a single row.
        _ruleVioliationTextBox.WordWrap = False
    End Sub
End Class
