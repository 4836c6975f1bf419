' Turns chart error conditions into exceptions derived from SolratoException. Each constructor
' passes the condition to the base as the name of a ChartExceptionType value, and the Type
' property parses that name back into the enum.
Option Explicit On 

Imports Solrato.ExceptionManagement


''' -----------------------------------------------------------------------------
''' Project	 : ChartException
''' Class	 : ChartException
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Defines exceptions for BChart.
''' </summary>
''' -----------------------------------------------------------------------------
<Serializable()> _
Public Class ChartException
	Inherits SolratoException

	Public Sub New(ByVal type As ChartExceptionType)
		MyBase.New(type.ToString())
	End Sub

	Public Sub New(ByVal errorCode As Int32)
		' Error codes returned by the chart library are cast to the enum before ToString. A code
		' with no named member becomes its digits as text.
		MyBase.New(CType(errorCode, ChartExceptionType).ToString())
    End Sub

    Public Sub New(ByVal exception As Exception)
        MyBase.New(exception)
    End Sub

    Public Sub New(ByVal type As ChartExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

	Public Sub New(ByVal type As ChartExceptionType, ByVal arguments() As String)
		MyBase.New(type.ToString(), arguments)
	End Sub

#Region " Properties "

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets the type of the exception.
	''' </summary>
	''' <value>The type of the exception.</value>
	''' -----------------------------------------------------------------------------
	Public Shadows ReadOnly Property Type() As ChartExceptionType
		Get
			' The parse ignores case. Digit strings also parse, so codes without a named member
			' still return their numeric value.
			Return CType(System.Enum.Parse(GetType(ChartExceptionType), MyBase.Type, True), ChartExceptionType)
		End Get
	End Property

#End Region
End Class
