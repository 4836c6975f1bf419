''' <summary>
''' Holds a named list of row numbers and can copy itself.
''' </summary>
Public Class RowSelection
    Implements ICloneable

    Private _userDefinedRowSelection As New List(Of Integer)
    Private _userDefinedSelectionName As String = ""

    Public Property Name() As String
        Get
            Return _userDefinedSelectionName
        End Get
        Set(ByVal value As String)
            _userDefinedSelectionName = value
        End Set
    End Property

    Public Property Selection() As List(Of Integer)
        Get
            Return _userDefinedRowSelection
        End Get
        Set(ByVal value As List(Of Integer))
            ' Stores the list it is given, so later changes the caller makes to that list show up
            ' here.
            _userDefinedRowSelection = value
        End Set
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim newRowSelection As New RowSelection
        newRowSelection.Name = Name
        Dim newRowList As New List(Of Integer)
        ' A new list is built so the clone's rows can change without affecting the original.
        newRowList.AddRange(Selection)
        newRowSelection.Selection = newRowList

        Return newRowSelection
    End Function
End Class
