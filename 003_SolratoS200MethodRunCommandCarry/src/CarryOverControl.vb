Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Custom user control to display basic information about carryOver
''' </summary>
Public Class CarryOverControl

#Region "Friend ──────────────────────────────────────────────────────────────"
#Region "Variables"
    Private WithEvents _carryOverReference As CarryOver
#End Region

#End Region 'Friend
#Region "Private ──────────────────────────────────────────────────────────────"
#Region "Variables"
    ''' <summary>
    ''' True only while Initialize writes UI values.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean
#End Region

#Region "Constants"
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "
#End Region

#Region "Methods"
    ''' <summary>
    ''' Initialize the UI values of the control
    ''' </summary>
    Private Sub Initialize()
        _uiUpdateInProgress = True
        ' For a GuiName of "Wash" the title reads "Settings for Wash".
        _carryOverGroupBox.Text = _TEXT_GROUP_BOX_PRE & _carryOverReference.GuiName
        _uiUpdateInProgress = False
    End Sub

#End Region

#End Region 'Private
#Region "Constructors ─────────────────────────────────────────────────────────"
    ''' <summary>
    ''' carryOverReference must not be Nothing, because Initialize reads its GuiName.
    ''' </summary>
    Friend Sub New(ByVal carryOverReference As CarryOver, ByVal parentControl As Control)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _carryOverReference = carryOverReference
        ' Setting Parent adds this control to parentControl.Controls, and Fill then sizes it
        ' to that parent.
        Me.Parent = parentControl
        Me.Dock = DockStyle.Fill
        Initialize()
    End Sub

    ''' <summary>
    ''' Initialize is not called here, so the group box title stays empty and no carry-over is
    ''' attached.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

End Class
