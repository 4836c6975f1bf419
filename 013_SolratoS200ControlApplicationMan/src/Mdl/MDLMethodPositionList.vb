' Keyed, ordered collection of method positions that casts the base collection's items back to
' MDLMethodPosition.
Option Explicit On 
Option Strict On

Namespace Mdl

    Public Class MDLMethodPositionList
        Inherits OrderedCollection

        ''' <summary>
        ''' The arguments are swapped into the base class's key-first order.
        ''' </summary>
        Public Sub Add(ByVal position As MDLMethodPosition, ByVal key As String)
            MyBase.Add(key, position)
        End Sub

        Public Sub Remove(ByVal key As String)
            MyBase.Remove(key)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            MyBase.Remove(index)
        End Sub

        Public Function Item(ByVal key As String) As MDLMethodPosition
            Return CType(MyBase.Item(key), MDLMethodPosition)
        End Function

        Public Function Item(ByVal index As Integer) As MDLMethodPosition
            Return CType(MyBase.Item(index), MDLMethodPosition)
        End Function

        ''' <summary>
        ''' Looks up the name in upper case, so the check only finds positions whose keys were
        ''' stored in upper case.
        ''' </summary>
        Public Function ContainsVariable(ByVal name As String) As Boolean
            Return MyBase.ContainsKey(name.ToUpper())
        End Function

        ''' <summary>
        ''' Copies the enumerated items into a new ArrayList and sorts them with ArrayList.Sort's
        ''' default comparer, which relies on each element's IComparable implementation.
        ''' </summary>
        Public Function GetSortedArrayList() As ArrayList
            Dim list As ArrayList = New ArrayList()
            list.AddRange(Me)
            list.Sort()
            Return list
        End Function
    End Class

End Namespace
