
' Typed reads by key, each returning the caller's default of the same type. Unlike the
' XmlBagCollection getters, no bag name is passed.
#Region "ISimpleBagReader Interface"

Public Interface ISimpleBagReader

#Region "Get from Bag Methods"

    Function GetBoolean(ByVal key As String, ByVal defaultValue As Boolean) As Boolean

    Function GetDouble(ByVal key As String, ByVal defaultValue As Double) As Double

    Function GetInteger(ByVal key As String, ByVal defaultValue As Integer) As Integer

    Function GetLong(ByVal key As String, ByVal defaultValue As Long) As Long

    Function GetString(ByVal key As String, ByVal defaultValue As String) As String

#End Region

End Interface

#End Region
