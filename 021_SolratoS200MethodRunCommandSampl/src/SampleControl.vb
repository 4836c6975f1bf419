Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Model.Method
Imports Solrato.MethodRun.Util
Imports System.ComponentModel
Imports Solrato.MethodRun.Designer

''' <summary>
''' Class representing the control drawn when the Sample command
''' is selected
''' </summary>
Partial Public Class SampleControl
    Inherits System.Windows.Forms.UserControl

#Region "Member Variables"

    ''' <summary>
    ''' Reference to the Sample being controlled by this Control
    ''' (Must be a reference to the underlying sample model object to synchronize the UI)
    ''' </summary>
    Private WithEvents _sampleReference As Sample

    ''' <summary>
    ''' UI change guard to prevent circular routines
    ''' </summary>
    Private _uiUpdateInProgress As Boolean

    ''' <summary>
    ''' Friend lets any code in this assembly reach these controls. Because they are WithEvents,
    ''' assigning a new control to one of these fields moves every Handles-bound handler from
    ''' the old control to the new one.
    ''' </summary>
    Friend WithEvents _numberOfKinjectsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _titrationKineticsLabel As System.Windows.Forms.Label

    ''' <summary>
    ''' The trailing space is part of the constant, so text appended directly after it stays
    ''' separated from "for".
    ''' </summary>
    Private Const _TEXT_GROUP_BOX_PRE As String = "Settings for "

    Friend WithEvents _predipAndMixPanel As System.Windows.Forms.Panel
    Friend WithEvents _washAndStabilizationControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents _mergedInjectionSolutionsControlsPanel As System.Windows.Forms.Panel

    ''' <summary>
    ''' These two labels are Private, unlike the other controls, so only this class can read or
    ''' replace them.
    ''' </summary>
    Private WithEvents _neutralizationSolutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _acidSolutionVariableLabel As System.Windows.Forms.Label

#End Region

    ''' <summary>
    ''' This constant is fixed at compile time, so changing it affects every use inside this
    ''' class at once.
    ''' </summary>
    Private Const _CONTROL_SPACE As Integer = 6
    ''' <summary>
    ''' This is the Windows Forms designer container. Designer code adds components that need
    ''' disposal to it. It is Private, so code outside the class cannot add to it or clear it.
    ''' </summary>
    Private components As IContainer
End Class
