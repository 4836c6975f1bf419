Imports System

#Region " NewAreaPointEventArgs Class "

''' <summary>
''' NewAreaPointEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewAreaPointEventArgs
	Inherits EventArgs

	#Region " Private Variable Area "

	''' <summary>
	''' This is set once by the Friend constructor. Handlers receive the created area point and
	''' cannot replace it.
	''' </summary>
	Private _areaPoint As AreaPointItem

	#End Region

	#Region " Public Method Area "

	''' <summary>
	''' Returns the area point.
	''' </summary>
	Public ReadOnly Property AreaPoint() As AreaPointItem
		Get
			Return _areaPoint
		End Get
	End Property

	#End Region

	#Region " Package Level Method Area "

	''' <summary>
	''' Constructor of the Area point arguments when it was created.
	''' </summary>
	''' <param name="areaPoint">The area point that was created.</param>
	Friend Sub New(ByVal areaPoint As AreaPointItem)
		MyBase.New()
		_areaPoint = areaPoint
	End Sub

	#End Region

End Class

#End Region
