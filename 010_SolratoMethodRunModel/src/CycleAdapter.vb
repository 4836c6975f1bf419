' Wraps a single Cycle object behind a public API that translates between the adapter's own enums
' and the ReportPoint enums. It forwards command and report point operations to that cycle. Report
' point data enters as separate scalar arguments and leaves either as parallel arrays or as
' formatted text lines. The adapter subscribes to the cycle's events through WithEvents and raises
' its own events in turn. Callers therefore listen to the adapter rather than to the wrapped
' cycle.
Option Strict On
Option Explicit On

Public Class CycleAdapter
    Public Event CycleChanged() 'sent when the cycle name is changed
    Public Event CommandInCycleChanged(ByVal commandId As String) 'commandId tells what command is changed

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses at the bottom of the class receive the cycle's
    ''' events; it is set only by the constructor.
    ''' </summary>
    Private WithEvents _cycle As Cycle

    ''' <summary>
    ''' The numeric values matter because CType converts these enums to and from the ReportPoint
    ''' enums by underlying integer, not by member name.
    ''' </summary>
    Public Enum TypeBaseLine
        undefined = -1
        yes = 0
        no = 1
    End Enum


    Public Enum TypeBeforeAfter
        undefined = -1
        beforeInject = 0
        afterInject = 1
    End Enum

    Public Enum TypeStartEnd
        undefined = -1
        injectStart = 0
        injectEnd = 1
    End Enum

    ''' <summary>
    ''' verifyAll : to include both verify commands and verify report points
    ''' verifyCommands: to verify all the commands in the cycle
    ''' verifyReportPoints: to verify only the report points within the cycle 
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum VerifyType
        verifyAll
        verifyCommands
        verifyReportPoints
    End Enum

    ''' <summary>
    ''' Friend, so only code in the same assembly can create an adapter around a cycle.
    ''' </summary>
    Friend Sub New(ByVal cycleItem As Cycle)
        _cycle = cycleItem
    End Sub

#Region "Function for cycles"
    Public Property Name() As String
        Get
            Return _cycle.name
        End Get

        Set(ByVal Value As String)
            _cycle.name = Value
        End Set
    End Property

    Public ReadOnly Property CycleId() As String
        Get
            Return _cycle.Id
        End Get
    End Property

    Public Property comment() As String
        Get
            Return _cycle.comment
        End Get
        Set(ByVal Value As String)
            _cycle.comment = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new command's id, or the null or empty id unchanged when the cycle did not
    ''' insert anything. On success the new command gets its predefined report points before the id
    ''' is returned.
    ''' </summary>
    Public Function InsertCommand(ByVal commandClassName As String) As String
        Dim id As String = _cycle.InsertNewCommand(commandClassName)

        If Not String.IsNullOrEmpty(id) Then
            GetCommand(id).CreatePredefinedReportPoints()
        End If

        Return id
    End Function

    ''' <summary>
    ''' Same flow as the single-argument overload, but the cycle places the command relative to the
    ''' command id in position, within the given subset.
    ''' </summary>
    Public Function InsertCommand(ByVal commandClassName As String, ByVal position As String, ByVal subSet As String) As String
        Dim id As String = _cycle.InsertNewCommand(commandClassName, position, subSet)

        If Not String.IsNullOrEmpty(id) Then
            GetCommand(id).CreatePredefinedReportPoints()
        End If

        Return id
    End Function

    Public Function RemoveCommand(ByVal commandId As String) As Boolean
        Return _cycle.RemoveCommand(commandId)
    End Function

    Public Function MoveCommand(ByVal commandId As String, ByVal IdOfNewPosition As String, _
            ByVal subSet As String, ByVal before As Boolean) As Boolean
        Return _cycle.MoveCommand(commandId, IdOfNewPosition, subSet, before)
    End Function

    Public Sub ShowCommand(ByVal commandId As String, ByVal parentControl As System.Windows.Forms.Control)
        _cycle.ShowCommand(commandId, parentControl)
    End Sub

    ''' <summary>
    ''' Copies every argument into a new ReportPoint and returns whatever id the cycle assigns on
    ''' adding it. Enum arguments are converted by number, so for example afterInject (1) becomes
    ''' the ReportPoint member whose value is 1.
    ''' </summary>
    Public Function AddReportPoint(ByVal name As String, ByVal time As Integer, ByVal beforeafter As TypeBeforeAfter, _
            ByVal startEnd As TypeStartEnd, ByVal commandId As String, ByVal commandName As String, _
            ByVal commandSubSet As String, ByVal windowSet As Integer, ByVal baseline As TypeBaseLine, _
            ByVal relativeTo As String) As String
        Dim rp As New ReportPoint
        rp.name = name
        rp.time = time
        rp.beforeAfter = CType(beforeafter, ReportPoint.TypeBeforeAfter)
        rp.startEnd = CType(startEnd, ReportPoint.TypeStartEnd)
        rp.commandId = commandId
        rp.commandName = commandName
        rp.commandSubSet = commandSubSet
        rp.windowSet = windowSet
        rp.baseline = CType(baseline, ReportPoint.TypeBaseLine)
        rp.relativeTo = relativeTo
        Return _cycle.AddReportPoint(rp)
    End Function

    Public Function RemoveReportPoint(ByVal reportPointId As String) As Boolean
        Return _cycle.RemoveReportPoint(reportPointId)
    End Function

    Public Function RemoveAllReportPointsForCommand(ByVal commandId As String) As Boolean
        Return _cycle.RemoveAllReportPointsForCommand(commandId)
    End Function

    ''' <summary>
    ''' Rather than deleting points one by one, hands the cycle a newly built ReportPoints object
    ''' that uses the RelateToPreviousBaseLine model.
    ''' </summary>
    Public Sub RemoveAllReportPoints()
        Dim reportPointList As New ReportPoints(_cycle, ReportPoints.ReportPointModel.RelateToPreviousBaseLine)
        _cycle.SetReportPointList(reportPointList)
    End Sub

    ''' <summary>
    ''' Builds a complete replacement ReportPoint from the arguments, including its id. Nothing is
    ''' read from the existing point, so the caller must pass every field, not only the changed
    ''' ones.
    ''' </summary>
    Public Function UpdateReportPoint(ByVal id As String, ByVal name As String, ByVal time As Integer, ByVal beforeafter As TypeBeforeAfter, _
            ByVal startEnd As TypeStartEnd, ByVal commandId As String, ByVal commandName As String, _
            ByVal commandSubSet As String, ByVal windowSet As Integer, ByVal baseline As TypeBaseLine, _
            ByVal relativeTo As String) As Boolean
        Dim reportPoint As New ReportPoint
        reportPoint.id = id
        reportPoint.name = name
        reportPoint.time = time
        reportPoint.beforeAfter = CType(beforeafter, ReportPoint.TypeBeforeAfter)
        reportPoint.startEnd = CType(startEnd, ReportPoint.TypeStartEnd)
        reportPoint.commandId = commandId
        reportPoint.commandName = commandName
        reportPoint.commandSubSet = commandSubSet
        reportPoint.windowSet = windowSet
        reportPoint.baseline = CType(baseline, ReportPoint.TypeBaseLine)
        reportPoint.relativeTo = relativeTo
        Return _cycle.UpdateReportPoint(reportPoint)
    End Function

    ''' <summary>
    ''' Fills eleven parallel arrays, where index i of each array describes the same report point,
    ''' and returns how many points were copied.
    ''' </summary>
    Public Function GetReportPoints(ByRef id() As String, ByRef name() As String, ByRef time() As Integer, _
            ByRef beforeafter() As TypeBeforeAfter, ByRef startEnd() As TypeStartEnd, ByRef commandId() As String, _
            ByRef commandName() As String, ByRef commandSubSet() As String, ByRef windowSet() As Integer, _
            ByRef baseline() As TypeBaseLine, ByRef relativeTo() As String) As Integer
        Dim reportPointList As ArrayList = _cycle.GetReportPoints()
        Dim reportPoint As ReportPoint
        ' ReDim takes an upper bound, so each array gets Count + 1 elements and the last one keeps
        ' its default value. Callers should loop up to the returned count, not the array length.
        ReDim id(reportPointList.Count)
        ReDim name(reportPointList.Count)
        ReDim time(reportPointList.Count)
        ReDim beforeafter(reportPointList.Count)
        ReDim startEnd(reportPointList.Count)
        ReDim commandId(reportPointList.Count)
        ReDim commandName(reportPointList.Count)
        ReDim commandSubSet(reportPointList.Count)
        ReDim windowSet(reportPointList.Count)
        ReDim baseline(reportPointList.Count)
        ReDim relativeTo(reportPointList.Count)

        For i As Int32 = 0 To reportPointList.Count - 1
            reportPoint = CType(reportPointList.Item(i), ReportPoint)
            id(i) = reportPoint.id
            name(i) = reportPoint.name
            time(i) = reportPoint.time
            beforeafter(i) = CType(reportPoint.beforeAfter, TypeBeforeAfter)
            startEnd(i) = CType(reportPoint.startEnd, TypeStartEnd)
            commandId(i) = reportPoint.commandId
            commandName(i) = reportPoint.commandName
            commandSubSet(i) = reportPoint.commandSubSet
            windowSet(i) = reportPoint.windowSet
            baseline(i) = CType(reportPoint.baseline, TypeBaseLine)
            relativeTo(i) = reportPoint.relativeTo
        Next
        Return reportPointList.Count
    End Function

    'Temporary for V1.4
    Public Function GetReportPointsInformation() As ArrayList
        ' Produces one readable line per report point. For example, name P1, time 30, before,
        ' injectStart, command Wash, subset 2 and baseline yes gives "P1 30s before start of Wash2
        ' (baseline)". Enum values outside the expected members print as UNDEFINED.
        Dim returnList As New ArrayList
        Dim reportPointList As ArrayList = _cycle.GetReportPoints()
        Dim reportPoint As ReportPoint
        Dim rpInfo As System.Text.StringBuilder
        Dim i As Integer
        For i = 0 To reportPointList.Count - 1
            reportPoint = CType(reportPointList.Item(i), ReportPoint)
            rpInfo = New System.Text.StringBuilder(reportPoint.name)
            rpInfo.Append(" " & CType(reportPoint.time, String) & "s")
            If reportPoint.beforeAfter = ReportPoint.TypeBeforeAfter.before Then
                rpInfo.Append(" before")
            ElseIf reportPoint.beforeAfter = ReportPoint.TypeBeforeAfter.after Then
                rpInfo.Append(" after")
            Else
                rpInfo.Append(" UNDEFINED")
            End If
            If reportPoint.startEnd = ReportPoint.TypeStartEnd.injectStart Then
                rpInfo.Append(" start of")
            ElseIf reportPoint.startEnd = ReportPoint.TypeStartEnd.injectEnd Then
                rpInfo.Append(" end of")
            Else
                rpInfo.Append(" UNDEFINED")
            End If
            If String.IsNullOrEmpty(reportPoint.commandSubSet) Then
                rpInfo.Append(" " & reportPoint.commandName)
            Else
                ' The subset is appended directly after the command name with no separator.
                rpInfo.Append(" " & reportPoint.commandName & reportPoint.commandSubSet)
            End If
            If (reportPoint.baseline = ReportPoint.TypeBaseLine.yes) Then
                rpInfo.Append(" (baseline)")
            End If
            returnList.Add(rpInfo.ToString())
        Next
        Return returnList
    End Function

    Public Function GetReportPointsForCommand(ByVal commandId As String) As Solrato.MethodRun.Util.KeyValueList
        Return _cycle.GetReportPointsNames(commandId)
    End Function

    ''' <summary>
    ''' The overload with an id passes it on together with the name, so the cycle can take that
    ''' report point into account when checking the name.
    ''' </summary>
    Public Function ReportPointNameExist(ByVal reportPointName As String, ByVal reportPointId As String) As Boolean
        Return _cycle.ReportPointNameExist(reportPointName, reportPointId)
    End Function

    Public Function ReportPointNameExist(ByVal reportPointName As String) As Boolean
        Return _cycle.ReportPointNameExist(reportPointName)

    End Function

    Public Function VerifyReportPoint(ByVal reportPointId As String) As Boolean
        Return _cycle.VerifyReportPoint(reportPointId)
    End Function

    ''' <summary>
    ''' Shared, so a name can be checked before any cycle or adapter exists.
    ''' </summary>
    Public Shared Function VerifyReportPointName(ByVal reportPointName As String) As Boolean
        Return Cycle.VerifyReportPointName(reportPointName)
    End Function

    Public Shared Function VerifyCycleName(ByVal name As String) As Boolean
        Return Cycle.VerifyCycleName(name)
    End Function

#End Region

    Public Function GetRefereableCommandParts() As Solrato.MethodRun.Util.KeyValueList
        Return _cycle.GetRefereableCommandParts()
    End Function

    Public Function GetCommand(ByVal commandId As String) As BaseCommand
        Return _cycle.GetCommand(commandId)
    End Function
    
    Public Function GetListOfCommandInformation() As ArrayList
        Return _cycle.GetListOfCommandInformation()
    End Function

    Public Function GetFields() As FieldDataContainer
        Return _cycle.GetFields()
    End Function

    'Methods to receive Cycle Events and pass them on to CycleAdapter listeners
    Private Sub _cycle_CycleNameChanged() Handles _cycle.CycleNameChanged
        RaiseEvent CycleChanged()
    End Sub

    Private Sub _cycle_CommandChanged(ByVal commandId As String) Handles _cycle.CommandChanged
        'commandId specifies which command that is changed
        RaiseEvent CommandInCycleChanged(commandId)
    End Sub

End Class
