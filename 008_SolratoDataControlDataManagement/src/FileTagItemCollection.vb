Imports Solrato.Data.DataManagementBase

''' <summary>
''' Class holding a collection of file tag items.
''' </summary>
Public Class FileTagItemCollection
    Inherits FileTagItemCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Adds a file tag to the collection.
    ''' </summary>
    ''' <param name="fileTag">The file tag to add to the collection.</param>
    Public Overloads Sub Add(ByVal fileTag As FileTagItem)
        ' This typed overload means only FileTagItem values are added through this class.
        MyBase.Add(fileTag)
    End Sub

    ''' <summary>
    ''' Gets the file tag item at the index.
    ''' </summary>
    ''' <value>The file tag item being indexed.</value>
    Public Default Overloads ReadOnly Property Item(ByVal index As Integer) As FileTagItem
        Get
            ' CType fails with InvalidCastException if the base holds an item of another type.
            Return CType(MyBase.Item(index), FileTagItem)
        End Get
    End Property

End Class
