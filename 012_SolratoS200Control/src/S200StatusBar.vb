' Implements a status bar control that shows instrument connection, run progress, countdowns,
' temperatures and standby on labels in two strips, with a third strip shown instead when no
' instrument is connected. Status texts are kept as StatusMessageItem entries looked up by
' StatusItem id. ShowStatus and HideStatus toggle an entry, then UpdateMainStatus or
' UpdateLowerLeftStatus picks the highest-priority enabled text for each label again. Events from
' the InstrumentManager singleton drive most changes, and message texts come from a resource file
' keyed by enum member name. The countdown timer and the progress flag take over the main label
' while active and block ordinary status texts, the temperature timer alternates two temperature
' texts, and the duration timer shows elapsed run time.
Imports System.Resources
Imports System.Reflection
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Drawing.Drawing2D
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' Every main-status text is written to both the connected and the not-connected label, so
''' switching ConnectedToInstrument never reveals a stale text on the other strip.
''' </summary>
Public Class S200StatusBar

#Region " Data"

    ''' <summary>
    ''' Shared, yet reassigned by every constructor call; the Shared GetMessage functions read it,
    ''' so they work only once at least one instance has been constructed.
    ''' </summary>
    Private Shared _resourceManager As ResourceManager

    ''' <summary>
    ''' Items created without a position argument feed the upper and main labels through
    ''' UpdateMainStatus; each carries its own message and enabled flag, so several can be set at
    ''' once and the update code chooses among them.
    ''' </summary>
    Dim _progressBarStatus As New StatusMessageItem           'Progress bar
    Dim _countdownStatus As New StatusMessageItem             'Displayed below progress bar
    Dim _dockStatus As New StatusMessageItem                  'Undocked
    Dim _chipStatus As New StatusMessageItem                  'Sensorchip info
    Dim _runStatus As New StatusMessageItem                   'Running method (<method> <Sample>) etc
    Dim _runPartStatus As New StatusMessageItem               'Displayed at lowest position
    Dim _abortStatus As New StatusMessageItem                 'Aborting run etc
    Dim _standbyStatus As New StatusMessageItem               'Inserted into run part status
    ''' <summary>
    ''' The two items built with LowerLeftPanel are the only ones routed to UpdateLowerLeftStatus by
    ''' ShowStatus and HideStatus.
    ''' </summary>
    Dim _lowerLeftPanelStatus As New StatusMessageItem(StatusMessageItemPosition.LowerLeftPanel)  'Lower left panel
    Dim _rackTemperatureStatus As New StatusMessageItem(StatusMessageItemPosition.LowerLeftPanel) 'Lower left panel

    Private _connectedToInstrument As Boolean = True 'To cope with that the initiation of the statusbar runs before the initiation of the form....

    ''' <summary>
    ''' Maps each StatusItem id to one of the items above, so public callers address items by id
    ''' instead of by field.
    ''' </summary>
    Dim _statusMap As New Hashtable

    ''' <summary>
    ''' -1 marks a missing reading; UpdateTemperatureStatus treats any value at or below zero as
    ''' missing and formats a blank in its place.
    ''' </summary>
    Dim _refereceTemperature As Single = -1
    Dim _actualTemperature As Single = -1
    Dim _stabileTemperature As Boolean = True
    Dim _temperatureControlActive As Boolean

    'Flashing temperature text
    Private _flashingTemperature As New FlashingStatusText

    'Progress bar
    Dim _progressPercent As Integer
    ''' <summary>
    ''' True while the main label is painted as a progress bar; it keeps ordinary main text and
    ''' countdown text from being written over the bar.
    ''' </summary>
    Dim _showProgress As Boolean

    ''' <summary>
    ''' Nothing when no countdown runs; InternalStopCountdown clears it, and the countdown tick
    ''' stops its timer when it finds it Nothing.
    ''' </summary>
    Dim _countdownTimerData As CountdownTimerData

    ''' <summary>
    ''' Set at run start; the duration tick measures elapsed time from this moment.
    ''' </summary>
    Private _durationStartTime As DateTime

    ''' <summary>
    ''' WithEvents, so the Handles clauses below attach as soon as the constructor assigns the
    ''' singleton.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager

    Private WithEvents _parentForm As System.Windows.Forms.Form

#End Region

#Region " Constructors & destructors "

    Public Sub New()
        InitializeComponent()

        ' The resource base name is built from this control's namespace, so the resource file must
        ' sit in the same namespace.
        _resourceManager = New MyResourceManager(Me.GetType().Namespace + ".S200StatusBarMessages", Assembly.GetExecutingAssembly)

        ' Hashtable.Add throws on a repeated key, so each id is added once; an id not added here
        ' makes GetStatusMessageItem return Nothing and ShowStatus fail.
        _statusMap.Add(StatusItem.Chip, _chipStatus)
        _statusMap.Add(StatusItem.Dock, _dockStatus)
        _statusMap.Add(StatusItem.ProgressBar, _progressBarStatus)
        _statusMap.Add(StatusItem.Countdown, _countdownStatus)
        _statusMap.Add(StatusItem.Run, _runStatus)
        _statusMap.Add(StatusItem.RunPart, _runPartStatus)
        _statusMap.Add(StatusItem.Abort, _abortStatus)
        _statusMap.Add(StatusItem.Standby, _standbyStatus)
        _statusMap.Add(StatusItem.LowerLeftPanelStatus, _lowerLeftPanelStatus)
        _statusMap.Add(StatusItem.RackTemperature, _rackTemperatureStatus)

        ' Labels start blank and get text only once status calls or events arrive.
        _temperatureLabel.Text = ""
        _lowerLeftLabel.Text = ""
        _runStatusLabel.Text = ""
        _connectionLabel.Text = ""
        _connectionLabelNotConnected.Text = ""

        'Time status
        _durationTimeStatusLabel.Text = ""
        _calculatedTimeStatusLabel.Text = ""
        ' Time labels stay hidden until ShowCalculatedRuntime or the first duration tick writes
        ' them.
        _durationTimeStatusLabel.Visible = False
        _calculatedTimeStatusLabel.Visible = False

        ' Assigning the WithEvents field here wires all instrument event handlers of this control.
        _instrumentManager = InstrumentManager.Instance

    End Sub

#End Region

#Region " Properties "

    Public Property ConnectedToInstrument() As Boolean
        Get
            Return _connectedToInstrument
        End Get
        Set(ByVal Value As Boolean)
            ' Acts only on a real change, so repeated assignments with the same value do not touch
            ' visibility or size.
            If Value <> _connectedToInstrument Then
                _connectedToInstrument = Value
                _statusStripLower.Visible = _connectedToInstrument
                _statusStripUpper.Visible = _connectedToInstrument
                _statusStripNotconnected.Visible = Not _connectedToInstrument

                If _connectedToInstrument Then
                    ' Height follows the visible strips: both rows when connected, only the single
                    ' not-connected strip otherwise.
                    Height = _statusStripLower.Height + _statusStripUpper.Height
                Else
                    ' Docked at the bottom so the lone strip fills the shrunken control.
                    _statusStripNotconnected.Dock = DockStyle.Bottom
                    Height = _statusStripNotconnected.Height
                End If
            End If
        End Set
    End Property

#End Region

#Region " Controlling the status bar "

    ''' <summary>
    ''' Takes a duration in seconds and shows it rounded up to whole minutes, with hours only when
    ''' at least one hour remains.
    ''' </summary>
    Public Sub ShowCalculatedRuntime(ByVal calculatedTime As Integer)

        Dim calcTime As New TimeSpan(0, 0, calculatedTime)

        Dim runTimeText As String = ""

        Dim hours As Integer = CInt(System.Math.Floor(calcTime.TotalHours))
        Dim minutes As Integer = calcTime.Minutes
        ' Any leftover seconds add a minute: 3725 s is 1 h 2 min 5 s, so minutes become 3 and the
        ' text is "1 h 3 min".
        If calcTime.Seconds > 0 Then minutes += 1
        ' Rounding can reach 60 minutes: 3599 s gives 59 min 59 s, rounded to 60, carried into the
        ' hours as "1 h 0 min".
        If minutes > 59 Then
            hours += 1
            minutes -= 60
        End If

        ' Under one hour only minutes appear, for example 90 s gives "2 min".
        If hours > 0 Then
            runTimeText = CStr(hours) + " h "
        End If
        runTimeText += CStr(minutes) + " min"

        If Not _calculatedTimeStatusLabel.Visible Then
            _calculatedTimeStatusLabel.Visible = True
        End If
        _calculatedTimeStatusLabel.Text = "Estimated run time: " + runTimeText + "     "

    End Sub

    ''' <summary>
    ''' The resource text is a format string whose placeholder is filled with the configured COM
    ''' port.
    ''' </summary>
    Public Sub ShowConnectionStatus(ByVal status As ConnectionStatusMessages)

        _connectionLabel.Text = String.Format(GetMessage(status), S200Settings.ComPort)
        _connectionLabelNotConnected.Text = _connectionLabel.Text

    End Sub
    ''' <summary>
    ''' Same as above but the placeholder takes the caller's text, used for load messages that have
    ''' no resource entry.
    ''' </summary>
    Public Sub ShowConnectionStatus(ByVal status As ConnectionStatusMessages, ByVal argument As String)

        _connectionLabel.Text = String.Format(GetMessage(status), argument)
        _connectionLabelNotConnected.Text = _connectionLabel.Text

    End Sub


    ''' <summary>
    ''' Enables the item with the resource text for the message id and refreshes only the label that
    ''' the item's position feeds.
    ''' </summary>
    Public Sub ShowStatus(ByVal statusItemId As StatusItem, ByVal statusMessage As MainStatusMessages)
        Dim statusMessageItem As StatusMessageItem = GetStatusMessageItem(statusItemId)
        statusMessageItem.message = GetMessage(statusMessage)
        statusMessageItem.enabled = True

        If statusMessageItem.position = StatusMessageItemPosition.LowerLeftPanel Then
            UpdateLowerLeftStatus()
        Else
            UpdateMainStatus()
        End If
    End Sub
    ''' <summary>
    ''' The resource text is used as a format string and filled with argument.
    ''' </summary>
    Public Sub ShowStatus(ByVal statusItemId As StatusItem, ByVal statusMessage As MainStatusMessages, ByVal argument As Object)
        Dim statusMessageItem As StatusMessageItem = GetStatusMessageItem(statusItemId)
        statusMessageItem.message = String.Format(GetMessage(statusMessage), argument)
        statusMessageItem.enabled = True

        If statusMessageItem.position = StatusMessageItemPosition.LowerLeftPanel Then
            UpdateLowerLeftStatus()
        Else
            UpdateMainStatus()
        End If
    End Sub
    ''' <summary>
    ''' Takes literal text, used for messages built elsewhere such as the rack temperature line.
    ''' </summary>
    Public Sub ShowStatus(ByVal statusItemId As StatusItem, ByVal statusMessage As String)
        Dim statusMessageItem As StatusMessageItem = GetStatusMessageItem(statusItemId)
        statusMessageItem.message = statusMessage
        statusMessageItem.enabled = True

        If statusMessageItem.position = StatusMessageItemPosition.LowerLeftPanel Then
            UpdateLowerLeftStatus()
        Else
            UpdateMainStatus()
        End If
    End Sub

    ''' <summary>
    ''' Disables the item but leaves its message; the label then falls back to the next enabled item
    ''' in the update priority.
    ''' </summary>
    Public Sub HideStatus(ByVal statusItemId As StatusItem)
        Dim statusMessageItem As StatusMessageItem = GetStatusMessageItem(statusItemId)
        statusMessageItem.enabled = False

        If statusMessageItem.position = StatusMessageItemPosition.LowerLeftPanel Then
            UpdateLowerLeftStatus()
        Else
            UpdateMainStatus()
        End If
    End Sub

#Region " Progress "

    ''' <summary>
    ''' The first call clears the label texts so the painted bar is not mixed with text; later calls
    ''' only store the new percentage. Refresh repaints at once, and the Paint handler draws the bar
    ''' from _progressPercent.
    ''' </summary>
    Public Sub ShowProgress(ByVal percent As Integer)
        Try
            If Not _showProgress Then
                _progressPercent = percent
                _showProgress = True
                _mainStatusLabel.Text = ""
                _mainStatusLabelNotconnected.Text = ""
            Else
                _progressPercent = percent
            End If
            _statusStripLower.Refresh()
            _statusStripNotconnected.Refresh()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Public Sub HideProgress()
        Try
            If _showProgress Then
                _progressBarStatus.enabled = False
                ' Must be cleared before UpdateMainStatus, which writes the main label only while
                ' no progress is shown.
                _showProgress = False
                UpdateMainStatus()
                ' Invalidate so the next paint no longer draws the bar over the restored text.
                _mainStatusLabel.Invalidate()
                _mainStatusLabelNotconnected.Invalidate()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region

