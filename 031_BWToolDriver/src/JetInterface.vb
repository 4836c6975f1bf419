' Holds rack positions: RackPos carries three strings and three integer volumes, and RackCol wraps
' a Visual Basic Collection of RackPos items for adding, counting, indexed lookup and For Each
' enumeration.
Option Strict Off
Option Explicit On 
Imports Solrato.Framework
Imports Solrato.S200.Control.ApplicationManagement.ControlSoftware

Friend Class RackPos
Public szPos, szContent, szVarName As String
Public lVolume, lCondVol, lTotMixVol As Integer
Public Sub New()
    MyBase.New()
    szPos = ""
    szContent = ""
    szVarName = ""
End Sub


End Class
Friend Class RackCol
   Implements System.Collections.IEnumerable
   Private col_lc As New Collection
   Public Sub Clear()
      col_lc = New Collection
   End Sub
   Public Sub Add(ByVal pos As RackPos)
      col_lc.Add(pos)
   End Sub
   Public Function Count() As Integer
      Return col_lc.Count
   End Function
   ''' <summary>
   ''' Index is untyped under Option Strict Off; a numeric index is one-based, because the
   ''' Collection counts from 1.
   ''' </summary>
   Public Function Item(ByVal Index) As RackPos
      Return col_lc.Item(Index)
   End Function
   Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return col_lc.GetEnumerator
   End Function
End Class
