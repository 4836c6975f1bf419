Imports System.Windows.Forms
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules

''' <summary>
''' A control state manager is created to track all interested state information for UI related item
''' The manager is not pretty general, but currently it checks to see whether RackInstrumentManagement 
''' has done its opeations(state update) So that the interested control doesn't fetch changed data
''' It also counts the current disable times, and tranlate to user interface as enable/disable
''' </summary>
Public Class StateManager

#Region "Member Variables"

    ''' <summary>
    ''' Created eagerly when the type is first used. With the private constructor this is the
    ''' only instance, and all state below is shared through Instance.
    ''' </summary>
    Private Shared _instance As New StateManager
    Private _updatingState As Integer
    Private _userInterfaceDisableCount As Integer
    Private _instrumentBusy As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' Holds no state until Connect is called. Until then _mainForm and _instrumentManager are
    ''' Nothing.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As StateManager
        Get
            Return _instance
        End Get
    End Property

    '''<summary>
    '''Return the current Service Mode level
    '''</summary>
    Public Property ServiceModeLevel() As ServiceModeLevels
        Get
            Return _serviceModeLevel
        End Get
        Set(ByVal value As ServiceModeLevels)
            _serviceModeLevel = value
        End Set
    End Property
    Private _serviceModeLevel As ServiceModeLevels = ServiceModeLevels.None

    ''' <summary>
    ''' Return true if the instrument is running, false otherwise
    ''' </summary>
    Public Property InstrumentBusy() As Boolean
        Get
            ' True if either the local flag or the instrument reports busy. This reads
            ' _instrumentManager, so it needs Connect to have run first.
            Return (_instrumentBusy OrElse _instrumentManager.InstrumentState.Busy)
        End Get
        Set(ByVal value As Boolean)
            _instrumentBusy = value
            ' Setting the flag refreshes the forms right away, so controls reflect the new
            ' busy state without a separate call.
            UpdateUserInterface()
        End Set
    End Property

    ''' <summary>
    ''' Return true is the UI is not disabled, false if disabled
    ''' </summary>
    Public ReadOnly Property IsUserInterfaceEnabled() As Boolean
        Get
            ' Counts outstanding disable requests rather than holding a flag. The interface is
            ' enabled only when every disable has been matched by an enable.
            Return _userInterfaceDisableCount <= 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the current access level of the user that is logged in.
    ''' </summary>
    Public ReadOnly Property UserAccessLevel() As CurrentUserAccessLevel
        Get
            Return _currentUserLevel
        End Get
    End Property

#End Region

#Region "Member Functions"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Initializes the UI state manager and associates it with the behavioral controls.
    ''' </summary>
    Public Sub Connect(ByVal mainForm As MainForm)
        _mainForm = mainForm

        'Connect to the instrument manager to receive its events
        _instrumentManager = InstrumentManagement.InstrumentManager.Instance
        ' Instrument events are hooked through the WithEvents field. Handlers start receiving
        ' events only from the assignment above.
        Dim ignore As Object = InstrumentManagement.InstrumentManager.Instance

        'Update the status and button state
        UpdateUserInterface()
    End Sub

    ''' <summary>
    ''' Updates the user interface of the main form and the active child form.
    ''' </summary>
    Public Sub UpdateUserInterface()

        Try
            ' Calls made before Connect are ignored silently.
            If _mainForm Is Nothing Then
                Return
            End If
            _mainForm.UpdateUserInterface()
            ' Only Sensorgram and Method child windows are refreshed. Any other active MDI
            ' child is left as it is.
            If TypeOf _mainForm.ActiveMdiChild() Is SensorgramForm Then
                CType(_mainForm.ActiveMdiChild, SensorgramForm).UpdateUserInterface()
            ElseIf TypeOf _mainForm.ActiveMdiChild() Is MethodForm Then
                CType(_mainForm.ActiveMdiChild(), MethodForm).UpdateUserInterface()
            End If

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so callers never see a failed
            ' refresh.
            ExceptionDialogBox.ShowDialog(_mainForm, ex)
        End Try
        Return

    End Sub

    ''' <summary>
    ''' Enables or disables the user interface once all disable calls have been uncalled.
    ''' </summary>
    ''' <param name="enable">Enables if true, disables if false.</param>
    Public Sub EnableUserInterface(ByVal enable As Boolean)

        Try
            If enable Then
                ' Extra enables are clamped at zero. For example, two disables give 2 and
                ' three enables give 0, not -1, so the next disable takes effect at once.
                _userInterfaceDisableCount -= 1
                If _userInterfaceDisableCount < 0 Then
                    _userInterfaceDisableCount = 0
                End If

            Else
                _userInterfaceDisableCount += 1
            End If

            ' The caller's argument is replaced by the count. Passing True while another
            ' disable is still pending keeps the interface disabled.
            If _userInterfaceDisableCount > 0 Then
                enable = False
            Else
                enable = True
            End If

            ' Requires Connect first, since _mainForm is used without a Nothing check here.
            _mainForm.EnableUserInterface(enable)
            If TypeOf _mainForm.ActiveMdiChild() Is SensorgramForm Then
                CType(_mainForm.ActiveMdiChild, SensorgramForm).EnableUserInterface(enable)
            ElseIf TypeOf _mainForm.ActiveMdiChild() Is MethodForm Then
                CType(_mainForm.ActiveMdiChild(), MethodForm).EnableUserInterface(enable)
            End If
            ' A full refresh runs only on re-enable, so the restored controls show the current
            ' state and not the state from before the disable.
            If enable Then
                UpdateUserInterface()
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(_mainForm, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Stops any ongoing actions and goes to serial mode
    ''' </summary>
    Public Sub ExitSoftware()
        ' Logs the offline transition, and closes any open standby registration. Nothing is
        ' logged if the software is already offline.
        GoingOnlineOrOffline(False)
    End Sub
