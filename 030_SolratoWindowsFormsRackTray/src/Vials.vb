Option Strict On

''' <summary>
''' Collection which contains vials. An instance of this class is used as a return value for 
''' certain properties in the RackTray class. The purpose of doing so is that the number of 
''' vials can not be changed from outside. However, after the vial array got sorted, 
''' the user still can assign other vial as SelectedVial for instance, it will be retained.
''' </summary>
Public Class Vials
   Implements IEnumerable

   Public ReadOnly Property Count() As Integer
      Get
         Return _vialArray.Count()
      End Get
   End Property

   Default Public ReadOnly Property Item(ByVal index As Integer) As Vial
      Get
         Return DirectCast(_vialArray(index), Vial)
      End Get
   End Property

   ''' <summary>
   ''' The given list itself is kept, not a copy, so Sort reorders the caller's list too.
   ''' </summary>
   Friend Sub New(ByVal useVialArray As ArrayList)
      _vialArray = useVialArray
   End Sub

   Friend Sub New()
      _vialArray = New ArrayList()
   End Sub

   ''' <summary>
   ''' Return an IEnumerator interface to this array list.
   ''' </summary>
   ''' <returns>The enumerator of this array list.</returns>
   ''' <remarks>The enumerator can be used to read or write any element or property of vials. 
   ''' (even though not all properties make sense to set). However, the enumerator can not be used 
   ''' to change the array content.</remarks>
   Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return _vialArray.GetEnumerator()
   End Function

   ''' <summary>
   ''' SortIndex is overwritten on every call. It therefore always reflects the order just before
   ''' this sort, which lets the comparer keep equal vials in that order.
   ''' </summary>
   Public Sub Sort(ByVal vialSortingMode As VialSortByOptions, ByVal sortOrder As SortOrder)
      'Set a unique sort index to each vial so the vial array can be sorted stable.
      Dim currentSortIndex As Integer = 0

      For Each vial As Vial In Me._vialArray
         vial.SortIndex = currentSortIndex
         currentSortIndex += 1
      Next

      Dim comparer As New Vial.VialSortComparer(vialSortingMode, sortOrder)
      Me._vialArray.Sort(comparer)
   End Sub

   ''' <summary>
   ''' Like the other overload, but the comparer also gets a rack sort order.
   ''' </summary>
   Public Sub Sort(ByVal rackSortOrder As SortOrder, ByVal vialSortingMode As VialSortByOptions, ByVal sortOrder As SortOrder)
      'Set a unique sort index to each vial so the vial array can be sorted stable.
      Dim currentSortIndex As Integer = 0

      For Each vial As Vial In Me._vialArray
         vial.SortIndex = currentSortIndex
         currentSortIndex += 1
      Next

      Dim comparer As New Vial.VialSortComparer(rackSortOrder, vialSortingMode, sortOrder)
      Me._vialArray.Sort(comparer)
   End Sub

   ''' <summary>
   ''' Returns a copy of the vial array list.
   ''' </summary>
   ''' <returns>The array list.</returns>
   ''' <remarks>The array object does not change the number of elements in the orginal array. 
   ''' Other usages are not restricted. However, any change in the array list content do not 
   ''' effect the vial array of the rack tray.</remarks>
   Public Function GetVialArrayList() As ArrayList
      ' The copy is shallow. The list is new, but the vial objects are shared, so changing a
      ' vial through it changes the tray's vial.
      Return DirectCast(Me._vialArray.Clone(), ArrayList)
   End Function

   ''' <summary>
   ''' Returns False for an empty collection.
   ''' </summary>
   Public Function ContainsLockedVials() As Boolean
      For Each vial As Vial In _vialArray
         If vial.Locked Then
            Return True
         End If
      Next
      Return False
   End Function

   ''' <summary>
   ''' Returns -1 when the vial is not in the collection.
   ''' </summary>
   Public Function IndexOf(ByVal vial As Vial) As Integer
      Return _vialArray.IndexOf(vial)
   End Function

   Public Function Contains(ByVal vial As Vial) As Boolean
      Return _vialArray.Contains(vial)
   End Function

   Private _vialArray As ArrayList

End Class
