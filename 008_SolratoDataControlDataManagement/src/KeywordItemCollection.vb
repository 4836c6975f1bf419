Imports Solrato.Data.DataManagementBase

''' <summary>
''' Class holding a collection of keyword items.
''' </summary>
''' <remarks>
''' </remarks>
Public Class KeywordItemCollection
    Inherits KeywordItemCollectionBase
    Implements ICloneable


    Public Sub New()
        MyBase.New()
    End Sub

#Region " Package Level Method Area "

    ''' <summary>
    ''' Adds a Keyword to the collection.
    ''' </summary>
    ''' <param name="keyword">The Keyword to add to the collection.</param>
    Friend Sub Add(ByVal keyword As KeywordItem)
        MyBase.Add(keyword)
    End Sub

#End Region

#Region " Public Method Area "

    ''' <summary>
    ''' Gets the Keyword item using the keyword as the index.
    ''' </summary>
    ''' <value>The keyword item being indexed.</value>
    Public Default Overloads ReadOnly Property Item(ByVal keywordKey As String) As KeywordItem
        Get
            ' This reads the base _keywords store directly, while the SystemKeywords overload
            ' goes through the base Item. The cast fails with InvalidCastException if the
            ' stored item is not a KeywordItem.
            Return CType(MyBase._keywords.Item(keywordKey), KeywordItem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the system keyword item using the keyword as the index.
    ''' </summary>
    ''' <value>The keyword item being indexed.</value>
    Public Default Overloads ReadOnly Property Item(ByVal keyword As SystemKeywords) As KeywordItem
        Get
            ' The enum member name is the key, so a system keyword must be stored under
            ' exactly that name.
            Return CType(MyBase.Item(keyword.ToString()), KeywordItem)
        End Get
    End Property

#End Region

#Region " Friend Method Area "

    ''' <summary>
    ''' Removes the specified keyword item.
    ''' </summary>
    ''' <param name="key">The keyword to remove.</param>
    Friend Overloads Sub Remove(ByVal key As String)
        ' This removes the item from the base store by key. The SystemKeywords overload below
        ' passes the enum member name as the key.
        MyBase._keywords.Remove(key)
    End Sub

    Friend Overloads Sub Remove(ByVal keyword As SystemKeywords)
        Me.Remove(keyword.ToString())
    End Sub

#End Region

#Region " ICloneable Method Area "

    ''' <summary>
    ''' Clones this instance. Copy of the object.
    ''' </summary>
    ''' <returns>Copy of the object.</returns>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Each keyword is cloned, so the copy can be edited without changing this collection.
        ' The cloned keywords still share their CurveItem with the originals. Any item that is
        ' not a KeywordItem makes the loop throw InvalidCastException.
        Dim keywordsCopy As New KeywordItemCollection()
        For Each keywordItem As KeywordItem In Me
            keywordsCopy.Add(CType(keywordItem.Clone, KeywordItem))
        Next
        Return keywordsCopy
    End Function

#End Region

End Class
