' Makes an inner radio button act as a drop-down button that pops up the assigned ContextMenu just
' below the control. A mouse press on an unchecked radio button opens the menu at once, and a
' press on a checked one only unchecks it. The _onClickMenuEnabled flag is cleared on MouseDown or
' during focus forwarding and set again on MouseUp, so it decides whether the Click that follows
' will also call DisplayMenu.
Imports System.Runtime.InteropServices
Imports Solrato.Windows.Forms

Public Class MenuButton

    Private Const TPM_LEFTALIGN As Integer = &H0
    Private Const TPM_TOPALIGN As Integer = &H0
    Private Const TPM_BOTTOMALIGN As Integer = &H20

    ''' <summary>
    ''' Backing value for Caption; the constructor puts the control's Name on the radio button, so
    ''' this default is not shown until Caption is assigned.
    ''' </summary>
    Private _text As String = "MenuButton"

    ''' <summary>
    ''' When False, the radio button's Click does not open the menu.
    ''' </summary>
    Private _onClickMenuEnabled As Boolean = True
    Private _menu As System.Windows.Forms.ContextMenu
    Private _disposed As Boolean = False

    Private Declare Ansi Function TrackPopupMenuEx Lib "user32" (ByVal hMenu As IntPtr, ByVal flags As Integer, ByVal x As Integer, ByVal y As Integer, ByVal hWnd As IntPtr, ByVal lpTPMParams As Integer) As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        _radioButton.Text = Me.Name

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Design properties"

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("The button text")> _
    Public Property Caption() As String
        Get
            Return Me._text
        End Get
        Set(ByVal Value As String)
            ' The caption is stored here, shown on the inner radio button and copied to the base
            ' Text, so all three stay the same.
            Me._text = Value
            _radioButton.Text = Value
            MyBase.Text = Value
        End Set
    End Property


    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Behaviour"), _
    System.ComponentModel.Description("The ContextMenu that appears when the button is pressed.")> _
    Public Property Menu() As ContextMenu
        Get
            Return Me._menu
        End Get
        Set(ByVal Value As ContextMenu)
            Me._menu = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Shows the menu only when one is assigned; otherwise a stop message is shown and nothing
    ''' changes.
    ''' </summary>
    Protected Sub DisplayMenu()
        If Me._menu Is Nothing Then
            MessageDialogBox.Show( _
                "No menu available. The Menu property isn't assigned.", _
                MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return
        End If

        ' Checking the radio button makes it look pressed while the menu is open.
        _radioButton.Checked = True
        ' The point is in this control's coordinates, so (0, Height) puts the menu's top-left
        ' corner at the control's bottom-left corner.
        Me._menu.Show(Me, New Point(0, Me.Height))
        System.Windows.Forms.Application.DoEvents()
        ' Returns the button to the unpressed look once the menu call and the queued messages are
        ' done, but not after the control is marked disposed.
        If (Not _disposed) Then _radioButton.Checked = False
    End Sub

    Protected Overloads Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' The flag is off while focus moves to the radio button, so a Click raised by that focus
        ' change does not open the menu.
        Me._onClickMenuEnabled = False
        _radioButton.Focus()
        Me._onClickMenuEnabled = True
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' The inner radio button follows the host's Enabled state and is invalidated so it
        ' repaints at once.
        Me._radioButton.Enabled = Me.Enabled
        Me._radioButton.Invalidate()
    End Sub

    Private Sub _radioButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _radioButton.MouseDown
        Try
            'If the RadioButton is checked clicking it again will uncheck it
            If (_radioButton.Checked) Then
                ' Clearing the flag stops the Click from this same press from opening the menu
                ' again after the uncheck.
                _onClickMenuEnabled = False
                _radioButton.Checked = False
            Else
                'Otherwise, check the RadioButton and show the menu
                DisplayMenu()
            End If
        Catch ex as Exception
            ' Errors from each handler are shown in a dialog owned by the parent form and are not
            ' passed on.
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _radioButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _radioButton.MouseUp
        Try
            ' Re-arms Click so the next activation can open the menu.
            Me._onClickMenuEnabled = True
        Catch ex as Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _radioButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _radioButton.Click
        Try
            If (Me._onClickMenuEnabled = True) Then DisplayMenu()
        Catch ex as Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
End Class