#End Region

#Region " Private Functions "
    Private Sub EnterStateUpdate()
        ' Nesting counter. Calls must be paired with LeaveStateUpdate.
        _updatingState += 1
    End Sub

    Private Sub LeaveStateUpdate()
        _updatingState -= 1
        ' The forms refresh only when the outermost update ends, not after each nested one.
        If _updatingState = 0 Then
            UpdateUserInterface()
        End If
    End Sub

    ' Logs the registrations and the current user level in the online usage log file.
    Private Shared Sub OnlineUsageLog(ByVal logTypeFlags As InstrumentManagement.LogType)
        ' "Online" is always logged with the given flags, followed by exactly one edition
        ' entry.
        UsageLog.LogUsage("Online", InstrumentManagement.LogClass.USAGE, logTypeFlags)
        If InstalledAddonPackages.GxpPackagedInstalled Then
            UsageLog.LogUsage("GxPVersion", InstrumentManagement.LogClass.USAGE, logTypeFlags)
            ' Access levels other than these three log no level entry.
            Select Case CurrentUserAccessLevel.CurrentUserLevel
                Case SolratoUserAccessLevels.User
                    UsageLog.LogUsage("BIAuser", InstrumentManagement.LogClass.USAGE, logTypeFlags)
                Case SolratoUserAccessLevels.Developer
                    UsageLog.LogUsage("BIAdeveloper", InstrumentManagement.LogClass.USAGE, logTypeFlags)
                Case SolratoUserAccessLevels.Administrator
                    UsageLog.LogUsage("BIAadministrator", InstrumentManagement.LogClass.USAGE, logTypeFlags)
            End Select
        Else
            UsageLog.LogUsage("StandardVersion", InstrumentManagement.LogClass.USAGE, logTypeFlags)
        End If
    End Sub

    ' Logs the events (<name>,<creation time>,<registration date>) related to online actions/states
    Private Sub GoingOnlineOrOffline(ByVal online As Boolean)
        ' if the software is already in online/offline state  don't log the (un)registration 
        ' and current software update info
        If _isCurrentlyOnline = online Then Return
        ' Check the state change
        If online Then
            ' Going online logs both registration flags. Going offline logs the matching
            ' deregistration flags.
            OnlineUsageLog(InstrumentManagement.LogType.TIMINGSTART Or _
                           InstrumentManagement.LogType.COUNT)
            ' log the software update event
            If SoftwareUpdates.IsAvailable Then
                ' Updates are numbered from 1 in enumeration order. For example, three
                ' installed updates are logged as 1, 2 and 3.
                Dim Index As Integer = 1
                For Each item As SoftwareUpdates.UpdateItem In SoftwareUpdates.Updates
                    UsageLog.LogSoftwareUpdate(Index, item.Description)
                    Index += 1
                Next
            Else ' no software updates
                UsageLog.LogNoSoftwareUpdatesInstalled()
            End If
        Else
            OnlineUsageLog(InstrumentManagement.LogType.TIMINGEND Or _
                           InstrumentManagement.LogType.TIMINGEND_MAXTIME)
            ' Closes an open standby registration, so every standby registration gets a
            ' deregistration even when the instrument disconnects while in standby.
            If _isStandbyRunning Then
                UsageLog.LogUsage("Standby", InstrumentManagement.LogClass.USAGE, InstrumentManagement.LogType.TIMINGEND)
                _isStandbyRunning = False
            End If
        End If
        ' Recorded only after logging succeeds. If a log call throws, the state is unchanged
        ' and the next event repeats the logging.
        _isCurrentlyOnline = online
    End Sub

