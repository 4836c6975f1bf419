Public Class SolventCorrectionControl


#Region " Constructors "


  '**
  ' * Use this constructor when the control is being constructed
  ' * for a command, with the parent control passed in as a parameter.
  '**
  Friend Sub New(ByVal solventCorrectionReference As SolventCorrection, ByVal parentControl As Control)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call.
    _solventCorrectionReference = solventCorrectionReference
    ' Setting Parent adds this control to parentControl.Controls, and Fill then sizes it to the
    ' parent.
    Me.Parent = parentControl
    Me.Dock = DockStyle.Fill

    Initialize()

  End Sub

  ' Default constructor.
  Public Sub New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call.
    Initialize()

  End Sub


  ''' <summary>
  ''' Fills the controls from _solventCorrectionReference when it is set; the command constructor
  ''' assigns it before calling.
  ''' </summary>
  Private Sub Initialize()

    ' True only while code fills the controls.
    _uiUpdateInprogress = True

    If _solventCorrectionReference IsNot Nothing Then
      _solventCorrectionGroupBox.Text = _TEXT_GROUP_BOX_PRE & _solventCorrectionReference.GuiName
      _informationLabel.Text = _solventCorrectionReference.DisplayText()
    End If

    _uiUpdateInprogress = False

  End Sub

#End Region

#Region "Private Members"

  ' Determines if the current calling source is a UI update.
  Private _uiUpdateInprogress As Boolean

#End Region

#Region " Private Properties "

  ' A back-reference to the solvent correction command.
  Private WithEvents _solventCorrectionReference As SolventCorrection

#End Region

#Region " Constants "

  ''' <summary>
  ''' For a GuiName of "Pulse", the box reads "Settings for Pulse".
  ''' </summary>
  Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "

#End Region
End Class
