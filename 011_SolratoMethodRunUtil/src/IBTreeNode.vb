''' <summary>
''' Node contract: a string key and an object value, linked to sibling, child and parent nodes.
''' </summary>
Public Interface IBTreeNode
    Property PrevSibling() As IBTreeNode
    Property NextSibling() As IBTreeNode
    Property Child() As IBTreeNode
    Property Parent() As IBTreeNode
    Property Key() As String
    Property Value() As Object
    Sub Dispose()
End Interface
