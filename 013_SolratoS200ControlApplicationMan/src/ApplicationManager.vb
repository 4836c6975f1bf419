''' <summary>
''' Entry point of the application management: takes the control software's services and loads
''' the wizard and tool definitions and the chip types from the system and IFC options folders.
''' </summary>
Public Class ApplicationManager

  Private Shared _wizards As WizardCollection
  Private Shared _tools As WizardCollection
  Private Shared _menuTools As WizardCollection
  Private Shared _serviceTools As WizardCollection
  Private Shared _allTools As WizardCollection
  Private Shared _possibleChips As ChipCollection

  ''' <summary>
  ''' Wizards are "*.wizard" files, user tools "*.ut", Tools menu tools "*.mt" and service tools
  ''' "*.st"; AllTools holds the three kinds of tools.
  ''' </summary>
  Public Shared Sub Initialize(ByVal controlSoftwareService As IControlSoftware)
    ControlSoftware.Initialize(controlSoftwareService)
    _wizards = New WizardCollection("Wizards", "*.wizard")
    _tools = New WizardCollection("Tools", "*.ut")
    _menuTools = New WizardCollection("MenuTools", "*.mt")
    _serviceTools = New WizardCollection("ServiceTools", "*.st")
    _allTools = New WizardCollection("AllTools", "*.?t")
    _possibleChips = New ChipCollection()
  End Sub

  Public Shared ReadOnly Property Wizards() As WizardCollection
    Get
      Return _wizards
    End Get
  End Property

  Public Shared ReadOnly Property Tools() As WizardCollection
    Get
      Return _tools
    End Get
  End Property

  Public Shared ReadOnly Property MenuTools() As WizardCollection
    Get
      Return _menuTools
    End Get
  End Property

  Public Shared ReadOnly Property ServiceTools() As WizardCollection
    Get
      Return _serviceTools
    End Get
  End Property

  Public Shared ReadOnly Property AllTools() As WizardCollection
    Get
      Return _allTools
    End Get
  End Property

  Public Shared ReadOnly Property PossibleChips() As ChipCollection
    Get
      Return _possibleChips
    End Get
  End Property

  ''' <summary>
  ''' The Method Builder wizard (id methodRunWizard), or Nothing when it is not installed. Its
  ''' definition has an empty GroupName, so the template wizard lists leave it out.
  ''' </summary>
  Public Shared ReadOnly Property MethodBuilder() As IMethodBuilder
    Get
      Return _wizards.GetWizard("methodRunWizard")
    End Get
  End Property

  ''' <summary>
  ''' The Manual Run wizard (id manualRunWizard), or Nothing. Its definition has an empty
  ''' GroupName, so it stays out of the template wizard lists.
  ''' </summary>
  Public Shared ReadOnly Property ManualRunWizard() As WizardDefinition
    Get
      Return _wizards.GetWizard("manualRunWizard")
    End Get
  End Property

End Class
