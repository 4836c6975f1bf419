Imports System

#Region " NewCurveEventArgs Class "

''' <summary>
''' NewCurveEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewCurveEventArgs
	Inherits EventArgs

       #Region " Private Variable Area "

	''' <summary>
	''' The curve is set once by the Friend constructor and is read-only to handlers.
	''' </summary>
	Private _curve As CurveItem

	#End Region

	#Region " Package Level Method Area "

	''' <summary>
	''' Constructor of the Curve arguments when it was created.
	''' </summary>
	''' <param name="curve">The curve that was created.</param>
	Friend Sub New(ByVal curve As CurveItem)
		MyBase.New()
		_curve = curve
	End Sub

	#End Region

	#Region " Public Method Area "

	''' <summary>
	''' Returns the Control curve.
	''' </summary>
	Public ReadOnly Property Curve() As CurveItem
		Get
			Return _curve
		End Get
	End Property

	#End Region


End Class

#End Region
