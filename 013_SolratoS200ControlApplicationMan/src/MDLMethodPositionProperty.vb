' Holds one named property value, either a number with its display text or plain text, and
' provides a comparer that sorts such properties by name or by value. Names and texts are trimmed
' when the object is built. Reading NumericValue on a text property throws, so callers check
' IsNumeric first.
Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement.Mdl
'---
' Just stores the information to be able to return a string for each property
'---
Public Class MDLMethodPositionProperty
  Private _name As String
  Private _isNumeric As Boolean
  Private _textValue As String
  Private _numericValue As Double

  Public ReadOnly Property Name() As String
    Get
      Return _name
    End Get
  End Property

  Public ReadOnly Property IsNumeric() As Boolean
    Get
      Return _isNumeric
    End Get
  End Property

  Public ReadOnly Property TextValue() As String
    Get
      Return _textValue
    End Get
  End Property

  Public ReadOnly Property NumericValue() As Double
    Get
      ' A text property stores no number, so this throws an MDLException rather than returning
      ' zero.
      If Not _isNumeric Then
        Throw New Mdl.MDLException(MDLExceptionType.CannotFetchNumericValueOfATextPositionProperty)
      End If
      Return _numericValue
    End Get
  End Property

  Public Sub New(ByVal name As String, ByVal number As Double)
    ' The display text comes from the number's default ToString, which follows the current
    ' culture; for example, 2.5 may become "2,5".
    Me.New(name, number, number.ToString)
  End Sub

  Public Sub New(ByVal name As String, ByVal number As Double, ByVal formattedNumber As String)
    ' name and formattedNumber must not be Nothing, because Trim is called on them directly.
    _name = name.Trim
    _isNumeric = True
    _numericValue = number
    _textValue = formattedNumber.Trim
  End Sub

  Public Sub New(ByVal name As String, ByVal textValue As String)
    _name = name.Trim
    _isNumeric = False
    ' A Nothing text is kept as Nothing, so TextValue can return Nothing for text properties.
    If textValue Is Nothing Then
      _textValue = Nothing
    Else
      _textValue = textValue.Trim
    End If
  End Sub

  Public Enum PropertySortBy
    Name
    Value
  End Enum

#Region " PropertyComparer Class "

  Public Class PropertyComparer
    Implements IComparer
    '--- fields

    Private _sortBy As PropertySortBy
    Private _sortOrder As SortOrder

    '--- constructor

    Public Sub New(ByVal sortBy As PropertySortBy, ByVal order As SortOrder)
      _sortBy = sortBy
      _sortOrder = order
    End Sub

    '--- method 

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
      ' Nothing sorts before any property in ascending order and after it in descending order, and
      ' two Nothings compare equal. These early returns skip the negation at the end.
      If x Is Nothing Then
        If y Is Nothing Then
          Return 0
        End If
        If _sortOrder = SortOrder.Descending Then
          Return 1
        End If
        Return -1
      End If
      If y Is Nothing Then
        If _sortOrder = SortOrder.Descending Then
          Return -1
        End If
        Return 1
      End If
      Dim p1 As MDLMethodPositionProperty = CType(x, MDLMethodPositionProperty)
      Dim p2 As MDLMethodPositionProperty = CType(y, MDLMethodPositionProperty)
      Dim result As Integer
      If _sortBy = PropertySortBy.Name Then
        ' Names are compared ignoring case, so "Volume" and "volume" are equal.
        result = String.Compare(p1.Name, p2.Name, True)
      Else
        ' value sort is requested...start with number first
        ' Note, this does not give use the desired behaviour but that is a complete 
        ' new issue to solve. For now, make sure we order the numbers right.
        If p1.IsNumeric Then
          ' When sorting by value, numbers come before text; for example, 5 against "abc" gives -1
          ' before the sort order is applied.
          If p2.IsNumeric Then
            result = p1.NumericValue.CompareTo(p2.NumericValue)
          Else
            result = -1
          End If
        Else
          If p2.IsNumeric Then
            result = 1
          Else
            result = String.Compare(p1.TextValue, p2.TextValue)
          End If
        End If
      End If
      If _sortOrder = SortOrder.Descending Then
        ' Negating reverses the order; for example, a result of 1 becomes -1 for descending.
        Return 0 - result
      End If
      Return result
    End Function
  End Class

#End Region

End Class
