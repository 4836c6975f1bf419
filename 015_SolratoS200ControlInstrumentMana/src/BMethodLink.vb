' Wraps a hosted ActiveX method-link control, BMe2Lnk, in a Windows Forms form so the rest of the
' program drives it through ordinary .NET properties, methods and events. Properties and methods
' forward straight to the control, and three Integer settings are narrowed to Short on the way in.
' Each event the control fires reaches a private handler that unpacks the AxBMETHLNKLib argument
' object into a public event of this class, renaming and sometimes reordering the values. Any
' exception a subscriber throws during that re-raise is caught and handed to the InstrumentManager
' singleton rather than returning into the control. Apart from a shared logger, all state lives in
' the control itself.
Imports Solrato.LogManagement

Public Class BMethodLink
    Inherits System.Windows.Forms.Form

#Region "Private fields"
    ''' <summary>
    ''' Shared by every instance of the form, yet assigned in the instance constructor, so each new
    ''' BMethodLink overwrites it with a logger requested for the same type.
    ''' </summary>
    Private Shared _log As log4net.ILog
#End Region

#Region "Constructors"
    ''' <summary>
    ''' After the designer setup, the logger is fetched through reflection on the current method's
    ''' DeclaringType, which here resolves to BMethodLink, so log output is categorised under this
    ''' class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Window Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

#End Region

