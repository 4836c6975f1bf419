Imports Solrato.Data.DataManagementBase
''' <summary>
''' ReportPointItemCollection class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class ReportPointItemCollection
    Inherits ReportPointItemCollectionBase
    Implements ICloneable

#Region " Friend Method Area "

    ''' <summary>
    ''' Adds reportPoint to the collection.
    ''' </summary>
    ''' <param name="newReportPoint">The report point to add to the collection.</param>
    Friend Sub Add(ByVal newReportPoint As ReportPointItem)
        MyBase.Add(newReportPoint)
    End Sub
#End Region

#Region " Public Method Area "

    ''' <summary>
    ''' Gets the report point item using the name as the index.
    ''' </summary>
    ''' <value>The report point item being indexed.</value>
    Public Default ReadOnly Property Item(ByVal reportPointName As String) As ReportPointItem
        Get
            ' This looks up the point by name. CType fails with InvalidCastException if the
            ' stored item is not a ReportPointItem.
            Return CType(MyBase.Item(reportPointName), ReportPointItem)
        End Get
    End Property

#End Region

#Region " Internal Method Area "

    ''' <summary>
    ''' Removes a report point from the collection.
    ''' </summary>
    ''' <param name="reportPointName">Name of the report point to Remove.</param>
    Friend Shadows Sub Remove(ByVal reportPointName As String)
        MyBase.Remove(reportPointName)
    End Sub
#End Region

#Region " ICloneable Method Area "

    ''' <summary>
    ''' Clones this instance. Copy of the object.
    ''' </summary>
    ''' <returns>Copy of the object.</returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim reportPointsCopy As New ReportPointItemCollection()
        For Each reportPointItem As ReportPointItem In Me
            ' Each point is cloned, so the copy's points can be edited without changing these.
            ' They still refer to the same curves as the originals.
            reportPointsCopy.Add(CType(reportPointItem.Clone, ReportPointItem))
        Next
        Return reportPointsCopy
    End Function


#End Region

End Class
