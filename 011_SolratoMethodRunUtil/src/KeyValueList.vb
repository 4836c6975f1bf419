' Stores key/value pairs in two parallel ArrayLists, where position i of _keys pairs with position
' i of _values. Every mutator (Add, Insert, Remove, RemoveAt, Clear) changes both lists at the
' same position. Key lookups (Contains, IndexOf, Remove, ItemValue) scan linearly and lowercase
' both sides when the case-insensitive flag is set. KeyOf scans values by reference. Add and
' Insert reject a key that already exists unless duplicates were allowed at construction; when
' duplicates exist, lookups hit the first match. Enumeration is delegated to
' KeyValueListEnumerator, which yields DictionaryEntry items by index.
Imports System.Collections
Imports Solrato.ExceptionManagement

Public Class KeyValueList
    Implements ICollection

    ''' <summary>
    ''' _keys and _values must keep equal length and matching order; Count throws when they differ.
    ''' </summary>
    Private _keys As ArrayList
    Private _values As ArrayList
    ''' <summary>
    ''' Both flags are set only by the constructors and default to False.
    ''' </summary>
    Private _duplicateKeysAllowed As Boolean
    Private _caseInsensitiveKeys As Boolean

    Public Sub New()
        _keys = New ArrayList
        _values = New ArrayList
    End Sub

    Public Sub New(ByVal allowDuplicateKeys As Boolean)
        _duplicateKeysAllowed = allowDuplicateKeys

        _keys = New ArrayList
        _values = New ArrayList
    End Sub

    ''' <summary>
    ''' Chains to the one-flag constructor, so the lists are created once before the case flag is
    ''' set.
    ''' </summary>
    Public Sub New(ByVal allowDuplicateKeys As Boolean, ByVal caseInsensitiveKeys As Boolean)
        Me.New(allowDuplicateKeys)
        _caseInsensitiveKeys = caseInsensitiveKeys
    End Sub

    ''' <summary>
    ''' Preallocates both lists; both flags stay False, so keys are unique and compared
    ''' case-sensitively.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer)
        _keys = New ArrayList(capacity)
        _values = New ArrayList(capacity)
    End Sub

    ''' <summary>
    ''' Count relies on both lists having the same length. A mismatch means the pairing is broken,
    ''' and it raises SolratoException instead of returning either length.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            If _keys.Count = _values.Count Then
                Return _keys.Count
            Else
                Throw New SolratoException("KeyValueList.Count: The number of keys are not the same as the number of values.")
            End If
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            'Not implemented
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            'Not implemented
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh DictionaryEntry on each call; an out-of-range index throws from ArrayList.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As DictionaryEntry
        Get
            Return New DictionaryEntry(_keys.Item(index), _values.Item(index))
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal key As String) As Object
        Get
            Return ItemValue(key)
        End Get
    End Property

    ''' <summary>
    ''' The getter returns Nothing both for a missing key and for a stored Nothing. The setter
    ''' updates only the first matching pair and silently ignores a missing key instead of adding
    ''' it.
    ''' </summary>
    Public Overloads Property ItemValue(ByVal key As String) As Object
        Get
            Dim indOfKey As Integer = Me.IndexOf(key)
            If indOfKey > -1 Then
                Return _values.Item(indOfKey)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Object)
            Dim indOfKey As Integer = Me.IndexOf(key)
            If indOfKey > -1 Then
                _values.Item(indOfKey) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a copy, so changes to the returned list do not affect this one; each key is cast to
    ''' String as it is copied.
    ''' </summary>
    Public ReadOnly Property GetAllKeys() As ArrayList
        Get
            Dim retVal As New ArrayList
            Dim key As String
            For Each key In _keys
                retVal.Add(key)
            Next
            Return retVal
        End Get
    End Property

    Public ReadOnly Property DuplicateKeysAllowed() As Boolean
        Get
            Return _duplicateKeysAllowed
        End Get
    End Property

    Public ReadOnly Property CaseInsensitiveKeys() As Boolean
        Get
            Return _caseInsensitiveKeys
        End Get
    End Property

    ''' <summary>
    ''' The copy keeps both flags and clones every value. A value that is not ICloneable, including
    ''' Nothing, aborts the whole clone with an exception.
    ''' </summary>
    Public Function Clone() As KeyValueList
        Dim retVal As New KeyValueList(_duplicateKeysAllowed, _caseInsensitiveKeys)
        Dim i As Integer
        For i = 0 To _keys.Count - 1
            If TypeOf _values.Item(i) Is ICloneable Then
                retVal.Add(_keys(i).ToString, CType(_values(i), ICloneable).Clone)
            Else
                Throw New Exception("Object does not implement ICloneable")
            End If
        Next
        Return retVal
    End Function

    Private Sub System_Collections_ICollection_CopyTo(ByVal arr As Array, ByVal index As Integer) Implements ICollection.CopyTo

    End Sub

    ''' <summary>
    ''' Each call returns a new enumerator positioned before the first pair.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements ICollection.GetEnumerator
        Return New KeyValueListEnumerator(Me)
    End Function

    ''' <summary>
    ''' Returns the new pair's index, which is the old Count. For example, on a list of 2 pairs,
    ''' Add("c", x) returns 2. Returns -1 when a duplicate is rejected; with case-insensitive keys,
    ''' "A" is rejected if "a" exists.
    ''' </summary>
    Public Function Add(ByVal key As String, ByVal value As Object) As Integer
        If _duplicateKeysAllowed = True Then
            Add = _keys.Add(key)
            _values.Add(value)
        Else
            If Not Me.Contains(key) Then
                Add = _keys.Add(key)
                _values.Add(value)
            Else
                Return -1
            End If
        End If

    End Function

    Public Sub Clear()
        _keys.Clear()
        _values.Clear()
    End Sub

    ''' <summary>
    ''' Keys are equal when String.Compare returns 0. In case-insensitive mode both sides are
    ''' lowercased first, so a Nothing key argument throws there.
    ''' </summary>
    Public Function Contains(ByVal key As String) As Boolean
        'NOTE: This is an O(n) function err on checking for contains and just
        '       skip adding if the key exists.

        Dim i As Integer = 0
        If _caseInsensitiveKeys = True Then
            For i = 0 To _keys.Count - 1
                If String.Compare(key.ToLower, CStr(_keys.Item(i)).ToLower) = 0 Then
                    Return True
                End If
            Next
        Else
            Do While (i < _keys.Count)
                If String.Compare(key, CStr(_keys.Item(i))) = 0 Then
                    Return True
                End If
                i = i + 1
            Loop
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same comparison as Contains and returns the first matching position, or -1.
    ''' </summary>
    Public Function IndexOf(ByVal key As String) As Integer
        'NOTE: This is an O(n) function err on checking for contains and just
        '       skip adding if the key exists.

        Dim i As Integer = 0
        If _caseInsensitiveKeys = True Then
            For i = 0 To _keys.Count - 1
                If String.Compare(key.ToLower, CStr(_keys.Item(i)).ToLower) = 0 Then
                    Return i
                End If
            Next
        Else
            Do While (i < _keys.Count)
                If String.Compare(key, CStr(_keys.Item(i))) = 0 Then
                    Return i
                End If
                i = i + 1
            Loop
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Returns True when inserted and False when a duplicate is rejected; index must lie in
    ''' 0..Count or ArrayList throws.
    ''' </summary>
    Public Function Insert(ByVal index As Integer, ByVal key As String, ByVal value As Object) As Boolean
        If _duplicateKeysAllowed = True Then
            _keys.Insert(index, key)
            _values.Insert(index, value)
            Return True
        Else
            If Not Me.Contains(key) Then
                _keys.Insert(index, key)
                _values.Insert(index, value)
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes only the first matching pair; later duplicates remain.
    ''' </summary>
    Public Function Remove(ByVal key As String) As Boolean
        'Description:This function is an O(n) function and there for
        '            when ever possible use the RemoveAt(index As Integer)
        'Returns: True if the key value pair was removed from the list
        Dim i As Integer = 0
        If _caseInsensitiveKeys = True Then
            For i = 0 To _keys.Count - 1
                If String.Compare(key.ToLower, CStr(_keys.Item(i)).ToLower) = 0 Then
                    _keys.RemoveAt(i)
                    _values.RemoveAt(i)
                    Return True
                End If
            Next
        Else
            Do While (i < _keys.Count)
                If String.Compare(key, CStr(_keys.Item(i))) = 0 Then
                    _keys.RemoveAt(i)
                    _values.RemoveAt(i)
                    Return True
                End If
                i = i + 1
            Loop
        End If
        Return False
    End Function

    Public Sub RemoveAt(ByVal index As Integer)
        _keys.RemoveAt(index)
        _values.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Compares values by reference (Is), so an equal but distinct object, such as a separately
    ''' boxed number, does not match; returns the first key found, or Nothing.
    ''' </summary>
    Public Function KeyOf(ByVal value As Object) As String
        Dim i As Integer
        For i = 0 To _values.Count - 1
            If _values.Item(i) Is value Then
                Return CStr(_keys.Item(i))
            End If
        Next
        Return Nothing
    End Function
End Class
