' Exception with a message, an inner exception and a fatal flag; Utils raises it with the flag set
' when the configuration can't be loaded.
Imports System
Imports System.Security.Permissions
<Serializable()> Public Class ProblemReportException
    Inherits Exception

    Private _isFatal As Boolean

    Public Sub New(ByVal message As String, ByVal isFatal As Boolean, ByVal sourceException As Exception)
        MyBase.New(message, sourceException)
        _isFatal = isFatal
    End Sub

    Public ReadOnly Property IsFatal() As Boolean
        Get
            Return _isFatal
        End Get
    End Property
End Class
