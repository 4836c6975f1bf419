''' <summary>
''' Plain first-child/next-sibling node holding a key and a value.
''' </summary>
Public Class BTreeNode
    Implements IBTreeNode

    ''' <summary>
    ''' The node does no linking itself. BTree.Insert sets Parent and both sibling links, and keeps
    ''' PrevSibling and NextSibling of neighbours pointing at each other.
    ''' </summary>
    Private _prevSibling As IBTreeNode
    Private _nextSibling As IBTreeNode
    Private _child As IBTreeNode
    Private _parent As IBTreeNode
    Private _key As String
    Private _value As Object

    Public Property PrevSibling() As IBTreeNode Implements IBTreeNode.PrevSibling
        Get
            Return _prevSibling
        End Get
        Set(ByVal value As IBTreeNode)
            _prevSibling = value
        End Set
    End Property

    Public Property NextSibling() As IBTreeNode Implements IBTreeNode.NextSibling
        Get
            Return _nextSibling
        End Get
        Set(ByVal value As IBTreeNode)
            _nextSibling = value
        End Set
    End Property

    ''' <summary>
    ''' Holds only the first child; the other children are reached through that child's NextSibling
    ''' chain.
    ''' </summary>
    Public Property Child() As IBTreeNode Implements IBTreeNode.Child
        Get
            Return _child
        End Get
        Set(ByVal value As IBTreeNode)
            _child = value
        End Set
    End Property

    Public Property Parent() As IBTreeNode Implements IBTreeNode.Parent
        Get
            Return _parent
        End Get
        Set(ByVal value As IBTreeNode)
            _parent = value
        End Set
    End Property

    Public Property Key() As String Implements IBTreeNode.Key
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Public Property Value() As Object Implements IBTreeNode.Value
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = value
        End Set
    End Property

    ''' <summary>
    ''' Clears this node's own links and value but leaves Key. It does not touch neighbours or
    ''' children, so nodes that link to this one still do.
    ''' </summary>
    Public Sub Dispose() Implements IBTreeNode.Dispose
        _prevSibling = Nothing
        _nextSibling = Nothing
        _child = Nothing
        _parent = Nothing
        _value = Nothing
    End Sub
End Class
