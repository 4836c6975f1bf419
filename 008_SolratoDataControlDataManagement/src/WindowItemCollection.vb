' Typed view over WindowItemCollectionBase. Add, restricted to the assembly, accepts only
' WindowItem, and both indexers, by position or by window name, cast the base results back to
' WindowItem.
Imports Solrato.Data.DataManagementBase

Public Class WindowItemCollection
    Inherits WindowItemCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub


    Friend Overloads Sub Add(ByVal window As WindowItem)
        MyBase.Add(CType(window, WindowItemBase))
    End Sub


    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As WindowItem
        Get
            Return CType(MyBase.Item(index), WindowItem)
        End Get
    End Property


    Default Public Overloads ReadOnly Property Item(ByVal windowName As String) As WindowItem
        Get
            Return CType(MyBase.Item(windowName), WindowItem)
        End Get
    End Property

End Class
