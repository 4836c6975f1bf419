Imports System.Collections
Imports System.Collections.Specialized
Imports Solrato.Data.DataManagementBase
Imports Solrato.Collections

''' <summary>
''' Reporting on a control data result file
''' </summary>
''' <note>
''' <p>
''' Data is returned in the natural sort order of the collections, i.e.
''' alphabetically. If sort orders other than the natural order is needed,
''' copying collections to a sortable collection (optionally assembling a 
''' table) is the preferred option.
''' </p>
''' <p>
''' Use the DataSelection class to filter out specific data or select
''' multiple types of data. The Get* methods are used when access to
''' object instances is required, if only names (<see cref="StringCollection"/>
''' properties are available.
''' </p>
''' </note>
Public Class DataReader
    ''' <summary>
    ''' Members here never change the DataManager. The Get methods and name lists build a new
    ''' collection on each call. The collection properties return what DataManager returns.
    ''' </summary>
    Friend Sub New(ByVal data As DataManager)
        _data = data
    End Sub

#Region " AppDataStream properties "

    ''' <summary>
    ''' AppDataStreams currently available in the system
    ''' </summary>
    Public ReadOnly Property AppDataStreams() As AppDataStreamItemCollection
        Get
            Return _data.AppDataStreams
        End Get
    End Property

#End Region

#Region " Data collections "

    ''' <summary>
    ''' All cycles available in the result file
    ''' </summary>
    Public ReadOnly Property Cycles() As CycleItemCollection
        Get
            Return _data.Cycles
        End Get
    End Property

    ''' <summary>
    ''' All windows in the specified cycle
    ''' </summary>
    Default Public ReadOnly Property Windows(ByVal cycleName As String) As WindowItemCollection
        Get
            ' As the default property, reader(cycleName) is shorthand for
            ' reader.Windows(cycleName).
            Return _data.Cycles(cycleName).Windows
        End Get
    End Property

    ''' <summary>
    ''' All curves in specified window and cycle
    ''' </summary>
    Public ReadOnly Property Curves(ByVal cycleName As String, ByVal windowName As String) _
      As CurveItemCollection
        Get
            Return _data.Cycles(cycleName).Windows(windowName).Curves
        End Get
    End Property

    ''' <summary>
    ''' All report points in specified curve, window and cycle
    ''' </summary>
    Public ReadOnly Property ReportPoints(ByVal cycleName As String, _
        ByVal windowName As String, ByVal curveName As String) As ReportPointItemCollection
        Get
            ' Reuses the Curves property, so the cycle and window lookups are the same as there.
            Return Curves(cycleName, windowName)(curveName).ReportPoints
        End Get
    End Property

    ''' <summary>
    ''' All cycle events in the specified cycle
    ''' </summary>
    Public ReadOnly Property CycleEvents(ByVal cycleName As String) As CycleEventItemCollection
        Get
            Return _data.Cycles(cycleName).CycleEvents
        End Get
    End Property

#End Region

#Region " Other data properties "

    ''' <summary>
    ''' Information on file tags available in the system
    ''' </summary>
    Public ReadOnly Property FileTags() As FileTagItemCollection
        Get
            Return _data.FileTags
        End Get
    End Property

    ''' <summary>
    ''' General information about the result file
    ''' </summary>
    Public ReadOnly Property ResultFileInformation() As ResultFileInformation
        Get
            Return _data.ResultFileInformation
        End Get
    End Property

#End Region

#Region " Lists of object names "

    ''' <summary>
    ''' The names of all cycles in the result file
    ''' </summary>
    Public ReadOnly Property CycleNames() As StringCollection
        Get
            Dim names As New StringCollection
            Dim cycle As CycleItem

            For Each cycle In _data.Cycles
                names.Add(cycle.Name)
            Next

            Return names
        End Get
    End Property

    ''' <summary>
    ''' The names of all cycles matching criteria in <paramref name="selection"/>.
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected cycles</param>
    Public ReadOnly Property CycleNames(ByVal selection As DataSelection) As StringCollection
        Get
            Dim names As New StringCollection
            Dim cycle As CycleItem
            Dim cycles As ArrayList = GetCycles(selection)

            For Each cycle In cycles
                names.Add((cycle.Name))
            Next
            Return names
        End Get
    End Property

    ''' <summary>
    ''' All curve names used in any cycle
    ''' </summary>
    Public ReadOnly Property CurveNames() As StringCollection
        Get
            Dim names As New StringCollection
            Dim curveTable As New Hashtable
            Dim cycle As CycleItem
            Dim window As WindowItem
            Dim curve As CurveItem
            Dim dictionaryEntry As DictionaryEntry

            For Each cycle In _data.Cycles
                For Each window In cycle.Windows
                    For Each curve In window.Curves
                        ' Names are matched case-insensitively. The upper-cased name is the key
                        ' and the first spelling met is kept, so "Fc1" and "FC1" give one entry.
                        If Not curveTable.ContainsKey(curve.Name.ToUpper) Then
                            curveTable.Add(curve.Name.ToUpper, curve.Name)
                        End If
                    Next
                Next
            Next

            ' Hashtable enumeration order is unspecified, so the names come out in no defined
            ' order.
            For Each dictionaryEntry In curveTable
                names.Add(dictionaryEntry.Value.ToString)
            Next

            Return names
        End Get
    End Property

    ''' <summary>
    ''' The names of all curves matching criteria in <paramref name="selection"/>.
    ''' </summary>
    Public ReadOnly Property CurveNames(ByVal selection As DataSelection) As StringCollection
        Get
            Dim names As New StringCollection
            Dim curveTable As New Hashtable
            Dim curves As ArrayList = GetCurves(selection)
            Dim dictionaryEntry As DictionaryEntry
            Dim curve As CurveItem

            For Each curve In curves
                ' Same case-insensitive de-duplication as CurveNames(), applied only to curves
                ' that pass the selection.
                If Not curveTable.ContainsKey(curve.Name.ToUpper) Then
                    curveTable.Add(curve.Name.ToUpper, curve.Name)
                End If
            Next

            For Each dictionaryEntry In curveTable
                names.Add(dictionaryEntry.Value.ToString)
            Next

            Return names
        End Get
    End Property

    ''' <summary>
    ''' All report point names used in any curve
    ''' </summary>
    Public ReadOnly Property ReportPointNames() As StringCollection
        Get
            Dim names As New StringCollection
            Dim reportPointTable As New Hashtable
            Dim cycle As CycleItem
            Dim window As WindowItem
            Dim curve As CurveItem
            Dim reportPoint As ReportPointItem
            Dim dictionaryEntry As DictionaryEntry

            For Each cycle In _data.Cycles
                For Each window In cycle.Windows
                    For Each curve In window.Curves
                        For Each reportPoint In curve.ReportPoints
                            ' Same case-insensitive de-duplication, first spelling kept.
                            If Not reportPointTable.ContainsKey(reportPoint.Name.ToUpper) Then
                                reportPointTable.Add(reportPoint.Name.ToUpper, reportPoint.Name)
                            End If
                        Next
                    Next
                Next
            Next

            For Each dictionaryEntry In reportPointTable
                names.Add(dictionaryEntry.Value.ToString)
            Next

            Return names
        End Get
    End Property

    ''' <summary>
    ''' The names of all report points matching criteria in <paramref name="selection"/>.
    ''' </summary>
    Public ReadOnly Property ReportPointNames(ByVal selection As DataSelection) As StringCollection
        Get
            Dim names As New StringCollection
            Dim reportPointTable As New Hashtable
            Dim reportPoint As ReportPointItem
            Dim dictionaryEntry As DictionaryEntry
            Dim reportPoints As ArrayList = GetReportPoints(selection)

            For Each reportPoint In reportPoints
                If Not reportPointTable.ContainsKey(reportPoint.Name.ToUpper) Then
                    reportPointTable.Add(reportPoint.Name.ToUpper, reportPoint.Name)
                End If
            Next

            For Each dictionaryEntry In reportPointTable
                names.Add(dictionaryEntry.Value.ToString)
            Next

            Return names
        End Get
    End Property

    ''' <summary>
    ''' All keywords used in any window
    ''' </summary>
    Public ReadOnly Property KeywordNames() As StringCollection
        Get
            Dim names As New StringCollection
            Dim keywordTable As New Hashtable
            Dim cycle As CycleItem
            Dim window As WindowItem
            Dim curve As CurveItem
            Dim keyword As KeywordItem
            Dim dictionaryEntry As DictionaryEntry

            For Each cycle In _data.Cycles
                For Each window In cycle.Windows
                    For Each curve In window.Curves
                        ' Keywords are read from each curve rather than from the window, and are
                        ' de-duplicated by upper-cased key.
                        For Each keyword In curve.KeyWords
                            If Not keywordTable.ContainsKey(keyword.Key.ToUpper) Then
                                keywordTable.Add(keyword.Key.ToUpper, keyword.Key)
                            End If
                        Next
                    Next
                Next
            Next

            For Each dictionaryEntry In keywordTable
                names.Add(dictionaryEntry.Value.ToString)
            Next

            Return names
        End Get
    End Property
    ''' <summary>
    ''' All keywords used in any window matching criteria in <paramref name="selection"/>.
    ''' </summary>
    Public ReadOnly Property KeywordNames(ByVal selection As DataSelection) As StringCollection
        Get
            Dim names As New StringCollection
            ' This list uses an OrderedCollection rather than a Hashtable. The first spelling of
            ' each key is kept.
            Dim keywordTable As New OrderedCollection
            Dim keywords As ArrayList = GetKeywords(selection)
            Dim keyword As KeywordItem

            For Each keyword In keywords
                If Not keywordTable.ContainsKey(keyword.Key.ToUpper) Then
                    keywordTable.Add(keyword.Key.ToUpper, keyword.Key)
                End If
            Next

            For Each entry As Object In keywordTable.Values
                names.Add(entry.ToString)
            Next

            Return names
        End Get
    End Property

#End Region

#Region " Lists of objects "

    ''' <summary>
    ''' Lists all cycles matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected cycles</param>
    Public Function GetCycles(ByVal selection As DataSelection) As ArrayList
        Dim cycles As New ArrayList
        Dim cycle As CycleItem
        Dim cycleName As String

        ' AllCyclesSelected overrides any names in selection.CycleNames.
        If selection.AllCyclesSelected Then   ' All cycles
            For Each cycle In _data.Cycles
                cycles.Add(cycle)
            Next
        Else                                    ' Pick selected cycles
            ' Selected cycle names are looked up directly with no ContainsKey check, while the
            ' levels below skip names a parent does not contain. The order follows
            ' selection.CycleNames.
            For Each cycleName In selection.CycleNames
                cycle = _data.Cycles(cycleName)
                cycles.Add(cycle)
            Next
        End If

        Return cycles
    End Function

    ''' <summary>
    ''' Lists all windows matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected windows</param>
    Public Function GetWindows(ByVal selection As DataSelection) As ArrayList
        Dim windows As New ArrayList
        Dim cycle As CycleItem
        Dim window As WindowItem
        ' Each level starts from the one above, so a window is returned only if its cycle also
        ' passes the selection. Windows come grouped by cycle.
        Dim cycles As ArrayList = GetCycles(selection)
        Dim windowName As String

        For Each cycle In cycles
            If selection.AllWindowsSelected Then ' All windows
                For Each window In cycle.Windows
                    windows.Add(window)
                Next
            Else                                ' Pick selected windows
                ' A name missing from one cycle is skipped for that cycle only. The result may
                ' hold several windows of the same name, one per cycle.
                For Each windowName In selection.WindowNames
                    If cycle.Windows.ContainsKey(windowName) Then
                        windows.Add(cycle.Windows(windowName))
                    End If
                Next
            End If
        Next

        Return windows
    End Function

    ''' <summary>
    ''' Lists all curves matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected curves</param>
    Public Function GetCurves(ByVal selection As DataSelection) As ArrayList
        Dim curves As New ArrayList
        Dim windows As ArrayList = GetWindows(selection)
        Dim window As WindowItem
        Dim curveName As String
        Dim curveItem As CurveItem

        For Each window In windows
            If selection.AllCurvesSelected Then ' All curves
                For Each curveItem In window.Curves
                    ' CurveTypes 0 means no type filter. Otherwise it is ANDed as a bit mask with
                    ' ReferenceSubtractionType, and any shared bit keeps the curve. With
                    ' CurveTypes = 3, a type of 2 gives 2 And 3 = 2 and passes, while a type of 4
                    ' gives 0 and is dropped.
                    If selection.CurveTypes = 0 Or (curveItem.ReferenceSubtractionType And selection.CurveTypes) > 0 Then
                        curves.Add(curveItem)
                    End If
                Next
            Else                                 ' Pick selected curves
                For Each curveName In selection.CurveNames
                    If window.Curves.ContainsKey(curveName) Then
                        curveItem = window.Curves(curveName)
                        ' Same type filter as above, applied to the named curves only.
                        If selection.CurveTypes = 0 Or (curveItem.ReferenceSubtractionType And selection.CurveTypes) > 0 Then
                            curves.Add(curveItem)
                        End If
                    End If
                Next
            End If
        Next

        Return curves
    End Function

    ''' <summary>
    ''' Lists all report points matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected report points</param>
    Public Function GetReportPoints(ByVal selection As DataSelection) As ArrayList
        Dim reportPoints As New ArrayList
        Dim curves As ArrayList = GetCurves(selection)
        Dim curve As CurveItem
        Dim report As ReportPointItem
        Dim reportName As String

        For Each curve In curves
            If selection.AllReportPointsSelected Then ' All report points
                For Each report In curve.ReportPoints
                    reportPoints.Add(report)
                Next
            Else                                       ' Pick selected report points
                For Each reportName In selection.ReportPointNames
                    If curve.ReportPoints.ContainsKey(reportName) Then
                        reportPoints.Add(curve.ReportPoints(reportName))
                    End If
                Next
            End If
        Next

        Return reportPoints
    End Function

    ''' <summary>
    ''' Lists all keywords matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected keywords</param>
    Public Function GetKeywords(ByVal selection As DataSelection) As ArrayList
        Dim keywords As New ArrayList
        Dim curves As ArrayList = GetCurves(selection)
        Dim curve As CurveItem
        Dim keyword As KeywordItem
        Dim keywordName As String

        For Each curve In curves
            If selection.AllKeywordSelected Then ' All keywords
                For Each keyword In curve.KeyWords
                    keywords.Add(keyword)
                Next
            Else                                  ' Pick selected keywords
                For Each keywordName In selection.KeywordNames
                    If curve.KeyWords.ContainsKey(keywordName) Then
                        keywords.Add(curve.KeyWords(keywordName))
                    End If
                Next
            End If
        Next

        Return keywords
    End Function

    ''' <summary>
    ''' Lists all cycle events matching criteria in <paramref name="selection"/>
    ''' </summary>
    ''' <param name="selection">A <see cref="DataSelection"/> item that defines the
    ''' selected curves</param>
    Public Function GetCycleEvents(ByVal selection As DataSelection) As ArrayList
        Dim cycleEvents As New ArrayList
        Dim cycles As ArrayList = GetCycles(selection)
        ' Or does not short-circuit, so selectedEvents.Contains runs even when all events are
        ' selected. selection.CycleEvents must therefore not be Nothing.
        Dim selectedEvents As ArrayList = selection.CycleEvents
        Dim cycle As CycleItem
        Dim cycleEvent As CycleEventItem

        For Each cycle In cycles
            For Each cycleEvent In cycle.CycleEvents
                ' Events are matched by EventId, within the cycles that pass the selection.
                If selection.AllCycleEventsSelected Or selectedEvents.Contains(cycleEvent.EventId) Then
                    cycleEvents.Add(cycleEvent)
                End If
            Next
        Next

        Return cycleEvents
    End Function

#End Region

#Region " Specific objects "

    Public ReadOnly Property CurrentReferenceCurveName() As String
        Get
            Dim s As DataSelection
            Dim curves As ArrayList
            Dim curve As CurveItem

            s = New DataSelection
            ' Only the type filter is set on this selection. The first curve returned, in cycle,
            ' window and curve order, supplies the name. With no match the result is an empty
            ' string.
            s.AddCurveReferenceSubtractionType(CurveReferenceSubtractionType.ReferenceSubtracted)
            curves = GetCurves(s)
            For Each curve In curves
                Return curve.ReferenceCurveName
            Next
            Return ""
        End Get
    End Property

#End Region

    Private _data As DataManager
End Class
