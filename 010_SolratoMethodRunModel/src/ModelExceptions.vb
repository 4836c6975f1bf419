' Defines the exceptions thrown by the method-run model. ModelException derives from
' SolratoException, and every other class here derives from ModelException, so one Catch of
' ModelException handles all of them. Each class has four constructor shapes (none, message,
' message plus inner exception, message plus string arguments) and passes them to its base
' unchanged. MethodGenerationException, CollectionException and ImportException also take a
' category value as their first constructor argument. They store it and expose it through a
' read-only property, so handlers can branch on the category instead of reading the message text.
Imports Solrato.ExceptionManagement

''' <summary>
''' Root of the model's hierarchy; a Catch for it also catches the five derived types in this file.
''' </summary>
<Serializable()> Public Class _
	ModelException : Inherits SolratoException

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	''' <summary>
	''' The inner exception keeps the original cause attached, so callers that wrap a lower-level
	''' failure don't lose its stack trace.
	''' </summary>
	Public Sub New(ByVal message As String, _
			ByVal innerException As Exception)

		MyBase.New(message, innerException)
	End Sub

	''' <summary>
	''' Message and arguments are passed on to SolratoException as given.
	''' </summary>
	Public Sub New(ByVal message As String, _
			ByVal arguments() As String)

		MyBase.New(message, arguments)
	End Sub

End Class

<Serializable()> Public Class _
	BlocksException : Inherits ModelException

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, _
			ByVal innerException As Exception)

		MyBase.New(message, innerException)
	End Sub

	Public Sub New(ByVal message As String, _
			ByVal arguments() As String)

		MyBase.New(message, arguments)
	End Sub

End Class

<Serializable()> Public Class _
	MethodGenerationException : Inherits ModelException

	''' <summary>
	''' Set once by every constructor and never changed afterward, so the property always returns
	''' the category given at construction.
	''' </summary>
	Private _MethodGeneratedExceptionType As MethodGenerationExceptionType

	''' <summary>
	''' Every overload requires the category first, so this exception can never be created without
	''' one.
	''' </summary>
	Public Sub New(ByVal ExceptionType As MethodGenerationExceptionType)
		MyBase.New()
		_MethodGeneratedExceptionType = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As MethodGenerationExceptionType, ByVal message As String)
		MyBase.New(message)
		_MethodGeneratedExceptionType = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As MethodGenerationExceptionType, ByVal message As String, _
			ByVal innerException As Exception)
		MyBase.New(message, innerException)
		_MethodGeneratedExceptionType = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As MethodGenerationExceptionType, ByVal message As String, _
			ByVal arguments() As String)
		MyBase.New(message, arguments)
		_MethodGeneratedExceptionType = ExceptionType
	End Sub


	''' <summary>
	''' Handlers can switch on this value to tell generation failures apart without parsing the
	''' message.
	''' </summary>
	Public ReadOnly Property MethodGeneratedExceptionType() As MethodGenerationExceptionType
		Get
			Return Me._MethodGeneratedExceptionType
		End Get
	End Property

End Class ' MethodGenerationException


<Serializable()> Public Class _
	CollectionException : Inherits ModelException

	''' <summary>
	''' Holds a CollectionExceptionType even though the field and property names say "Status"; every
	''' constructor assigns it.
	''' </summary>
	Private _CollectionExceptionStatus As CollectionExceptionType

	Public Sub New(ByVal ExceptionType As CollectionExceptionType)
		MyBase.New()
		_CollectionExceptionStatus = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As CollectionExceptionType, ByVal message As String)
		MyBase.New(message)
		_CollectionExceptionStatus = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As CollectionExceptionType, ByVal message As String, _
			ByVal innerException As Exception)
		MyBase.New(message, innerException)
		_CollectionExceptionStatus = ExceptionType
	End Sub

	Public Sub New(ByVal ExceptionType As CollectionExceptionType, ByVal message As String, _
			ByVal arguments() As String)
		MyBase.New(message, arguments)
		_CollectionExceptionStatus = ExceptionType
	End Sub


	Public ReadOnly Property CollectionExceptionStatus() As CollectionExceptionType
		Get
			Return _CollectionExceptionStatus
		End Get
	End Property

End Class ' CollectionException


''' <summary>
''' Carries no extra data; it differs from ModelException only by type. Visual Basic tests Catch
''' clauses in order, so a Catch for this type must come before a Catch for ModelException to be
''' reached.
''' </summary>
<Serializable()> Public Class _
	CriticalModelException : Inherits ModelException

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, _
			ByVal innerException As Exception)

		MyBase.New(message, innerException)
	End Sub

	Public Sub New(ByVal message As String, _
			ByVal arguments() As String)

		MyBase.New(message, arguments)
	End Sub

End Class

   <Serializable()> Public Class ImportException
       Inherits ModelException

#Region "Declarations"
       ''' <summary>
       ''' Assigned in every constructor and read through the ImportExceptionType property.
       ''' </summary>
       Private _importExceptionType As ImportExceptionType

#End Region

#Region "Properties"

       Public ReadOnly Property ImportExceptionType() As ImportExceptionType
           Get
               Return Me._importExceptionType
           End Get
       End Property

#End Region

#Region "Constructors"

       ''' <summary>
       ''' Follows the same pattern as the other categorised exceptions: the category is stored
       ''' after the base constructor has set the message.
       ''' </summary>
       Public Sub New(ByVal exceptionType As ImportExceptionType)
           MyBase.New()
           Me._importExceptionType = exceptionType
       End Sub

       Public Sub New(ByVal exceptionType As ImportExceptionType, ByVal message As String)
           MyBase.New(message)
           Me._importExceptionType = exceptionType
       End Sub

       Public Sub New(ByVal exceptionType As ImportExceptionType, ByVal message As String, _
                      ByVal innerException As Exception)
           MyBase.New(message, innerException)
           Me._importExceptionType = exceptionType
       End Sub

       Public Sub New(ByVal exceptionType As ImportExceptionType, ByVal message As String, _
                      ByVal arguments() As String)
           MyBase.New(message, arguments)
           Me._importExceptionType = exceptionType
       End Sub

#End Region
   End Class
