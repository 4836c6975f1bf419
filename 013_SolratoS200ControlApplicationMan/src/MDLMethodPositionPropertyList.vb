Imports Solrato.S200.Control.ApplicationManagement.Mdl
'---
' Stores the information for a list of positions. There can be an arbitrary number
' of rows, each position property consists of the property name and value
'---
Public Class MDLMethodPositionPropertyList : Implements IEnumerable

    Private _key As String = Nothing
    ''' <summary>
    ''' Names are compared case-insensitively with the current culture, so names differing only
    ''' in case are duplicates and Add throws.
    ''' </summary>
    Private _hashtable As Hashtable = New Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default)
    Private _orderedProperties As ArrayList = New ArrayList

    Public ReadOnly Property Count() As Integer
        Get
            Return _hashtable.Count
        End Get
    End Property

    '---
    ' accessors
    '---
    Default Public ReadOnly Property Item(ByVal index As Integer) As MDLMethodPositionProperty
        Get
            ' The index follows insertion order, not sort order.
            Return CType(_orderedProperties(index), MDLMethodPositionProperty)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As MDLMethodPositionProperty
        Get
            ' An unknown name returns Nothing.
            Return CType(_hashtable(key), MDLMethodPositionProperty)
        End Get
    End Property

    '---
    ' Used for creating the key must be sorted
    '---
    Public ReadOnly Property Key() As String
        Get
            ' The key is cached until the next Add, which clears it.
            If _key Is Nothing Then

                ' sort the ordered properties
                Dim propertiesToBePrinted As ArrayList
                If _orderedProperties.Count > 1 Then
                    ' A clone is sorted so that insertion order survives for indexing and
                    ' enumeration. A list of zero or one property needs no sorting.
                    propertiesToBePrinted = CType(_orderedProperties.Clone, ArrayList)
                    propertiesToBePrinted.Sort(New MDLMethodPositionProperty.PropertyComparer(MDLMethodPositionProperty.PropertySortBy.Name, System.Windows.Forms.SortOrder.Ascending))
                Else
                    propertiesToBePrinted = _orderedProperties
                End If

                ' fetch the values in the same order
                Dim builder As New System.Text.StringBuilder
                For Each positionProperty As MDLMethodPositionProperty In propertiesToBePrinted
                    builder.Append(positionProperty.Name)
                    builder.Append("=")
                    If positionProperty.IsNumeric Then
                        ' The invariant format keeps the key independent of culture and
                        ' ignores the formatted text. Example: Volume 1.5 and Tube "A" give
                        ' "Tube=A\rVolume=1.5\r". An empty list gives an empty key.
                        builder.Append(positionProperty.NumericValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
                    Else
                        builder.Append(positionProperty.TextValue)
                    End If
                    builder.Append(ControlChars.Cr)
                Next
                _key = builder.ToString
            End If
            Return _key
        End Get
    End Property

    '---
    ' Add the position property to the list.
    '---
    Public Sub Add(ByVal positionProperty As MDLMethodPositionProperty) 'Requires properties are never null

        ' make sure the lazy key is recreated when it is needed again
        _key = Nothing

        ' store the property
        _hashtable.Add(positionProperty.Name, positionProperty)
        ' The hashtable is filled first, so a duplicate name throws before the ordered list
        ' changes and both stay in step.
        _orderedProperties.Add(positionProperty)
    End Sub

    Public Sub Add(ByVal name As String, ByVal numericValue As Double, ByVal formattedNumber As String)
        Me.Add(New MDLMethodPositionProperty(name, numericValue, formattedNumber))
    End Sub

    Public Sub Add(ByVal name As String, ByVal textValue As String)
        Me.Add(New MDLMethodPositionProperty(name, textValue))
    End Sub

    '---
    ' Check if a given property is set
    '---
    Public Function Contains(ByVal propertyName As String) As Boolean
        Return _hashtable.ContainsKey(propertyName)
    End Function

    '---
    ' Clone position positions
    '---
    Public Function Clone() As MDLMethodPositionPropertyList
        ' This is a shallow copy that shares the property objects and takes over the cached
        ' key.
        Return New MDLMethodPositionPropertyList With {._hashtable = CType(_hashtable.Clone, Hashtable), ._orderedProperties = CType(_orderedProperties.Clone, ArrayList), ._key = _key}
    End Function

    '---
    ' accessor for a single property
    '---
    Public Function GetProperty(ByVal name As String, ByVal defaultValue As String) As String
        If _hashtable.ContainsKey(name) Then
            ' A numeric property returns its formatted text here. A text property stored as
            ' Nothing returns Nothing, not the default.
            Return (CType(_hashtable(name), MDLMethodPositionProperty)).TextValue
        End If
        Return defaultValue
    End Function

    '---
    ' enumerator
    '---
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _orderedProperties.GetEnumerator
    End Function

End Class
