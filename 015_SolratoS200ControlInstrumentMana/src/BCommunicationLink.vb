' Wraps the hosted BComLnk control so the rest of the program can use it through plain properties,
' methods and events. Most properties and methods pass straight through to BComLnk; ComPort and
' ConnectIfUnoccupied narrow their port to Short on the way. Each BComLnk event handler below
' re-raises the event under this class's own name. Any exception thrown while doing so goes to
' Instance.RaiseUnhandledExceptionsEvent. Stdout capture is the only state kept here rather than
' on the control: while it is on, each output line is appended to CapturedStdout before
' StdoutEvent fires.
Imports Solrato.S200.Control.InstrumentManagement.InstrumentManager

Public Class BCommunicationLink

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Properties "
    Public Property AppRootDir() As String
        Get
            Return BComLnk.AppRootDir
        End Get
        Set(ByVal Value As String)
            BComLnk.AppRootDir = Value
        End Set
    End Property

    Public ReadOnly Property Busy() As Boolean
        Get
            Return BComLnk.Busy
        End Get
    End Property

    ''' <summary>
    ''' Kept here rather than on BComLnk; BComLnk_Stdout checks it for every line to decide whether
    ''' to append to _capturedStdout.
    ''' </summary>
    Private _stdoutCapture As Boolean = False
    Public Property StdoutCapture() As Boolean
        Get
            Return _stdoutCapture
        End Get
        Set(ByVal Value As Boolean)
            _stdoutCapture = Value
        End Set
    End Property

    ''' <summary>
    ''' Grows with each captured line and is never cleared by this class, so callers reset it
    ''' through the setter before starting a new capture.
    ''' </summary>
    Private _capturedStdout As String = ""
    Public Property CapturedStdout() As String
        Get
            Return _capturedStdout
        End Get
        Set(ByVal Value As String)
            _capturedStdout = Value
        End Set
    End Property

    Public ReadOnly Property ClientID() As String
        Get
            Return BComLnk.ClientId
        End Get
    End Property

    ''' <summary>
    ''' The setter narrows with CShort, so a value outside the Short range throws OverflowException
    ''' instead of reaching the control.
    ''' </summary>
    Public Property ComPort() As Integer
        Get
            Return BComLnk.ComPort
        End Get
        Set(ByVal Value As Integer)
            BComLnk.ComPort = CShort(Value)
        End Set
    End Property

    Public ReadOnly Property ConnectionState() As Integer
        Get
            Return BComLnk.ConnectionState
        End Get
    End Property

    Public ReadOnly Property Killed() As Boolean
        Get
            Return BComLnk.Killed
        End Get
    End Property

    Public WriteOnly Property OS9Spawn() As String
        Set(ByVal Value As String)
            BComLnk.OS9Spawn = Value
        End Set
    End Property

    Public Property Priority() As Boolean
        Get
            Return BComLnk.Priority
        End Get
        Set(ByVal Value As Boolean)
            BComLnk.Priority = Value
        End Set
    End Property

    Public ReadOnly Property ProcessingEvent() As Boolean
        Get
            Return BComLnk.ProcessingEvent
        End Get
    End Property

    Public WriteOnly Property QueueSpawn() As String
        Set(ByVal Value As String)
            BComLnk.QueueSpawn = Value
        End Set
    End Property

    Public WriteOnly Property Spawn() As String
        Set(ByVal Value As String)
            BComLnk.Spawn = Value
        End Set
    End Property

    ''' <summary>
    ''' The control's Tag is held as Object, so the getter converts it to String with CType.
    ''' </summary>
    Public Property ComLinkTag() As String
        Get
            Return CType(BComLnk.Tag, String)
        End Get
        Set(ByVal Value As String)
            BComLnk.Tag = Value
        End Set
    End Property
#End Region

#Region " Methods "
    Public Sub AboutBox()
        BComLnk.AboutBox()
    End Sub

    ''' <summary>
    ''' Narrows the port with CShort like the ComPort setter, so an out-of-range value throws before
    ''' the control is called; the Boolean comes straight from BComLnk.
    ''' </summary>
    Public Function ConnectIfUnoccupied(ByVal ComPort As Integer) As Boolean
        Return BComLnk.ConnectIfUnoccupied(CShort(ComPort))
    End Function

    Public Sub CtrlC()
        BComLnk.CtrlC()
    End Sub

    Public Sub DownLoadBinary(ByVal PCFileName As String, ByVal OS9FileName As String, ByVal Append As Boolean)
        BComLnk.DownloadBinary(PCFileName, OS9FileName, Append)
    End Sub

    Public Sub DownloadText(ByVal PCFileName As String, ByVal OS9FileName As String, ByVal Append As Boolean)
        BComLnk.DownloadText(PCFileName, OS9FileName, Append)
    End Sub

    Public Sub Kill()
        BComLnk.Kill()
    End Sub

    Public Function LastExitcode() As Integer
        Return BComLnk.LastExitcode()
    End Function

    Public Sub Signal(ByVal Signal As Integer)
        BComLnk.Signal(Signal)
    End Sub

    Public Sub Unlock()
        BComLnk.Unlock()
    End Sub

    ''' <summary>
    ''' The argument order here is OS9 name first, then PC name, which is the reverse of the
    ''' Download methods.
    ''' </summary>
    Public Sub UploadBinary(ByVal OS9FileName As String, ByVal PCFileName As String, ByVal Append As Boolean)
        BComLnk.UploadBinary(OS9FileName, PCFileName, Append)
    End Sub

    Public Sub UploadText(ByVal OS9FileName As String, ByVal PCFileName As String, ByVal Append As Boolean)
        BComLnk.UploadText(OS9FileName, PCFileName, Append)
    End Sub

    Public Sub Xmit(ByVal Character As Short)
        BComLnk.Xmit(Character)
    End Sub

#End Region

#Region " Events "
    ''' <summary>
    ''' Each of these is raised only from the matching BComLnk handler below, with the control's
    ''' event arguments copied out field by field.
    ''' </summary>
    Public Event ConnectionEvent(ByVal Connection As Integer)
    Public Event ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean)
    Public Event LoadMessageEvent(ByVal Message As String)
    Public Event ProgressEvent(ByVal Percent As Integer)
    Public Event StdoutEvent(ByVal Line As String)
#End Region

    ''' <summary>
    ''' RaiseEvent runs subscribers synchronously, so the Try catches their exceptions and passes
    ''' them to Instance.RaiseUnhandledExceptionsEvent rather than letting them propagate out of the
    ''' control's event callback.
    ''' </summary>
    Private Sub BComLnk_Connection(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ConnectionEvent) Handles BComLnk.Connection
        Try
            RaiseEvent ConnectionEvent(e.connection)
        Catch ex As Exception
            Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BComLnk_Exitcode(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles BComLnk.Exitcode
        Try
            RaiseEvent ExitcodeEvent(e.exitcode, e.bShutdown)
        Catch ex As Exception
            Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BComLnk_LoadMsg(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_LoadMsgEvent) Handles BComLnk.LoadMsg
        Try
            RaiseEvent LoadMessageEvent(e.szMsg)
        Catch ex As Exception
            Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    Private Sub BComLnk_Progress(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ProgressEvent) Handles BComLnk.Progress
        Try
            RaiseEvent ProgressEvent(e.percent)
        Catch ex As Exception
            Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The line is appended before StdoutEvent fires, so a subscriber reading CapturedStdout
    ''' already sees it. For example, with capture on and lines "a" then "b", CapturedStdout becomes
    ''' "a" + LF + "b" + LF. Lines arriving while capture is off are still raised but not stored.
    ''' </summary>
    Private Sub BComLnk_Stdout(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles BComLnk.Stdout
        Try
            If _stdoutCapture Then
                _capturedStdout = _capturedStdout + e.szLine + Chr(10)
            End If
            RaiseEvent StdoutEvent(e.szLine)
        Catch ex As Exception
            Instance.RaiseUnhandledExceptionsEvent(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the form's Load event but does nothing; all setup happens in the constructor.
    ''' </summary>
    Private Sub BCommunicationLink_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
