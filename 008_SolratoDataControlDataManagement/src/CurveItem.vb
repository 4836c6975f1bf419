' Wraps one data curve belonging to a window, together with its area points, report points and
' keywords, and moves it between a result file, a storage stream, chart display and XML export.
' The constructor, OpenResultFile and Clone each fill the inherited curve, point and keyword
' fields that the typed properties then expose. OpenResultFile reads keywords, then the curve,
' then report points, and recalculates report points only after all three are in place; SetArrays
' recalculates them too. SaveResultFile writes report points, area points, keywords and then the
' curve to a storage handle. Both file methods return non-zero error codes rather than throwing
' for library errors.
Imports System.Text
Imports Microsoft.VisualBasic.ControlChars
Imports System.Globalization
Imports System.Windows.Forms

Imports Solrato.Data.DataManagementBase
Imports Solrato.Windows.Forms
Imports Solrato.XmlManagement

Public Class CurveItem
    Inherits CurveItemBase
    Implements ICloneable

    ''' <summary>
    ''' Set only through SetCurveReferenceSubtractionType; ReferenceCurveName looks for a reference
    ''' curve only when it is ReferenceSubtracted.
    ''' </summary>
    Private _curveReferenceSubtractionType As CurveReferenceSubtractionType
    ''' <summary>
    ''' Integer sample spacing taken from the properties for data-type curves, and zero for
    ''' result-type curves and curves built by the one-argument constructor unless Clone copies it.
    ''' </summary>
    Private _deltaX As Integer

    ''' <summary>
    ''' Creates empty point and keyword collections but no curve data of its own; Clone and
    ''' OpenResultFile supply the curve afterwards.
    ''' </summary>
    Friend Sub New(ByVal parentWindow As WindowItem)
        MyBase.New(parentWindow)
        Me._areaPoints = New AreaPointItemCollection()
        Me._reportPoints = New ReportPointItemCollection()
        Me._keywords = New KeywordItemCollection()
    End Sub

    Friend Sub New(ByVal parentWindow As WindowItem, ByVal properties As CurveProperties)
        MyBase.New(parentWindow)

        Me._areaPoints = New AreaPointItemCollection()
        Me._reportPoints = New ReportPointItemCollection()
        Me._keywords = New KeywordItemCollection()

        Me._window = parentWindow

        ' Disposes any curve already present after the base constructor before a new one replaces
        ' it, so that its resources are not left behind.
        If Not (Me._bDataCurve Is Nothing) Then
            Me._bDataCurve.Dispose()
            Me._bDataCurve = Nothing
        End If

        ' Data-type curves get sampling properties and a first segment sized to MaxCurveLength;
        ' any other curve type becomes a result curve that holds packed XY data and has no
        ' segment.
        If properties.CurveType = BDataCurveType.DataType Then
            Me._bDataCurve = New BDataCurve(BDataCurveType.DataType, properties.CurveClass, properties.MaxQShifts)
            Me._bDataCurve.SetDataSampleProperties(CDbl(properties.xOffset), CDbl(properties.DeltaX), properties.MeanCalculation)
            Me._bDataCurve.CreateNewSegment(properties.MaxCurveLength)
            Me._deltaX = properties.DeltaX
        Else
            Me._bDataCurve = New BDataCurve(BDataCurveType.ResultType, properties.CurveClass, BDataCurveDataType.XYDataTypePackedData)
            Me._deltaX = 0
        End If

        Me._bDataCurve.Name = properties.CurveName
        Me._bDataCurve.Hidden = properties.Hidden
        Me._bDataCurve.XLabel = properties.xAxisLabel
        Me._bDataCurve.XUnit = properties.xAxisUnit
        Me._bDataCurve.YLabel = properties.yAxisLabel
        Me._bDataCurve.YUnit = properties.yAxisUnit
        Me._bDataCurve.CurveColorAsWin32 = properties.rgbColor

    End Sub

    Friend Sub CalculateReportPoints()
        MyBase.CalculateReportPoints()
    End Sub

    'Public properties
    Public ReadOnly Property Window() As WindowItem
        Get
            ' The base class holds these fields under more general types; each property casts them
            ' to this class's concrete types, and the cast fails if the field holds a different
            ' type.
            Return DirectCast(_window, WindowItem)
        End Get
    End Property

    Public ReadOnly Property BDataCurve() As Solrato.Data.DataManagementBase.BDataCurve
        Get
            Return MyBase.BDataCurve
        End Get
    End Property

    Public ReadOnly Property AreaPoints() As AreaPointItemCollection
        Get
            Return DirectCast(_areaPoints, AreaPointItemCollection)
        End Get
    End Property

    Public ReadOnly Property ReportPoints() As ReportPointItemCollection
        Get
            Return DirectCast(_reportPoints, ReportPointItemCollection)
        End Get
    End Property

    Public ReadOnly Property KeyWords() As KeywordItemCollection
        Get
            Return DirectCast(Me._keywords, KeywordItemCollection)
        End Get
    End Property

    '
    'Remarks:
    '   Hack !  Package only visible. Expects input to be rwo data pack without curve information
    '           or header (as returned by X07) !
    Friend Sub AddCurveData(ByVal data As String, ByRef dataReduction As Boolean)

        ' The ByRef flag is cleared first, so callers see True only when this parse returns 1.
        dataReduction = False

        Dim id As Integer = Me._bDataCurve.BDataCurveHandle
        Dim result As Integer

        ' Parses the raw text with space and comma as separators. A result of 0 is accepted as is,
        ' 1 is accepted and reported through dataReduction, and any other value throws.
        result = Bdata2.dCrvParse(id, data, " ,")

        If result = 1 Then
            dataReduction = True
        End If

        If result <> 0 AndAlso result <> 1 Then
            Throw New ControlDataManagementException(ControlDataManagementExceptionType.InvalidDataPackage)
        End If
    End Sub 'AddCurveData

    'file open 
    Friend Function OpenResultFile(ByVal resultBlockHandle As Integer, ByVal curveIndex As Integer, ByVal keywordIndex As Hashtable) As Integer

        Dim h As Integer
        Dim key As String
        Dim value As String
        Dim isSystemKeyword As Boolean
        Dim result As Integer

        ' Replaces earlier keywords, so reopening does not keep old entries.
        Me._keywords = New KeywordItemCollection()

        ' 1. read keyword information
        h = 0
        Do
            ' The buffers are reset to 128 spaces on each pass, and their length is passed as the
            ' capacity the load call may fill.
            key = Space(128)
            value = Space(128)

            result = Bdata2.dRFLoadKeyword(resultBlockHandle, curveIndex, h, key, Len(key), value, Len(value))
            ' -66 ends the keyword list normally; any other non-zero code stops the load and is
            ' returned to the caller unchanged.
            If result = -66 Then
                Exit Do
            ElseIf result <> 0 Then
                Return result
            End If

            key = Util.Convert2BasicString(key)
            value = Util.Convert2BasicString(value)

            ' A keyword counts as a system keyword only if the caller's index holds an entry under
            ' the same name; unknown names are loaded as ordinary keywords.
            If keywordIndex.ContainsKey(key) Then
                Dim indexedKeyword As KeywordItem = DirectCast(keywordIndex(key), KeywordItem)
                isSystemKeyword = indexedKeyword.IsSystemKeyword
            Else
                isSystemKeyword = False
            End If

            DirectCast(Me._keywords, KeywordItemCollection).Add(New KeywordItem(Me, key, value, isSystemKeyword))

            h = h + 1
        Loop

        ' 2. read curve data and set keyword information
        Try
            Me._bDataCurve = New BDataCurve
            Me._bDataCurve.Open(resultBlockHandle, curveIndex)
        Catch ex As BDataException
            ' Library errors become the returned error code, like the other failures here; any
            ' other kind of BDataException is rethrown.
            If ex.Type = BDataExceptionType.BDataError Then
                Return ex.BDataError
            End If
            Throw
        End Try

        ' 3. read report points 
        h = 0
        Me._reportPoints = New ReportPointItemCollection
        Do
            Dim reportPoint As New ReportPointItem

            result = reportPoint.OpenResultFile(resultBlockHandle, curveIndex, h, Me)

            ' Report point results work like keyword results: -66 ends the list, while any
            ' negative code aborts and is returned. Non-negative results add the point.
            If result = -66 Then
                Exit Do
            ElseIf result < 0 Then
                Return result
            Else
                Try
                    DirectCast(Me._reportPoints, ReportPointItemCollection).Add(reportPoint)
                Catch ex As Exception
                    ' If Add throws, the point is treated as a name clash and gets the first free
                    ' suffix. Example: with "P" and "P_duplicate1" present, i goes to 2 and the
                    ' point becomes "P_duplicate2". The user is told through a dialog before the
                    ' renamed point is added.
                    Dim i As Integer = 1
                    Dim newName As String = reportPoint.Name & "_duplicate" & i.ToString()
                    While Me._reportPoints.ContainsKey(newName)
                        i += 1
                        newName = reportPoint.Name & "_duplicate" & i.ToString()
                    End While
                    Dim str As String = "A report point with the name '{0}' was already present on the curve. Therefor this instance of the report point will be renamed to '{1}'."
                    MessageDialogBox.ShowDialog(String.Format(str, reportPoint.Name, newName), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    reportPoint.SetName(newName)
                    DirectCast(Me._reportPoints, ReportPointItemCollection).Add(reportPoint)
                End Try
            End If

            h = h + 1
        Loop

        ' Report points depend on both the curve data and the point definitions, so they are
        ' recalculated only after both are loaded.
        Me.CalculateReportPoints()

        Return 0
    End Function 'OpenResultFile

    'file save
    Friend Function SaveResultFile(ByVal storageHandle As Integer) As Integer

        Dim sb As New StringBuilder
        Dim result As Integer

        ' 1. append report point data to current storage handle
        sb.Append("1" & LF)
        For Each report As ReportPointItem In Me._reportPoints
            sb.Append(report.GetSaveStream())
            sb.Append(LF)
        Next

        result = Bdata2.dStmSave(storageHandle, ChrW(3) & "RPoints", sb.ToString(), sb.Length)
        ' The first failing save ends the method with its code, so the streams after it, and the
        ' curve itself, are not written.
        If result <> 0 Then
            Return result
        End If

        ' 2. append area point data to current storage handle
        sb = New StringBuilder()
        sb.Append("1" & LF)
        For Each area As AreaPointItem In Me._areaPoints
            sb.Append(area.GetSaveStream())
            sb.Append(LF)
        Next

        result = Bdata2.dStmSave(storageHandle, ChrW(3) & "APoints", sb.ToString(), sb.Length)
        If result <> 0 Then
            Return result
        End If

        ' 3. append keyword data to current storage handle
        sb = New StringBuilder()
        sb.Append("Version=1" & LF)
        For Each keyword As KeywordItem In Me._keywords
            sb.Append(keyword.GetSaveStream())
            sb.Append(LF)
        Next

        result = Bdata2.dStmSave(storageHandle, ChrW(3) & "Keywords", sb.ToString(), sb.Length)
        If result <> 0 Then
            Return result
        End If

        ' 4. append curve data to current storage handle
        Try
            ' As in OpenResultFile, a library error is returned as its code and other exceptions
            ' propagate.
            Me._bDataCurve.Save(storageHandle)
        Catch ex As BDataException
            If ex.Type = BDataExceptionType.BDataError Then
                Return ex.BDataError
            End If
            Throw
        End Try

        Return 0
    End Function

    Public Function CreateXMLSectionForExport() As XmlSection
        ' Builds a Curve element with the window's cycle and the curve name as attributes and the
        ' XY table as CDATA.
        Dim returnSection As New XmlSection("<Curve></Curve>")

        returnSection.AddChildNode("CycleNumber", Me._window.Cycle.ToString, XmlSectionValueNodeType.Attribute)
        returnSection.AddChildNode("CurveName", BDataCurve.Name, XmlSectionValueNodeType.Attribute)

        returnSection.AddChildNode("XYData", GetXYDataTable, XmlSectionValueNodeType.CData)

        Return returnSection
    End Function

    Private Function GetXYDataTable() As String

        Dim sb As New StringBuilder

        Dim xVal() As Single = New Single() {}
        Dim yVal() As Single = New Single() {}

        ' Produces a tab-separated table with an "X<TAB>Y" header and one CRLF-ended row per
        ' point. Values use the invariant culture, so the decimal separator is always a period
        ' whatever the user's locale.
        sb.Append("X")
        sb.Append(Tab)
        sb.Append("Y")
        sb.Append(CrLf)

        MyBase.BDataCurve.GetArrays(False, 0, 0, xVal, yVal)

        ' Row count follows the X array, so the Y array must have at least as many values.
        For i As Integer = 0 To xVal.Length - 1
            sb.Append(xVal(i).ToString(NumberFormatInfo.InvariantInfo))
            sb.Append(Tab)
            sb.Append(yVal(i).ToString(NumberFormatInfo.InvariantInfo))
            sb.Append(CrLf)
        Next

        Return sb.ToString
    End Function


    'wrappers for CreateBChartCurve method
    Public Overloads Function CreateLinkedBChartCurve(ByVal chartId As Integer) As Integer
        ' Links a chart curve using this curve's own name, overlay setting, color and line style,
        ' with line width 0 and True for the remaining flag.
        Return MyBase.CreateLinkedBChartCurve(chartId, Me._bDataCurve.Name, Me._bDataCurve.DisplayOverlay, Me._bDataCurve.CurveColorAsWin32, 0, True, Me._bDataCurve.LineStyle)
    End Function

    Public ReadOnly Property CurveName() As String
        Get
            Return MyBase.BDataCurve.Name
        End Get
    End Property

    Public ReadOnly Property DeltaX() As Integer
        Get
            Return Me._deltaX
        End Get
    End Property

    Public ReadOnly Property ReferenceCurveName() As String
        Get
            If _curveReferenceSubtractionType <> CurveReferenceSubtractionType.ReferenceSubtracted Then
                Return "" 'curve is not reference subtracted
            End If

            ' Takes the text after the last hyphen as the reference flow cell. Example: for
            ' "Fc2-1", LastIndexOf gives 3, so Right takes 5 - 3 - 1 = 1 character, "1". Without a
            ' hyphen the whole name is used. The first window curve whose FlowCell matches
            ' supplies the returned name.
            Dim referenceFlowCell As String = Right(MyBase.BDataCurve.Name, MyBase.BDataCurve.Name.Length - MyBase.BDataCurve.Name.LastIndexOf("-") - 1)
            For Each curve As CurveItem In _window.Curves
                If curve.FlowCell.Equals(referenceFlowCell) Then
                    Return curve.BDataCurve.Name
                End If
            Next

            Return "" 'reference curve not found
        End Get
    End Property

    Friend Sub SetCurveName(ByVal newCurveName As String)
        Me._bDataCurve.Name = newCurveName
    End Sub


    Friend Sub SetCurveReferenceSubtractionType(ByVal type As CurveReferenceSubtractionType)
        Me._curveReferenceSubtractionType = type
    End Sub

    Public ReadOnly Property ReferenceSubtractionType() As CurveReferenceSubtractionType
        Get
            Return Me._curveReferenceSubtractionType
        End Get
    End Property


    Public Sub SetArrays(ByVal xValues As Single(), ByVal yValues As Single())
        ' Report points are recalculated straight after the data is replaced, so they always match
        ' the new arrays.
        MyBase.BDataCurve.SetArrays(xValues, yValues)
        Me.CalculateReportPoints()
    End Sub

    '--------------------------------------------------------------------------------------------
    '
    ' Function:	Clone
    '
    ' Comments:	Creates a clone of this object by creating new instances of BDataCurve and
    '           all properties of the class's extended properties
    '--------------------------------------------------------------------------------------------
    Public Function Clone() As Object Implements System.ICloneable.Clone

        ' Curve data, report points and keywords are cloned, and DeltaX and the subtraction
        ' type are copied. Area points are not: the collection's Add keeps none.
        Dim clonedCurve As New CurveItem(DirectCast(Me._window, WindowItem))

        ' clone BDataCurve
        clonedCurve._bDataCurve = DirectCast(Me._bDataCurve.Clone(), Solrato.Data.DataManagementBase.BDataCurve)

        clonedCurve._reportPoints = DirectCast(DirectCast(Me._reportPoints, ReportPointItemCollection).Clone(), ReportPointItemCollection)
        ' Cloned report points are pointed at the clone, so later recalculation uses the clone's
        ' data rather than the original's.
        For Each repPointItem As ReportPointItem In clonedCurve._reportPoints
            repPointItem.SetCurve(clonedCurve)
        Next

        clonedCurve._keywords = DirectCast(DirectCast(Me._keywords, KeywordItemCollection).Clone(), KeywordItemCollection)

        clonedCurve._deltaX = Me._deltaX
        clonedCurve._curveReferenceSubtractionType = Me._curveReferenceSubtractionType

        Return clonedCurve
    End Function

    Public Overloads Function DisplayInChart(ByVal chartId As Integer, ByVal curveName As String, Optional ByVal displayOnRightXAxis As Boolean = False, Optional ByVal color As Integer = -1, Optional ByVal lineWidth As Integer = 0, Optional ByVal showQualityData As Boolean = True, Optional ByVal lineStyle As Integer = 6, Optional ByVal displayRpt As Boolean = False, Optional ByVal displayRptId As Boolean = False) As Integer
        ' Forwards every argument unchanged; the overload only exposes the base method through
        ' this type.
        Return MyBase.DisplayInChart(chartId, curveName, displayOnRightXAxis, color, lineWidth, showQualityData, lineStyle, displayRpt, displayRptId)
    End Function
End Class
