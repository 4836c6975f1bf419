Imports Solrato.Data.DataManagementBase
''' <summary>
''' Class for a Control environment variable pair
''' </summary>
Public Class EnvironmentVariableItem
       Inherits EnvironmentVariableItemBase

	#Region " Public Method Area "
	''' <summary>
	''' Environment variable constructor
	''' </summary>
	Public Sub New()
		MyBase.new("")
	End Sub

	''' <summary>
	''' Environment variable constructor
	''' </summary>
	''' <param name="key">Name of of the variable in the dictionary</param>
	''' <param name="value">Name of of the variable</param>
	Public Sub New(ByVal key As String, ByVal value As String)
		MyBase.New(key, value)
	End Sub
#End Region

	#Region " Package Level Method Area "

	''' <summary>
	''' Updates the value of this variable.
	''' </summary>
	''' <param name="newValue">The new value.</param>
	''' <remarks>
	''' Package visibility.
	''' </remarks>
	Friend Sub SetValue(ByVal newValue As String)
		' This writes the base field directly. Because it is Friend, only this assembly can
		' change a value after construction.
		_value = newValue
	End Sub
#End Region

End Class
