Imports Solrato.Data.DataManagementBase

''' <summary>
''' KeywordItem class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class KeywordItem
    Inherits KeywordItemBase
    Implements ICloneable

#Region " Package Level Method Area "

    ''' <summary>
    ''' KeywordItem constructor.
    ''' </summary>
    Friend Sub New(ByVal curve As CurveItem)
        MyBase.New(curve)
    End Sub

    ''' <summary>
    ''' KeywordItem constructor.
    ''' </summary>
    Friend Sub New(ByVal curve As CurveItem, ByVal key As String, ByVal value As String, ByVal isSystemKeyword As Boolean)
        MyBase.New(curve, key, value, isSystemKeyword)
    End Sub

    ''' <summary>
    ''' Updates the value of this keyword.
    ''' </summary>
    ''' <param name="newValue">The new value.</param>
    Friend Sub SetValue(ByVal newValue As String)
        MyBase.SetValue(newValue)
    End Sub

    ''' <summary>
    ''' Updates the system keyword flag of this keyword.
    ''' </summary>
    ''' <param name="isSystemKeyword">The new system keyword flag.</param>
    ''' <remarks>
    ''' Hides the base instance from derived classes outside Control (from other Framework assemblies).
    ''' </remarks>
    Friend Shadows Sub SetIsSystemKeyword(ByVal isSystemKeyword As Boolean)
        MyBase.SetIsSystemKeyword(isSystemKeyword)
    End Sub
#End Region

#Region " Public Method Area "

''' <summary>
''' Clones this instance. Copy of the object.
''' </summary>
''' <returns>Copy of the object.</returns>
Public Function Clone() As Object Implements ICloneable.Clone
' The copy refers to the same CurveItem as the original. Key, value and the system
' flag get their own fields, so changing the copy's value leaves the original
' unchanged.
Dim keywordCopy As KeywordItem
keywordCopy = New KeywordItem(Me._curve, _key, _value, _isSystemKeyword)
keywordCopy._curve = Me._curve
Return keywordCopy
End Function

#End Region

End Class
