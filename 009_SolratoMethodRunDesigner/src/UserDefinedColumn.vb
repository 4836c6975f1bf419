''' <summary>
''' Dialog that collects a name and a value type for a user-defined column and passes them to the
''' delegate given to the constructor. Each keystroke is checked so the name can hold only letters,
''' digits and underscores. The Validating handler rejects any text still containing "!", a quote, a
''' space or "#". OK calls the delegate with the trimmed name and closes the dialog. An empty name
''' shows a message and leaves the dialog open.
''' </summary>
Public Class UserDefinedColumn

    ''' <summary>
    ''' Called once per OK click with the trimmed name and the chosen type.
    ''' </summary>
    Private _userDefinedDelegate As UserDefinedColumnsControl.AddUserDefinedColumnDelegate

    Private Const _MESSAGE_SECTION As String = "userDefinedColumnsMessages"
    Private Const _ILLEGAL_CHARACTERS_MESSAGE As String = "illegalCharacters"
    ''' <summary>
    ''' Matches the whole candidate text, 1 to 20 allowed characters. The text box MaxLength of 15
    ''' caps the name before the 20 limit is reached.
    ''' </summary>
    Private Const _ALLOWED_CHARACTERS As String = "^[0-9a-zA-Z_]{1,20}$"

    Public Sub New(ByVal userDefinedDelegate As UserDefinedColumnsControl.AddUserDefinedColumnDelegate)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _userDefinedDelegate = userDefinedDelegate

        'Add any initialization after the InitializeComponent() call
        _columnNameTextBox.MaxLength = 15

    End Sub

    Private Sub _cancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cancelButton.Click

        Try

            Me.DialogResult = DialogResult.Cancel

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try

    End Sub

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click

        Try

            ' Whitespace-only input trims to length 0, so it is treated as empty.
            If _columnNameTextBox.Text.Trim.Length > 0 Then

                ' The text radio button picks the text type; any other state sends numeric.
                If _valueTypeTextRadioButton.Checked Then
                    _userDefinedDelegate.Invoke(_columnNameTextBox.Text.Trim, UserDefinedColumnsControl.dataTypeValue.dataValueText)
                Else
                    _userDefinedDelegate.Invoke(_columnNameTextBox.Text.Trim, UserDefinedColumnsControl.dataTypeValue.dataValueNumeric)
                End If
            Else
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me, "A column name must be entered!", "User defined column", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
                ' Leaves DialogResult unset so the dialog stays open for correction.
                Exit Sub
            End If

            ' Set only after the delegate returns; if it throws, the catch shows the error and the
            ' dialog stays open.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try

    End Sub

    Private Sub _columnNameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _columnNameTextBox.KeyPress

        Try

            Dim check As Boolean

            'accept backspace and tab
            If e.KeyChar = ChrW(Keys.Back) Or e.KeyChar = vbTab Then
                ' Appending these keys would fail the pattern, so they return before the regex
                ' check.
                Exit Sub
            End If

            'strip out invalid characters and give feedback to the user
            check = System.Text.RegularExpressions.Regex.IsMatch(_columnNameTextBox.Text & e.KeyChar, _ALLOWED_CHARACTERS)

            If Not check Then
                e.Handled = True
                Beep()
            End If

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try

    End Sub

    Private Sub _columnNameTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _columnNameTextBox.Validating

        Try

            'strip out invalid characters and give feedback to the user
            If _columnNameTextBox.Text.IndexOf("!") <> -1 Or _
                _columnNameTextBox.Text.IndexOf("""") <> -1 Or _
                _columnNameTextBox.Text.IndexOf(" ") <> -1 Or _
                _columnNameTextBox.Text.IndexOf("#") <> -1 Then

                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(Me.ParentForm, _MESSAGE_SECTION, _ILLEGAL_CHARACTERS_MESSAGE)
                ' Cancelling keeps focus in the text box until the illegal characters are removed.
                e.Cancel = True

            End If

        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try

    End Sub

End Class
