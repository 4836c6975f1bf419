' Pairs a Hashtable for key lookups with an ArrayList that holds the same values in an order the
' caller controls. Add, RemoveKey and Clear update both stores together, while the Move methods
' only reorder the list. The key-based Move and IndexOf methods first look the value up in the
' hashtable. Count, integer indexing, Values and enumeration all read the ordered list, so
' enumeration yields values, not keys.
Option Explicit On
Option Strict On

Imports System.Collections.Generic

Public Class IndexedHashtable
	Implements System.Collections.IEnumerable

	Private _hashtable As Hashtable
	''' <summary>
	''' A value's position here is its index; Add keeps values unique.
	''' </summary>
	Private _indexArray As ArrayList

	Public ReadOnly Property Count() As Integer
		Get

			Return _indexArray.Count
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As Object) As Object
		Get
			Return _hashtable(key)

		End Get
	End Property

	''' <summary>
	''' An Integer argument binds to this overload, so it reads a position, not a key.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As Object
		Get
			Return _indexArray(index)

		End Get
	End Property

	Public ReadOnly Property Values() As ICollection
		Get

			Return _indexArray
		End Get
	End Property

	Public Sub New()
		_hashtable = New Hashtable
		_indexArray = New ArrayList
	End Sub

	Public Sub New(ByVal equalityProvider As IEqualityComparer)
		_hashtable = New Hashtable(equalityProvider)
		_indexArray = New ArrayList
	End Sub

	Public Sub Add(ByVal key As Object, ByVal value As Object)
		' Duplicates are found by value equality before either store changes; a duplicate key then
		' makes Hashtable.Add throw before the list is touched.
		If _indexArray.Contains(value) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.ObjectAlreadyInIndexedHashtable)
		End If
		Me._hashtable.Add(key, value)
		Me._indexArray.Add(value)
	End Sub

	Public Sub RemoveKey(ByVal key As Object)
		If Not _hashtable.ContainsKey(key) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidKeyInIndexedHashtable)
		End If
		Dim tempObj As Object = _hashtable.Item(key)
		Me._hashtable.Remove(key)
		' ArrayList.Remove removes the first equal entry, which is exact because values are
		' unique.
		Me._indexArray.Remove(tempObj)
	End Sub

	Public Sub MoveUp(ByVal value As Object)
		Dim currentIndex As Integer = _indexArray.IndexOf(value)

		' A value at index 0 stays where it is.
		If currentIndex > 0 Then
			MoveToIndex(value, currentIndex - 1)
		End If
	End Sub

	Public Sub MoveKeyUp(ByVal key As Object)
		Dim value As Object = _hashtable(key)
		MoveUp(value)
	End Sub

	Public Sub MoveDown(ByVal value As Object)
		Dim currentIndex As Integer = _indexArray.IndexOf(value)

		If currentIndex + 1 < _indexArray.Count Then
			MoveToIndex(value, currentIndex + 1)
		End If
	End Sub

	Public Sub MoveKeyDown(ByVal key As Object)
		Dim value As Object = _hashtable(key)
		MoveDown(value)
	End Sub

	Public Sub MoveToIndex(ByVal value As Object, ByVal index As Integer)
		Dim currentIndex As Integer = _indexArray.IndexOf(value)

		If currentIndex <> index Then
			' Swaps rather than shifts: moving D to index 0 in [A, B, C, D] gives [D, B, C, A];
			' for neighbors this is the same as one step.
			_indexArray(currentIndex) = _indexArray(index)
			_indexArray(index) = value
		End If
	End Sub

	Public Sub MoveKeyToIndex(ByVal key As Object, ByVal index As Integer)
		Dim value As Object = _hashtable(key)
		Me.MoveToIndex(value, index)
	End Sub

	Public Function IndexOf(ByVal value As Object) As Integer
		Return _indexArray.IndexOf(value)
	End Function

	Public Function IndexOfKey(ByVal key As Object) As Integer
		Dim value As Object = _hashtable(key)
		Return _indexArray.IndexOf(value)
	End Function


	Public Function ContainsKey(ByVal key As Object) As Boolean
		Return _hashtable.ContainsKey(key)
	End Function

	Public Function ContainsValue(ByVal value As Object) As Boolean
		' Searches the hashtable's values, which are the same set as the list.
		Return _hashtable.ContainsValue(value)
	End Function

	Public Sub Clear()
		Me._hashtable.Clear()
		Me._indexArray.Clear()
	End Sub

	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return Me._indexArray.GetEnumerator()
	End Function

End Class
