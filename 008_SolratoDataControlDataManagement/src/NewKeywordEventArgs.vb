Imports System

#Region " NewKeywordEventArgs Class "

''' <summary>
''' NewKeywordEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class NewKeywordEventArgs
	Inherits EventArgs

	#Region " Private Variable Area "

	''' <summary>
	''' This is set once by the Friend constructor. Handlers receive the created keyword and
	''' cannot replace it.
	''' </summary>
	Private _keyword As KeywordItem

	#End Region

	#Region " Public Method Area "

	''' <summary>
	''' Returns the Control keyword.
	''' </summary>
	Public ReadOnly Property Keyword() As KeywordItem
		Get
			Return _keyword
		End Get
	End Property

	#End Region

	#Region " Package Level Method Area "

	''' <summary>
	''' Constructor of the keyword arguments when it was created.
	''' </summary>
	''' <param name="keyword">The keyword that was created.</param>
	Friend Sub New(ByVal keyword As KeywordItem)
		MyBase.New()
		_keyword = keyword
	End Sub
   #End Region

End Class

#End Region
