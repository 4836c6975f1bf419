' Wraps the XML node handed to handlers when an XML bag collection is saved, and exposes the
' document that owns that node.
Imports System.Xml

Public Class SavingXmlBagCollectionEventArgs
    Inherits EventArgs

    Private _rootNode As XmlNode

    '--------------------------------------------------------------------------------------------------------
    Friend Sub New(ByVal rootNode As XmlNode)
        _rootNode = rootNode
    End Sub

    Public ReadOnly Property RootNode() As XmlNode
        Get
            Return _rootNode
        End Get
    End Property

    Public ReadOnly Property Document() As XmlDocument
        Get
            ' OwnerDocument comes from the node, so a handler can create new nodes that belong to
            ' the same document.
            Return _rootNode.OwnerDocument
        End Get
    End Property
End Class
