' Lets the user create or edit a mix-inject command. InitializeDialog must be called before the
' form is shown. It fills the fields from the given command or from defaults, and picks which of
' the Add and OK buttons appears. Both buttons share one click handler. That handler checks the
' fields in screen order and stops at the first error, which it reports and focuses. When all
' fields pass, it writes the values into the command and closes the dialog with OK.
Imports System.Windows.Forms
Imports Solrato.Windows.Forms
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

Friend Class MixInjectDialogBox
    Inherits CloseableBaseForm

    ''' <summary>
    ''' Holds the command being edited, or Nothing in add mode until the first Add click creates
    ''' one.
    ''' </summary>
    Private _mixInjectCommand As MixInjectCommand

    ''' <summary>
    ''' A Nothing command gives default values with empty solution names. The edit flag only decides
    ''' which button is visible and which is the AcceptButton.
    ''' </summary>
    Public Sub InitializeDialog(ByVal mixInject As MixInjectCommand, ByVal edit As Boolean)
        If mixInject Is Nothing Then
            _solutionTextBox.Text = ""
            _mixPercentTextBox.Text = MixSupport.DEFAULT_MIXPERCENT.ToString
            _mixWithTextBox.Text = ""
            _contactTimeTextBox.Text = InjectSupport.DEFAULT_CONTACTTIME.ToString
            _flowRateTextBox.Text = FlowSupport.DEFAULT_FLOW.ToString
        Else
            _solutionTextBox.Text = mixInject.SolutionName
            _contactTimeTextBox.Text = mixInject.ContactTime.ToString
            _mixPercentTextBox.Text = mixInject.MixPercent.ToString
            _mixWithTextBox.Text = mixInject.MixWithSolution
            _flowRateTextBox.Text = mixInject.FlowRate.ToString
        End If
        ' These limits cap typing length only. For example, a mix percent of at most 2 digits
        ' keeps it below 100, but range checks still happen on click.
        _solutionTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH
        _contactTimeTextBox.MaxLength = 5
        _mixPercentTextBox.MaxLength = 2
        _mixWithTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH
        _flowRateTextBox.MaxLength = 3

        _mixInjectCommand = mixInject
        If edit Then
            _addButton.Visible = False
            AcceptButton = _okButton
        Else
            _okButton.Visible = False
            AcceptButton = _addButton
        End If
    End Sub


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    ''' <summary>
    ''' Returns False and leaves mixInject unchanged when any field fails, because values are
    ''' assigned only after every check passes.
    ''' </summary>
    Private Function VerifyAndFetchSettings(ByVal mixInject As MixInjectCommand) As Boolean
        Dim solutionName, mixWith, errorMessage As String
        Dim flowRate, mixPercent, contactTime As Int32

        errorMessage = Nothing
        solutionName = _solutionTextBox.Text.Trim()
        If Not [Global].VerifySolutionName(solutionName, "Solution", solutionName, errorMessage) Then
            ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _solutionTextBox.Focus()
            Return False
        End If

        mixWith = _mixWithTextBox.Text
        If Not [Global].VerifySolutionName(mixWith, "Mix with solution", mixWith, errorMessage) Then
            ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _mixWithTextBox.Focus()
            Return False
        End If

        If Not MixSupport.ParseAndVerifyRatio(_mixPercentTextBox.Text, "Mix with", mixPercent, errorMessage) Then
            ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _mixPercentTextBox.Focus()
            Return False
        End If

        If Not FlowSupport.ParseAndVerifyFlow(_flowRateTextBox.Text, flowRate, errorMessage) Then
            ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _flowRateTextBox.Focus()
            Return False
        End If

        ' Contact time is checked last because its check takes the already parsed flow rate and
        ' mix percent.
        If Not MixInjectCommand.ParseAndVerifyContactTime(_contactTimeTextBox.Text, flowRate, mixPercent, contactTime, errorMessage) Then
            ControlSoftware.MessageBox(Me, errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _contactTimeTextBox.Focus()
            Return False
        End If

        mixInject.SolutionName = solutionName
        mixInject.MixPercent = mixPercent
        mixInject.MixWithSolution = mixWith
        mixInject.ContactTime = contactTime
        mixInject.FlowRate = flowRate
        Return True
    End Function

    Private Sub CommonAddOrOkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click, _addButton.Click
        Try
            ' In add mode a new command is created on the first click. A later click after a
            ' failed check reuses that same object.
            If _mixInjectCommand Is Nothing Then
                _mixInjectCommand = New MixInjectCommand
            End If
            If Not VerifyAndFetchSettings(_mixInjectCommand) Then Return
            ' Setting DialogResult closes the modal dialog, and the caller sees OK only when
            ' validation succeeded.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            ' Any exception here is shown in a message instead of propagating out of the event
            ' handler.
            [Global].MyShowHelpTopic(Me, HelpTopics.MixInjectCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

End Class
