Imports System.Windows.Forms

#Region " DisplayMessageEventArgs Class "

''' <summary>
''' Class representing message event arguments to display a message to the user.
''' </summary>
''' <remarks>
''' </remarks>
Public Class DisplayMessageEventArgs

#Region " Member Variables "
	''' <summary>
	''' Message, buttons and icon are fixed at construction. The constructor is Friend, so only
	''' this assembly raises the request.
	''' </summary>
	Private _message As String
	Private _buttons As MessageBoxButtons
	Private _icon As MessageBoxIcon
	Private _returnValue As DialogResult
#End Region


#Region " Public Method Area "
	''' <summary>
	''' Constructor of the display message event arguments to display a message to the user.
	''' </summary>
	''' <param name="message">The message string to display.</param>
	''' <param name="buttons">The set of buttons to render with the message.</param>
	''' <param name="icon">The icon to render with the message.</param>
	Friend Sub New(ByVal message As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
		_message = message
		_buttons = buttons
		_icon = icon
	End Sub

	Public ReadOnly Property Message() As String
		Get
			Return _message
		End Get
	End Property

	Public ReadOnly Property Buttons() As MessageBoxButtons
		Get
			Return _buttons
		End Get
	End Property

	Public ReadOnly Property Icon() As MessageBoxIcon
		Get
			Return _icon
		End Get
	End Property

	''' <summary>
	''' The handler that shows the message writes the user's answer here. It stays
	''' DialogResult.None if no handler sets it.
	''' </summary>
	Public Property ReturnValue() As DialogResult
		Get
			Return _returnValue
		End Get
		Set(ByVal Value As DialogResult)
			_returnValue = Value
		End Set
	End Property
#End Region

End Class

#End Region