#End Region

#Region "Event Handling"

    Private WithEvents _instrumentManager As InstrumentManagement.InstrumentManager
    ''' <summary>
    ''' Starts False, so a disconnection before any connection logs nothing.
    ''' </summary>
    Private _isCurrentlyOnline As Boolean

    Private _isStandbyRunning As Boolean
    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As InstrumentManagement.ConnectionEventArgs) _
        Handles _instrumentManager.Connection
        Try
            ' Every connection state other than Connected is treated as offline.
            If e.Connection = InstrumentManagement.InstrumentConnectionState.Ready Then
                GoingOnlineOrOffline(True)
            Else
                GoingOnlineOrOffline(False)
            End If
            ' Runs on every connection event, even when the online state did not change.
            UpdateUserInterface()


        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(mainForm_gb, ex)
        End Try
    End Sub
    Private _currentUserLevel As CurrentUserAccessLevel

    ''' <summary>
    ''' Creates the event log when standby is getting activated or a physical standby key is pressed
    ''' </summary>
    Private Sub _instrumentManager_Standby(ByVal sender As Object, ByVal e As InstrumentManagement.StandbyEventArgs) _
        Handles _instrumentManager.Standby
        Try
            Select Case e.StandbyState
                Case InstrumentManagement.StandbyState.RUN, _
                    InstrumentManagement.StandbyState.STARTING

                    'Registration for Standby event:
                    If Not _isStandbyRunning Then
                        ' RUN and STARTING can both arrive. The flag makes sure only
                        ' the first one registers.
                        UsageLog.LogUsage("Standby", InstrumentManagement.LogClass.USAGE, InstrumentManagement.LogType.TIMINGSTART)
                    End If
                    _isStandbyRunning = True

                ' ENDING counts as leaving standby and closes the registration.
                Case InstrumentManagement.StandbyState.ENDING, _
                     InstrumentManagement.StandbyState.IDLE

                    'De-Registration for Standby event:
                    If _isStandbyRunning Then
                        UsageLog.LogUsage("Standby", InstrumentManagement.LogClass.USAGE, InstrumentManagement.LogType.TIMINGEND)
                    End If
                    _isStandbyRunning = False

            End Select
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(mainForm_gb, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_AbortState(ByVal sender As Object, ByVal e As InstrumentManagement.AbortStateEventArgs) _
Handles _instrumentManager.AbortState
        Try
            ' An abort only needs a refresh. Busy state is read from the instrument when the
            ' forms update.
            UpdateUserInterface()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(mainForm_gb, ex)
        End Try
    End Sub

    Private _mainForm As MainForm
#End Region

End Class