#Region " Countdown running time"

    ''' <summary>
    ''' Starts a countdown identified by a time log id; the countdown data object supplies the text
    ''' on each tick.
    ''' </summary>
    Public Sub StartCountdown(ByVal countdownId As TimeLogIds)
        _countdownTimerData = New CountdownTimerData(countdownId)
        InternalStartCountdown()
    End Sub

    ''' <summary>
    ''' Starts a countdown with an explicit message and a length in seconds.
    ''' </summary>
    Public Sub StartCountdown(ByVal countdownMessage As String, ByVal seconds As Integer)
        _countdownTimerData = New CountdownTimerData(countdownMessage, seconds)
        InternalStartCountdown()
    End Sub

    ''' <summary>
    ''' StopAndSave keeps the measured time, while AbandonCountdown discards it via StopAndDiscard;
    ''' both then restore the label.
    ''' </summary>
    Public Sub StopCountdown()
        If Not _countdownTimerData Is Nothing Then
            _countdownTimerData.StopAndSave()
        End If
        InternalStopCountdown()
    End Sub

    Public Sub AbandonCountdown()
        If Not _countdownTimerData Is Nothing Then
            _countdownTimerData.StopAndDiscard()
        End If
        InternalStopCountdown()
    End Sub

#End Region

#End Region

#Region " Temperature "

    ''' <summary>
    ''' Caches the latest readings so the parameterless overload can redraw later, for example after
    ''' a connection change, without new data.
    ''' </summary>
    Public Sub UpdateTemperatureStatus(ByVal temeratureControlActive As Boolean, ByVal referenceTemperature As Single, ByVal actualTemperature As Single, ByVal stabileTemperature As Boolean)
        _temperatureControlActive = temeratureControlActive
        _refereceTemperature = referenceTemperature
        _actualTemperature = actualTemperature
        _stabileTemperature = stabileTemperature

        UpdateTemperatureStatus()
    End Sub

    Public Sub UpdateTemperatureStatus()

        Dim instrumentOnLine As Boolean = InstrumentManager.Instance.InstrumentState.InstrumentOnline

        ' Flashing ends once the temperature is stable, the instrument is offline or control is
        ' off; only the online, active, unstable case keeps the timer running.
        If _temperatureTimer.Enabled Then
            If _stabileTemperature OrElse Not instrumentOnLine OrElse Not _temperatureControlActive Then
                _temperatureTimer.Stop()
            End If
        End If

        If Not instrumentOnLine Then
            _temperatureLabel.Text = ""
        Else
            If Not _temperatureControlActive Then
                Dim message As String = GetMessage(TemperatureStatusMessages.TemperatureInactive)
                ' Reset returns the flash to its first state, so a later flashing phase starts on
                ' the actual temperature in FirstColor.
                _flashingTemperature.Reset()
                _temperatureLabel.ForeColor = _flashingTemperature.FirstColor
                _temperatureLabel.Text = message
            Else

                Dim message As String
                If _stabileTemperature Then
                    message = GetMessage(TemperatureStatusMessages.StableTemperature)
                Else
                    message = GetMessage(TemperatureStatusMessages.UnstableTemperature)
                End If

                ' A missing actual reading fills the placeholder with a space instead of a number.
                If _actualTemperature <= 0 Then
                    _flashingTemperature.FirstText = String.Format(message, " ")
                Else
                    Dim text As String = S200Settings.FormatActualTemperature(_actualTemperature, False)
                    _flashingTemperature.FirstText = String.Format(message, text)
                End If

                ' Stable shows the first text steadily; unstable makes the set temperature the
                ' second text and lets the 1 s timer alternate between the two.
                If _stabileTemperature Then
                    _temperatureLabel.ForeColor = _flashingTemperature.FirstColor
                    _temperatureLabel.Text = _flashingTemperature.FirstText
                Else
                    message = GetMessage(TemperatureStatusMessages.SetTemperature)
                    If _refereceTemperature <= 0 Then
                        _flashingTemperature.SecondText = String.Format(message, " ")
                    Else
                        Dim text As String = S200Settings.FormatSetTemperature(_refereceTemperature, False)
                        _flashingTemperature.SecondText = String.Format(message, text)
                    End If
                    ' Interval and start are applied only when idle; a timer already running keeps
                    ' toggling and picks up the texts just updated.
                    If Not _temperatureTimer.Enabled Then
                        _temperatureTimer.Interval = 1000
                        _temperatureTimer.Start()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two-state holder for the flashing temperature text: CurrentText and CurrentColor both follow
    ''' one flag that ToggleFlash flips and Reset returns to the first pair. UpdateTemperatureStatus
    ''' fills the texts and the temperature tick reads them.
    ''' </summary>
    Private Class FlashingStatusText
        Public FirstText As String = ""
        Public SecondText As String = ""
        Public FirstColor As Color = Color.Black
        Public SecondColor As Color = Color.Red
        Private _useFirstItem As Boolean = True

        Public ReadOnly Property CurrentText() As String
            Get
                If _useFirstItem Then
                    Return FirstText
                Else
                    Return SecondText
                End If
            End Get
        End Property

        Public ReadOnly Property CurrentColor() As Color
            Get
                If _useFirstItem Then
                    Return FirstColor
                Else
                    Return SecondColor
                End If
            End Get
        End Property

        Public Sub ToggleFlash()
            _useFirstItem = Not _useFirstItem
        End Sub

        Public Sub Reset()
            _useFirstItem = True
        End Sub
    End Class


