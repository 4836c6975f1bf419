' Edits a vial name in a text box and can open a rack popup just below the box to pick a position.
' Names go through RackTray.FormatVialName with the flag True when written into the box and False
' when read back through Text. The _rackPopup field acts as the open/closed flag: ShowPopup sets
' it, and it is cleared when the popup hides or the radio button is clicked again, with the radio
' button's Checked state following it. Up/Down steps to another vial, and Alt+Up/Down opens the
' popup. Handler exceptions are shown to the user instead of being passed on.
Imports Solrato.S200.Control.ApplicationManagement

Public Class VialPicker

   ''' <summary>
   ''' WithEvents attaches the SelectionChanged and VisibleChanged handlers to whatever form is
   ''' assigned here; Nothing means no popup is open.
   ''' </summary>
   Private WithEvents _rackPopup As RackPopupForm
   ''' <summary>
   ''' Raised from the inner text box's TextChanged with this control as sender, so consumers
   ''' subscribe to one event.
   ''' </summary>
   Public Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

#Region " properties "
   Public Property Text() As String
      Get
         ' The getter formats the raw box text with the flag False, so it can differ from what the
         ' box shows.
         Return Windows.Forms.RackTray.RackTray.FormatVialName(_vialTextBox.Text, False)
      End Get

      Set(ByVal value As String)
         _vialTextBox.Text = Windows.Forms.RackTray.RackTray.FormatVialName(value, True)
      End Set
   End Property
#End Region


#Region " GUI events "
   Public Sub ShowPopup()
      Dim pt As Point
      ' Converts the text box location to screen coordinates; adding the box height places the
      ' popup directly under it.
      pt = Me.PointToScreen(Me._vialTextBox.Location)
      Me._rackPopup = RackPopupForm.Popup(Me.ParentForm, _
                                          pt.X, pt.Y + Me._vialTextBox.Height, _
                                          Me._vialTextBox.Text.Trim)

      ' The checked radio button marks the popup as open; the VisibleChanged handler or a second
      ' click unchecks it.
      Me._popupRadioButton.Checked = True
   End Sub

#End Region


   Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
   End Sub

   Public Function IsVialNameValid() As Boolean
      Return RackPopupForm.IsVialNameValid(Me._vialTextBox.Text)
   End Function

   ''' <summary>
   ''' An invalid name returns 0 rather than querying the rack, so callers get no exception for bad
   ''' input.
   ''' </summary>
   Public Function GetVialDeadVolume() As Integer
      If RackPopupForm.IsVialNameValid(Me._vialTextBox.Text) Then
         Return RackPopupForm.GetVialDeadVolume(Me._vialTextBox.Text)
      Else
         Return 0
      End If
   End Function

#Region " GUI events "
   Private Sub Common_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _vialTextBox.KeyDown, _popupRadioButton.KeyDown
      Try
         ' Alt with Up/Down opens the popup; without Alt, the key code is passed on as the
         ' direction for finding the next vial.
         If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
            If e.Alt Then
               Me.ShowPopup()
            Else
               Dim newVialName As String
               newVialName = RackPopupForm.FindNewVialWithKeyboard( _
                                    Me._vialTextBox.Text, e.KeyCode)
               Me._vialTextBox.Text = Windows.Forms.RackTray.RackTray.FormatVialName(newVialName, True)
            End If
         End If
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
      End Try
   End Sub

   Private Sub _rackPopup_SelectionChanged(ByVal newPositionName As String) Handles _rackPopup.SelectionChanged
      Try
         Me._vialTextBox.Text = Windows.Forms.RackTray.RackTray.FormatVialName(newPositionName, True)
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
      End Try
   End Sub

   Private Sub _rackPopup_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _rackPopup.VisibleChanged
      Try
         ' Only hiding matters: unchecking and dropping the reference lets the next click or
         ' Alt+arrow open a fresh popup.
         If Not Me._rackPopup.Visible Then
            Me._popupRadioButton.Checked = False
            Me._rackPopup = Nothing
         End If
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
      End Try
   End Sub

   Private Sub _popupRadioButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _popupRadioButton.Click
      Try
         If Me._rackPopup Is Nothing Then
            Me.ShowPopup()
         Else
            ' With a popup already referenced, a click only clears the flag and the reference, so
            ' the following click calls ShowPopup again.
            Me._popupRadioButton.Checked = False
            Me._rackPopup = Nothing
         End If
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
      End Try
   End Sub

   Private Sub _popupRadioButton_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _popupRadioButton.GotFocus
      Try
         ' Focus is passed to the text box so typing and arrow keys always act on the vial name.
         Me._vialTextBox.Focus()
      Catch ex As Exception
      End Try
   End Sub

   Private Sub _vialTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _vialTextBox.TextChanged
      Try
         RaiseEvent TextChanged(Me, e)
      Catch ex As Exception
         ' This handler reports through ExceptionManager with FindForm, unlike the others, which
         ' use ShowExceptionMessage with ParentForm.
         ExceptionManagement.ExceptionManager.Instance.ShowDialog( _
                           Me.FindForm(), ex)
      End Try
   End Sub
#End Region

End Class
