Option Strict On
Option Explicit On

''' <summary>
''' One key/value pair of the instrument's configuration, as Bioconf caches it.
''' </summary>
Public Class BioconfValue
    Private ReadOnly _key As String
    Private ReadOnly _value As String

    Public Sub New(ByVal key As String, ByVal value As String)
        _key = key
        _value = value
    End Sub

    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _value
    End Function
End Class
