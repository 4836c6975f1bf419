' Gives the tool driver's wizard steps a common base: each derived dialog supplies the
' IWizardDialog members, while the base finds the step's standard label and buttons by name. Every
' Base* property runs a fresh recursive search when it is read, so a derived form must hold
' controls with exactly these names and types.
Option Strict Off
Option Explicit On

Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' Base of the tool driver's dialogs: a wizard step that carries its DlgCls. The Base* controls are
''' the step's own TextLbl, BackBtn, CloseBtn, HelpBtn and NextBtn, found by name.
''' </summary>
Friend MustInherit Class TooldriverBaseForm
    Inherits System.Windows.Forms.Form
    Implements IWizardDialog

    ''' <summary>
    ''' The step's DlgCls. It is a public field that nothing here assigns, so whoever creates the
    ''' form must set it before the dialog reads it.
    ''' </summary>
    Public DlgData As DlgCls

    Public MustOverride Function DoModal() As WizardReturnValue Implements IWizardDialog.DoModal

    Public MustOverride Sub InitializeControls() Implements IWizardDialog.InitializeControls

    Public MustOverride Function BagIO(ByVal direction As BagIODirection) As Boolean Implements IWizardDialog.BagIO

    Public MustOverride Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean Implements IWizardDialog.VerifyAndBuild

    Public ReadOnly Property BaseTextLabel() As Label
        Get
            Return CType(BaseControl("TextLbl"), Label)
        End Get
    End Property

    Public ReadOnly Property BaseBackButton() As Button
        Get
            Return CType(BaseControl("BackBtn"), Button)
        End Get
    End Property

    Public ReadOnly Property BaseCloseButton() As Button
        Get
            Return CType(BaseControl("CloseBtn"), Button)
        End Get
    End Property

    Public ReadOnly Property BaseHelpButton() As Button
        Get
            Return CType(BaseControl("HelpBtn"), Button)
        End Get
    End Property

    Public ReadOnly Property BaseNextButton() As Button
        Get
            Return CType(BaseControl("NextBtn"), Button)
        End Get
    End Property

    Private Function BaseControl(ByVal name As String) As Control
        ' Searching all children also finds controls inside nested panels, and the first match
        ' wins. With no match, (0) throws IndexOutOfRangeException; with a wrong type, the
        ' callers' CType throws InvalidCastException.
        Return Controls.Find(name, True)(0)
    End Function

End Class
