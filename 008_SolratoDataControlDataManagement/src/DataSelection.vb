Imports System
Imports System.Collections.Specialized

#Region " DataSelection Class "

''' <summary>
''' DataSelection class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class DataSelection

	''' <summary>
	''' An empty collection in this class means no restriction, so the matching All...Selected
	''' property returns True and every item of that kind is selected. Adding the first name
	''' narrows the selection to just the names added.
	''' </summary>
	Private _cycles As New StringCollection()
	''' <summary>
	''' The ...Types fields are bit masks. Zero means all types are selected, as
	''' AllCycleTypesSelected shows.
	''' </summary>
	Private _cycleTypes As Integer
	Private _windows As New StringCollection()
	Private _windowTypes As Integer
	Private _curves As New StringCollection()
	Private _curveReferenceSubtractionTypes As Integer
	Private _injections As New StringCollection()
       Private _injectionTypes As Integer
       ''' <summary>
       ''' Cycle event ids are kept as boxed Integers. ArrayList.Contains compares them by value,
       ''' so adding the same id twice keeps one entry.
       ''' </summary>
       Private _cycleEvents As New ArrayList()
	Private _reportPoints As New StringCollection()
	Private _keywords As New StringCollection()
	Private _keywordTypes As Integer

	''' <summary>
	''' Constructor of the base data selection class.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Constructor with one cycle as base data selection.
	''' </summary>
	''' <param name="cycleName">The name of the cycle to select data from.</param>
	Public Sub New(ByVal cycleName As String)
		MyBase.New()
		Me.AddCycle(cycleName)

	End Sub

	''' <summary>
	''' Constructor with relevant information for reference subtraction curve types.
	''' </summary>
	''' <param name="cycleName">The name of the cycle to calculate the reference subtraction for.</param>
	''' <param name="curveName">The name of the curve to calculate the reference subtraction for.</param>
	Public Sub New(ByVal cycleName As String, ByVal curveName As String)
		' A String second argument selects a curve, while an Integer selects a window. The
		' argument type at the call site decides which one is meant.
		MyBase.New()
		Me.AddCycle(cycleName)
		Me.AddCurve(curveName)
	End Sub

	''' <summary>
	''' Constructor with a cycle and a window as base data selection.
	''' </summary>
	''' <param name="cycleName">The name of the cycle to take the window data from.</param>
	''' <param name="windowIndex">An index that indicates which window to take the data from.</param>
	Public Sub New(ByVal cycleName As String, ByVal windowIndex As Integer)
		MyBase.New()
		Me.AddCycle(cycleName)
		' The index is stored as its decimal text, so 2 becomes "2". Window lookups therefore
		' compare strings.
		Me.AddWindow(windowIndex.ToString)

	End Sub

	''' <summary>
	''' Constructor with a cycle, a window and a curve as base data selection.
	''' </summary>
	''' <param name="cycleName">The name of the cycle to take the window data from.</param>
	''' <param name="windowIndex">An index that indicates which window to take the data from.</param>
	''' <param name="curveName">The name of the curve to take the window data from.</param>
	Public Sub New(ByVal cycleName As String, ByVal windowIndex As Integer, ByVal curveName As String)
		MyBase.New()
		Me.AddCycle(cycleName)
		Me.AddWindow(windowIndex.ToString)
		Me.AddCurve(curveName)
	End Sub

	''' <summary>
	''' Constructor with a cycle, a curve and a report point as base data selection.
	''' </summary>
	''' <param name="cycleName">Name of the cycle</param>
	''' <param name="curveName">Name of the curve</param>
	''' <param name="reportPointName">Name of the report point</param>
	Public Sub New(ByVal cycleName As String, ByVal curveName As String, ByVal reportPointName As String)
		' Three strings mean cycle, curve and report point. With an Integer in the middle, the
		' window constructor takes that argument as a window index instead.
		MyBase.New()
		Me.AddCycle(cycleName)
		Me.AddCurve(curveName)
		Me.AddReportPoint(reportPointName)
	End Sub

	''' <summary>
	''' Constructor with a cycle and a reference subtraction type as base data selection.
	''' </summary>
	''' <param name="cycleName">Name of the cycle</param>
	''' <param name="referenceSubtractionType">Type of curve calculation</param>
	Public Sub New(ByVal cycleName As String, ByVal referenceSubtractionType As CurveReferenceSubtractionType)
		MyBase.New()
		Me.AddCycle(cycleName)
		Me.AddCurveReferenceSubtractionType(referenceSubtractionType)
	End Sub

	''' <summary>
	''' Adds a new cycle to the selected data.
	''' </summary>
	''' <param name="cycleName">The name of the cycle to add to the selection.</param>
	Public Sub AddCycle(ByVal cycleName As String)
		' StringCollection.Contains is case-sensitive, so names that differ only in case are
		' both kept. A repeated name is ignored. Nothing can be added once, and the selection
		' is then no longer empty.
		If Not _cycles.Contains(cycleName) Then
			_cycles.Add(cycleName)
		End If

	End Sub

	''' <summary>
	''' Adds a collection of cycles to the data selection.
	''' </summary>
	''' <param name="cycleNames">A collection of cycle names to add to the current selection.</param>
	Public Sub AddCycle(ByVal cycleNames As StringCollection)
		' A Nothing collection throws NullReferenceException here. Each name goes through the
		' single-name overload, so duplicates are skipped.
		For Each item As String In cycleNames
			Me.AddCycle(item)
		Next
	End Sub

	''' <summary>
	''' Adds a new window to the selection.
	''' </summary>
	''' <param name="windowName">The name of the window item.</param>
	Public Sub AddWindow(ByVal windowName As String)
		If Not _windows.Contains(windowName) Then
			_windows.Add(windowName)
		End If
	End Sub

	''' <summary>
	''' This uses the same duplicate rule as the single-name overload.
	''' </summary>
	Public Sub AddWindow(ByVal windowNames As StringCollection)
		For Each item As String In windowNames
			Me.AddWindow(item)
		Next
	End Sub

	''' <summary>
	''' Adds a base curve type to the data selection.
	''' </summary>
	''' <param name="curveName">The name of the curve item to add to the selection.</param>
	Public Sub AddCurve(ByVal curveName As String)
		If Not _curves.Contains(curveName) Then
			_curves.Add(curveName)
		End If
	End Sub

	''' <summary>
	''' Adds a base curve type to the data selection.
	''' </summary>
	''' <param name="curveNames">The name of the curve item to add to the selection.</param>
	Public Sub AddCurve(ByVal curveNames As StringCollection)
		For Each item As String In curveNames
			Me.AddCurve(item)
		Next
	End Sub

	''' <summary>
	''' Adds the reference subtraction type.
	''' </summary>
	''' <param name="curveType">Type of curve.</param>
	Public Sub AddCurveReferenceSubtractionType(ByVal curveType As CurveReferenceSubtractionType)
		' Types accumulate with Or and are never cleared here, so adding a type twice changes
		' nothing. For example, a mask of 1 plus a type of 2 gives 3.
		_curveReferenceSubtractionTypes = _curveReferenceSubtractionTypes Or curveType
	End Sub

	''' <summary>
	''' Adds a ReportPoint to the selection.
	''' </summary>
	''' <param name="reportPointName">The new report point to add to the selection.</param>
	Public Sub AddReportPoint(ByVal reportPointName As String)
		If Not _reportPoints.Contains(reportPointName) Then
			_reportPoints.Add(reportPointName)
		End If
	End Sub

	''' <summary>
	''' Adds a sensogram to the selection.
	''' </summary>
	''' <param name="injectionName">Sensogram injection name.</param>
	Public Sub AddInjection(ByVal injectionName As String)
           If Not _injections.Contains(injectionName) Then
               _injections.Add(injectionName)
           End If
       End Sub

	''' <summary>
	''' Adds a Keyword to the selection.
	''' </summary>
	''' <param name="keywordName">The new keyword to add to the selection.</param>
	Public Sub AddKeyword(ByVal keywordName As String)
           If Not _keywords.Contains(keywordName) Then
               _keywords.Add(keywordName)
           End If
       End Sub

       ''' <summary>
       ''' Adds a cycle event.
       ''' </summary>
       ''' <param name="eventId">The event id of the cycle event.</param>
       Public Sub AddCycleEvent(ByVal eventId As Integer)
		If Not _cycleEvents.Contains(eventId) Then
			_cycleEvents.Add(eventId)

		End If
       End Sub

	''' <summary>
	''' Returns true if all positions are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllCyclesSelected() As Boolean
		Get
			' This stays True while no cycle name has been added. A selection built with the
			' parameterless constructor therefore selects every cycle.
			Return _cycles.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all windows are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllWindowsSelected() As Boolean
		Get
			Return _windows.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all curves are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllCurvesSelected() As Boolean
		Get
			Return _curves.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all report points are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllReportPointsSelected() As Boolean
		Get
			Return _reportPoints.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all injections are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllInjectionsSelected() As Boolean
		Get
			Return _injections.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all cycle types are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllCycleTypesSelected() As Boolean
		Get
			' This compares the mask, not a collection. A mask with no flags set means all
			' cycle types.
			Return _cycleTypes = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all keywords are selected for all cycles.
	''' </summary>
	Public ReadOnly Property AllKeywordSelected() As Boolean
		Get
			Return _keywords.Count() = 0
		End Get
	End Property

	''' <summary>
	''' Returns true if all cycle events are selected.
	''' </summary>
	Public ReadOnly Property AllCycleEventsSelected() As Boolean
		Get
			Return _cycleEvents.Count = 0
		End Get
	End Property

	''' <summary>
	''' Returns the list of cycle names that should be selected.
	''' </summary>
	Friend ReadOnly Property CycleNames() As StringCollection
		Get
			' This returns the live collection, not a copy. Changes made by the caller alter
			' this selection and bypass the duplicate check in AddCycle.
			Return _cycles
		End Get
	End Property

	''' <summary>
	''' Returns the cycle types that should be selected.
	''' </summary>
	Friend ReadOnly Property CycleTypes() As Integer
		Get
			Return _cycleTypes
		End Get
	End Property

	''' <summary>
	''' Returns the list of window names that should be selected.
	''' </summary>
	Friend ReadOnly Property WindowNames() As System.Collections.Specialized.StringCollection
		Get
			Return _windows
		End Get
	End Property

	''' <summary>
	''' Returns the list of window types that should be selected.
	''' </summary>
	Friend ReadOnly Property WindowTypes() As Integer
		Get
			Return _windowTypes
		End Get
	End Property

	''' <summary>
	''' Returns the list of curve names that should be selected.
	''' </summary>
	Friend ReadOnly Property CurveNames() As StringCollection
		Get
			Return _curves
		End Get
	End Property

	''' <summary>
	''' Returns the list of curve reference subtraction types that should be selected.
	''' </summary>
	Friend ReadOnly Property CurveTypes() As Integer
		Get
			Return _curveReferenceSubtractionTypes
		End Get
	End Property

	''' <summary>
	''' Returns the list of report point names that should be selected.
	''' </summary>
	Friend ReadOnly Property ReportPointNames() As StringCollection
		Get
			Return _reportPoints
		End Get
	End Property

	''' <summary>
	''' Returns the list of injection names that should be selected.
	''' </summary>
	Friend ReadOnly Property InjectionNames() As StringCollection
		Get
			Return _injections
		End Get
	End Property

	''' <summary>
	''' Returns the injection types that should be selected.
	''' </summary>
	Friend ReadOnly Property InjectionTypes() As Integer
		Get
			Return _injectionTypes
		End Get
	End Property

	''' <summary>
	''' Returns the list of keyword names that should be selected.
	''' </summary>
	Friend ReadOnly Property KeywordNames() As StringCollection
		Get
			Return _keywords
		End Get
	End Property

	''' <summary>
	''' Returns the list of keyword types that should be selected.
	''' </summary>
	Friend ReadOnly Property KeywordTypes() As Integer
		Get
			Return _keywordTypes
		End Get
	End Property

	''' <summary>
	''' Returns the list of cycle events that should be selected.
	''' </summary>
	Friend ReadOnly Property CycleEvents() As ArrayList
		Get
			Return _cycleEvents
		End Get
	End Property

End Class

#End Region
