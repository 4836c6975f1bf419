' Shows the "prepare run" wizard step: an editable rich-text protocol, the estimated run time and
' the volume each buffer bottle needs, and the button that starts the run. The shared DoModal
' builds the form and fills its fields, then the instance DoModal runs BagIO (restore),
' InitializeControls (which ends in InitializeBuffers) and UpdateUserInterface, in that order,
' because each step reads state the one before it set. The "_PrepareRun" property bag holds the
' window size, the protocol RTF and the last estimates, so they survive between visits to this
' step. Each button and menu item writes the bag first and then hands control to the
' WizardService.
Imports System.Text
Imports System.ComponentModel
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Imports System.IO
Imports Solrato.Framework

Friend Class PrepareRunWizardStep
    Implements IWizardDialog

#Region " Wizard Definition "

    Private _wizardService As WizardService
    Private _runSettings As RunSettings
    Private _storedSize As Size

#End Region

#Region "DoModal Call"

    ''' <summary>
    ''' Builds the dialog, gives it the wizard service, run settings and data rate, and shows it
    ''' modally. The Using block disposes the form on every exit path. If anything throws, the
    ''' exception is shown and the function returns the default value of WizardReturnValue.
    ''' </summary>
    Public Shared Function DoModal(ByVal wizardService As WizardService, ByVal runSettings As RunSettings, ByVal dataCollectionRate As Integer) As WizardReturnValue

        Try
            Using dlg = New PrepareRunWizardStep
                dlg._wizardService = wizardService
                dlg._runSettings = runSettings
                dlg._dataCollectionRate = dataCollectionRate
                ' This calls the instance DoModal, which has no parameters, not this shared
                ' overload.
                Return dlg.DoModal
            End Using
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Gets the protocol text without showing the dialog. A hidden form is created and only the
    ''' restore half of BagIO runs. That fills the rich text box from the saved bag, or from the
    ''' default file when no bag exists yet, and its Rtf is read back. InitializeControls is never
    ''' called, so no buffer estimate or limit check runs on this path. On failure the error is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Shared Function GetPrepareRunProtocolInRTFFormat(ByVal wizardService As WizardService, ByVal runSettings As RunSettings) As String
        Dim rtfText As String = Nothing
        Try
            Dim stepDialog As New PrepareRunWizardStep
            stepDialog._wizardService = wizardService
            stepDialog._runSettings = runSettings
            ' BagIO also sizes and positions this form, but it is closed straight after, so only
            ' the RTF it loads matters here.
            stepDialog.BagIO(BagIODirection.FromBag)
            rtfText = stepDialog._protocolRichTextBox.Rtf
            stepDialog.Close()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
        Return rtfText
    End Function

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' WithEvents lets _instrumentManager_Connection re-run UpdateUserInterface whenever the
    ''' connection state changes. The field is assigned in InitializeControls.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager
    ''' <summary>
    ''' Set while UpdateUserInterfaceFromSelectedText copies the selection's font into the toolbar.
    ''' Those assignments fire SelectedIndexChanged, and ChangeFont checks this flag so it does not
    ''' apply the font back to the text.
    ''' </summary>
    Private _updatingSelection As Boolean = False
    ''' <summary>
    ''' Formatted text such as "1 h  2 min". It is empty when there is no estimate, and BagIO only
    ''' copies it to the run settings when it is not empty.
    ''' </summary>
    Private _estimatedRunTime As String = ""
    ''' <summary>
    ''' Data collection rate in Hz. Only the shared DoModal sets it. When it is 0 the data-point and
    ''' cycle-length checks in InitializeBuffers are skipped.
    ''' </summary>
    Private Property _dataCollectionRate As Integer

    ''' <summary>
    ''' Estimated volumes for bottle positions A to D. InitializeBuffers sets them to -1 (not
    ''' estimated) and BagIO only passes values above 0 on to the run settings.
    ''' </summary>
    Private _estimatedBufferAVolume As Integer
    Private _estimatedBufferBVolume As Integer
    Private _estimatedBufferCVolume As Integer
    Private _estimatedBufferDVolume As Integer

    ''' <summary>
    ''' This starts True and only InitializeBuffers clears it, when the limits pass, no rate
    ''' is given or there is no time and buffer parser. While it is True, the Start button
    ''' stays disabled.
    ''' </summary>
    Private _tooMuchDataInEachCycle As Boolean = True

    ''' <summary>
    ''' Refills the size list with the fixed point sizes and selects 10.
    ''' UpdateUserInterfaceFromSelectedText calls it to drop any extra size it added for a
    ''' selection, and OnShown calls it to restore the default.
    ''' </summary>
    Private Sub ResetFontSizeComboBox()
        _fontSizeToolStripComboBox.Items.Clear()
        _fontSizeToolStripComboBox.Items.Add(8)
        _fontSizeToolStripComboBox.Items.Add(9)
        _fontSizeToolStripComboBox.Items.Add(10)
        _fontSizeToolStripComboBox.Items.Add(11)
        _fontSizeToolStripComboBox.Items.Add(12)
        _fontSizeToolStripComboBox.Items.Add(14)
        _fontSizeToolStripComboBox.Items.Add(16)
        _fontSizeToolStripComboBox.Items.Add(18)
        _fontSizeToolStripComboBox.Items.Add(20)
        _fontSizeToolStripComboBox.Items.Add(22)
        _fontSizeToolStripComboBox.SelectedItem = 10

    End Sub

#Region " UI Operations - Fonts "

    ''' <summary>
    ''' Builds a font from the toolbar and applies it to the current selection, or to the typing
    ''' position when nothing is selected. The name and size fall back to Times New Roman and 10
    ''' when no combo item is selected. The three toggle buttons are OR-ed into the style, so bold
    ''' plus italic gives FontStyle.Bold Or FontStyle.Italic.
    ''' </summary>
    Private Sub ChangeFont()
        ' When the protocol is read-only the toolbar is hidden, so font changes are ignored.
        If _protocolRichTextBox.ReadOnly Then Exit Sub
        If Not _updatingSelection Then

            Dim fontName As String = "Times New Roman"
            Dim fontSize As Single = 10
            Dim style As FontStyle = FontStyle.Regular

            If _fontsToolStripComboBox.SelectedItem IsNot Nothing Then
                fontName = _fontsToolStripComboBox.Text
            End If
            If _fontSizeToolStripComboBox.SelectedItem IsNot Nothing Then
                ' A selected item may be an Integer from ResetFontSizeComboBox or a String added
                ' for an odd selection size. Both convert implicitly to Single.
                fontSize = _fontSizeToolStripComboBox.SelectedItem
            End If

            If _boldToolStripButton.Checked Then
                style = style Or FontStyle.Bold
            End If
            If _italicToolStripButton.Checked Then
                style = style Or FontStyle.Italic
            End If
            If _underlineToolStripButton.Checked Then
                style = style Or FontStyle.Underline
            End If

            _protocolRichTextBox.SelectionFont = New Font(fontName, fontSize, style)

        End If
    End Sub

    ''' <summary>
    ''' Works out the run-time and buffer estimates and sets _tooMuchDataInEachCycle, which
    ''' UpdateUserInterface uses to enable or disable the Next button. The estimates come from the
    ''' wizard service's time-and-buffer parser. Without a parser, the labels show only the buffer
    ''' names and the run is not blocked.
    ''' </summary>
    Private Sub InitializeBuffers()
        Dim timeAndbufferConsumptionAvailable As Boolean = False
        Dim dicBufferConsumption As Dictionary(Of String, Integer) = Nothing

        ' The "/" operator gives a Double and it is rounded into Width, so 601 / 4 = 150.25
        ' becomes 150. _buffersPanel_Resize keeps the same quarter widths later.
        _bufferAPanel.Width = _buffersPanel.Width / 4
        _bufferBPanel.Width = _bufferAPanel.Width
        _bufferCPanel.Width = _bufferAPanel.Width

        _estimatedRunTime = ""

        ' -1 marks "not estimated". It stays for every position the parser does not fill.
        _estimatedBufferAVolume = -1
        _estimatedBufferBVolume = -1
        _estimatedBufferCVolume = -1
        _estimatedBufferDVolume = -1

        If _wizardService.TimeandBufferParser IsNot Nothing Then
            timeAndbufferConsumptionAvailable = True

            dicBufferConsumption = _wizardService.TimeandBufferParser.GetAdjustedBufferConsumption

            ' Adding 59 seconds rounds the estimate up to the next whole minute. For example, 3661
            ' s + 59 = 3720 s, which is 1 h 2 min and is shown as "1 h  2 min". A total of 59 s or
            ' less becomes "1 min", or "0 min" for exactly 0.
            Dim runTimeSpan As TimeSpan = New TimeSpan(0, 0, _wizardService.TimeandBufferParser.TimeConsumption + 59)
            ' TotalHours is used rather than Hours so that runs longer than a day keep counting
            ' hours. For example, 26 h shows as "26 h", not "2 h".
            Dim estimatedHours As Integer = System.Math.Floor(runTimeSpan.TotalHours)
            If estimatedHours > 0 Then
                _estimatedRunTime = estimatedHours & " h " & _
                                    " " & runTimeSpan.Minutes & " min"
            Else
                _estimatedRunTime = runTimeSpan.Minutes & " min"
            End If
            _estimatedRuntimeLabel.Text = _estimatedRunTime & "  (excluding conditional statements, temperature changes and standby flow)"

            'Check max cycle time limit
            Dim cycleTimeInSecs As Double = _wizardService.TimeandBufferParser.MaxEstimatedSensorgramRunTime

            ' Both limits below need the rate. With no rate the cycle is never blocked, whatever
            ' its length.
            If _dataCollectionRate > 0 Then
                'Check max number of datapoints
                Dim maxOfDataPointsAllowed As Double = Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance.MethodControlItem.MaxCurvePoints
                ' The estimated cycle time is multiplied by the rate in Hz to get points and
                ' compared with maxCycleTimeInSecs.
                Dim cycleTimeTimeSpan As TimeSpan = TimeSpan.FromSeconds(cycleTimeInSecs)
                ' MaxCurveHours is turned into seconds here only to build this TimeSpan. The
                ' comparison itself uses maxCycleTimeInSecs, which is rebuilt from the hours and
                ' minutes that MaxHoursAndMinutesForCycle returns.
                Dim maxCycleTime As TimeSpan = TimeSpan.FromSeconds(Convert.ToDouble(Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance.MethodControlItem.MaxCurveHours) * Convert.ToDouble(3600))
                ' Whole hours, including full days, for the message. For example, a cycle of 1 day
                ' 2 h 30 min gives paramHours 26 and paramMins 30.
                Dim paramHours As String = cycleTimeTimeSpan.Hours + (cycleTimeTimeSpan.Days * 24)
                Dim paramMins As String = cycleTimeTimeSpan.Minutes
                Dim minsAndHoursOfCycleTimeList As Integer() = MaxHoursAndMinutesForCycle(_dataCollectionRate, maxOfDataPointsAllowed)
                Dim hours As Integer = minsAndHoursOfCycleTimeList(0)
                Dim minutes As Integer = minsAndHoursOfCycleTimeList(1)

                ' This is the longest cycle the rate allows, capped at MaxCurveHours. With 100000
                ' points at 10 Hz it is 2 h 47 min, which is 10020 s.
                Dim maxCycleTimeInSecs As Double = (hours * 3600) + (minutes * 60)

                ' Checks the points first. At 10 Hz a 12000 s cycle would log 120000 points.
                ' Against a limit of 100000 this shows the capacity message and keeps Next
                ' disabled. A cycle that passes this test can still fail the length test below.
                If (_dataCollectionRate * cycleTimeInSecs) > maxOfDataPointsAllowed Then
                    MsgBox("Too much data will be collected in each cycle." & vbCrLf & _
                                "Shorten the cycle time or reduce the data collection rate." & vbCrLf & vbCrLf & _
                                "Current data collection rate: " & _dataCollectionRate & " Hz" & vbCrLf & _
                                 "Current calculated cycle time: " & paramHours & " h, " & paramMins & " m. " & vbCrLf & _
                                 "Max cycle time for " & _dataCollectionRate & " Hz is: " & hours & " h, " & minutes & " m." & vbCrLf, _
                                 MsgBoxStyle.Critical, "Data capacity exceeded")
                    _tooMuchDataInEachCycle = True
                ElseIf cycleTimeInSecs > maxCycleTimeInSecs Then
                    MsgBox("Estimated cycle time is too long." & vbCrLf & _
                               "Shorten the cycle time." & vbCrLf & vbCrLf & _
                                 "Current calculated cycle time: " & paramHours & " h, " & paramMins & " m. " & vbCrLf & _
                                 "Max cycle time is: " & hours & " h. " & vbCrLf, _
                                 MsgBoxStyle.Critical, "Max cycle time exceeded")
                    _tooMuchDataInEachCycle = True
                Else
                    _tooMuchDataInEachCycle = False
                End If
            Else
                _tooMuchDataInEachCycle = False
            End If
        Else
            _estimatedRuntimeLabel.Text = "Time and buffer consumption not estimated."
            _tooMuchDataInEachCycle = False
        End If

        ' Position A always keeps its label enabled and, when an estimate exists, always gets the
        ' standby consumption line. The run consumption line is added only when A's volume is
        ' above zero.
        _bufferANameLabel.Text = _runSettings.GetBufferNameForDisplay(BufferPosition.A) & System.Environment.NewLine
        If timeAndbufferConsumptionAvailable Then
            ' The dictionary indexer throws KeyNotFoundException if the parser left out a key.
            ' Such an exception reaches the catch in the shared DoModal.
            _estimatedBufferAVolume = dicBufferConsumption("A")
            If _estimatedBufferAVolume > 0 Then
                _bufferANameLabel.Text &= StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimation, _estimatedBufferAVolume)
            End If
            ' The standby line uses the per-day value from the instrument configuration, not the
            ' parser.
            _bufferANameLabel.Text &= StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionStandbyEstimation, GetStandbyBufferConsumptionPerDay)
        End If

        _bufferBNameLabel.Text = _runSettings.GetBufferNameForDisplay(BufferPosition.B) & System.Environment.NewLine
        ' Positions B to D are greyed out when the run settings have no buffer name for them. Only
        ' named positions read a volume from the parser, and for them it is shown even when it is
        ' 0.
        If Not _runSettings.BufferNames.ContainsKey(BufferPosition.B.ToString) Then
            _bufferBNameLabel.Enabled = False
            _bufferBPositionLabel.Enabled = False
        ElseIf timeAndbufferConsumptionAvailable Then
            _estimatedBufferBVolume = dicBufferConsumption("B")
            _bufferBNameLabel.Text &= StringTable.GetString(OneParameterStringResourceId.BufferConsumptionRunEstimation, _estimatedBufferBVolume)
        End If

        _bufferCNameLabel.Text = _runSettings.GetBufferNameForDisplay(BufferPosition.C) & System.Environment.NewLine
        If Not _runSettings.BufferNames.ContainsKey(BufferPosition.C.ToString) Then
            _bufferCNameLabel.Enabled = False
            _bufferCPositionLabel.Enabled = False
        ElseIf timeAndbufferConsumptionAvailable Then
            _estimatedBufferCVolume = dicBufferConsumption("C")
            _bufferCNameLabel.Text &= StringTable.GetString(OneParameterStringResourceId.BufferConsumptionRunEstimation, _estimatedBufferCVolume)
        End If

        _bufferDNameLabel.Text = _runSettings.GetBufferNameForDisplay(BufferPosition.D) & System.Environment.NewLine
        If Not _runSettings.BufferNames.ContainsKey(BufferPosition.D.ToString) Then
            _bufferDNameLabel.Enabled = False
            _bufferDPositionLabel.Enabled = False
        ElseIf timeAndbufferConsumptionAvailable Then
            _estimatedBufferDVolume = dicBufferConsumption("D")
            _bufferDNameLabel.Text &= StringTable.GetString(OneParameterStringResourceId.BufferConsumptionRunEstimation, _estimatedBufferDVolume)
        End If

    End Sub

    ''' <summary>
    ''' Gives the longest cycle, as {hours, minutes}, during which dataCollectionRate can log
    ''' maxNoOfPoint points, capped at MaxCurveHours. The time needed is points / rate / 3600 hours.
    ''' For example, 100000 / 10 / 3600 = 2.78 h, which gives {2, 47}. If the time needed is over
    ''' the cap, the result is {cap, 0}. Callers pass only a rate above 0, so the division is
    ''' defined.
    ''' </summary>
    Private Function MaxHoursAndMinutesForCycle(ByVal dataCollectionRate As Integer, ByVal maxNoOfPoint As Double) As Integer()
        Dim paramMaxCurveHours As Integer = Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance.MethodControlItem.MaxCurveHours

        Dim hours As Integer
        Dim minutes As Integer = 0
        Dim minsAndHours As Integer() = {paramMaxCurveHours, 0}
        Dim timeNeeded As Double = maxNoOfPoint / dataCollectionRate / 3600
        If timeNeeded > paramMaxCurveHours Then
            hours = paramMaxCurveHours
            minutes = 0
        Else
            hours = System.Math.Floor(timeNeeded)
            ' The fraction of an hour is turned into minutes and rounded into the Integer. For
            ' example, 0.778 * 60 = 46.67 becomes 47.
            minutes = (timeNeeded - hours) * 60
        End If

        minsAndHours(0) = hours
        minsAndHours(1) = minutes

        Return minsAndHours
    End Function

    ''' <summary>
    ''' Copies the selection's font into the toolbar so the controls show what the caret sits on.
    ''' The Try/Finally clears _updatingSelection even on the early Exit Sub when a mixed selection
    ''' has no single font.
    ''' </summary>
    Private Sub UpdateUserInterfaceFromSelectedText()
        If _protocolRichTextBox.ReadOnly Then Exit Sub
        Try
            _updatingSelection = True
            Dim fnt As Font = _protocolRichTextBox.SelectionFont
            If fnt Is Nothing Then Exit Sub

            _fontsToolStripComboBox.Text = fnt.FontFamily.Name
            Dim sizeText As String = fnt.SizeInPoints.ToString
            _fontSizeToolStripComboBox.Text = sizeText
            ' If the combo does not take a size that is not in its list (for example 13), the list
            ' is rebuilt and that size is added as a string, so the second assignment can show it.
            If _fontSizeToolStripComboBox.Text <> sizeText Then
                ResetFontSizeComboBox()
                _fontSizeToolStripComboBox.Items.Add(sizeText)
            End If
            _fontSizeToolStripComboBox.Text = sizeText
            _boldToolStripButton.Checked = fnt.Bold
            _italicToolStripButton.Checked = fnt.Italic
            _underlineToolStripButton.Checked = fnt.Underline
        Finally
            _updatingSelection = False
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sets which menu items and buttons are visible for the template type and wizard mode. It also
    ''' decides whether the run can start. It must run after InitializeBuffers, because it reads
    ''' _tooMuchDataInEachCycle. The connection event calls it again later.
    ''' </summary>
    Private Sub UpdateUserInterface()
        Dim userCanModifyMethod = Not _wizardService.WizardDefinition.TemplateFileType = TemplateFileTypes.None
        Dim userCanSaveMethod = Not _wizardService.WizardMode = WizardMode.RunPublished

        _menuButton.Visible = userCanModifyMethod Or userCanSaveMethod
        _saveMenuItem.Visible = userCanModifyMethod And userCanSaveMethod
        _saveAsMenuItem.Visible = userCanModifyMethod And userCanSaveMethod
        _separatorMenuItem.Visible = userCanModifyMethod And userCanSaveMethod
        _printWizardTemplateMenuItem.Visible = userCanModifyMethod

        ' A run is possible with the instrument online, or with either of the offline debug
        ' switches. The debug view also needs service level 4 or higher.
        Dim instrumentCanRun As Boolean = InstrumentManager.Instance.InstrumentState.InstrumentOnline OrElse _
                        ControlSoftware.DebugOfflineWizardRun OrElse _
                        (ControlSoftware.ServiceModeLevel >= 4 AndAlso ControlSoftware.DebugViewWizardMethods)

        ' In RunPublished mode Next is always shown, but it is disabled when the instrument cannot
        ' run. Otherwise, when the run cannot start, Save As takes Next's place on the screen.
        If (instrumentCanRun AndAlso Not _runSettings.DisableRunStart) OrElse _wizardService.WizardMode = WizardMode.RunPublished Then
            _nextButton.Visible = True
            _saveAsButton.Visible = False
            ' This uses the non-short-circuit And. Both operands are plain Booleans, so the result
            ' is the same as AndAlso.
            _nextButton.Enabled = instrumentCanRun And Not _tooMuchDataInEachCycle
        Else
            _nextButton.Visible = False
            _saveAsButton.Visible = True
            _saveAsButton.Location = _nextButton.Location
        End If

        _protocolRichTextBox.ReadOnly = _wizardService.WizardMode = WizardMode.RunPublished
    End Sub

    ''' <summary>
    ''' Reads the standby buffer volume per day from the instrument's command configuration, with
    ''' "65" passed as the fallback value.
    ''' </summary>
    Public Shared Function GetStandbyBufferConsumptionPerDay() As String
        Return InstrumentManager.Instance.CommandConfiguration.GetDefaultSetting("Standby formulas", "BufferVolumePerDay", "65", True)
    End Function

#Region " Size Handling "

    ''' <summary>
    ''' Lays out the button strip again on every resize. The button panel shrinks to the outer edge
    ''' of the close button, and DockPadding takes up the space left over. For example, a 500x60
    ''' panel with the close button ending at (480, 50) gets a padding of 20 on the right and 10 at
    ''' the bottom, and becomes 480x50.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Try
            MyBase.OnResize(e)

            ' Resize can fire while InitializeComponent sizes the form, before any wizard service
            ' is set. The layout step is skipped until then.
            If _wizardService IsNot Nothing Then
                Try
                    SuspendLayout()

                    WizardService.SetupWizardButtonPositions(_buttonsPanel)

                    Dim desiredDockSize As Size = New Size(_closeButton.Left + _closeButton.Width, _
                                                           _closeButton.Top + _closeButton.Height)

                    DockPadding.Bottom = _buttonsPanel.Height - desiredDockSize.Height
                    DockPadding.Right = _buttonsPanel.Width - desiredDockSize.Width
                    _buttonsPanel.Size = desiredDockSize
                Finally
                    ResumeLayout()
                End Try
            End If
            ' Keeps Save As where Next is, because UpdateUserInterface can show Save As in Next's
            ' place.
            _saveAsButton.Location = _nextButton.Location
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

