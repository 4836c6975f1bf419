Imports Solrato.S200.Control.ApplicationManagement

Public Class TempResultForm

    ' Is sent to indicate/initiate refresh of data
    Public Event RefreshData As EventHandler

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="RTFtext"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RTFtext As String)
        InitializeComponent()
        ' Rtf must hold valid rich text; ReadOnly is set after loading so the user cannot edit the
        ' report.
        _richTextBox.Rtf = RTFtext
        _richTextBox.ReadOnly = True ' Not useful into form.
        ' Starts with the message label hidden.
        SetMessage(MessageState.Undefined)
    End Sub

    ''' <summary>
    ''' Set the icon of the Form
    ''' </summary>
    ''' <param name="iconItem"></param>
    ''' <remarks></remarks>
    Public Sub SetIcon(ByVal iconItem As Icon)
        If iconItem IsNot Nothing Then
            Me.Icon = iconItem
        End If
    End Sub

    ''' <summary>
    ''' Refresh the RTFtext
    ''' </summary>
    ''' <param name="RTFtext"></param>
    ''' <remarks></remarks>
    Public Sub UpdateRTFText(ByVal RTFtext As String)
        ' The new text is always loaded, but the "refreshed" message and its hide timer are used
        ' only while the form is shown, so text loaded before display leaves the label hidden.
        _richTextBox.Rtf = RTFtext
        If Me.Visible Then
            _labelHideTimer.Start()
            SetMessage(MessageState.DataRead)
        End If
    End Sub

    ''' <summary>
    ''' ClostButton close the Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _closeButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles _closeButton.Click
        Try
            Me.Close()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' RefreshButton send a refresh request
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _refreshButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles _refreshButton.Click
        Try
            'Show that we read something
            SetMessage(MessageState.ReadingData)
            ' The message is set first so it is painted before the handlers run.
            RaiseEvent RefreshData(Me, New EventArgs)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the visibility of the result refreshed label
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _labelHideTimer_Tick(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles _labelHideTimer.Tick
        Try
            ' Stopping makes the timer one-shot: the label hides after a single 5000 ms interval
            ' set in the designer.
            _labelHideTimer.Stop()
            SetMessage(MessageState.Undefined)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' State of the refresh message
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum MessageState As Integer
        Undefined = 0
        ReadingData = 1
        DataRead = 2
    End Enum

    ''' <summary>
    ''' Shows the refresh message for the given state
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>

    Private Sub SetMessage(ByVal state As MessageState)
        With _refreshInfoLabel
            Select Case state
                Case MessageState.DataRead
                    .Text = "Result has been refreshed"
                    .BackColor = Color.LightGreen
                    .Visible = True
                Case MessageState.ReadingData
                    .Text = "Reading new result"
                    .BackColor = SystemColors.Control
                    .Visible = True
                Case Else
                    .Visible = False
            End Select
            ' Repaints the label at once, so "Reading new result" appears even while RefreshData
            ' handlers keep the UI thread busy.
            .Refresh()
        End With

    End Sub

End Class
