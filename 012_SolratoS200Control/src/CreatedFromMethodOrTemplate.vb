''' <summary>A result file is created from a method, a template or nothing.</summary>
Public Enum CreatedFromMethodOrTemplate
	''' <summary>Unknown</summary>
	Unknown
	''' <summary>No method or template</summary>
	None
	''' <summary>Created from a method</summary>
	Method
	''' <summary>Created from a template</summary>
	Template
End Enum 'CreatedFromMethodOrTemplate
