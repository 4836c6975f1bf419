Imports System.ComponentModel
Public Class StatusProvider
	Public Event OnStatusMessage(ByVal text As String)
	Public Event OnShowProgress(ByVal value As Integer)
	Private _worker As BackgroundWorker
	Private _lastProgressValue As Integer = 0
	''' <summary>
	''' Sum of the percent shares of all closed segments; a segment's share is added only when the
	''' next AddSubProgress call starts.
	''' </summary>
	Private _totalProgressOffset As Integer
	Private _subProgressPercentOfTotal As Integer
	Private _subProgressMaxValue As Integer
	Public Sub New()

	End Sub

	Public Sub New(ByVal worker As BackgroundWorker)
		_worker = worker
	End Sub

	''' <summary>
	''' Closes the current segment by adding its share to the offset and reporting that offset, then
	''' opens a new segment covering percentOfTotal points. For example, AddSubProgress(30) then
	''' AddSubProgress(50) reports 30.
	''' </summary>
	Public Sub AddSubProgress(ByVal percentOfTotal As Integer, Optional ByVal subProgressMax As Integer = 100)
		_totalProgressOffset += _subProgressPercentOfTotal
		_lastProgressValue = _totalProgressOffset
		If Not _worker Is Nothing Then
			_worker.ReportProgress(_totalProgressOffset)
		End If
		RaiseEvent OnShowProgress(_totalProgressOffset)
		Application.DoEvents()
		_subProgressPercentOfTotal = percentOfTotal
		_subProgressMaxValue = subProgressMax
	End Sub

	''' <summary>
	''' Say that the therefore e.g. 50% of the progress bar should indicate the current progress. The total progress is calculated from this information
	''' </summary>
	''' <param name="currentSubProgressValue"></param>
	''' <remarks></remarks>
	Public Sub ShowSubProgress(ByVal currentSubProgressValue As Integer)
		' Scales the value into the segment's share, capped at that share. With offset 30, max 200
		' and share 50, a value of 100 gives 55 and 400 gives 80. When the max is 0, as before any
		' AddSubProgress call, CInt throws OverflowException.
		Dim progressValue As Integer = _totalProgressOffset + Math.Min(CInt(currentSubProgressValue / _subProgressMaxValue * _subProgressPercentOfTotal), _subProgressPercentOfTotal)
		_lastProgressValue = progressValue
		If Not _worker Is Nothing Then
			_worker.ReportProgress(progressValue)
		End If
		RaiseEvent OnShowProgress(progressValue)
	End Sub

	''' <summary>
	''' Show status message
	''' </summary>
	''' <param name="text">Text to be shown</param>
	Public Sub ShowMessage(ByVal text As String)
		If Not _worker Is Nothing Then
			' Reuses the last percentage so a message never moves the bar, and passes the text as
			' UserState.
			_worker.ReportProgress(_lastProgressValue, text)
		End If
		RaiseEvent OnStatusMessage(text)
	End Sub

	''' <summary>
	''' Reaches event handlers only, not the worker, and leaves the segment state and last value
	''' unchanged.
	''' </summary>
	Public Sub ShowTotalProgress(ByVal percentValue As Integer)
		RaiseEvent OnShowProgress(percentValue)
	End Sub

	Public Property SubProgressMaxValue() As Integer
		Get
			Return _subProgressMaxValue
		End Get
		Set(ByVal Value As Integer)
			_subProgressMaxValue = Value
		End Set
	End Property
End Class
