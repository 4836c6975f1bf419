''' <summary>General information of a result file: name, tags, notebook, chip and run details.</summary>
Public Class ResultFileInformationItemBase
    ''' <summary>
    ''' Holds the path exactly as SetFileName stored it; ResultFileName derives the bare name from
    ''' it on each read, and ResultFileFullName returns it unchanged.
    ''' </summary>
    Protected _resultFileName As String = ""
    Protected _fileTags As FileTagItemCollectionBase
    Protected _chipInformation As ChipInformationBase
    Protected _notebook As String = ""
    Protected _controlSoftwareName As String = ""
    Protected _controlSoftwareVersion As String = ""
    Protected _instrumentProcessingUnit As String = ""
    Protected _instrumentId As String = ""
    Protected _instrumentIFC As String = ""
    ''' <summary>
    ''' Keeps the default DateTime value until a derived class assigns it, so a caller cannot tell
    ''' an unset run date from a real one by type alone.
    ''' </summary>
    Protected _runDate As DateTime
    Protected _numberOfCycles As Integer
    Protected _fileType As String = ""

    ''' <summary>The file name without its folder.</summary>
    Public ReadOnly Property ResultFileName() As String
        Get
            ' Path.GetFileName returns the text after the last directory separator, so a path
            ' ending in a separator gives "" and a name without a folder comes back unchanged.
            Return System.IO.Path.GetFileName(_resultFileName)
        End Get
    End Property

    Public ReadOnly Property ResultFileFullName() As String
        Get
            Return _resultFileName
        End Get
    End Property

    Public ReadOnly Property FileTags() As FileTagItemCollectionBase
        Get
            Return _fileTags
        End Get
    End Property

    Public ReadOnly Property ChipInformation() As ChipInformationBase
        Get
            Return _chipInformation
        End Get
    End Property

    Public ReadOnly Property Notebook() As String
        Get
            Return _notebook
        End Get
    End Property

    Public ReadOnly Property ControlSoftwareName() As String
        Get
            Return _controlSoftwareName
        End Get
    End Property

    Public ReadOnly Property ControlSoftwareVersion() As String
        Get
            Return _controlSoftwareVersion
        End Get
    End Property

    Public ReadOnly Property NumberOfCycles() As Integer
        Get
            Return _numberOfCycles
        End Get
    End Property

    Public ReadOnly Property RunDate() As DateTime
        Get
            Return _runDate
        End Get
    End Property

    Public ReadOnly Property FileType() As String
        Get
            Return _fileType
        End Get
    End Property

    Protected Sub SetFileName(ByVal fileName As String)
        ' The path is stored as given, with no check or normalisation, and both file name
        ' properties read from it.
        _resultFileName = fileName
    End Sub

    Protected Sub SetChipInformation(ByVal chip As ChipInformationBase)
        _chipInformation = chip
    End Sub
End Class

