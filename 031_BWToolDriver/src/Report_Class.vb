' Keeps name/value string pairs in order: each VarItem is appended to a VarCol, then read back by
' position or by enumeration.
Option Strict On
Option Explicit On

Imports Solrato.S200.Control.ApplicationManagement
Imports System.Collections

Class VarCol : Implements IEnumerable

    Private col_lc As New Collection

    Public Sub Add(ByRef var As VarItem)

        col_lc.Add(var)

    End Sub

    ''' <summary>
    ''' Positions start at 1, as in any VB Collection; Add stores no key, so a string index throws.
    ''' </summary>
    Public Function Item(ByVal Index As Object) As VarItem

        Item = CType(col_lc.Item(Index), VarItem)

    End Function

    ''' <summary>
    ''' Items come back as Object, so loops must cast each one to VarItem.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return col_lc.GetEnumerator
    End Function

End Class


Class VarItem

    Public szName As String
    Public szValue As String

    Public Sub New()
        szName = ""
        szValue = ""
    End Sub

    Public Sub New(ByVal name As String, ByVal value As String)
        szName = name
        szValue = value
    End Sub

End Class
