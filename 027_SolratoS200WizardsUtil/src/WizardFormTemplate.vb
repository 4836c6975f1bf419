''' <summary>
''' Provides the base for one modal wizard page. ShowWizardForm runs the Initialize hook, shows the
''' page and returns which way the wizard should move. Back and Next copy the dialog data to the bag
''' through BagIO, call OnBack or OnNext and set DialogResult to OK, which closes the page; Next
''' does this only when Verify returns True. A Cancel result goes through OnClosingHandler, which
''' either keeps the page open or records close. _dialogResult carries the outcome from these
''' handlers to the caller.
''' </summary>
Public Class WizardFormTemplate
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    Enum BagType As Integer
        dialogToBag=0
        bagToDialog=1
    End Enum

    Enum DialogResultValue As Integer
        goBack = -1
        goNext = 1
        ''' <summary>
        ''' Zero matches the field's default, so close is reported until a handler assigns another
        ''' value.
        ''' </summary>
        close = 0  
    End Enum

    Private _dialogResult As DialogResultValue
    Private _possibleToStepBack As Boolean

    Protected Property PossibleToStepBack() As Boolean
        Get
            Return _possibleToStepBack
        End Get
        Set(ByVal Value As Boolean)
            _possibleToStepBack = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Function ShowWizardForm(ByVal parent As System.Windows.Forms.IWin32Window) As DialogResultValue
        Initialize()
        ' This runs after Initialize, so a derived page can set PossibleToStepBack there.
        BackButton.Enabled = _possibleToStepBack
        Me.ShowDialog(parent)
        Return _dialogResult
    End Function

    Private Sub ParentIntializations()
        BackButton.Enabled = _possibleToStepBack
    End Sub

    Protected Overridable Sub Initialize()
    End Sub

    'This function should return 'true' if the current page may verified.
    Protected Overridable Function Verify() As Boolean
    End Function

    '   io with a bag
    Protected Overridable Function BagIO(ByVal bagStatus As BagType) As Boolean
    End Function

    Protected Overridable Sub OnBack()
    End Sub

    Protected Overridable Sub OnNext()
    End Sub

    Protected Overridable Function OnClosingHandler(ByVal parent As System.Windows.Forms.Form) As Boolean
    End Function


    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Try
            ' Back saves without calling Verify, so unchecked input is still kept when stepping
            ' back.
            _dialogResult = DialogResultValue.goBack
            BagIO(BagType.dialogToBag)
            OnBack()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click

        Try
            ' When Verify returns False nothing is saved and the page stays open.
            If Verify() Then
                BagIO(BagType.dialogToBag)
                _dialogResult = DialogResultValue.goNext
                OnNext()
                ' OK ends ShowDialog, and OnClosing then leaves _dialogResult as assigned above.
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        If Me.DialogResult = DialogResult.Cancel Then
            ' A False answer keeps the page open, and the base hook returns False.
            If OnClosingHandler(Me) = False Then
                e.Cancel = True
            Else
                _dialogResult=DialogResultValue.close
            End If
        End If
    End Sub

End Class
