#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports Statements "

Imports Solrato.LogManagement
Imports Solrato.ExceptionManagement

#End Region

''' <summary>
''' Application Management exception.
''' </summary>
Public Class ReportableApplicationManagementException
	Inherits SolratoException

#Region " Private Fields "

	Private _myType As ReportableApplicationManagementExceptionType

#End Region

#Region " Public Properties "

	''' <summary>
	''' Gets the ExceptionMessage of this exception. 
	''' </summary>
	''' <value>The ExceptionMessage of this exception. </value>
	''' <exclude />
	Public ReadOnly Property ErrorMessage() As String
		Get
			Dim returnValue As String
			Dim key As String = GetString(_myType)
			Try
				' If the resource text has placeholders that the arguments cannot fill, or
				' malformed braces, String.Format throws. The raw text is then returned, so
				' reading ErrorMessage never fails on formatting.
				returnValue = String.Format(key, Arguments)
			Catch err As Exception
				returnValue = key
			End Try
			Return returnValue
		End Get
	End Property

#End Region

#Region " Constructors "

	''' <summary>
	''' Constructs a ReportableApplicationManagementException object that comprises an error message
	''' </summary>
	''' <param name="type"></param>
	Public Sub New(ByVal type As ReportableApplicationManagementExceptionType)
		' The base message is the enum member name, not localized text. The localized text
		' comes only from ErrorMessage.
		MyBase.New(type.ToString())
		_myType = type
	End Sub

	''' <summary>
	''' Constructs a new ReportableApplicationManagementException
	''' </summary>
	''' <param name="type">The error type</param>
	''' <param name="argument">Added information</param>
	Public Sub New(ByVal type As ReportableApplicationManagementExceptionType, ByVal argument As String)
		MyBase.New(type.ToString(), New String() {argument})
		_myType = type
	End Sub

	''' <summary>
	''' Constructs a new ReportableApplicationManagementException
	''' </summary>
	''' <param name="type">The error type</param>
	''' <param name="argument1">Added information</param>
	''' <param name="argument2">Added information</param>
	Public Sub New(ByVal type As ReportableApplicationManagementExceptionType, _
				   ByVal argument1 As String, ByVal argument2 As String)
		MyBase.New(type.ToString(), New String() {argument1, argument2})
		_myType = type
	End Sub

	Private Function GetString(ByVal exceptionType As ReportableApplicationManagementExceptionType) As String
		Dim resourceMgr As _
			System.Resources.ResourceManager = _
				New System.Resources.ResourceManager(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
		Dim logger As log4net.ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
		Dim key As String = exceptionType.ToString()
		Dim returnValue As String = resourceMgr.GetString(key)
		' A missing key is logged as fatal and shown as "#" plus the key, e.g.
		' "#InvalidOrUnsupportedChipName", so the gap is visible instead of blank.
		If returnValue Is Nothing Then
			Dim errorStr As String = "Missing resource id '" & key & "' in " & resourceMgr.BaseName
			logger.Fatal(errorStr)
			returnValue = "#" & key
		End If
		Return returnValue
	End Function

#End Region

End Class
