Partial Public Class SampleControl
    Inherits System.Windows.Forms.UserControl

    Private WithEvents _purposeLabel As System.Windows.Forms.Label
    Private WithEvents _predipCheckBox As System.Windows.Forms.CheckBox

    Private WithEvents _sampleSolutionLabel As System.Windows.Forms.Label
    Private WithEvents _sampleSolutionNameTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixWithSolution As System.Windows.Forms.Label
    Private WithEvents _mixWithSolutionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _fractionLabel As System.Windows.Forms.Label
    Private WithEvents _sampleSolutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeVariableLabel As System.Windows.Forms.Label
    Private WithEvents _extraWashVariableLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _stabilizationPeriodUnitLabel As System.Windows.Forms.Label

    Private WithEvents _mixCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _mixPanel As System.Windows.Forms.Panel
    Private WithEvents _mixWithFractionTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixWithSolutionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithFractionVariableLabel As System.Windows.Forms.Label
    Private WithEvents _contactTimeUnitLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithFractionUnitLabel As System.Windows.Forms.Label
    Private WithEvents _mixWithStabilizationPeriodCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _mixWithStabilizationPeriodTextBox As System.Windows.Forms.TextBox
    Private WithEvents _mixWithStabilizationPeriodUnitLabel As System.Windows.Forms.Label

    Private WithEvents _mixWithStabilizationPeriodVariableLabel As System.Windows.Forms.Label
    Private WithEvents _sampleGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _variablesTabControl As System.Windows.Forms.TabControl
    Private WithEvents _methodVariablesTab As System.Windows.Forms.TabPage
    Private WithEvents _evaluationVariablesTab As System.Windows.Forms.TabPage
    Private WithEvents _commandsVariableList As Solrato.MethodRun.Designer.CommandsVariableList
    Private WithEvents _userDefinedSampleColumnsControl As Solrato.MethodRun.Designer.UserDefinedColumnsControl
    Friend WithEvents _evaluationPurposesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _evaluationPurposeLabel As System.Windows.Forms.Label
End Class