#Region " IO "

    ''' <summary>
    ''' Moves this step's state between the form and the "_PrepareRun" bag in either direction. The
    ''' return value says whether the bag existed before this call. It is checked before
    ''' GetOrCreateXmlBag, because that call would create the bag and the answer would always be
    ''' True.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean Implements IWizardDialog.BagIO
        Dim hasBag = _wizardService.PropertyBags.ContainsBag("_PrepareRun")

        Dim bag = _wizardService.PropertyBags.GetOrCreateXmlBag("_PrepareRun")

        If direction = BagIODirection.FromBag Then '-------------------------------- From Bag
            ' On the first visit there is no saved protocol, so the default RTF file from the
            ' system folder is loaded, if it exists. The "RTFText" read below then falls back to
            ' this text.
            If Not hasBag Then
                Try
                    Dim protocolPath As String = InstrumentManager.Instance.PathToSystem & "PrepareRunProtocol.rtf"

                    If File.Exists(protocolPath) Then
                        _protocolRichTextBox.LoadFile(protocolPath)
                    End If
                Catch ex As Exception
                    ControlSoftware.ShowExceptionMessage(ex)
                End Try
            End If

            Dim winWidth As Integer = bag.GetInteger("Width", Me.Width)
            Dim winHeight As Integer = bag.GetInteger("Height", Me.Height)

            ' The saved size is clamped between the minimum size and the screen's working area.
            ' For example, with a saved width of 2000, a 1920-wide screen and a minimum of 600,
            ' the width becomes 1920.
            winWidth = System.Math.Max(MinimumSize.Width, System.Math.Min(winWidth, Screen.GetWorkingArea(Me).Width))
            winHeight = System.Math.Max(MinimumSize.Height, System.Math.Min(winHeight, Screen.GetWorkingArea(Me).Height))

            If _wizardService.WizardMode = WizardMode.RunPublished Then
                ' In RunPublished mode InitializeControls hides the font toolbar, so the window is
                ' made shorter by the toolbar's height.
                winHeight = winHeight - _fontStyleToolStrip.Height
            End If

            ' A stored size is already autoscaled; OnLoad sets it again after the form's own scaling.
            If hasBag Then _storedSize = New Size(winWidth, winHeight)
            Size = New Size(winWidth, winHeight)

            _wizardService.SetWizardPosition(Me)

            _protocolRichTextBox.Rtf = bag.GetString("RTFText", _protocolRichTextBox.Rtf)
            If _wizardService.WizardMode = WizardMode.RunPublished Then
                _protocolRichTextBox.SelectionStart = 0
                _protocolRichTextBox.ReadOnly = True
            Else
                _protocolRichTextBox.SelectionStart = 0
                _protocolRichTextBox.ReadOnly = False
            End If

            ' The estimates restored here are copied into the run settings only when valid: a run
            ' time that is not empty and volumes above 0. InitializeControls later resets the
            ' fields and works them out again, and the next save writes the new values.
            _estimatedRunTime = bag.GetString("RunTime", _estimatedRunTime)
            If Not String.IsNullOrEmpty(_estimatedRunTime) Then
                _runSettings.EstimatedRunTime = _estimatedRunTime
            End If

            _estimatedBufferAVolume = bag.GetInteger("BufferAVolume", _estimatedBufferAVolume)
            If _estimatedBufferAVolume > 0 Then
                _runSettings.EstimatedBufferAVolume = _estimatedBufferAVolume
            End If
            _estimatedBufferBVolume = bag.GetInteger("BufferBVolume", _estimatedBufferBVolume)
            If _estimatedBufferBVolume > 0 Then
                _runSettings.EstimatedBufferBVolume = _estimatedBufferBVolume
            End If
            _estimatedBufferCVolume = bag.GetInteger("BufferCVolume", _estimatedBufferCVolume)
            If _estimatedBufferCVolume > 0 Then
                _runSettings.EstimatedBufferCVolume = _estimatedBufferCVolume
            End If
            _estimatedBufferDVolume = bag.GetInteger("BufferDVolume", _estimatedBufferDVolume)
            If _estimatedBufferDVolume > 0 Then
                _runSettings.EstimatedBufferDVolume = _estimatedBufferDVolume
            End If


        Else '------------------------------------------------------------------------  To Bag
            ' A published method is never written back, so nothing is stored and only the earlier
            ' existence of the bag is returned.
            If _wizardService.WizardMode = WizardMode.RunPublished Then Return hasBag

            bag.SetInteger("Width", Me.Width)
            bag.SetInteger("Height", Me.Height)

            bag.SetString("RTFText", _protocolRichTextBox.Rtf)

            bag.SetString("RunTime", _estimatedRunTime)

            bag.SetInteger("BufferAVolume", _estimatedBufferAVolume)
            bag.SetInteger("BufferBVolume", _estimatedBufferBVolume)
            bag.SetInteger("BufferCVolume", _estimatedBufferCVolume)
            bag.SetInteger("BufferDVolume", _estimatedBufferDVolume)
        End If

        Return hasBag
    End Function

#End Region

#Region " Create and Run Child Dialogs "

    ''' <summary>
    ''' Runs the step. Restore comes first, so InitializeControls and UpdateUserInterface work on
    ''' the restored state. Back sets Retry and Next sets OK. Any other result, such as Cancel or
    ''' the Abort from Save As, is treated as Close.
    ''' </summary>
    Public Function DoModal() As WizardReturnValue Implements IWizardDialog.DoModal

        Icon = ControlSoftware.MainForm.Icon
        BagIO(BagIODirection.FromBag)
        InitializeControls()
        _wizardService.SetWizardCaption(Me)
        UpdateUserInterface()

        Select Case ShowDialog(ControlSoftware.MainForm)
            Case DialogResult.OK
                Return WizardReturnValue.Next
            Case DialogResult.Retry
                Return WizardReturnValue.Back
            Case Else
                Return WizardReturnValue.Close
        End Select
    End Function

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Hides the editing toolbar for published methods and fills the font list. It then runs
    ''' InitializeBuffers, which sets the estimate fields and the cycle-limit flag.
    ''' </summary>
    Public Sub InitializeControls() Implements IWizardDialog.InitializeControls

        ' Set up the instrument manager instance to use.

        _instrumentManager = InstrumentManager.Instance

        If _wizardService.WizardMode = WizardMode.RunPublished Then
            _fontStyleToolStrip.Visible = False
            _protocolRichTextBox.ReadOnly = True
        End If

        WizardService.SetupWizardButtonPositions(_buttonsPanel)

        _fontStyleToolStrip.ImageList = _imageList
        _boldToolStripButton.ImageIndex = 0
        _italicToolStripButton.ImageIndex = 1
        _underlineToolStripButton.ImageIndex = 2

        _fontsToolStripComboBox.Items.Clear()
        Dim fonCol As New Drawing.Text.InstalledFontCollection
        Dim f As FontFamily
        For Each f In fonCol.Families
            ' Only families with all four styles are listed, because ChangeFont can combine any of
            ' them and a Font constructor call with a style the family lacks would throw.
            If f.IsStyleAvailable(FontStyle.Bold) AndAlso f.IsStyleAvailable(FontStyle.Italic) AndAlso _
                f.IsStyleAvailable(FontStyle.Regular) AndAlso f.IsStyleAvailable(FontStyle.Underline) Then _fontsToolStripComboBox.Items.Add(f.Name)
        Next
        ' Tahoma is preferred and Times New Roman is the fallback. If neither is installed nothing
        ' is selected, and ChangeFont then uses its own default name.
        _fontsToolStripComboBox.SelectedItem = "Tahoma"
        If _fontsToolStripComboBox.SelectedItem Is Nothing Then _fontsToolStripComboBox.SelectedItem = "Times New Roman"

        InitializeBuffers()

    End Sub

