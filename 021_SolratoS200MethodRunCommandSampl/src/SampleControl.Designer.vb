Partial Public Class SampleControl
    Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

    Private WithEvents _neutralizationSolutionNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents _neutralizationSolutionLabel As System.Windows.Forms.Label
    Private WithEvents _acidSolutionNameTextbox As System.Windows.Forms.TextBox
    Private WithEvents _acidSolutionLabel As System.Windows.Forms.Label
    Friend WithEvents _flowRateAndFlowPathControlsPanel As System.Windows.Forms.Panel
    Private WithEvents _flowRateVariableLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateLabel As System.Windows.Forms.Label
    Private WithEvents _flowRateUnitLabel As System.Windows.Forms.Label
    Private WithEvents _flowPathComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _flowRateTextBox As System.Windows.Forms.TextBox
    Private WithEvents _flowPathLabel As System.Windows.Forms.Label
    Friend WithEvents _dissTimeControlsPanel As System.Windows.Forms.Panel
    Private WithEvents _disstimeLabel As System.Windows.Forms.Label
    Private WithEvents _dissociationTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _dissociationTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _dissociationTimeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _waitAfterAcidificationTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _waitAfterAcidificationLabel As System.Windows.Forms.Label
    Private WithEvents _waitAfterAcidificationUnitLabel As System.Windows.Forms.Label
    Private WithEvents _waitAfterAcidificationVariableLabel As System.Windows.Forms.Label
    Friend WithEvents _flowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _contactTimePanel As System.Windows.Forms.Panel
    Friend WithEvents _numberOfKineticsPanel As System.Windows.Forms.Panel
    Friend WithEvents _quickSceenPanel As System.Windows.Forms.Panel
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents _adaptiveWashValueUnitLabel As System.Windows.Forms.Label
    Private WithEvents _adaptiveWashValueTextBox As System.Windows.Forms.TextBox
    Private WithEvents _useAdaptiveWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _adaptiveWashSolutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _adaptiveWashValueVariableLabel As System.Windows.Forms.Label
    Private WithEvents _adaptiveWashSolutionVariableLabel As System.Windows.Forms.Label
    Friend WithEvents _solutionAPanel As System.Windows.Forms.Panel
    Private WithEvents _solutionATextBox As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents _solutionAVariableLabel As System.Windows.Forms.Label
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents _solutionASecondContactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents _solutionAFirstContactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents _solutionBMaxContactTimeLabel As System.Windows.Forms.Label
    Private WithEvents _solutionAPreSampleContactTimeLabel As System.Windows.Forms.Label
    Private WithEvents _maxABAvolumeLabel As System.Windows.Forms.Label

    Friend Sub New(ByVal sampleReference As Sample, ByVal parentControl As System.Windows.Forms.Control)
        MyBase.New()
        InitializeComponent()
        _sampleReference = sampleReference
        Me.Parent = parentControl
        Initialize()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        _sampleReference = Nothing
        MyBase.Dispose(disposing)
    End Sub

#End Region
    Private WithEvents _extraWashTextBox As System.Windows.Forms.TextBox
    Private WithEvents _extraWashCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _stabilizationAfterTextBox As System.Windows.Forms.TextBox
    Private WithEvents _stabilizationAfterCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _contactTimeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _purposeComboBox As System.Windows.Forms.ComboBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader0 As System.Windows.Forms.ColumnHeader
End Class