#Region "Properties and Methods"

    'Note: BMethodLink trace must be set on and off otherwise we get frozen lines in the
    '      RunMethodcontrolform
    ' BMethodLink Properties
    Public Property AdjustMode() As Integer
        Get
            Return BMe2Lnk.AdjustMode
        End Get
        Set(ByVal value As Integer)
            ' CShort narrows the Integer to 16 bits and throws OverflowException outside -32768 to
            ' 32767. For example, 40000 fails here before reaching the control, while 2 passes
            ' unchanged.
            BMe2Lnk.AdjustMode = CShort(value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only because only the control knows whether it is busy; there is no setter to force the
    ''' state.
    ''' </summary>
    Public ReadOnly Property AppBusy() As Boolean
        Get
            Return BMe2Lnk.AppBusy
        End Get
    End Property

    Public Property ComPort() As Integer
        Get
            Return BMe2Lnk.ComPort
        End Get
        Set(ByVal Value As Integer)
            ' Same narrowing as AdjustMode: a port number such as 3 passes, but anything above
            ' 32767 raises OverflowException in this setter and the control keeps its previous
            ' value.
            BMe2Lnk.ComPort = CShort(Value)
        End Set
    End Property

    ''' <summary>
    ''' From here on, most properties forward values with no conversion or check in this class, so
    ''' any range or format rule is enforced, if at all, by the control.
    ''' </summary>
    Public Property DebugMethodText() As Boolean
        Get
            Return BMe2Lnk.DebugMethodText
        End Get
        Set(ByVal Value As Boolean)
            BMe2Lnk.DebugMethodText = Value
        End Set
    End Property

    Public Property DefaultCrvDX() As Integer
        Get
            Return BMe2Lnk.DefaultCrvDX
        End Get
        Set(ByVal Value As Integer)
            BMe2Lnk.DefaultCrvDX = Value
        End Set
    End Property

    Public Property DefaultCrvMean() As Boolean
        Get
            Return BMe2Lnk.DefaultCrvMean
        End Get
        Set(ByVal Value As Boolean)
            BMe2Lnk.DefaultCrvMean = Value
        End Set
    End Property

    Public Property DefaultNoCrvPts() As Integer
        Get
            Return BMe2Lnk.DefaultNoCrvPts
        End Get
        Set(ByVal Value As Integer)
            BMe2Lnk.DefaultNoCrvPts = Value
        End Set
    End Property

    Public Property InstrumentType() As String
        Get
            Return BMe2Lnk.InstrumentType
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.InstrumentType = Value
        End Set
    End Property

    Public Property MethodFile() As String
        Get
            Return BMe2Lnk.MethodFile
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.MethodFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike AdjustMode, ComPort and RackMode, this value goes through as a full Integer with no
    ''' narrowing, so large values are not rejected here.
    ''' </summary>
    Public Property Pause() As Integer
        Get
            Return BMe2Lnk.Pause
        End Get
        Set(ByVal Value As Integer)
            BMe2Lnk.Pause = Value
        End Set
    End Property

    ''' <summary>
    ''' The three rack strings are set independently; nothing in this class keeps Rack1, Rack2 and
    ''' RackS consistent with each other or with RackMode.
    ''' </summary>
    Public Property Rack1() As String
        Get
            Return BMe2Lnk.Rack1
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.Rack1 = Value
        End Set
    End Property

    Public Property Rack2() As String
        Get
            Return BMe2Lnk.Rack2
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.Rack2 = Value
        End Set
    End Property

    Public Property RackMode() As Integer
        Get
            Return BMe2Lnk.RackMode
        End Get
        Set(ByVal Value As Integer)
            ' Narrowed to Short like AdjustMode, so values beyond the 16-bit range throw
            ' OverflowException here rather than in the control.
            BMe2Lnk.RackMode = CShort(Value)
        End Set
    End Property

    Public Property RackS() As String
        Get
            Return BMe2Lnk.RackS
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.RackS = Value
        End Set
    End Property

    Public Property ResultFile() As String
        Get
            Return BMe2Lnk.ResultFile
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.ResultFile = Value
        End Set
    End Property

    Public Property SearchPath() As String
        Get
            Return BMe2Lnk.SearchPath
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.SearchPath = Value
        End Set
    End Property

    Public Property SystemDirectory() As String
        Get
            Return BMe2Lnk.SystemDirectory
        End Get
        Set(ByVal Value As String)
            BMe2Lnk.SystemDirectory = Value
        End Set
    End Property

    Public Property MethodLinkTag() As String
        Get
            ' Tag is typed Object, so CStr converts whatever it holds: an Integer 5 becomes "5",
            ' while a type with no string conversion throws InvalidCastException.
            Return CStr(BMe2Lnk.Tag)
        End Get
        Set(ByVal Value As String)
            ' Stores a string into Tag. Code elsewhere may still place a non-string object there,
            ' which is why the getter converts instead of casting.
            BMe2Lnk.Tag = Value
        End Set
    End Property

    Public Property BMethodLinkTrace() As Boolean
        Get
            Return BMe2Lnk.Trace
        End Get
        Set(ByVal Value As Boolean)

            ' The flag is passed through without being remembered in this class, so the only
            ' record of the current trace state is the control's Trace property.
            BMe2Lnk.Trace = Value
        End Set
    End Property

    'BMethodLink methods
    Public Sub Abort()
        ' Each method in this region forwards one call to the control with its arguments unchanged
        ' and has no Try block, so exceptions from the control reach the caller directly, unlike
        ' in the event handlers further down.
        BMe2Lnk.Abort()
    End Sub

    Public Sub AboutBox()
        BMe2Lnk.AboutBox()
    End Sub

    Public Sub Adjust()
        BMe2Lnk.Adjust()
    End Sub

    Public Sub CustCmdKill(ByVal ID As Integer, ByVal ExitCode As Integer, ByVal ExitAction As Integer)
        BMe2Lnk.CustCmdKill(ID, ExitCode, ExitAction)
    End Sub

    Public Sub FinishRPoint(ByVal UniqueID As Integer)
        BMe2Lnk.FinishRPoint(UniqueID)
    End Sub

    Public Sub FireExecReady(ByVal ExitCode As Integer)
        BMe2Lnk.FireExecReady(ExitCode)
    End Sub

    Public Sub GotoLabelId(ByVal LabelID As Integer)
        BMe2Lnk.GotoLabelId(LabelID)
    End Sub

    Public Function IdleGetInfo(ByVal section As String, ByVal process As String, ByVal ExitCode As Integer) As Integer
        ' ExitCode is passed ByVal, so even if the control changes it, nothing flows back to the
        ' caller; only the Integer result returns.
        Return BMe2Lnk.IdleGetInfo(section, process, ExitCode)
    End Function

    Public Function IdleStart(ByVal section As String, ByVal process As String) As Boolean
        ' The Boolean comes straight from the control; this class adds no interpretation of
        ' success.
        Return BMe2Lnk.IdleStart(section, process)
    End Function

    Public Function IdleState() As Integer
        Return BMe2Lnk.IdleState()
    End Function

    Public Sub IdleStop()
        BMe2Lnk.IdleStop()
    End Sub

    Public Sub IdleStopAndStartOS9Cmd(ByVal command As String)
        BMe2Lnk.IdleStopAndStartOS9Cmd(command)
    End Sub

    Public Function IsMethBusy() As Boolean
        ' Separate from AppBusy: one is a method call and the other a property, and both are
        ' answered by the control.
        Return BMe2Lnk.IsMethBusy()
    End Function

    Public Sub LinkRun()
        BMe2Lnk.LinkRun()
    End Sub

    Public Sub LockAProg(ByVal lock As Boolean)
        BMe2Lnk.LockAProg(lock)
    End Sub

    Public Sub Prerun()
        ' Prerun, Run and Test return nothing. In this class, errorFound, errorLine and the cycle
        ' counts reach callers only through PrerunReadyEvent, RunReadyEvent and TestReadyEvent.
        BMe2Lnk.Prerun()
    End Sub

    Public Sub Run()
        BMe2Lnk.Run()
    End Sub

    Public Sub RunSubSeq(ByVal fileName As String, ByVal sequenceType As Integer)
        BMe2Lnk.RunSubSeq(fileName, sequenceType)
    End Sub

    Public Function SensorgramIdType() As BMETHLNKLib.MethodSensIdTypes
       ' The return type comes from the BMETHLNKLib interop library, so any caller that uses this
       ' result also needs a reference to that library.
       Return BMe2Lnk.SensorgramIdType()
    End Function

    Public Sub MethodLinkStop()
        ' Forwards to the control's Stop method under the wrapper name MethodLinkStop.
        BMe2Lnk.Stop()
    End Sub

    Public Sub Test()
        BMe2Lnk.Test()
    End Sub

#End Region


#Region "Events"

    ''' <summary>
    ''' The public events mirror the control's events one to one. Subscribers attach here rather
    ''' than to BMe2Lnk, and each event is raised only from its matching private handler in the last
    ''' region.
    ''' </summary>
    Public Event AdjustReadyEvent()

    ''' <summary>
    ''' replyButton and gotoLableId are ByRef, so a subscriber answers the alert by assigning them.
    ''' With several subscribers, each one sees the value left by the one before, so the last
    ''' assignment wins.
    ''' </summary>
    Public Event AlertEvent(ByVal template As String, ByRef replyButton As Integer, ByRef gotoLableId As Integer)

    ''' <summary>
    ''' ByRef: a subscriber may replace the text, and the replacement is what ends up back in the
    ''' control's event arguments.
    ''' </summary>
    Public Event AppendLinesEvent(ByRef lines As String)

    ''' <summary>
    ''' Values suffixed _ms are milliseconds. The remaining values keep whatever units the control
    ''' uses.
    ''' </summary>
    Public Event AreaPointEvent(ByVal time_ms As Integer, ByVal refPointIndex As Integer, ByVal curveId As Integer, ByVal length_ms As Integer, ByVal interceptTime_ms As Integer, ByVal offset As Double, ByVal id As String)

    Public Event ChartTitleEvent(ByVal cycle As Integer, ByVal WindowId As Integer, ByVal Title As String)

    ''' <summary>
    ''' A subscriber vetoes by assigning cancel; leaving it untouched keeps the value the control
    ''' supplied.
    ''' </summary>
    Public Event CleanWorkSpaceEvent(ByRef cancel As Boolean)

    Public Event CustomCommandExitEvent(ByVal Id As Integer, ByVal Premature As Boolean, ByVal ExitCode As Integer)

    ''' <summary>
    ''' ExitAction is ByRef, so a subscriber chooses the action by assigning it while CommandLine is
    ''' only read.
    ''' </summary>
    Public Event CustomCommandStartEvent(ByVal Id As Integer, ByVal CommandLine As String, ByRef ExitAction As Integer)

    Public Event CycleEndEvent(ByVal cycle As Integer, ByVal saveFlags As Integer)

    ''' <summary>
    ''' curveClientId is ByRef, so the subscriber supplies the id back to the control.
    ''' </summary>
    Public Event CycleStartEvent(ByVal cycle As Integer, ByRef curveClientId As String)

    Public Event CycleStartReadyEvent(ByVal cycle As Integer)

    ''' <summary>
    ''' replyButton is ByRef and returns the subscriber's choice; message and style are input only.
    ''' </summary>
    Public Event ErrorBoxEvent(ByVal message As String, ByVal style As Integer, ByRef replyButton As Integer)

    Public Event ExecuteEvent(ByVal commandLine As String, ByVal style As Integer, ByVal flags As Integer)

    Public Event FileTagEvent(ByVal tag As String)

    Public Event HideMessageEvent()

    Public Event IdleEndEvent(ByVal ExitCode As Integer, ByVal Section As String, ByVal Process As String)

    Public Event IdleStartEvent(ByVal Section As String, ByVal szProcess As String)

    Public Event KeywordEvent(ByVal cycle As Integer, ByVal SystemInfo As Boolean, ByVal keyword As String, ByVal value As String)

    Public Event NewWindowEvent(ByVal cycle As Integer, ByVal windowId As Integer, ByVal title As String)

    ''' <summary>
    ''' As with ErrorBoxEvent, the reply travels back through the ByRef replyButton.
    ''' </summary>
    Public Event OS9ErrorBoxEvent(ByVal errorCode As Integer, ByRef replyButton As Integer)

    Public Event PlaySoundEvent(ByVal szSound As String, ByVal dwFlags As Integer)

    ''' <summary>
    ''' dipClientId is ByRef and is filled in by the subscriber.
    ''' </summary>
    Public Event Prepare4DipEvent(ByRef dipClientId As String)

    ''' <summary>
    ''' Has the same five values as TestReadyEvent, so one handler routine can serve both.
    ''' </summary>
    Public Event PrerunReadyEvent(ByVal errorFound As Boolean, ByVal errorLine As Integer, ByVal saveFlags As Integer, ByVal noCycles As Integer, ByVal estimatedTime As Integer)

    ''' <summary>
    ''' Both parameters are ByRef: a subscriber may set refMode, cancel the query, or do both.
    ''' </summary>
    Public Event QueryFlowcellEvent(ByRef refMode As String, ByRef cancel As Boolean)

    ''' <summary>
    ''' The three rack lists are input only; only cancel returns to the control.
    ''' </summary>
    Public Event QueryRackEvent(ByVal Rack1List As String, ByVal Rack2List As String, ByVal RackSList As String, ByRef cancel As Boolean)

    Public Event RefPointEvent(ByVal refPointIndex As Integer, ByVal time_ms As Integer)

    Public Event ReferenceModeEvent(ByVal setting As String)

    ''' <summary>
    ''' This event carries uniqueId and wait in addition to the AreaPointEvent timing values; both
    ''' arrive ByVal, so subscribers cannot change them.
    ''' </summary>
    Public Event ReportPointEvent(ByVal time_ms As Integer, ByVal RefPointIndex As Integer, ByVal curveId As Integer, ByVal window_ms As Integer, ByVal baseline As Boolean, ByVal Id As String, ByVal uniqueId As Integer, ByVal wait As Boolean)

    Public Event RunReadyEvent(ByVal ErrorFound As Boolean, ByVal ErrorLine As Integer, ByVal SaveFlags As Integer, ByVal LinkMeth As String)

    Public Event RunStartEvent()

    ''' <summary>
    ''' The reply goes back through the ByRef ReplyButtton, spelled as declared, while the error
    ''' code, line and report flag are input.
    ''' </summary>
    Public Event SequenceErrorBoxEvent(ByVal errorCode As Integer, ByVal errorLine As Integer, ByVal report As Boolean, ByRef ReplyButtton As Integer)

    Public Event SetScaleEvent(ByVal cycle As Integer, ByVal windowId As Integer, ByVal axisId As Integer, ByVal autoScale As Boolean, ByVal min As Double, ByVal max As Double, ByVal autoTick As Boolean, ByVal rTick As Double, ByVal axisLabel As String)

    Public Event ShowMessageEvent(ByVal template As String)

    Public Event SubSequenceReadyEvent(ByVal file As String, ByVal SSErrorCode As Integer)

    ''' <summary>
    ''' Same shape as PrerunReadyEvent, including the estematedTime spelling, which is part of the
    ''' public signature.
    ''' </summary>
    Public Event TestReadyEvent(ByVal errorFound As Boolean, ByVal errorLine As Integer, ByVal saveFlags As Integer, ByVal noCycles As Integer, ByVal estematedTime As Integer)

    Public Event TraceEvent(ByVal traceString As String)

    Public Event TraceListAddEvent(ByVal traceString As String, ByVal markType As Integer)

    Public Event TraceListClearEvent()

    ''' <summary>
    ''' markLine and markType are passed through unchanged from the control.
    ''' </summary>
    Public Event TraceListMarkEvent(ByVal markLine As Integer, ByVal markType As Integer)

#End Region

#Region "AxBMethLnk Events wraped"

    ''' <summary>
    ''' Every handler in this region follows one pattern. It unpacks e, raises the matching public
    ''' event, and catches any exception thrown by a subscriber, so the error goes to the
    ''' InstrumentManager singleton instead of propagating back into the control's event dispatch.
    ''' </summary>
    Private Sub BMe2Lnk_AdjustReady(ByVal sender As Object, ByVal e As System.EventArgs) Handles BMe2Lnk.AdjustReady
        Try
            RaiseEvent AdjustReadyEvent()
        Catch ex As Exception
            ' The exception is not rethrown, so the control sees the event as handled normally.
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_Alert(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_AlertEvent) Handles BMe2Lnk.Alert
        Try
            ' e.replyBtn and e.gotoLabelId are handed over ByRef, so whatever a subscriber assigns
            ' is written back into e once RaiseEvent returns.
            RaiseEvent AlertEvent(e.template, e.replyBtn, e.gotoLabelId)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_APoint(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_APointEvent) Handles BMe2Lnk.APoint
        Try
            ' Renames positionally: refPtInx becomes refPointIndex, crvId becomes curveId,
            ' timeExt_ms becomes length_ms and icptTime_ms becomes interceptTime_ms. Reordering
            ' the arguments would silently swap values of the same type.
            RaiseEvent AreaPointEvent(e.time_ms, e.refPtInx, e.crvId, e.timeExt_ms, e.icptTime_ms, e.offset, e.id)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_AppendLines(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_AppendLinesEvent) Handles BMe2Lnk.AppendLines
        Try
            ' e.lines is passed ByRef, so a subscriber's edited text replaces the original in e.
            RaiseEvent AppendLinesEvent(e.lines)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_ChartTitle(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_ChartTitleEvent) Handles BMe2Lnk.ChartTitle
        Try
            ' wndId becomes WindowId; cycle and title pass through as they are.
            RaiseEvent ChartTitleEvent(e.cycle, e.wndId, e.title)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CleanWorkSpace(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CleanWorkSpaceEvent) Handles BMe2Lnk.CleanWorkSpace
        Try
            ' The subscriber's cancel decision is written back into e.cancel.
            RaiseEvent CleanWorkSpaceEvent(e.cancel)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CustCmdExit(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CustCmdExitEvent) Handles BMe2Lnk.CustCmdExit
        Try
            ' nId, bPremature and nExitcode map to Id, Premature and ExitCode in that order.
            RaiseEvent CustomCommandExitEvent(e.nId, e.bPremature, e.nExitcode)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CustCmdStart(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CustCmdStartEvent) Handles BMe2Lnk.CustCmdStart
        Try
            ' e.nExitAction is ByRef and receives the subscriber's chosen exit action.
            RaiseEvent CustomCommandStartEvent(e.nId, e.szCmdLine, e.nExitAction)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CycleEnd(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CycleEndEvent) Handles BMe2Lnk.CycleEnd
        Try
            RaiseEvent CycleEndEvent(e.cycle, e.saveFlags)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CycleStart(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CycleStartEvent) Handles BMe2Lnk.CycleStart
        Try
            ' e.crvClientId is ByRef, so the subscriber's curve client id lands back in e.
            RaiseEvent CycleStartEvent(e.cycle, e.crvClientId)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_CycleStartReady(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_CycleStartReadyEvent) Handles BMe2Lnk.CycleStartReady
        Try
            RaiseEvent CycleStartReadyEvent(e.cycle)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_ErrorBox(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_ErrorBoxEvent) Handles BMe2Lnk.ErrorBox
        Try
            ' e.msg is exposed as message, and e.replyBtn receives the subscriber's reply.
            RaiseEvent ErrorBoxEvent(e.msg, e.style, e.replyBtn)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_Exec(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_ExecEvent) Handles BMe2Lnk.Exec
        Try
            ' The control's Exec event is re-exposed as ExecuteEvent with the same three values.
            RaiseEvent ExecuteEvent(e.commandLine, e.style, e.flags)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_FileTag(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_FileTagEvent) Handles BMe2Lnk.FileTag
        Try
            RaiseEvent FileTagEvent(e.tag)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_HideMessage(ByVal sender As Object, ByVal e As System.EventArgs) Handles BMe2Lnk.HideMessage
        Try
            RaiseEvent HideMessageEvent()
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_IdleEnd(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_IdleEndEvent) Handles BMe2Lnk.IdleEnd
        Try
            ' The order changes here: the control's argument object lists section and process, but
            ' the public event puts the exit code first, followed by szSect and szProc.
            RaiseEvent IdleEndEvent(e.nExitcode, e.szSect, e.szProc)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_IdleStartEvent(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_IdleStartEvent) Handles BMe2Lnk.IdleStartEvent
        Try
            ' Handles the control event that is itself named IdleStartEvent; the public event of
            ' the same name is a separate member of this class.
            RaiseEvent IdleStartEvent(e.szSect, e.szProc)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_Keyword(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_KeywordEvent) Handles BMe2Lnk.Keyword
        Try
            ' bSysInfo becomes SystemInfo; keyword and value pass through as strings.
            RaiseEvent KeywordEvent(e.cycle, e.bSysInfo, e.keyword, e.value)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_NewWindow(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_NewWindowEvent) Handles BMe2Lnk.NewWindow
        Try
            RaiseEvent NewWindowEvent(e.cycle, e.wndId, e.title)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_OS9ErrorBox(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_OS9ErrorBoxEvent) Handles BMe2Lnk.OS9ErrorBox
        Try
            ' e.replyBtn is ByRef, so the subscriber's reply to the OS9 error lands back in e.
            RaiseEvent OS9ErrorBoxEvent(e.errorCode, e.replyBtn)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_PlaySound(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_PlaySoundEvent) Handles BMe2Lnk.PlaySound
        Try
            RaiseEvent PlaySoundEvent(e.szSound, e.dwFlags)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_Prepare4Dip(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_Prepare4DipEvent) Handles BMe2Lnk.Prepare4Dip
        Try
            ' e.dipClientId is ByRef and carries the subscriber's id back.
            RaiseEvent Prepare4DipEvent(e.dipClientId)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_PrerunReady(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_PrerunReadyEvent) Handles BMe2Lnk.PrerunReady
        Try
            ' bError becomes errorFound and estTime becomes estimatedTime; the mapping matches
            ' TestReady below.
            RaiseEvent PrerunReadyEvent(e.bError, e.errorLine, e.saveFlags, e.noCycles, e.estTime)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_QueryFlowcell(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_QueryFlowcellEvent) Handles BMe2Lnk.QueryFlowcell
        Try
            ' Both e.refMode and e.cancel are ByRef, so either may come back changed.
            RaiseEvent QueryFlowcellEvent(e.refMode, e.cancel)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_QueryRack(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_QueryRackEvent) Handles BMe2Lnk.QueryRack
        Try
            ' The rack lists go out as input, and only e.cancel returns a subscriber's decision.
            RaiseEvent QueryRackEvent(e.rack1List, e.rack2List, e.rackSList, e.cancel)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_ReferenceMode(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_ReferenceModeEvent) Handles BMe2Lnk.ReferenceMode
        Try
            RaiseEvent ReferenceModeEvent(e.szSetting)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_RefPt(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_RefPtEvent) Handles BMe2Lnk.RefPt
        Try
            ' Unlike AreaPointEvent and ReportPointEvent, this event puts the reference point
            ' index before the time.
            RaiseEvent RefPointEvent(e.refPtInx, e.time_ms)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_RPoint(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_RPointEvent) Handles BMe2Lnk.RPoint
        Try
            ' Eight values map in order. bBaseline becomes baseline and bWait becomes wait, and
            ' uniqueId passes through unchanged.
            RaiseEvent ReportPointEvent(e.time_ms, e.refPtInx, e.crvId, e.window_ms, e.bBaseline, e.id, e.uniqueId, e.bWait)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_RunReady(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_RunReadyEvent) Handles BMe2Lnk.RunReady
        Try
            ' Carries linkMeth but no cycle count or estimated time, unlike PrerunReady and
            ' TestReady.
            RaiseEvent RunReadyEvent(e.bError, e.errorLine, e.saveFlags, e.linkMeth)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_RunStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles BMe2Lnk.RunStart
        Try
            RaiseEvent RunStartEvent()
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_SeqErrorBox(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_SeqErrorBoxEvent) Handles BMe2Lnk.SeqErrorBox
        Try
            ' bReport becomes report, and e.replyBtn receives the subscriber's reply by reference.
            RaiseEvent SequenceErrorBoxEvent(e.errorCode, e.errorLine, e.bReport, e.replyBtn)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_SetScale(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_SetScaleEvent) Handles BMe2Lnk.SetScale
        Try
            ' The nine values map in order; bAuto, rMin, rMax and bAutoTick become autoScale, min,
            ' max and autoTick.
            RaiseEvent SetScaleEvent(e.cycle, e.wndId, e.axisId, e.bAuto, e.rMin, e.rMax, e.bAutoTick, e.rTick, e.axisLabel)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_ShowMessage(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_ShowMessageEvent) Handles BMe2Lnk.ShowMessage
        Try
            RaiseEvent ShowMessageEvent(e.template)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_SubSeqReady(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_SubSeqReadyEvent) Handles BMe2Lnk.SubSeqReady
        Try
            ' szFile and nSSErrorCode become file and SSErrorCode.
            RaiseEvent SubSequenceReadyEvent(e.szFile, e.nSSErrorCode)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_TestReady(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_TestReadyEvent) Handles BMe2Lnk.TestReady
        Try
            ' Uses the same field mapping as PrerunReady, so both events deliver identical shapes.
            RaiseEvent TestReadyEvent(e.bError, e.errorLine, e.saveFlags, e.noCycles, e.estTime)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_TraceEvent(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_TraceEvent) Handles BMe2Lnk.TraceEvent
        Try
            ' The control event and the public event share the name TraceEvent; only traceStr is
            ' forwarded.
            RaiseEvent TraceEvent(e.traceStr)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_TraceListAdd(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_TraceListAddEvent) Handles BMe2Lnk.TraceListAdd
        Try
            ' traceStr and markType go out unchanged, in that order.
            RaiseEvent TraceListAddEvent(e.traceStr, e.markType)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_TraceListClear(ByVal sender As Object, ByVal e As System.EventArgs) Handles BMe2Lnk.TraceListClear
        Try
            ' The control's event has no data, so only the notification is forwarded.
            RaiseEvent TraceListClearEvent()
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BMe2Lnk_TraceListMark(ByVal sender As Object, ByVal e As AxBMETHLNKLib._DBMethLnkEvents_TraceListMarkEvent) Handles BMe2Lnk.TraceListMark
        Try
            ' The mark line and type are forwarded unchanged; like every handler here, a
            ' subscriber's exception ends at the catch below.
            RaiseEvent TraceListMarkEvent(e.markLine, e.markType)
        Catch ex As Exception
            InstrumentManager.Instance().RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub


#End Region

End Class
