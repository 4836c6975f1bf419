' Edits a cycle's name and comment through the CycleAdapter given to Initialize, which must run
' before the control or its name box loses focus, since both leave handlers read that adapter. The
' name box filters keys as they are typed. When focus leaves, a changed name is checked again and
' either written to the adapter or replaced by the adapter's current name. Leaving the whole
' control also writes the comment to the adapter.
Imports Solrato.MethodRun.Model
Imports Solrato.Framework.UI
Imports Solrato.ExceptionManagement

Public Class CycleInformationInCycleDef
    Inherits System.Windows.Forms.UserControl
  Dim _cycleAdapter As CycleAdapter

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Keeps the adapter for write-back on leave and loads its current name and comment into the two
  ''' boxes.
  ''' </summary>
  Public Sub Initialize(ByVal cycleAdapterItem As CycleAdapter)
    _cycleAdapter = cycleAdapterItem
    _nameTextBox.Text = _cycleAdapter.Name
    _commentTextBox.Text = _cycleAdapter.comment
  End Sub

  Private Sub CycleInformationInCycleDef_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles MyBase.Leave
    Try
      ' Only a name that differs from the stored one (case-sensitive comparison) is validated; an
      ' unchanged name goes straight to saving the comment.
      If String.Compare(_cycleAdapter.Name, _nameTextBox.Text) <> 0 Then
        If _nameTextBox.Text.Length < 1 Or _nameTextBox.Text.Length > 32 Then
          _nameTextBox.Text = _cycleAdapter.Name
          ' Returning here also skips the comment write below, so a rejected name leaves this
          ' leave's comment edits unsaved.
          Exit Sub
        End If
        If _nameTextBox.Text.IndexOf("""") > -1 Then
          _nameTextBox.Text = _cycleAdapter.Name
          Exit Sub
        End If
        If _nameTextBox.Text.IndexOf("!") > -1 Then
          _nameTextBox.Text = _cycleAdapter.Name
          Exit Sub
        End If
        _cycleAdapter.Name = _nameTextBox.Text
      End If
      _cycleAdapter.comment = _commentTextBox.Text
    Catch ex As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
    End Try
  End Sub

  Private Sub _nameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
      Handles _nameTextBox.KeyPress
    Try
      ' Backspace and Tab return before the checks, so the user can still delete text or tab away
      ' once the 20-character cap is reached.
      If e.KeyChar = Chr(Keys.Back) Or e.KeyChar = vbTab Then
        Exit Sub
      End If
      If e.KeyChar = "!" Or e.KeyChar = """" Then
        e.Handled = True
        Beep()
      End If
      'character limit on the name is 20
      If _nameTextBox.Text.Length = 20 Then
        ' Once the box holds 20 characters, any further key, such as a 21st letter, is dropped; a
        ' longer name loaded by Initialize is still accepted on leave up to 32.
        e.Handled = True
        Beep()
      End If
    Catch ex As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
    End Try
  End Sub

  Private Sub _nameTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _nameTextBox.Leave
    Try
      ' Runs the same name checks as the control's Leave handler but never touches the comment.
      If String.Compare(_cycleAdapter.Name, _nameTextBox.Text) <> 0 Then
        If _nameTextBox.Text.Length < 1 Or _nameTextBox.Text.Length > 32 Then
          _nameTextBox.Text = _cycleAdapter.Name
          Exit Sub
        End If
        If _nameTextBox.Text.IndexOf("""") > -1 Then
          _nameTextBox.Text = _cycleAdapter.Name
          Exit Sub
        End If
        If _nameTextBox.Text.IndexOf("!") > -1 Then
          _nameTextBox.Text = _cycleAdapter.Name
          Exit Sub
        End If
        _cycleAdapter.Name = _nameTextBox.Text
      End If
    Catch ex As Exception
      ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
    End Try
  End Sub
End Class
