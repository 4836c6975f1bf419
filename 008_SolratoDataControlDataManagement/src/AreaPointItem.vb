' Area point on a curve: its name, time, intercept, width, offset and owning curve are passed
' straight to the base class.
#Region "LIBRARIES"
Imports Solrato.XmlManagement
Imports Solrato.Data.DataManagementBase

#End Region

    ' <summary>represents a area point defined on a curve.</summary>
Public Class AreaPointItem : Inherits AreaPointItemBase


#Region "New"

    Public Sub New(ByVal name As String, ByVal time As Double, ByVal intercept As Double, ByVal xWidth As Double, ByVal offset As Double, ByVal curve As CurveItem)
        MyBase.New(name, time, intercept, xWidth, offset, curve)
    End Sub

#End Region


#Region "SaveStream"

    Public Function GetSaveStream() As String

        Return ""
    End Function

#End Region


#Region "Calculate AreaPoint"

    Friend Function CalculateAreaPoint() As Boolean
        MyBase.CalculateAreaPoint()

        ' Nothing converts to False for a Boolean, so this result is always False, whatever the
        ' base calculation did.
        Return Nothing
    End Function

#End Region


End Class
