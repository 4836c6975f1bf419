''' <summary>
''' Two check boxes sit on top of each other. The narrow top box holds the state and can be greyed
''' out. The full-width base box carries the label and keeps its normal look.
''' </summary>
Public Class EnabledTextCheckBox


    ''' <summary>
    ''' Event to get the checked changed value from this user control
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CheckedChanged As EventHandler

    ''' <summary>
    ''' Property to get and set the text of the base check box.
    ''' </summary>
    ''' <value> the text will be passed in, checked and set in base check box and
    ''' will be returned directly from base check box
    ''' </value>
    ''' <returns> the text which is returned directly from base check box</returns>
    ''' <remarks></remarks>
    Public Property LabelText() As String
        Get
            Return _baseCheckBox.Text
        End Get
        Set(ByVal value As String)
            _baseCheckBox.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Property to get and set the checked state of the top check box.
    ''' </summary>
    ''' <value> the checked state will be passed in and set in top check box and
    ''' will be returned directly from top check box
    ''' </value>
    ''' <returns> the checked state which is returned directly from top check box</returns>
    ''' <remarks></remarks>
    Public Property Checked() As Boolean
        Get
            ' The base box's own checked state is never read. Only the top box counts.
            Return _topCheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            _topCheckBox.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' hiding base class enabled property to enable or disable the check box.
    ''' </summary>
    ''' <value> the value will be passed in, checked and set in check box and
    ''' it enables or disables the check box
    ''' </value>
    ''' <returns> check box enabled or disabled </returns>
    ''' <remarks></remarks>
    Overloads Property Enabled() As Boolean
        Get
            Return _topCheckBox.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Only the top box is disabled, so the label stays readable. This hides
            ' Control.Enabled only for callers typed as EnabledTextCheckBox.
            _topCheckBox.Enabled = value
            ' A disabled control is left out of the tab order.
            Me.TabStop = value

        End Set
    End Property

    ''' <summary>
    ''' Checked changed event is handled for this event. CheckedChanged is the public
    ''' event which get called whenever this event is raised.
    ''' </summary>
    ''' <param name="sender">CheckChanged event sender is passed on through this parameter</param>
    ''' <param name="e">The event arguments for this event</param>
    ''' <remarks></remarks>
    Private Sub _checkBox_CheckedChanged(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) _
                                         Handles _topCheckBox.CheckedChanged
        Try
            RaiseEvent CheckedChanged(Me, e)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _baseCheckBox_CheckedChanged(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                             Handles _baseCheckBox.CheckedChanged
        Try
            If (Me.Enabled) Then
                ' A label click toggles the base box, and that change flips the top box.
                ' Me.Enabled reads the top box, so label clicks do nothing while disabled.
                _topCheckBox.Checked = Not _topCheckBox.Checked
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub EnabledTextCheckBox_Enter(ByVal sender As Object, _
                                          ByVal e As System.EventArgs) _
                                          Handles Me.Enter
        Try
            ' The top box has no tab stop, so focus moves to the base box, which takes keyboard
            ' toggles.
            _baseCheckBox.Select()
        Catch ex As Exception

        End Try
    End Sub
End Class