#End Region

#Region " Read messages "

    ''' <summary>
    ''' The resource key is the enum member name; for example
    ''' TemperatureStatusMessages.RackTemperature reads the key "RackTemperature". One overload per
    ''' message enum keeps callers type-checked.
    ''' </summary>
    Private Shared Function GetMessage(ByVal id As ConnectionStatusMessages) As String
        Return _resourceManager.GetString(id.ToString())
    End Function
    Private Shared Function GetMessage(ByVal id As MainStatusMessages) As String
        Return _resourceManager.GetString(id.ToString())
    End Function
    Private Shared Function GetMessage(ByVal id As TemperatureStatusMessages) As String
        Return _resourceManager.GetString(id.ToString())
    End Function

#End Region

#Region " Update status "

    ''' <summary>
    ''' The general lower-left message wins over the rack temperature; with neither enabled the
    ''' label is cleared.
    ''' </summary>
    Private Sub UpdateLowerLeftStatus()
        'Lower left Status (sample/rack compartment temperature, rack/sample compartment pressure)
        Dim text As String = ""

        If _lowerLeftPanelStatus.enabled Then
            text = _lowerLeftPanelStatus.message
        ElseIf _rackTemperatureStatus.enabled Then
            text = _rackTemperatureStatus.message
        End If

        _lowerLeftLabel.Text = text

    End Sub

    Private Sub UpdateMainStatus()
        'Upper Status
        Dim text As String = ""
        ' Upper label: run text takes priority over chip text, and with neither the label is
        ' blanked.
        If _runStatus.enabled Then
            text = _runStatus.message
        ElseIf _chipStatus.enabled Then
            text = _chipStatus.message
        End If
        _runStatusLabel.Text = text

        ' The main label is left alone while a progress or countdown item is enabled, progress is
        ' shown or the countdown timer runs, so those owners keep the label.
        If Not _progressBarStatus.enabled AndAlso Not _countdownStatus.enabled Then
            'Main Status
            text = ""
            If Not _showProgress AndAlso Not _countdownTimer.Enabled Then
                ' Priority is abort first, then during a run only the run-part text or blank, then
                ' undocked, then standby.
                If _abortStatus.enabled Then
                    text = _abortStatus.message
                Else
                    If _runStatus.enabled Then
                        If _runPartStatus.enabled Then
                            text = _runPartStatus.message
                        Else
                            text = ""
                        End If
                    ElseIf _dockStatus.enabled Then
                        text = _dockStatus.message
                    ElseIf _standbyStatus.enabled Then
                        text = _standbyStatus.message
                    End If
                End If

                _mainStatusLabel.Text = text
                _mainStatusLabelNotconnected.Text = text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for an id missing from the map.
    ''' </summary>
    Private Function GetStatusMessageItem(ByVal statusItemId As StatusItem) As StatusMessageItem
        Return CType(_statusMap(statusItemId), StatusMessageItem)
    End Function

