Imports Solrato.Exceptions
Imports Solrato.LogManagement
Imports System
Imports System.Text
''' <summary>
''' Prototype of not very stable collection. 
''' Recommendation Do not use without changing this prototype
''' </summary>
Public Class SortedCollection
    Implements ICollection
    ''' <summary>
    ''' Items are held three ways: by key here, as key and item wrappers in _sortedList, and as bare
    ''' items in _foreachList. Both lists are sorted after every change, and removal takes the same
    ''' item instance out of each.
    ''' </summary>
    Private _keyList As New Hashtable
    Private Shared _log As log4net.ILog
    Private Class SortWrapper
        Implements System.IComparable
        Private _key As String
        Private _item As IComparable

        Public ReadOnly Property Key() As String
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Item() As IComparable
            Get
                Return _item
            End Get
        End Property

        Public Sub New(ByVal key As String, ByVal item As IComparable)
            _key = key
            _item = item
        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Only the wrapped items are compared and the key plays no part. This way both lists
            ' sort by the same comparison.
            Return _item.CompareTo(CType(obj, SortWrapper).Item)
        End Function
    End Class

    Private _sortedList As New ArrayList()
    Private _foreachList As New ArrayList()
    Private _updating As Boolean
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            ' Count comes from the key table, which holds exactly one entry per added item.
            Return _keyList.Count
        End Get
    End Property
    ''' <summary>
    ''' Make it possible to only have one foreach function
    ''' </summary>
    Public ReadOnly Property Items() As ArrayList
        Get
            ' Returns the live list, not a copy. Changes made through it bypass the key table.
            Return _foreachList
        End Get
    End Property
    ''' <summary>
    ''' Logger.
    ''' </summary>
    ''' <value>Logger.</value>
    ''' <returns>Logger.</returns>
    Protected Shared Property [Log]() As log4net.ILog
        Get
            Return _log
        End Get
        Set(ByVal value As log4net.ILog)
            _log = value
        End Set
    End Property

    Public Sub New()
        ' Constructing any instance replaces the shared logger.
        _log = LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType)
    End Sub
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return _keyList.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return _keyList.SyncRoot
        End Get
    End Property
    Public Function GetEnumerator() As IEnumerator Implements ICollection.GetEnumerator
        Return _foreachList.GetEnumerator
    End Function
    ''' <summary>
    ''' Copy collection to aray
    ''' </summary>
    Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        _foreachList.CopyTo(array, index)
    End Sub
    Public Overloads Function Item(ByVal key As String) As IComparable
        If _keyList.ContainsKey(key) Then
            ' An unknown key returns Nothing instead of throwing.
            Return CType(_keyList.Item(key), IComparable)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the item at the specified ordered index
    ''' </summary>
    ''' <param name="index">ordered index of the item</param>
    Public Overloads Function Item(ByVal index As Integer) As IComparable
        ' The index is in sorted order. Anything outside 0 to Count - 1 throws.
        If index < _foreachList.Count AndAlso index >= 0 Then
            Return CType(_foreachList.Item(index), IComparable)
        Else
            Throw New InvalidArgumentException(InvalidArgumentExceptionType.ArgumentOutOfRange)
        End If
    End Function
    ''' <summary>
    ''' Add item to keylist and sortedlist wrapper
    ''' </summary>
    ''' <param name="key">key of item, used for removing</param>
    ''' <param name="item">item to add, can be sorted.</param>
    Public Sub Add(ByVal key As String, ByVal item As IComparable)

        ' A duplicate key throws and nothing is added.
        If Not _keyList.ContainsKey(key) Then

            If _log.IsDebugEnabled Then _log.Debug("Add: before add key=" & key & ControlChars.NewLine & _
                                        Me.ToString())

            _keyList.Add(key, item)
            _sortedList.Add(New SortWrapper(key, item))
            _foreachList.Add(item) 'add into foreach list to make it possible to only code one foreach function
            ' Both lists are fully sorted after every add, so each Add costs a sort; between
            ' BeginUpdate and EndUpdate they are sorted once, by EndUpdate.
            If Not _updating Then
                _sortedList.Sort()
                _foreachList.Sort()
            End If


            If _log.IsDebugEnabled Then _log.Debug("Add: after add key=" & key & ControlChars.NewLine & _
                Me.ToString())
        Else
            Throw New InvalidArgumentException(InvalidArgumentExceptionType.DuplicateKey)
        End If
    End Sub
    ''' <summary>
    ''' Removes object with specified key
    ''' </summary>
    ''' <param name="key">identifies what to remove</param>
    Public Sub Remove(ByVal key As String)
        If _keyList.ContainsKey(key) Then

            If _log.IsDebugEnabled Then _log.Debug("Remove: before remove key=" & key & ControlChars.NewLine & _
                                          Me.ToString())

            _keyList.Remove(key)
            Dim i As Integer
            For i = 0 To _sortedList.Count - 1
                If CType(_sortedList.Item(i), SortWrapper).Key.Equals(key) Then
                    ' The same item instance is removed from _foreachList, as equal items may
                    ' not share one order in both lists.
                    RemoveItem(CType(_sortedList.Item(i), SortWrapper).Item)
                    _sortedList.RemoveAt(i)
                    Exit For
                End If
            Next

            If _log.IsDebugEnabled Then _log.Debug("Remove: after remove key=" & key & ControlChars.NewLine & _
                                          Me.ToString())
        Else
            ' An unknown key throws.
            Throw New InvalidArgumentException(InvalidArgumentExceptionType.KeyNotFound)
        End If
    End Sub
    ''' <summary>
    ''' Removes object with specified key
    ''' </summary>
    ''' <param name="index">ordered index of object to remove</param>
    Public Sub Remove(ByVal index As Integer)
        If index < _sortedList.Count AndAlso index >= 0 Then

            If _log.IsDebugEnabled Then _log.Debug("Remove: before remove index=" & index & ControlChars.NewLine & _
                                  Me.ToString())

            ' The key is read from the wrapper before removal, so the key table entry can be
            ' removed afterwards.
            Dim o As SortWrapper = CType(_sortedList.Item(index), SortWrapper)
            _sortedList.RemoveAt(index)
            RemoveItem(o.Item)
            _keyList.Remove(o.Key)

            If _log.IsDebugEnabled Then _log.Debug("Remove: after remove index=" & index & ControlChars.NewLine & _
                                 Me.ToString())
        Else
            Throw New InvalidArgumentException(InvalidArgumentExceptionType.ArgumentOutOfRange)
        End If
    End Sub
    ''' <summary>
    ''' Adds without sorting until EndUpdate.
    ''' </summary>
    Public Sub BeginUpdate()
        _updating = True
    End Sub
    ''' <summary>
    ''' Ends BeginUpdate and sorts the items added since.
    ''' </summary>
    Public Sub EndUpdate()
        _updating = False
        Sort()
    End Sub
    Private Sub RemoveItem(ByVal item As IComparable)
        Dim j As Integer
        For j = 0 To _foreachList.Count - 1
            If Object.ReferenceEquals(_foreachList.Item(j), item) Then
                _foreachList.RemoveAt(j)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' do not sort much more often that _sortedList is cloned
    ''' </summary>
    Public Sub Sort()

        If _log.IsDebugEnabled Then _log.Debug("Sort: before sort " & ControlChars.NewLine & _
                              Me.ToString())

        ' Items are held by reference, and their order can change after they were added. Call this
        ' after such changes, or index access and removal will see a stale order.
        _sortedList.Sort()
        _foreachList.Sort()

        If _log.IsDebugEnabled Then _log.Debug("Sort: after sort " & ControlChars.NewLine & _
                        Me.ToString())
    End Sub
    ''' <summary>
    ''' True if object with specified key exist
    ''' </summary>
    ''' <param name="key">the key in question</param>
    ''' <returns>True or false </returns>
    Public Function ContainsKey(ByVal key As String) As Boolean

        Return _keyList.ContainsKey(key)

    End Function
    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    ''' <returns>A string that represents the current object.</returns>
    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        sb.Append("keys[")
        If _foreachList.Count > 0 Then
            Dim i As Integer
            ' The loop leaves i at Count - 1, so the last key is appended without a trailing
            ' comma, as in "keys[a,b,c]".
            For i = 0 To _sortedList.Count - 2
                sb.Append(CType(_sortedList.Item(i), SortWrapper).Key)
                sb.Append(",")
            Next
            sb.Append(CType(_sortedList.Item(i), SortWrapper).Key)
        End If
        sb.Append("]" & ControlChars.NewLine)
        sb.Append("items[")
        If _sortedList.Count > 0 Then
            Dim i As Integer
            For i = 0 To _sortedList.Count - 2
                sb.Append(CType(_sortedList.Item(i), SortWrapper).Item.ToString())
                sb.Append(",")
            Next
            sb.Append(CType(_sortedList.Item(i), SortWrapper).Item.ToString())
        End If
        sb.Append("]")
        Return sb.ToString
    End Function
End Class
