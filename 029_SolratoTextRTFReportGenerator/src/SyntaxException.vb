' Declares an exception that only passes its message on to Exception.
Option Strict On
Option Explicit On 

Public Class SyntaxException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
