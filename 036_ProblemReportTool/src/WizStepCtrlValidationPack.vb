''' <summary>
''' Immutable record that pairs a control with a validity flag and the error message to use when
''' that flag is false. Values are fixed in the constructor and exposed only through read-only
''' properties. Wizard steps fill arrays of these and hand them to ValidateInput in one call.
''' </summary>
Friend Class WizStepCtrlValidationPack
    Private _control As Control
    Private _isValid As Boolean
    Private _errorMessage As String

    Friend Sub New(ByVal theControl As Control, ByVal isValid As Boolean, ByVal theErrorMessage As String)
        _control = theControl
        _errorMessage = theErrorMessage
        _isValid = isValid
    End Sub

    Friend ReadOnly Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
    End Property

    Friend ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    Friend ReadOnly Property TheControl() As Control
        Get
            Return _control
        End Get
    End Property
End Class
