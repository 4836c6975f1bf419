' Dialog contract: set up controls, copy values to or from a bag with BagIO, validate with
' VerifyAndBuild, and show the dialog with DoModal.
Imports System

Imports Solrato.ExceptionManagement
Imports Solrato.Enumerations
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.Windows.Forms.RackTray

#Region "IWizardDialog Interface"

Public Interface IWizardDialog

    Sub InitializeControls()

    Function BagIO(ByVal direction As BagIODirection) As Boolean

    ''' <summary>
    ''' Both outputs are ByRef, and offendingControl is optional with a default of Nothing.
    ''' </summary>
    Function VerifyAndBuild(ByRef returnedErrorMessage As String, _
            Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean

    Function DoModal() As WizardReturnValue

End Interface

#End Region
