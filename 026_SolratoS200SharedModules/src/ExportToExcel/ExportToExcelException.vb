' Exception for export failures, identified by an ExportToExcelExceptionType value. Each
' constructor passes the enum's name to SolratoException, together with any message arguments and
' inner exception, and Type turns the base class's type string back into the enum.
Imports BE = Solrato.S200.SharedModules.ExportToExcel
Imports Solrato.ExceptionManagement
Imports Solrato.AssertionManagement

Namespace ExportToExcel
Public Class ExportToExcelException : Inherits SolratoException

    Public Sub New(ByVal type As ExportToExcelExceptionType)
        MyBase.New(type.ToString)
    End Sub
    Public Sub New(ByVal type As ExportToExcelExceptionType, _
                      ByVal exception As System.Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As ExportToExcelExceptionType, _
               ByVal arguments() As String)
        MyBase.New(type.ToString, arguments)
    End Sub
    Public Sub New(ByVal type As ExportToExcelExceptionType, _
                      ByVal arguments() As String, _
                      ByVal exception As System.Exception)
        MyBase.New(type.ToString, arguments, exception)
    End Sub

    Public ReadOnly Property Type() As ExportToExcelExceptionType
        Get
            ' Parsing ignores case. Enum.Parse throws ArgumentException if the base string is not
            ' a member name.
            Return CType( _
                [Enum].Parse(GetType(ExportToExcelExceptionType), _
                    MyBase.Type, _
                    True), ExportToExcelExceptionType)
        End Get
    End Property

End Class
End Namespace
