''' <summary>
''' Shows one modeless error dialog reporting a vacuum unit failure, placed over the bottom of the
''' main form and owned by it. ShowFailure creates and shows the dialog only when none is open, and
''' HideFailure closes it. Both go through the shared _instance_st field, which OnClosed clears so
''' that a later ShowFailure builds a new dialog. InitializeDialog runs after the constructor
''' because it reads the designed label text and form height.
''' </summary>
Public Class VacuumUnitFailureForm

#Region " Components and variables "

    ''' <summary>
    ''' Holds the open dialog, or Nothing when none is shown.
    ''' </summary>
    Private Shared _instance_st As VacuumUnitFailureForm

#End Region

#Region " Constructors and destructors "

    Shared Sub HideFailure()
        If (_instance_st IsNot Nothing) Then
            _instance_st.Close()
            _instance_st = Nothing
        End If
    End Sub

    Shared Sub ShowFailure()
        ' A call made while the dialog is already open does nothing, so repeated failure reports
        ' never stack dialogs.
        If (_instance_st Is Nothing) Then
            _instance_st = New VacuumUnitFailureForm
            _instance_st.InitializeDialog()
            _instance_st.Owner = mainForm_gb
            _instance_st.Show()
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Private methods "

    Private Sub InitializeDialog()

        _iconPictureBox.Image = SystemIcons.Error.ToBitmap()

        Dim resultFile As Data.ControlDataManagement.DataManager = mainForm_gb.GetResultFile()
        ' The cycle-specific text is used only once the method state has reached RUN and a result
        ' file exists; otherwise the generic failure text stays.
        If InstrumentManagement.InstrumentManager.Instance.InstrumentState.MethodState >= InstrumentManagement.MethodState.RUN AndAlso Not resultFile Is Nothing Then
            ' Update the Failure in cycle text
            _failureLabel.Visible = False
            ' For example, a result file holding 3 cycles turns each "#" in the label text into
            ' "3".
            _failureInCycleLabel.Text = _failureInCycleLabel.Text.Replace("#", resultFile.Cycles.Count().ToString())
        Else
            ' Hide this label, show generic text
            _failureInCycleLabel.Visible = False
        End If

        ' Set location, must be done here, cannot be done in the GetInstance method
        ' since the height of the form has not yet been set correctly.
        Dim p As Point = mainForm_gb.Location
        ' Puts the dialog's bottom edge just above the main form's status bar: with a main height
        ' of 800, a status bar of 22 and a dialog height of 150, Y moves down by 628.
        p.Y += (mainForm_gb.Height - mainForm_gb.StatusBar.Height - Me.Height)
        Me.Location = p

    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            Close()
        Catch ex As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            If Owner IsNot Nothing Then
                ' The owner is activated only while a form of this application is active, so
                ' closing does not pull focus away from another application.
                If Form.ActiveForm IsNot Nothing Then
                    Owner.Activate()
                End If
                Owner.RemoveOwnedForm(Me)
                Owner = Nothing
            End If

            ' Cleared on every close path (OK, HideFailure or the window's close box) so
            ' ShowFailure can create a fresh dialog.
            _instance_st = Nothing
            MyBase.OnClosed(e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region

#Region " Event handlers "
    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            [Global].MyShowHelpTopic(Me, "VacuumFailure")
        Catch ex As System.Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
#End Region

#Region " Properties "

    Private Shared ReadOnly Property GetInstance() As VacuumUnitFailureForm
        Get
            Return _instance_st
        End Get
    End Property
#End Region
End Class
