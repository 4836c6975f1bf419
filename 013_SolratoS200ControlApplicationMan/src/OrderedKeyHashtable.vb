Option Explicit On
Option Strict On
'--- imports

Imports Solrato.Exceptions
Imports Solrato.LogManagement

'--- Class Declaration

  ''' <summary>Ordered-Key-Hashtable class. Works as Hashtable with ability to provide ordered values via ordered key array list.</summary>
Public Class OrderedKeyHashtable : Implements IEnumerable

  '--- Fields 
  Private _hashtable As Hashtable
  ''' <summary>
  ''' Records keys in insertion order. Add, Remove, Clear and the key setter keep it in step with
  ''' _hashtable.
  ''' </summary>
  Private _keyArrayList As ArrayList

  '---properties

  '''<summary>Indexer by position of the ordered keys.</summary>
  Default Public ReadOnly Property Item(ByVal index As Integer) As Object
    Get
      ' The index follows key order. An index outside 0 to Count - 1 throws from the ArrayList.
      Return _hashtable.Item(_keyArrayList.Item(index))
    End Get
  End Property

  '''<summary>Default Indexer ( Object ). Getting value equals to hashtable method.
  ''' Setting key per value equals hashtable when key already exists. Otherwise it is handled like Add-Function.
  ''' Keep on mind, that performance can only be as good as the setting of value in hashtable and adding a value to
  ''' arraylist would be for unexisting keys.</summary>
  Default Public Property Item(ByVal key As Object) As Object
    Get
      ' An unknown key returns Nothing.
      Return _hashtable.Item(key)
    End Get
    Set(ByVal value As Object)
      ' A new key is appended to the order, while an existing key keeps its position.
      If Not _hashtable.ContainsKey(key) Then
        _keyArrayList.Add(key)
      End If
      _hashtable.Item(key) = value
    End Set
  End Property

  ''' <summary>Total count of ordered or not existing key-value-pairs</summary>
  Public ReadOnly Property Count() As Integer
    Get
      Return _keyArrayList.Count
    End Get
  End Property

  ''' <summary>All existing keys.</summary>
  Public ReadOnly Property Keys() As ICollection
    Get
      Return _keyArrayList
    End Get
  End Property

  ''' <summary>All existing values or all values of the Hashtable when not one value was adding with the added-function.
  ''' The latter will change as soon as the first value was added with added-functaion.</summary>
  Public ReadOnly Property Values() As ICollection
    Get
      ' These values come in hashtable order, not insertion order.
      Return _hashtable.Values
    End Get
  End Property

  '''<summary>All values ordered by the ordered key array list.</summary>
  Public ReadOnly Property OrderedValues() As ICollection
    Get
      If _keyArrayList.Count > 0 Then
        Dim arr(_keyArrayList.Count - 1) As Object
        For i As Integer = 0 To _keyArrayList.Count - 1
          arr(i) = _hashtable.Item(_keyArrayList.Item(i))
        Next
        Return arr
      Else
        ' This branch is reached only when the table is empty, so the result is an empty
        ' collection.
        Return _hashtable.Values
      End If
    End Get
  End Property

  '--- Constructor

  ''' <summary>Ordinary Constructor</summary>
  Public Sub New()
    _hashtable = New Hashtable()
    _keyArrayList = New ArrayList
  End Sub

  ''' <summary>Ordinary Constructor with input of key comparing</summary>
  ''' <remarks>Common use equalityProvider would be CaseInsensitiveComparer.Default.</remarks>
  Public Sub New(ByVal equalityProvider As System.Collections.IEqualityComparer)
    _hashtable = New Hashtable(equalityProvider)
    _keyArrayList = New ArrayList
  End Sub

  ''' <summary>Checks per hashtable</summary>
  Public Function ContainsKey(ByVal key As Object) As Boolean
    Return _hashtable.ContainsKey(key)
  End Function

  ''' <summary>Checks per hashtable</summary>
  Public Function ContainsValue(ByVal value As Object) As Boolean
    Return _hashtable.ContainsValue(value)
  End Function

  ''' <summary>Adds given KeyValuePair to collections</summary>
  Public Sub Add(ByVal key As Object, ByVal value As Object)
    ' The hashtable is filled first, so a duplicate key throws before the key list changes.
    _hashtable.Add(key, value)
    _keyArrayList.Add(key)
  End Sub

  ''' <summary>Removes given key value and value from collections</summary>
  Public Sub Remove(ByVal key As Object)
    ' A missing key is ignored by both collections.
    If _hashtable.ContainsKey(key) Then
      _hashtable.Remove(key)
      For i As Integer = _keyArrayList.Count - 1 To 0 Step -1
        If Not _hashtable.ContainsKey(_keyArrayList.Item(i)) Then
          _keyArrayList.RemoveAt(i)
          Exit For
        End If
      Next
    End If
  End Sub

  ''' <summary>Clears all data from collections</summary>
  Public Sub Clear()
    _hashtable.Clear()
    _keyArrayList.Clear()
  End Sub

  ''' <summary>Gets Enumeration of Object, if key-array-list contains values it works ordered. Otherwise it works unordered.
  ''' Key instance is represented as original object in collection. I know that enumeration is not intended to be used for key-value-
  ''' pairs.</summary>
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    If _keyArrayList.Count = 0 Then
      Return _hashtable.GetEnumerator
    End If
    ' Enumerates a snapshot of DictionaryEntry items in key order, not bare values.
    Dim arr(_keyArrayList.Count - 1) As DictionaryEntry
    For i As Integer = 0 To _keyArrayList.Count - 1
      arr(i).Key = _keyArrayList.Item(i)
      arr(i).Value = _hashtable.Item(_keyArrayList.Item(i))
    Next
    Return arr.GetEnumerator
  End Function

End Class