#End Region

#Region "Verify and Build"

    Public Function VerifyAndBuild( _
        ByRef returnedErrorMessage As String, _
        Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) _
        As Boolean Implements IWizardDialog.VerifyAndBuild
    End Function

#End Region

#Region " Buttons "

    ''' <summary>
    ''' Saves the step and closes with Retry, which DoModal turns into Back. Because the result is
    ''' not Cancel, OnClosing skips its save prompt.
    ''' </summary>
    Private Sub _backButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _backButton.Click
        Try
            BagIO(BagIODirection.ToBag)
            DialogResult = DialogResult.Retry
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the chip, or gets confirmation for an offline debug run, then saves and prompts about
    ''' the template. It then gets the rack base ready, and only then closes with OK. Any step that
    ''' fails or is cancelled leaves the dialog open.
    ''' </summary>
    Private Sub _nextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _nextButton.Click
        Try
            '----------------------------------------------------------------- Check DebugOfflineEnableRun
            Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState

            ' Debug-offline mode applies only while the instrument is actually offline. An online
            ' instrument always goes through the normal chip checks.
            Dim debuggingOffline As Boolean = (ControlSoftware.DebugOfflineWizardRun OrElse _
                                            (ControlSoftware.ServiceModeLevel >= 4 AndAlso ControlSoftware.DebugViewWizardMethods)) _
                                            AndAlso Not state.InstrumentOnline

            If debuggingOffline Then
                If ControlSoftware.MessageBox(Me, StringTable.GetString(StringResourceId.DebugOfflineWizardRunWarning), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> DialogResult.OK Then Exit Sub
            Else
                '---------------------------------------------------------------------------- Check chip
                If state.ChipState <> ChipState.Docked AndAlso Not _wizardService.WizardDefinition.AllowUndocked Then
                    ControlSoftware.MessageBox(Me, StringTable.GetString(StringResourceId.CannotStartRunNoChipInserted), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    If Not _wizardService.VerifyChipBeforeRun(Me, _runSettings) Then Exit Sub
                End If
            End If
            '-----------------------------------------------------------------------------------------------

            BagIO(BagIODirection.ToBag)

            If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then Exit Sub

            If Not debuggingOffline AndAlso Not _runSettings.RackBaseIsPreparedForRun Then
                ' The rack base is described by the R1 and R2 rack settings joined with ";". This
                ' step is skipped for offline debug runs and when the rack base is already
                ' prepared.
                Dim actualRackBase As RackBase = New RackBase(_runSettings(RackPosition.R1) & ";" & _runSettings(RackPosition.R2))
                If Not ControlSoftware.SetupRackBaseForRun(Me, actualRackBase) Then Exit Sub
            End If

            DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the step, then runs Save As. Only an Abort from the service closes the dialog, and
    ''' DoModal reports it as Close.
    ''' </summary>
    Private Sub _saveAsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _saveAsButton.Click
        Try
            BagIO(BagIODirection.ToBag)

            If _wizardService.SaveTemplateAs(Me) = DialogResult.Abort Then
                DialogResult = DialogResult.Abort
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

#Region " Change Fonts "

    Private Sub _boldToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _boldToolStripButton.Click
        Try
            ChangeFont()
            _protocolRichTextBox.Focus()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _italicToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _italicToolStripButton.Click
        Try
            ChangeFont()
            _protocolRichTextBox.Focus()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _underlineToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _underlineToolStripButton.Click
        Try
            ChangeFont()
            _protocolRichTextBox.Focus()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both combos, so any change to the font name or size re-applies the font.
    ''' While the toolbar is being synced from the selection, _updatingSelection stops this from
    ''' doing anything.
    ''' </summary>
    Private Sub CommonComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _fontsToolStripComboBox.SelectedIndexChanged, _fontSizeToolStripComboBox.SelectedIndexChanged
        Try
            ChangeFont()
            _protocolRichTextBox.Focus()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _protocolRichTextBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _protocolRichTextBox.SelectionChanged
        Try
            UpdateUserInterfaceFromSelectedText()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

