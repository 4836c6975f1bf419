' Shows a single modeless degasser-failure message that is owned by the main form and kept in a
' shared field. ShowDegasserFailure creates the form, fills it in through InitializeDialog and
' shows it, but only when no instance exists. HideDegasserFailure closes the form from outside.
' OnClosed clears the shared field whichever way the form closes, so the next show builds a fresh
' form.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.ExceptionManagement

Partial Public Class DegasserFailureForm

#Region "Construction & Destruction"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Public Methods"

    Private Shared _instance_st As DegasserFailureForm

    ''' <summary>
    ''' Show the degasser message
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ShowDegasserFailure()
        ' A call made while the message is already open does nothing, so no second copy appears.
        If _instance_st Is Nothing Then
            _instance_st = New DegasserFailureForm()
            _instance_st.InitializeDialog()

            _instance_st.Owner = mainForm_gb
            _instance_st.Show()
        End If
    End Sub

    ''' <summary>
    ''' Hide the degasser message
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub HideDegasserFailure()
        If Not _instance_st Is Nothing Then
            _instance_st.Close()
            _instance_st = Nothing
        End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    '''   Initializes the dialog.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeDialog()

        _iconPictureBox.Image = System.Drawing.SystemIcons.Error.ToBitmap

        Dim resFile As DataManager = mainForm_gb.GetResultFile()

        ' While a method is at RUN state or later and a result file exists, the in-cycle text
        ' replaces "#" with the cycle count: with 3 cycles, "#" becomes "3". Otherwise only the
        ' general failure text stays visible.
        If InstrumentManager.Instance.InstrumentState.MethodState >= MethodState.RUN AndAlso Not resFile Is Nothing Then
            _failureLabel.Visible = False
            _failureInCycleLabel.Text = _failureInCycleLabel.Text.Replace("#", resFile.Cycles.Count.ToString())
        Else
            _failureInCycleLabel.Visible = False
        End If

        Dim initPos As Point = mainForm_gb.Location
        ' The form's bottom edge sits on the top of the main form's status bar: main Y=100, height
        ' 800, status bar 25, dialog 200 gives Y=675. X matches the main form's left edge.
        initPos.Y += mainForm_gb.Height - mainForm_gb.StatusBar.Height - Me.Height

        Me.Location = initPos

    End Sub

#End Region

#Region "Finding Aids"

#Region "Event Handlers"
    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            Me.Close()

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try

            If Not (Me.Owner Is Nothing) Then
                ' Activate the owner form (normally the deck form)
                If Not (Form.ActiveForm Is Nothing) Then Me.Owner.Activate()

                Me.Owner.RemoveOwnedForm(Me) ' Needed to avoid crash in Instrument status 'Ready'.
                Me.Owner = Nothing
            End If
            ' Clearing the field here also covers closing through the OK button or the window
            ' frame.
            _instance_st = Nothing
            MyBase.OnClosed(e)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub


    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.DegasserFailure)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region ' Event Handlers


    Private Shared ReadOnly Property GetInstance() As DegasserFailureForm
        Get
            Return _instance_st
        End Get
    End Property

#End Region ' Finding Aids

End Class
