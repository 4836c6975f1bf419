' Holds one command's field values and finds them by name, ignoring case under the invariant
' culture. Callers add fields through FieldNames, which returns the inner collection itself, so
' those additions are seen by both lookups.
Imports System.Globalization

''' <summary>
''' Respons for one command in S200 and the correstponding fielddata
''' </summary>
Public Class Command
    ''' <summary>
    ''' Canonicel constructions
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(name As String)
        _name = name
    End Sub
    Public Property Name As String

    Private _fieldValues As New ObjectModel.Collection(Of FieldValue)

    Public ReadOnly Property FieldNames As ObjectModel.Collection(Of FieldValue)
        Get
            Return _fieldValues
        End Get
    End Property

    Public Function ContainsFieldValueName(name As String) As Boolean
        For Each value In _fieldValues
            If (String.Compare(value.Name, name, True, CultureInfo.InvariantCulture) = 0) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' A linear scan returns the first match, so a later entry with a duplicate name is never
    ''' returned; Nothing comes back when no name matches.
    ''' </summary>
    Public Function GetFieldValue(name As String) As FieldValue
        For Each value In _fieldValues
            If (String.Compare(value.Name, name, True, CultureInfo.InvariantCulture) = 0) Then
                Return value
            End If
        Next
        Return Nothing
    End Function
End Class
