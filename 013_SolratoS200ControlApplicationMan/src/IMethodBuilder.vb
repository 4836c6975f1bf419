''' <summary>
''' The wizard that builds methods; ApplicationManager.MethodBuilder returns its WizardDefinition.
''' </summary>
Public Interface IMethodBuilder

  ReadOnly Property Name() As String

End Interface