#Region " Closing "

    ''' <summary>
    ''' Only a plain close, such as the Close button or the window's close box, reaches the Cancel
    ''' branch: it saves the bag and asks about unsaved template changes, and the close is cancelled
    ''' if the prompt says no. The window position is saved on every pass, even when the close is
    ''' then cancelled.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            If DialogResult = DialogResult.Cancel Then
                BagIO(BagIODirection.ToBag)

                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                End If
            End If

            _wizardService.SaveWizardPosition(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' _storedSize stays empty when no bag existed, so the freshly scaled default size is kept and
    ''' the form is not positioned again.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        If Not _storedSize.IsEmpty Then
            Size = _storedSize
            _wizardService.SetWizardPosition(Me)
        End If
    End Sub

    ''' <summary>
    ''' Applies the default size and font to the text once the form is visible, so typing into an
    ''' empty protocol uses the toolbar font. Focus goes to Next.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)

        ResetFontSizeComboBox()
        ChangeFont()
        _nextButton.Focus()
    End Sub

#End Region



#Region " Menu "

    Private Sub _saveMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _saveMenuItem.Click
        Try
            BagIO(BagIODirection.ToBag)
            _wizardService.SaveTemplate(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _saveAsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _saveAsMenuItem.Click
        Try
            BagIO(BagIODirection.ToBag)
            _wizardService.SaveTemplateAs(Me)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Connecting or disconnecting the instrument changes whether a run can start, so the buttons
    ''' are worked out again.
    ''' </summary>
    Private Sub _instrumentManager_Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs) Handles _instrumentManager.Connection
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

#Region " Right Click Menu "

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.PrepareRunProtocol)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The bag is saved before printing so the printout includes the current protocol text.
    ''' </summary>
    Private Sub _printWizardTemplateMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _printWizardTemplateMenuItem.Click
        Try
            BagIO(BagIODirection.ToBag)
            _wizardService.PrintTemplateOrMethod()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Splits the buffers panel into four equal columns, side by side. For example, a width of 800
    ''' gives widths of 200 and Left values of 0, 200, 400 and 600.
    ''' </summary>
    Private Sub _buffersPanel_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _buffersPanel.Resize
        Try
            _bufferAPanel.Width = _buffersPanel.Width / 4
            _bufferBPanel.Width = _bufferAPanel.Width
            _bufferCPanel.Width = _bufferAPanel.Width
            _bufferDPanel.Width = _bufferAPanel.Width

            _bufferAPanel.Left = 0
            _bufferBPanel.Left = _bufferAPanel.Left + _bufferAPanel.Width
            _bufferCPanel.Left = _bufferBPanel.Left + _bufferBPanel.Width
            _bufferDPanel.Left = _bufferCPanel.Left + _bufferCPanel.Width
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub
End Class