#End Region

#Region " Countdown status "

    ''' <summary>
    ''' Text-only countdown used by the file tag handler for messages ending in "#".
    ''' </summary>
    Private Sub StartCountdown(ByVal countdownText As String)
        'Main Status
        _countdownTimerData = New CountdownTimerData(countdownText)
        InternalStartCountdown()
    End Sub

    Private Sub InternalStartCountdown()
        ' A fixed highlight colour pair marks the label as counting down until
        ' InternalStopCountdown restores the system colours.
        _mainStatusLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(180, Byte), Integer))
        _mainStatusLabelNotconnected.BackColor = _mainStatusLabel.BackColor
        _mainStatusLabel.ForeColor = System.Drawing.Color.Black
        _mainStatusLabelNotconnected.ForeColor = _mainStatusLabel.ForeColor
        _countdownTimer.Interval = 500
        _countdownTimer.Start()
        ' Calls the tick directly so the text appears at once, not only after the first 500 ms
        ' interval.
        _countdownTimer_Tick(Me, Nothing)
    End Sub

    Private Sub InternalStopCountdown()
        ' Colours are restored only if a countdown existed.
        If Not _countdownTimerData Is Nothing Then
            _mainStatusLabel.BackColor = System.Drawing.SystemColors.Control
            _mainStatusLabelNotconnected.BackColor = _mainStatusLabel.BackColor
            _mainStatusLabel.ForeColor = System.Drawing.SystemColors.ControlText
            _mainStatusLabelNotconnected.ForeColor = _mainStatusLabel.ForeColor
            _countdownTimerData = Nothing
        End If
        ' The timer must be stopped before UpdateMainStatus, which skips the main label while the
        ' countdown timer is enabled.
        _countdownTimer.Stop()
        UpdateMainStatus()
    End Sub

#End Region

#Region " Individual status items "

    Private Sub UpdateSensorChipStatus()
        Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState

        ' Chip text is shown only while docked and online; docked with no chip object shows the
        ' unknown-chip message, any other state hides it.
        If state.ChipState = ChipState.DOCKED AndAlso state.InstrumentOnline Then
            If state.Chip Is Nothing Then
                ShowStatus(StatusItem.Chip, MainStatusMessages.CurrentChipIsUnknown)
            Else
                ShowStatus(StatusItem.Chip, MainStatusMessages.CurrentChip, state.Chip.ChipName)
            End If
        Else
            HideStatus(StatusItem.Chip)
        End If
    End Sub

#End Region

#Region " Progress bar drawing "

    ''' <summary>
    ''' Paints a percentage bar: a blue part proportional to fillPercent, the rest in backColor, and
    ''' the number centred, white over the blue part and in foreColor over the rest.
    ''' </summary>
    Private Shared Sub DrawProgress(ByVal fillPercent As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByVal font As Font, ByVal foreColor As Color, ByVal backColor As Color)

        ' Composed in an off-screen bitmap compatible with g, then copied in one DrawImageUnscaled
        ' call.
        Dim b As New Bitmap(bounds.Width, bounds.Height, g)

        Dim bg As Graphics = Graphics.FromImage(b)

        'Fill progress area
        Dim progressBounds As New Rectangle(New Point(0, 0), bounds.Size)
        If fillPercent > 0 Then
            ' Integer division: width 200 at 37% gives 74 px of blue, leaving 126 px for the rest.
            progressBounds.Width = (progressBounds.Width * fillPercent) \ 100
            If progressBounds.Width > 0 Then
                bg.FillRectangle(Brushes.Blue, progressBounds)
            End If
        Else
            ' Zero or negative percent leaves no blue part, so the whole width gets the back
            ' colour.
            progressBounds.Width = 0
        End If

        'Draw progress text
        Dim text As String = fillPercent.ToString()
        Dim size As SizeF = bg.MeasureString(text, font)
        Dim progressTextBounds As Rectangle = New Rectangle((bounds.Width \ 2) - CInt(size.Width) \ 2, (bounds.Height \ 2) - CInt(size.Height) \ 2, _
                                                            CInt(size.Width), CInt(size.Height))
        ' The white text is drawn first across the whole width; painting the rest area afterwards
        ' covers the white digits there, which are redrawn below in the fore colour.
        bg.DrawString(text, font, Brushes.White, progressTextBounds.X, progressTextBounds.Y)

        'Fill rest of progress
        Dim restBounds As Rectangle = New Rectangle(progressBounds.Right, 0, bounds.Width - progressBounds.Width, bounds.Height)
        Dim brush As Brush = New SolidBrush(backColor)
        bg.FillRectangle(brush, restBounds)
        brush.Dispose()

        Dim clipRegion As New Region(restBounds)
        ' Clipping to the rest area keeps the fore-coloured text from overwriting the white digits
        ' on the blue part.
        bg.Clip = clipRegion
        brush = New SolidBrush(foreColor)
        bg.DrawString(text, font, brush, progressTextBounds.X, progressTextBounds.Y)
        brush.Dispose()

        g.DrawImageUnscaled(b, bounds.X, bounds.Y)

        ' The region, graphics and bitmap are created per paint and disposed here.
        clipRegion.Dispose()
        bg.Dispose()
        b.Dispose()

    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' ParentForm is read at load, once the control sits on its form.
        _parentForm = Me.ParentForm
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Invalidate(True) also repaints the child strips and labels so they reflect the new
        ' enabled state.
        Invalidate(True)
    End Sub


    ''' <summary>
    ''' Serves both main labels; draws only while progress is shown, using bounds from the item's
    ''' own size at the origin and the main label's font and colours for both.
    ''' </summary>
    Private Sub _mainStatusLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _mainStatusLabel.Paint, _
                                                                                                                        _mainStatusLabelNotconnected.Paint
        Try
            If _showProgress Then
                Dim bounds As Rectangle
                If TypeOf sender Is ToolStripItem Then
                    bounds = New Rectangle(Point.Empty, CType(sender, ToolStripItem).Size)
                Else
                    bounds = CType(sender, System.Windows.Forms.Control).ClientRectangle
                End If
                DrawProgress(_progressPercent, e.Graphics, bounds, _mainStatusLabel.Font, _mainStatusLabel.ForeColor, _mainStatusLabel.BackColor)
            End If
        Catch ex As Exception
            ' The static flag stays set while the dialog is open, so an exception repeated by
            ' repaints during that time exits without opening another dialog.
            Static recursing As Boolean = False
            If recursing Then Exit Sub
            recursing = True
            ExceptionDialogBox.ShowDialog(ex)
            recursing = False
        End Try
    End Sub

#End Region

#Region " Timers "

    Private Sub _temperatureTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _temperatureTimer.Tick
        Try
            ' Each tick flips between actual and set temperature text and their colours.
            _flashingTemperature.ToggleFlash()
            _temperatureLabel.ForeColor = _flashingTemperature.CurrentColor
            _temperatureLabel.Text = _flashingTemperature.CurrentText
        Catch ex As Exception
            Static recursing As Boolean = False
            If recursing Then Exit Sub
            recursing = True
            ExceptionDialogBox.ShowDialog(ex)
            recursing = False
        End Try
    End Sub

#End Region

#Region " Instrument manager events "

#Region " Temperatures "

    Private Sub _instrumentManager_AnalysisTemperature(ByVal sender As Object, ByVal e As AnalysisTemperatureEventArgs) Handles _instrumentManager.AnalysisTemperature
        Try
            ' Forwards the event readings to the caching overload.
            UpdateTemperatureStatus(e.TemperatureControlActive, e.ReferenceTemperature, e.ActualTemperature, e.StabileTemperature)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Non-positive readings become empty strings; the resource format takes the actual then the
    ''' reference value as arguments, and the result goes to the lower-left label through the
    ''' literal-text ShowStatus.
    ''' </summary>
    Private Sub _instrumentManager_RackTemperature(ByVal sender As Object, ByVal e As RackTemperatureEventArgs) Handles _instrumentManager.RackTemperature
        Try
            Dim actualRackTemp As String
            If e.ActualRackTemperature > 0 Then
                actualRackTemp = e.ActualRackTemperature.ToString()
            Else
                actualRackTemp = ""
            End If

            Dim refRackTemp As String
            If e.ReferenceRackTemperature > 0 Then
                refRackTemp = e.ReferenceRackTemperature.ToString()
            Else
                refRackTemp = ""
            End If
            Dim message As String = GetMessage(TemperatureStatusMessages.RackTemperature)
            ShowStatus(StatusItem.RackTemperature, String.Format(message, actualRackTemp, refRackTemp))
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region

