''' <summary>
''' Tree of IBTreeNode items linked first-child/next-sibling. Top-level nodes are siblings of
''' RootNode and have depth 1.
''' </summary>
Public Class BTree
    Private _rootNode As IBTreeNode

    Public ReadOnly Property RootNode() As IBTreeNode
        Get
            Return _rootNode
        End Get
    End Property

    ''' <summary>
    ''' Number of levels; 0 for an empty tree.
    ''' </summary>
    Public ReadOnly Property Depth() As Integer
        Get
            Return LevelCount(_rootNode)
        End Get
    End Property

    ''' <summary>
    ''' Inserts node under parent (Nothing for the top level): right after sibling, or as the first
    ''' node of that level when sibling is Nothing.
    ''' </summary>
    Public Sub Insert(ByVal parent As IBTreeNode, ByVal sibling As IBTreeNode, ByVal node As IBTreeNode)
        node.Parent = parent
        If sibling Is Nothing Then
            If parent Is Nothing Then
                node.NextSibling = _rootNode
                _rootNode = node
            Else
                node.NextSibling = parent.Child
                parent.Child = node
            End If
            node.PrevSibling = Nothing
        Else
            node.NextSibling = sibling.NextSibling
            node.PrevSibling = sibling
            sibling.NextSibling = node
        End If
        If Not node.NextSibling Is Nothing Then
            node.NextSibling.PrevSibling = node
        End If
    End Sub

    Public Function NodeDepth(ByVal node As IBTreeNode) As Integer
        Dim level As Integer = 0
        While Not node Is Nothing
            level += 1
            node = node.Parent
        End While
        Return level
    End Function

    Private Shared Function LevelCount(ByVal node As IBTreeNode) As Integer
        Dim deepest As Integer = 0
        While Not node Is Nothing
            deepest = System.Math.Max(deepest, 1 + LevelCount(node.Child))
            node = node.NextSibling
        End While
        Return deepest
    End Function
End Class