''' <summary>The MDL method stored with a result file.</summary>
Public Class MethodBase
    Protected _title As String = ""
    ''' <summary>
    ''' The empty default keeps IsAvailable from reading Length on Nothing until a derived class
    ''' fills in the method text.
    ''' </summary>
    Protected _method As String = ""

    Public ReadOnly Property Title() As String
        Get
            Return _title
        End Get
    End Property

    Public ReadOnly Property Method() As String
        Get
            Return _method
        End Get
    End Property

    Public ReadOnly Property IsAvailable() As Boolean
        Get
            ' Availability is judged only by the text being non-empty; Title plays no part.
            Return _method.Length > 0
        End Get
    End Property
End Class

''' <summary>
''' The data of a result file and the report point and area point tables built from it. The
''' cycles collection holds cycle objects with a Name and a Windows collection.
''' </summary>
Public Class DataManagerBase
    ''' <summary>
    ''' AllCurves reads each item late bound through cycle.Name and cycle.Windows, so every object
    ''' in this collection must expose both members or the loop fails at run time.
    ''' </summary>
    Protected _cycles As ItemCollectionBase
    Protected _environmentVariables As EnvironmentVariableItemCollectionBase
    Protected _appDataStreams As AppDataStreamItemCollectionBase
    Protected _resultFileInformation As ResultFileInformationItemBase
    Protected _method As MethodBase

    ''' <summary>
    ''' The order of these eleven names must match the order of the first eleven cells built per row
    ''' in GetReportPointTable, or headers and values drift apart.
    ''' </summary>
    Private Shared ReadOnly FixedColumns() As String = {"Cycle", "Fc", "Curve", "Id", "Time", "Window", "AbsResp", "SD", "Slope", "Baseline", "RelResp"}

    ''' <summary>All curves of the file, in cycle, window and curve order, with their cycle names.</summary>
    Private Function AllCurves() As List(Of KeyValuePair(Of String, CurveItemBase))
        Dim list As New List(Of KeyValuePair(Of String, CurveItemBase))
        For Each cycle As Object In _cycles
            ' Windows is cast to IEnumerable because the late-bound member has no static type;
            ' each element must be a WindowItemBase.
            For Each window As WindowItemBase In CType(cycle.Windows, IEnumerable)
                For Each curve As CurveItemBase In window.Curves
                    ' The cycle name is repeated as the key of every curve in that cycle, so the
                    ' list can hold many entries with the same key.
                    list.Add(New KeyValuePair(Of String, CurveItemBase)(CStr(cycle.Name), curve))
                Next
            Next
        Next
        Return list
    End Function

    ''' <summary>Keyword names of all curves (first spelling), less the excluded ones.</summary>
    Private Function KeywordColumns(ByVal excludeKeywordList As StringCollection) As List(Of String)
        Dim names As New List(Of String)
        For Each entry As KeyValuePair(Of String, CurveItemBase) In AllCurves()
            For Each keyword As KeywordItemBase In entry.Value._keywords
                ' Names are compared case-insensitively, so "Spot" on one curve and "spot" on a
                ' later one give a single column under the first spelling; the exclude list is
                ' tested with StringCollection.Contains, which matches the exact spelling only.
                If Not names.Contains(keyword.Key, StringComparer.OrdinalIgnoreCase) AndAlso _
                   (excludeKeywordList Is Nothing OrElse Not excludeKeywordList.Contains(keyword.Key)) Then names.Add(keyword.Key)
            Next
        Next
        Return names
    End Function

    ''' <summary>Column names of the report point table; keyword columns renamed by renameKeywordList.</summary>
    Public Function GetReportPointTableColumns(ByVal excludeKeywordList As StringCollection, ByVal renameKeywordList As StringDictionary) As StringCollection
        Dim columns As New StringCollection
        columns.AddRange(FixedColumns)
        For Each name As String In KeywordColumns(excludeKeywordList)
            ' StringDictionary keys are case-insensitive, so a rename entry for "spot" also
            ' renames a "Spot" column; renaming changes only the header text.
            If renameKeywordList IsNot Nothing AndAlso renameKeywordList.ContainsKey(name) Then name = renameKeywordList(name)
            columns.Add(name)
        Next
        Return columns
    End Function

    Public Function GetReportPointTable(ByVal numberFormat As NumberFormatInfo) As StringBuilder
        ' Passing Nothing for both lists keeps every keyword column under its own name.
        Return GetReportPointTable(Nothing, Nothing, numberFormat)
    End Function

    ''' <summary>
    ''' The report points of all curves as a table: a header line of the columns, then one line per
    ''' point, values separated by tabs; numbers in numberFormat (invariant when Nothing).
    ''' </summary>
    Public Function GetReportPointTable(ByVal excludeKeywordList As StringCollection, ByVal renameKeywordList As StringDictionary, ByVal numberFormat As NumberFormatInfo) As StringBuilder
        If numberFormat Is Nothing Then numberFormat = NumberFormatInfo.InvariantInfo
        ' The keyword list is built once with the same exclude list that
        ' GetReportPointTableColumns uses, so the keyword cells of each row line up with the
        ' keyword headers in the same order.
        Dim keywords As List(Of String) = KeywordColumns(excludeKeywordList)
        Dim sb As New StringBuilder
        Dim header As New List(Of String)
        For Each column As String In GetReportPointTableColumns(excludeKeywordList, renameKeywordList)
            header.Add(column)
        Next
        ' Cells are tab-separated and each line ends with a single LF, with no trailing tab.
        sb.Append(String.Join(vbTab, header.ToArray())).Append(vbLf)
        For Each entry As KeyValuePair(Of String, CurveItemBase) In AllCurves()
            Dim curve As CurveItemBase = entry.Value
            For Each point As ReportPointItemBase In curve._reportPoints
                ' The cycle, flow cell, curve and point name are written as they are; numeric
                ' cells stay blank for an invalid point, and RelResp is blank unless a baseline
                ' was in effect. For example, a valid baseline point gives cells like "Cycle 1, 2,
                ' Fc2, Rp1, 100, 10, 250.5, 0.3, 0.01, Y" followed by an empty RelResp cell.
                Dim row As New List(Of String) From {entry.Key, curve.FlowCell, curve.Name, point.Name, _
                    point.Time.ToString(numberFormat), point.Window.ToString(numberFormat), _
                    If(point.IsValid, point.AbsoluteResponse.ToString(numberFormat), ""), _
                    If(point.IsValid, point.SD.ToString(numberFormat), ""), _
                    If(point.IsValid, point.Slope.ToString(numberFormat), ""), _
                    If(point.IsBaseline, "Y", "N"), _
                    If(point.IsRelativeResponseValid, point.RelativeResponse.ToString(numberFormat), "")}
                For Each key As String In keywords
                    ' Values are looked up by the original keyword spelling, not the renamed
                    ' header, and a curve without that keyword gets an empty cell, so every row
                    ' has as many cells as the header.
                    row.Add(If(curve._keywords.ContainsKey(key), CType(curve._keywords(key), KeywordItemBase).Value, ""))
                Next
                sb.Append(String.Join(vbTab, row.ToArray())).Append(vbLf)
            Next
        Next
        Return sb
    End Function

    ''' <summary>The area points of all curves: a header line, then one tab-separated line per point.</summary>
    Public Function GetAreaPointTable() As StringBuilder
        ' The four header names are fixed, and keywords and column renames do not apply to this
        ' table.
        Dim sb As New StringBuilder("Cycle" & vbTab & "Curve" & vbTab & "Id" & vbTab & "Area" & vbLf)
        For Each entry As KeyValuePair(Of String, CurveItemBase) In AllCurves()
            For Each point As AreaPointItemBase In entry.Value._areaPoints
                sb.Append(entry.Key).Append(vbTab).Append(entry.Value.Name).Append(vbTab).Append(point.Name).Append(vbTab)
                ' The area is always written with the invariant format, and an invalid area leaves
                ' its cell empty.
                sb.Append(If(point.IsValid, point.Area.ToString(NumberFormatInfo.InvariantInfo), "")).Append(vbLf)
            Next
        Next
        Return sb
    End Function
End Class
