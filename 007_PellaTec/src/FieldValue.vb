''' <summary>
'''  Respons for name and content for a field
''' </summary>
Public Class FieldValue
    ''' <summary>
    ''' Canonicel constuctor
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' ColumnIndex is not set here and stays 0 until assigned.
    ''' </summary>
    Public Sub New(name As String, group As String)
        _name = name
        _group = group
    End Sub
    Public Property Name As String
    Public Property ColumnIndex As Integer
    Public Property Group As String
End Class
