Option Explicit On
Option Strict On
'--- imports

Imports System.Collections.Specialized
Imports Solrato.Exceptions
Imports Solrato.LogManagement
Imports System.Text
Imports Solrato.S200.Control.ApplicationManagement.Mdl


'--- class declaration

  ''' <summary>Ordered collection class. Works like ArrayList and Hashtable to be able to make use of the ordered input of the collection and inherits
  ''' the distinct keys from Hashtable.</summary>
  ''' <remarks>Needs to be changed to hashtable usage if performance demands it. Current implementation takes O(n with n as number of stored elements).</remarks>
Public Class OrderedCollection : Inherits NameObjectCollectionBase : Implements ICloneable

  '--- fields

  Private Shared _log As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

  Private _keyComparer As IEqualityComparer

  '--- properties

  ''' <summary>All values in the order they were added.</summary>
  Public ReadOnly Property Values() As Object()
    Get
      Return BaseGetAllValues()
    End Get
  End Property

  ''' <summary>All keys in the order they were added.</summary>
  Public Shadows ReadOnly Property Keys() As Object()
    Get
      Return BaseGetAllKeys()
    End Get
  End Property

  ''' <summary>
  ''' This logger is shared by all instances, so setting it affects every collection.
  ''' </summary>
  Protected Shared Property Log() As log4net.ILog
    Get
      Return _log
    End Get
    Set(ByVal value As log4net.ILog)
      _log = value
    End Set
  End Property

  '--- constructors

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Keys are stored through ToString, so the comparer always receives strings.
  ''' </summary>
  Public Sub New(ByVal equalityComparer As IEqualityComparer)
    MyBase.New(equalityComparer)
    _keyComparer = equalityComparer
  End Sub

  '--- methods

  ''' <summary>Checks if a value is stored for the given key.</summary>
  Public Function ContainsKey(ByVal key As Object) As Boolean
    ' Keys are stored as key.ToString, so distinct objects with equal text collide. A key whose
    ' stored value is Nothing is found by comparing the stored keys.
    If BaseGet(key.ToString) IsNot Nothing Then
      Return True
    End If
    For Each storedKey As String In BaseGetAllKeys()
      If _keyComparer Is Nothing Then
        If CaseInsensitiveComparer.DefaultInvariant.Compare(storedKey, key.ToString) = 0 Then Return True
      ElseIf _keyComparer.Equals(storedKey, key.ToString) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>Checks if the given value is stored.</summary>
  Public Function ContainsValue(ByVal value As Object) As Boolean
    ' This is a linear scan that uses Equals on each value.
    If Array.IndexOf(BaseGetAllValues(), value) >= 0 Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>Accessor by key.</summary>
  Default Public Property Item(ByVal key As Object) As Object
    Get
      If ContainsKey(key) Then
        Return BaseGet(key.ToString)
      End If
      Throw New InvalidArgumentException(InvalidArgumentExceptionType.KeyNotFound)
    End Get
    Set(ByVal value As Object)
      ' BaseSet adds the entry when the key is missing, so unlike the getter this setter never
      ' throws KeyNotFound.
      BaseSet(key.ToString, value)
    End Set
  End Property

  ''' <summary>Accessor by index.</summary>
  Default Public Property Item(ByVal index As Integer) As Object
    Get
      If index < MyBase.Count AndAlso index >= 0 Then
        Return BaseGet(index)
      End If
      Throw New InvalidArgumentException(InvalidArgumentExceptionType.IndexOutOfRange)
    End Get
    Set(ByVal value As Object)
      ' This setter is not range-checked here, unlike the getter.
      BaseSet(index, value)
    End Set
  End Property

  ''' <summary>Adds the item with the given key at the end of the collection.</summary>
  Public Sub Add(ByVal key As Object, ByVal item As Object)
    If Not ContainsKey(key) Then
      ' The debug text lists the whole collection, so it is built only when debug logging is on.
      If _log.IsDebugEnabled Then
        _log.Debug("Add: before add key=" & key.ToString & vbCrLf & ToString())
      End If
      BaseAdd(key.ToString, item)
      If _log.IsDebugEnabled Then
        _log.Debug("Add: after add key=" & key.ToString & vbCrLf & ToString())
      End If
    Else
      Throw New InvalidArgumentException(InvalidArgumentExceptionType.DuplicateKey)
    End If
  End Sub

  ''' <summary>Removes the item with the given key.</summary>
  Public Sub Remove(ByVal key As Object)
    If ContainsKey(key) Then
      If _log.IsDebugEnabled Then
        _log.Debug("Remove: before remove key=" & key.ToString & vbCrLf & ToString())
      End If
      BaseRemove(key.ToString)
      If _log.IsDebugEnabled Then
        _log.Debug("Remove: after remove key=" & key.ToString & vbCrLf & ToString())
      End If
    Else
      Throw New InvalidArgumentException(InvalidArgumentExceptionType.KeyNotFound)
    End If
  End Sub

  ''' <summary>Removes the item at the given index.</summary>
  Public Sub Remove(ByVal index As Integer)
    If index < MyBase.Count AndAlso index >= 0 Then
      If _log.IsDebugEnabled Then
        _log.Debug("Remove: before remove index=" & index & vbCrLf & ToString())
      End If
      BaseRemoveAt(index)
      If _log.IsDebugEnabled Then
        _log.Debug("Remove: after remove index=" & index & vbCrLf & ToString())
      End If
    Else
      Throw New InvalidArgumentException(InvalidArgumentExceptionType.IndexOutOfRange)
    End If
  End Sub

  ''' <summary>Clears all entries.</summary>
  Public Sub Clear()
    BaseClear()
  End Sub

  ''' <summary>Lists all keys and values.</summary>
  Public Overrides Function ToString() As String
    Dim builder As New StringBuilder
    builder.Append("keys[")
    If MyBase.Count > 0 Then
      Dim i As Integer
      ' After the loop, i equals Count - 1, so the last key is appended without a comma.
      ' Example: with Count 3, keys 0 and 1 get commas and key 2 follows. With Count 1 the loop
      ' is skipped and i is 0.
      For i = 0 To MyBase.Count - 2
        builder.Append(MyBase.Keys(i).ToString)
        builder.Append(",")
      Next
      builder.Append(MyBase.Keys(i).ToString)
    End If
    builder.Append("]" & vbCrLf)
    builder.Append("values[")
    If MyBase.Count > 0 Then
      Dim j As Integer
      For j = 0 To MyBase.Count - 2
        builder.Append(Convert.ToString(BaseGet(j)))
        builder.Append(",")
      Next
      builder.Append(Convert.ToString(BaseGet(j)))
    End If
    builder.Append("]")
    Return builder.ToString
  End Function

  ''' <summary>Enumerates the values in order.</summary>
  Public Shadows Function GetEnumerator() As IEnumerator
    ' Enumerates a snapshot array, so changing the collection during enumeration does not throw.
    Return BaseGetAllValues().GetEnumerator
  End Function

  ''' <summary>Shallow copy.</summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    ' The copy keeps this collection's type, so a derived list stays that list.
    Dim copy As OrderedCollection
    If Me.GetType() Is GetType(OrderedCollection) Then
      copy = New OrderedCollection(_keyComparer)
    Else
      copy = CType(Activator.CreateInstance(Me.GetType(), True), OrderedCollection)
    End If
    Dim allKeys As String() = BaseGetAllKeys()
    Dim allValues As Object() = BaseGetAllValues()
    For i As Integer = 0 To allKeys.Length - 1
      copy.BaseAdd(allKeys(i), allValues(i))
    Next
    Return copy
  End Function

End Class
