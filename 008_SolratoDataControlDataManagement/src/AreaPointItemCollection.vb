' Collection of area points built on the base collection, with a typed Add overload taking
' AreaPointItem.
#Region "LIBRARIES"
Imports Solrato.XmlManagement
Imports Solrato.Data.DataManagementBase

#End Region

    ' <summary>represents Area Point Collection.</summary>
Public Class AreaPointItemCollection : Inherits AreaPointItemCollectionBase


#Region "New"

    Public Sub New()
    End Sub

#End Region

#Region "Add"

    Public Overloads Sub Add(ByVal areaPoint As AreaPointItem)

    End Sub

#End Region

End Class
