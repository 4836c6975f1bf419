' Holds one custom command's id and text lines, fixed at construction, with a status that starts
' as pending and a file name that starts as Nothing; both of those are set afterwards by other
' code through their properties.
Option Explicit On

Public Class RunningCustomCommand

#Region "Members"
	Private _customCommandId As Integer
	Private _customCommandLines As String
	Private _status As customCommandStatus
	Private _customCommandFileName As String

	''' <summary>
	''' Nothing here enforces an order between these states, so status can be set to any of them at
	''' any time.
	''' </summary>
	Friend Enum customCommandStatus
		pending
		started
		ended
		waitForReportPoint
	End Enum

#End Region

#Region "Public and Friend Methods"

	''' <summary>
	''' Ctor for RunningCustomCommand 
	''' </summary>
	''' <param name="id"></param>
	''' <param name="commandLines"></param>
	Friend Sub New(ByVal id As Integer, ByVal commandLines As String)
		_customCommandId = id
		_customCommandLines = commandLines
		_status = customCommandStatus.pending
	End Sub

#End Region

#Region "Properties"

	Friend ReadOnly Property customCommandId() As Integer
		Get
			Return _customCommandId
		End Get
	End Property

	Friend ReadOnly Property customCommandLines() As String
		Get
			Return _customCommandLines
		End Get
	End Property

	Friend Property status() As customCommandStatus
		Get
			Return _status
		End Get
		Set(ByVal Value As customCommandStatus)
			_status = Value
		End Set
	End Property

	Friend Property customCommandFileName() As String
		Get
			Return _customCommandFileName
		End Get
		Set(ByVal Value As String)
			_customCommandFileName = Value
		End Set
	End Property

#End Region

End Class