#Region " Instrument state changed "

    Private Sub _instrumentManager_StateChanged(ByVal sender As Object, ByVal e As StateChangedEventArgs) Handles _instrumentManager.StateChanged
        Try
            Dim state As InstrumentState = _instrumentManager.InstrumentState
            ' Only chip state changes are handled; other state ids are ignored.
            Select Case e.ChangedState
                Case InstrumentManagement.StateId.ChipState
                    If state.ChipState = InstrumentManagement.ChipState.Undocked Then
                        ShowStatus(StatusItem.Dock, MainStatusMessages.Undocked)
                    Else
                        HideStatus(StatusItem.Dock)
                    End If

                    ' Runs after the dock status so the chip text follows the same chip state
                    ' change.
                    UpdateSensorChipStatus()

            End Select
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub


#End Region

#Region " Standby "

    Private Sub _instrumentManager_Standby(ByVal sender As Object, ByVal e As StandbyEventArgs) Handles _instrumentManager.Standby
        Try
            Select Case e.StandbyState
                Case StandbyState.Starting
                    ShowStatus(StatusItem.Standby, MainStatusMessages.StartingStandby)

                Case StandbyState.RUN
                    Dim remaining As Double
                    ' Strictly greater thresholds: 129600 s shows 1.5 days, exactly 86400 s falls
                    ' to hours as 24, and exactly 3600 s falls to minutes as 60. The / operator
                    ' yields a Double, so fractions reach the format string.
                    If e.TimeInSeconds > (60 * 60 * 24) Then
                        'Days
                        remaining = e.TimeInSeconds / (60 * 60 * 24)
                        ShowStatus(StatusItem.Standby, MainStatusMessages.RunningStandbyRemainingDays, remaining)
                    ElseIf e.TimeInSeconds > (60 * 60) Then
                        'Hours
                        remaining = e.TimeInSeconds / (60 * 60)
                        ShowStatus(StatusItem.Standby, MainStatusMessages.RunningStandbyRemainingHours, remaining)
                    Else
                        'Minutes
                        remaining = e.TimeInSeconds / (60)
                        ShowStatus(StatusItem.Standby, MainStatusMessages.RunningStandbyRemainingMinutes, remaining)
                    End If


                Case StandbyState.Ending
                    ShowStatus(StatusItem.Standby, MainStatusMessages.EndingStandby)

                ' Any other standby state removes the standby text.
                Case Else
                    HideStatus(StatusItem.Standby)

            End Select
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region

    Private Sub _instrumentManager_FileTagCommand(ByVal sender As Object, ByVal e As FileTagCommandEventArgs) Handles _instrumentManager.FileTagCommand
        Try
            ' The prefix test ignores case, while Substring(10) just drops the ten prefix
            ' characters of the original tag.
            If e.Tag.ToUpper.StartsWith("STATUSMSG=") Then
                e.Handled = True

                ' Underscores stand for spaces: "STATUSMSG=Wash_step#" becomes "Wash step#", which
                ' starts a countdown titled "Wash step".
                Dim message As String = e.Tag.Replace("_"c, " "c)
                message = message.Substring(10)

                ' Any running countdown is stopped and its time saved before the new text takes
                ' effect.
                StopCountdown()
                If message.EndsWith("#") Then
                    StartCountdown(message.Substring(0, message.Length - 1))
                Else
                    _runPartStatus.message = message
                    ' Empty or whitespace-only text disables the run-part item, letting the main
                    ' label fall back.
                    _runPartStatus.enabled = (message.Trim.Length > 0)
                End If

                UpdateMainStatus()

            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' At run end, clears the countdown, run and run-part texts and hides both time labels.
    ''' </summary>
    Private Sub _instrumentManager_RunReady(ByVal sender As Object, ByVal e As RunReadyEventArgs) Handles _instrumentManager.RunReady
        Try
            ' Stop and abandon current countdown, if any
            AbandonCountdown()

            ' Turn off undocked warning
            _runPartStatus.enabled = False

            'Clear main/upper status 
            _runStatus.enabled = False
            ' HideStatus also refreshes the main label, now without run or run-part text.
            HideStatus(StatusItem.Run)

            'Clear running time status
            _durationTimer.Stop()
            _durationTimeStatusLabel.Text = ""
            _calculatedTimeStatusLabel.Text = ""
            _durationTimeStatusLabel.Visible = False
            _calculatedTimeStatusLabel.Visible = False

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles _instrumentManager.Connection
        Try

            ' Progress is kept only while loading; every other connection state removes the bar
            ' first.
            If e.Connection <> InstrumentConnectionState.LoadingInstrument Then
                HideProgress()
            End If
            Select Case e.Connection
                Case InstrumentConnectionState.NotConnected
                    ShowConnectionStatus(ConnectionStatusMessages.NotConnected)
                    ConnectedToInstrument = False
                    AbandonCountdown()

                Case InstrumentConnectionState.Offline
                    ShowConnectionStatus(ConnectionStatusMessages.Offline)
                    AbandonCountdown()

                Case InstrumentConnectionState.LoadingInstrument
                    AbandonCountdown()
                    ' Known load texts must match exactly, including case; any other text is shown
                    ' through the UnknownLoadMessage format.
                    If String.Compare(e.LoadMessage, "Loading Instrument") = 0 Then
                        ShowConnectionStatus(ConnectionStatusMessages.LoadingInstrument)
                    ElseIf String.Compare(e.LoadMessage, "Loading Configuration") = 0 Then
                        ShowConnectionStatus(ConnectionStatusMessages.LoadingConfiguration)
                    ElseIf String.Compare(e.LoadMessage, "Restarting Instrument") = 0 Then
                        ShowConnectionStatus(ConnectionStatusMessages.RestartingInstrument)
                    Else
                        ShowConnectionStatus(ConnectionStatusMessages.UnknownLoadMessage, e.LoadMessage)
                    End If
                    ShowProgress(e.Progress)

                Case InstrumentConnectionState.Initiating
                    ShowConnectionStatus(ConnectionStatusMessages.Initiating)
                    ' The connection countdown is saved when Ready arrives and discarded on
                    ' failure or loss.
                    StartCountdown(TimeLogIds.InitiatingConnection)

                Case InstrumentConnectionState.InitiationFailure
                    AbandonCountdown()
                    ShowConnectionStatus(ConnectionStatusMessages.InitializationFailed)

                Case InstrumentConnectionState.ConnectionLost
                    AbandonCountdown()
                    ShowConnectionStatus(ConnectionStatusMessages.Offline)

                Case InstrumentConnectionState.Ready
                    StopCountdown()
                    ShowConnectionStatus(ConnectionStatusMessages.Online)

                    UpdateSensorChipStatus()

            End Select

            ' Relies on enum order: states declared before Initiating clear the lower-left texts
            ' and redraw the temperature, which blanks it when offline.
            If e.Connection < InstrumentConnectionState.Initiating Then
                HideStatus(StatusItem.RackTemperature)
                HideStatus(StatusItem.LowerLeftPanelStatus)
                UpdateTemperatureStatus()
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the current countdown text every 500 ms and stops its own timer once no countdown data
    ''' remains.
    ''' </summary>
    Private Sub _countdownTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _countdownTimer.Tick
        Try

            If _countdownTimerData Is Nothing Then
                _countdownTimer.Stop()
                Exit Sub
            End If

            ' While the progress bar owns the label the countdown text is withheld, though the
            ' timer keeps running.
            If _showProgress Then
                Exit Sub
            End If

            _mainStatusLabel.Text = _countdownTimerData.GetCountdownTimerText()
            _mainStatusLabelNotconnected.Text = _mainStatusLabel.Text
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_RunStart(ByVal sender As Object, ByVal e As Solrato.S200.Control.InstrumentManagement.RunEventArgs) Handles _instrumentManager.RunStart
        Try
            ' The start time is recorded before the duration timer starts, so the first tick
            ' already measures from it.
            _durationStartTime = DateTime.Now
            _durationTimer.Start()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _durationTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _durationTimer.Tick
        Try
            Dim runTimeText As String = ""

            Dim runTime As TimeSpan = DateTime.Now.Subtract(_durationStartTime)
            Dim hours As Integer = CInt(System.Math.Floor(runTime.TotalHours))
            If hours > 0 Then
                runTimeText = CStr(hours) + " h "
            End If
            ' Minutes are truncated here: 3725 s shows "1 h 2 min", unlike the rounded-up estimate
            ' of ShowCalculatedRuntime.
            runTimeText += CStr(runTime.Minutes) + " min"

            If Not _durationTimeStatusLabel.Visible Then
                _durationTimeStatusLabel.Visible = True
            End If
            _durationTimeStatusLabel.Text = "Run time: " + runTimeText + "     "

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region


End Class
