Imports Solrato.Data.DataManagementBase

#Region " Environment Variable Item Collection Class "
''' <summary>
''' Class holding a collection of environment variable items.
''' </summary>
''' <remarks>
''' </remarks>
Public Class EnvironmentVariableItemCollection
       Inherits EnvironmentVariableItemCollectionBase

	#Region " Package Level Method Area "
	''' <summary>
	''' Adds an environment variable to the collection.
	''' </summary>
	''' <param name="variable">The variable to add to the collection.</param>
	''' <remarks>
	''' Package visibility.
	''' </remarks>
	Friend Sub Add (ByVal variable As EnvironmentVariableItemBase)
		' The key is taken from the item itself. This overload accepts base-type items, but
		' the typed indexers below then fail on those items with InvalidCastException.
		MyBase._environmentVariables.Add(variable.Key, variable)
       End Sub

	Friend Sub Add (ByVal variable As EnvironmentVariableItem)
		MyBase._environmentVariables.Add(variable.Key, variable)
       End Sub

#End Region

	#Region " Public Method Area "

	''' <summary>
	''' Gets the environment variable item using the key as the index.
	''' </summary>
	''' <value>The environment variable item being indexed.</value>
	Public Default Overloads ReadOnly Property Item(ByVal key As ControlEnvironmentVariableKeys) As EnvironmentVariableItem
		Get
			' The enum member name is the lookup key, so stored keys must match that name
			' exactly.
			Return Item (key.ToString())
		End Get
	End Property

	''' <summary>
	''' Gets the environment variable item using the key as the index.
	''' </summary>
	''' <value>The environment variable item being indexed.</value>
	Public Default Overloads ReadOnly Property Item(ByVal key As String) As EnvironmentVariableItem
		Get
			Return DirectCast(MyBase.Item (key), EnvironmentVariableItem)
		End Get
	End Property

	Public Default Overloads ReadOnly Property Item(ByVal key As EnvironmentVariableKeys) As EnvironmentVariableItem
		Get
			Return DirectCast(MyBase.Item (key), EnvironmentVariableItem)
		End Get
	End Property

	''' <summary>
	''' Checks if the collection contains a variable with the key.
	''' </summary>
	''' <param name="key">The key to check for in the collection.</param>
	''' <returns>True if the collection contains a variable with the given key, else false</returns>
	Public Overloads Function ContainsKey(ByVal key As ControlEnvironmentVariableKeys) As Boolean
		' This uses the enum member name, the same key the indexer looks up.
		Return MyBase.ContainsKey(key.ToString())
	End Function

#End Region

End Class

#End Region
