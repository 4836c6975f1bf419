''' <summary>
''' Combo box entry: the text shown (bind DisplayMember to "visibleData") and the value behind it.
''' </summary>
Public Class ComboBoxItemData
    Private _itemData As Object
    Private _visibleData As String

    Public Property itemData() As Object
        Get
            Return _itemData
        End Get
        Set(ByVal value As Object)
            _itemData = value
        End Set
    End Property

    Public Property visibleData() As String
        Get
            Return _visibleData
        End Get
        Set(ByVal value As String)
            _visibleData = value
        End Set
    End Property
End Class
