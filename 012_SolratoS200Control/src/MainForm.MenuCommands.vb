' Click handlers for the main window's menu commands: window layout, instrument standby and rack
' lighting, starting tools, stopping a run, degasser and vacuum unit status reports, printing,
' preferences and garbage collection. Every handler wraps its work in Try/Catch, so an exception
' ends that command and is shown in a dialog owned by this form instead of escaping the event.
' Instrument state is read both through the _instrumentManager field and through
' InstrumentManager.Instance. The print handler is the only one that changes shared state: it sets
' CurrentResultFile and CurrentWizardService on _reportManager while it builds a report and clears
' both in its Finally block.
Imports System.IO

Imports Solrato.Data.ControlDataManagement
Imports Solrato.ExceptionManagement
Imports Solrato.Framework
Imports Solrato.Framework.Win32
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.Windows.Forms.RackTray
Imports Syncfusion.Tools.Windows.Forms

Partial Public Class [MainForm]
    Inherits System.Windows.Forms.Form

#Region "Commands - NOTES! First line has to be the static link to the corresponding help file, see CommandHelp"

    Private Sub _reloadCommandConfigurationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _reloadCommandConfigurationToolStripMenuItem.Click
        Try
            ' The confirmation message below is shown only when the reload returns normally; an
            ' exception skips it and goes straight to the exception dialog.
            InstrumentManager.Instance.ReloadCommandConfiguration()
            MyMessageBox.Show(MessageResourceId.CommandConfigurationHasBeenReloaded, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_cascadeLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _cascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cascadeToolStripMenuItem.Click
        Try
            ' LayoutMdi rearranges the MDI child windows of this form; the tile commands below
            ' differ only in the MdiLayout value passed.
            Me.LayoutMdi(MdiLayout.Cascade)
        Catch ex As Exception
            ' The three layout commands report errors through ExceptionManager.Instance, while the
            ' other handlers here call ExceptionDialogBox directly.
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_tileHorizontallyLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _tileHorizontallyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _tileHorizontallyToolStripMenuItem.Click
        Try
            Me.LayoutMdi(MdiLayout.TileHorizontal)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_tileVerticallyLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _tileVerticallyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _tileVerticallyToolStripMenuItem.Click
        Try
            Me.LayoutMdi(MdiLayout.TileVertical)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_arrangeWindowsLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _arrangeWindowsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _arrangeWindowsToolStripMenuItem.Click
        Try
            ' Form.ArrangeMdiWindows lines up the icons of minimized MDI children and leaves open
            ' child windows where they are.
            Me.ArrangeMdiWindows()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_standbyLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub _standbyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _standbyToolStripMenuItem.Click
        Try
            ' All standby work, including any question to the user, is done by QueryStartStandby;
            ' this handler only adds the error dialog.
            QueryStartStandby()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_stopStandbyLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub _stopStandbyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _stopStandbyToolStripMenuItem.Click
        Try
            ' AddressOf binds the delegate to the InstrumentManager instance current at this
            ' moment; StopStandby is not called here but handed to the countdown dialog, which
            ' runs it.
            CountdownDialogBox.DoModal(Me, TimeLogIds.StoppingStandby, AddressOf InstrumentManager.Instance.StopStandby)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_RackIlluminationlink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub _rackIlluminationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _rackIlluminationToolStripMenuItem.Click

        Try

            ' If the current level of illumination is 'full'

            If InstrumentManager.Instance.InstrumentState.RackIllumination = True Then

                ' Gradually decrease the level of illumination

                For i As Integer = 100 To 0 Step -10
                    ' Counting down from 100 to 0 in steps of 10 makes eleven calls (100, 90, ...
                    ' 0); if one call throws, the intensity stays at the last level reached and
                    ' UpdateUserInterface is skipped.
                    InstrumentManager.Instance.SetRackIlluminationIntensity(i)
                Next

            ' Otherwise, the level of illumination is currently not full

            Else

                ' Gradually increase the level of illumination

                For i As Integer = 0 To 100 Step 10
                    ' The upward ramp also makes eleven calls, 0, 10, ... 100, so the light ends
                    ' at full intensity.
                    InstrumentManager.Instance.SetRackIlluminationIntensity(i)
                Next

            End If

            ' Runs after either ramp so that menu items and controls reflect the new illumination
            ' state.
            UpdateUserInterface()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_dynamicallyLoadedTool.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub _dynamicallyLoadedToolsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _dynamicallyLoadedToolsToolStripMenuItem.Click
        Try

            ' The menu item that raised the click is the key into _loadedMenuTools, so one handler
            ' serves every dynamically added tool item; the check below copes with a Nothing
            ' result.
            Dim wizardDef As WizardDefinition = CType(_loadedMenuTools(sender), WizardDefinition)

            ' AndAlso keeps MayStartWithChipState from being called when no definition was found;
            ' if the chip state forbids the tool, the handler ends silently.
            If wizardDef IsNot Nothing AndAlso MayStartWithChipState(wizardDef) Then

                ' Timing is switched off first, so every tool starts untimed unless the user
                ' answers Yes below.
                controlSoftwareServices_gb.SetPerformToolTiming(False)

                ' The timing question is asked only for tools of type WIZARD and only when the
                ' service mode level is Service or higher; other tools start at once with timing
                ' off.
                If wizardDef.ToolType = ToolType.WIZARD AndAlso StateManager.Instance.ServiceModeLevel >= ServiceModeLevels.Service Then

                    Dim usersChoice As DialogResult = MyMessageBox.Show(Me, MessageResourceId.PerformToolTimingQuestion, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    ' Only Yes turns timing on; No keeps it off, and any other answer leaves the
                    ' handler without starting the tool.
                    If usersChoice = DialogResult.Yes Then

                        controlSoftwareServices_gb.SetPerformToolTiming(True)

                    ElseIf usersChoice = DialogResult.No Then

                        controlSoftwareServices_gb.SetPerformToolTiming(False)

                    Else

                        'Cancel
                        Exit Sub

                    End If

                End If

                ' Reached only for a found definition that passed the chip state check and, for a
                ' timed wizard, was not cancelled.
                wizardDef.StartTool()

            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub


    ''' <summary>
    ''' <applicationHelp>_file_exitLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _exitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _exitToolStripMenuItem.Click
        Try
            ' Close raises the form's closing events, so shutdown can still be vetoed there;
            ' nothing else happens in this handler.
            Me.Close()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_loadMethodLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _openToolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _openToolToolStripMenuItem.Click
        Dim commonDialog As OpenFileDialog = New OpenFileDialog

        Try
            With commonDialog
                ' The dialog accepts a single existing file, follows shortcuts to their targets
                ' and starts in the tool folder remembered in S200Settings.
                .CheckFileExists = True
                .DereferenceLinks = True
                .Filter = StringTable.GetString(StringTable.StringResourceId.ToolOpenFilter)
                .InitialDirectory = S200Settings.ToolDirectory
                .Multiselect = False
                .ValidateNames = True
                .Title = StringTable.GetString(StringTable.StringResourceId.ToolOpenTitle)

                ' Only an OK result goes on; any other result leaves the handler without touching
                ' settings.
                If Solrato.Windows.Forms.CloseableCommonDialog.ShowCommonDialog(Me, commonDialog) = DialogResult.OK Then

                    Dim fileInfo As New FileInfo(.FileName)

                    ' The chosen folder is saved before the tool is checked, so the next open
                    ' dialog starts there even if the tool is then refused.
                    S200Settings.ToolDirectory = fileInfo.DirectoryName

                    ' Loading the definition from the chosen file happens here; a file that cannot
                    ' be read as a tool raises an exception that the outer Catch shows.
                    Dim toolDefinition As WizardDefinition = New WizardDefinition(.FileName)
                    ' The connection check comes before the chip check, so an offline instrument
                    ' with a tool that needs a connection gets only the connection message.
                    If ((Not Me._instrumentManager.InstrumentState.InstrumentOnline) AndAlso (Not toolDefinition.AllowOffline)) Then

                        MyMessageBox.Show(MessageResourceId.ToolRequiresInstrumentConnection, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return

                    End If

                    ' Any chip state other than Docked blocks the tool unless its definition
                    ' allows running undocked.
                    If ((Me._instrumentManager.InstrumentState.ChipState <> ChipState.Docked) AndAlso (Not toolDefinition.AllowUndocked)) Then

                        MyMessageBox.Show(MessageResourceId.ToolRequiresChip, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return

                    End If

                    ' Reached only when both checks pass or the tool allows offline and undocked
                    ' use.
                    toolDefinition.StartTool()

                End If

            End With

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub


    ''' <summary>
    ''' <applicationHelp>_file_newMethodLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _fileNewMethodToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _fileNewMethodToolStripMenuItem.Click
        Try
            ' Shows the main panel, selects the first tab of the start options, goes to the home
            ' view and puts focus in the start options control, in that order, so focus is set
            ' only after the panel and tab are visible.
            _mainPanel.Visible = True
            _startOptionsControl._mainTabControl.SelectedIndex = 0
            _homeToolStripButton.PerformClick()
            _startOptionsControl.FocusImob()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_stopRunLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _stopRunToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _stopRunToolStripMenuItem.Click
        Try
            ' The command acts only when MethodState orders after IDLE (RUN or RUN_APROG). In IDLE or UNDEF
            ' it does nothing.
            If InstrumentManager.Instance.InstrumentState.MethodState > MethodState.IDLE Then

                ' When FireStopRunEvent returns True this handler neither asks nor stops; only a
                ' False result leads to the question below.
                If Not ControlSoftware.EventsInstance.FireStopRunEvent Then

                    ' Query first
                    If MyMessageBox.ShowCustomMessageBox(Me, MessageResourceId.QueryStopRun, ButtonResourceId.StoprunCancel, 0, 1, 1, HelpTopics.StopRun, MessageBoxIcon.Exclamation) = 0 Then

                        ' Only a result of 0 from the custom message box stops the run; every
                        ' other result leaves it running and the user interface untouched.
                        InstrumentManager.Instance.StopRun()
                        Me.UpdateUserInterface()

                    End If

                End If

            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_administratePublishedProceduresLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _publishedProceduresToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _publishedProceduresToolStripMenuItem.Click
        Try
            ' Directories come from S200Settings at the time of the click, so changes made in
            ' preferences apply on the next use.
            PublishedProceduresManager.AdministrateProcedures(Me, S200Settings.PublishedProceduresDirectory, S200Settings.TemplateDirectory, "Solrato S200 Control Software", applicationVersion_gb)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub


    ''' <summary>
    ''' <applicationHelp>_control_degasserInformationLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _degasserInformationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _degasserInformationToolStripMenuItem.Click

        Try

            ' nfi stays Nothing and is handed as-is to both ratio formatting calls below.
            Dim nfi As Globalization.NumberFormatInfo = Nothing

            Dim sb As New Text.StringBuilder

            ' The report has two sections, first the live instrument data and then the values
            ' stored in the result file; each section shows #NA when its source is missing, and
            ' the dialog is shown in both cases. Chr(10) is a line feed.
            sb.Append("Instrument degasser status")
            sb.Append(Chr(10))

            If _instrumentManager.InstrumentState.InstrumentOnline Then

                ' The snapshot is taken only while the instrument is online; offline, the section
                ' shows a single #NA line.
                Dim snapshot As DegasserMonitor = _instrumentManager.InstrumentState.GetDegasserLogSnapshot

                sb.Append(Chr(10))

                Dim prepumpType As String = InstrumentManager.Instance.InstrumentConfiguration.DegasserType
                ' A configured type of "systech" is shown as "Systec", and for that type the idle
                ' time and idle/working ratio lines are left out of both the instrument section
                ' and nothing else.
                Dim isSystec As Boolean = (prepumpType = "systech")
                If isSystec Then
                    prepumpType = "Systec"
                End If
                sb.Append("  Degasser type: " & prepumpType & Chr(10))

                If Not isSystec Then
                    sb.Append("  Idle time: ")
                    ' A zero time is shown as #NA, not as 0; otherwise CInt rounds to whole
                    ' seconds, so 90.6 s appears as 91.
                    If snapshot.IdleTime.TotalSeconds > 0 Then
                        sb.Append(CInt(snapshot.IdleTime.TotalSeconds).ToString)
                        sb.Append(" (s)")
                    Else
                        sb.Append("#NA")
                    End If
                    sb.Append(Chr(10))
                End If

                sb.Append("  Working time: ")
                If snapshot.WorkingTime.TotalSeconds > 0 Then
                    sb.Append(CInt(snapshot.WorkingTime.TotalSeconds).ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If

                sb.Append(Chr(10))

                If Not isSystec Then
                    sb.Append("  Idle/working ratio: ")
                    ' The ratio needs both times above zero, which also rules out division by
                    ' zero; for example 120 s idle and 40 s working gives 3.
                    If snapshot.IdleTime.TotalSeconds > 0 AndAlso snapshot.WorkingTime.TotalSeconds > 0 Then
                        sb.Append(NumberFormatter.FormatToMaxDigits(snapshot.IdleTime.TotalSeconds / snapshot.WorkingTime.TotalSeconds, 6, nfi).ToString)
                    Else
                        sb.Append("#NA")
                    End If
                    sb.Append(Chr(10))
                End If

                sb.Append("  Error Count: ")
                sb.Append(snapshot.ErrorCount.ToString)

                sb.Append(Chr(10))
                sb.Append(Chr(10))

            Else
                sb.Append("  #NA")
                sb.Append(Chr(10))
            End If

            Dim resultFile As DataManager = Nothing
            ' Errors from GetResultFile are swallowed so that the instrument section is still
            ' shown; resultFile then stays Nothing and the file section reads #NA.
            Try
                resultFile = GetResultFile()
            Catch ex As Exception
            End Try

            sb.Append("Result file degasser status")
            sb.Append(Chr(10))

            If resultFile IsNot Nothing Then

                sb.Append(Chr(10))

                ' Idle Time
                sb.Append("  Idle time: ")
                Dim idleTime As Integer = 0
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserIdleTime) Then
                    ' If the stored value cannot be converted by CInt, the outer Catch shows the
                    ' exception and no report appears.
                    idleTime = CInt(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserIdleTime).Value)
                    sb.Append(idleTime.ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                ' Working Time
                sb.Append("  Working time: ")
                Dim workingTime As Integer = 0
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserWorkingTime) Then
                    workingTime = CInt(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserWorkingTime).Value)
                    sb.Append(workingTime.ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                ' Idle/Working Ratio
                sb.Append("  Idle/working ratio: ")
                ' idleTime and workingTime stay 0 when their keys are missing, which forces #NA;
                ' VB's / always yields a Double, so 300 and 200 give 1.5, not 1.
                If idleTime > 0 AndAlso workingTime > 0 Then
                    sb.Append(NumberFormatter.FormatToMaxDigits(idleTime / workingTime, 6, nfi).ToString)
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                ' Degasser Error Count
                sb.Append("  Error Count: ")
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserErrors) Then
                    ' The error count is appended as stored, without any conversion.
                    sb.Append(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.DegasserErrors).Value)
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

            Else
                ' Shown both when no result file is open and when GetResultFile threw.
                sb.Append("  #NA")
                sb.Append(Chr(10))
            End If

            MessageDialogBox.MessageBox(Me, sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    ''' <summary>
    ''' <applicationHelp>_control_vacuumUnitLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _vacuumUnitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _vacuumUnitToolStripMenuItem.Click
        Try

            Dim sb As New Text.StringBuilder

            sb.Append("Instrument vacuum unit status")
            sb.Append(Chr(10))

            ' The not-installed note is only added to the text; the instrument and result file
            ' sections are still built.
            If Not InstrumentManager.Instance.InstrumentConfiguration.VacuumUnitExists Then
                sb.Append(Chr(10))
                sb.Append("Vacuum unit is not installed in this instrument.")
                sb.Append(Chr(10))
                sb.Append(Chr(10))
            End If

            ' Built like the degasser report, with the monitor's IdleTime shown as pressure
            ' keeping time.
            If _instrumentManager.InstrumentState.InstrumentOnline Then

                Dim snapshot As VacuumUnitMonitor = _instrumentManager.InstrumentState.GetVacuumUnitLogSnapshot

                sb.Append(Chr(10))

                sb.Append("  Pressure keeping time: ")
                ' A zero time shows as #NA; a positive time is rounded to whole seconds by CInt.
                If snapshot.IdleTime.TotalSeconds > 0 Then
                    sb.Append(CInt(snapshot.IdleTime.TotalSeconds).ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                sb.Append("  Working time: ")
                If snapshot.WorkingTime.TotalSeconds > 0 Then
                    sb.Append(CInt(snapshot.WorkingTime.TotalSeconds).ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                sb.Append("  Error Count: ")
                sb.Append(snapshot.ErrorCount.ToString)

                sb.Append(Chr(10))
                sb.Append(Chr(10))

            Else
                sb.Append("  #NA")
                sb.Append(Chr(10))
            End If

            Dim resultFile As DataManager = Nothing
            Try
                ' As in the degasser report, a failure here is ignored and leads to the no-file
                ' line below.
                resultFile = GetResultFile()
            Catch ex As Exception
            End Try

            sb.Append("Result file vacuum unit status")
            sb.Append(Chr(10))

            If resultFile IsNot Nothing Then

                sb.Append(Chr(10))

                ' Idle Time
                sb.Append("  Pressure keeping time: ")
                Dim idleTime As Integer = 0
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitIdleTime) Then
                    idleTime = CInt(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitIdleTime).Value)
                    sb.Append(idleTime.ToString)
                    sb.Append(" (s)")
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

                ' Working Time
                Dim workingTime As Integer = 0
                ' Unlike the other fields, the working time line appears only when the key exists;
                ' there is no #NA line for it.
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitWorkingTime) Then
                    sb.Append("  Working time: ")
                    workingTime = CInt(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitWorkingTime).Value)
                    sb.Append(workingTime.ToString)
                    sb.Append(" (s)")
                    sb.Append(Chr(10))
                End If

                ' Pressure Unit Error Count
                sb.Append("  Error Count: ")
                If resultFile.EnvironmentVariables.ContainsKey(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitErrors) Then
                    sb.Append(resultFile.EnvironmentVariables(Solrato.Data.ControlDataManagement.ControlEnvironmentVariableKeys.VacuumUnitErrors).Value)
                Else
                    sb.Append("#NA")
                End If
                sb.Append(Chr(10))

            Else
                ' This text appears both when no file is open and when GetResultFile threw.
                sb.Append("  No result file is opened.")
                sb.Append(Chr(10))
            End If

            MessageDialogBox.MessageBox(Me, sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_control_manualRunLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub _manualRunToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _manualRunToolStripMenuItem.Click
        Try

            ' Does nothing when no manual run wizard is registered with ApplicationManager.
            If ApplicationManager.ManualRunWizard IsNot Nothing Then
                ApplicationManager.ManualRunWizard.StartWizard(WizardMode.Run)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_printLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _printToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printToolStripMenuItem.Click

        Try

            ' rc_ collects the report sections chosen below; whatever it holds at the end is
            ' printed with the Default layout.
            Dim rc_ As New ReportConfiguration

            Dim printerName As String = Nothing

            ' Taken before the active child is checked; it supplies the method, template, wizard
            ' and MDL sections, while the Current cycle section comes from the active child
            ' instead.
            Dim sensorgramfm As SensorgramForm = GetSensorgramForms()(0)

            Dim resultFile As DataManager = GetResultFile()
            ' Cleared so that the wizard service passed through the section calls below starts
            ' empty; the Finally block clears it again on every exit.
            _reportManager.CurrentWizardService = Nothing

            ' If the active child is neither a MethodForm nor a SensorgramForm, no dialog is shown
            ' and an empty configuration is sent to the printer.
            If TypeOf Me.ActiveMdiChild Is MethodForm Then

                Dim methodform As MethodForm = CType(Me.ActiveMdiChild, MethodForm)
                Dim dialogResult As DialogResult = SimplePrinterDialog.DoModal(Me, printerName)
                ' A cancelled printer choice ends the handler; Finally still resets the report
                ' manager.
                If dialogResult <> DialogResult.OK Then Exit Sub
                rc_.AddReportSection("MDL-method", methodform.Text, methodform, True)

            ElseIf TypeOf Me.ActiveMdiChild Is SensorgramForm Then

                _reportManager.CurrentResultFile = resultFile
                Dim printerDialogConfiguration_ As New PrinterDialogConfiguration
                _reportManager.PrinterDialogConfiguration = printerDialogConfiguration_

                With printerDialogConfiguration_
                    ' These flags record what the result file can offer; after the dialog they are
                    ' read back to decide which sections to add.
                    .containsAuditTrail = ((resultFile IsNot Nothing) AndAlso resultFile.AuditTrail.Exists)
                    .containsProperties = (resultFile IsNot Nothing)
                    If resultFile IsNot Nothing Then
                        .containsSensorgram.numberOfAvailableCycles = resultFile.Cycles.Count
                        ' Current cycle is preselected only when the file has cycles; with no
                        ' cycles, or no file, no sensorgram is chosen.
                        If resultFile.Cycles.Count > 0 Then
                            .containsSensorgram.selection = SensorgramSelection.Current
                        Else
                            .containsSensorgram.selection = SensorgramSelection.None
                        End If
                    End If
                    .containsMethod = ((resultFile IsNot Nothing) AndAlso sensorgramfm.CreatedByMethodOrTemplate = CreatedFromMethodOrTemplate.Method)
                    .containsWizardResults = ((resultFile IsNot Nothing) AndAlso resultFile.AppDataStreams.ContainsKey(Solrato.Data.DataManagementBase.AppDataStreams.WizardResults))
                    .containsWizardTemplate = ((resultFile IsNot Nothing) AndAlso sensorgramfm.CreatedByMethodOrTemplate = CreatedFromMethodOrTemplate.Template)
                    ' The MDL method section is offered only at exactly the Internal service level
                    ' and only when the file holds an available method.
                    .containsMDLMethod = ((StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal) AndAlso (resultFile IsNot Nothing) AndAlso resultFile.Method.IsAvailable)
                End With

                ' Only Cancel stops here; every other result goes on to build the report.
                If PrinterDialog.DoModal(Me, printerName, printerDialogConfiguration_) = DialogResult.Cancel Then Exit Sub

                If printerDialogConfiguration_.containsProperties Then
                    rc_.AddReportSection("FileInfo", "File Properties", Nothing, True)
                End If

                If printerDialogConfiguration_.containsAuditTrail Then
                    AuditTrailDialogBox.DefinePrintSections(rc_)
                End If

                ' Current prints the active cycle window of the active form; All adds every window
                ' of every cycle in the result file; Range adds the windows of cycles whose
                ' number, as text, is in the selected range; None adds no cycle data.
                Select Case printerDialogConfiguration_.containsSensorgram.selection
                    Case SensorgramSelection.Current
                        Dim sensorgramForm As SensorgramForm = CType(Me.ActiveMdiChild, SensorgramForm)
                        rc_.AddReportSection("CycleData", sensorgramForm.Text, sensorgramForm.ActiveCycleWindow, True)

                    Case SensorgramSelection.All
                        For Each cycle As CycleItem In _reportManager.CurrentResultFile.Cycles
                            For Each window As WindowItem In cycle.Windows
                                rc_.AddReportSection("CycleData", cycle.Name, window, True)
                            Next
                        Next

                    Case SensorgramSelection.Range
                        For Each cycle As CycleItem In _reportManager.CurrentResultFile.Cycles
                            If printerDialogConfiguration_.containsSensorgram.selectedRange.Contains(cycle.CycleNumber.ToString) Then
                                For Each window As WindowItem In cycle.Windows
                                    rc_.AddReportSection("CycleData", cycle.Name, window, True)
                                Next
                            End If
                        Next

                    Case SensorgramSelection.None
                        ' do nothing

                End Select

                If printerDialogConfiguration_.containsWizardTemplate OrElse printerDialogConfiguration_.containsMethod Then
                    ' The wizard service returned by one call is stored and passed to the next, so
                    ' template and results sections share one service.
                    _reportManager.CurrentWizardService = sensorgramfm.DefineWizardTemplatePrintSections(rc_, _reportManager.CurrentWizardService)
                End If

                If printerDialogConfiguration_.containsWizardResults Then
                    _reportManager.CurrentWizardService = sensorgramfm.DefineWizardResultsPrintSections(rc_, _reportManager.CurrentWizardService)
                End If

                If printerDialogConfiguration_.containsMDLMethod Then
                    sensorgramfm.DefineMDLMethodPrintSection(rc_)
                End If

            End If

            ' Applies to both branches above, including the case where no section was added.
            rc_.ReportLayoutName = "Default"

            ' With a debugger attached, the user may send the report to a preview file instead of
            ' the printer; without one, it always goes to the printer.
            If Debugger.IsAttached Then
                If MessageBox.Show("DEBUG ONLY: Print to print preview instead of printer?", "DEBUG FEATURE", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim previewFile As PreviewFile = _reportManager.PrintReportToPreviewFile(Me, printerName, rc_)
                    ' When no preview file was produced, nothing is shown.
                    If previewFile IsNot Nothing Then
                        PrintPreviewDialogBox.DoModal(Me, previewFile)
                    End If
                Else
                    _reportManager.PrintReport(Me, printerName, rc_)
                End If
            Else
                _reportManager.PrintReport(Me, printerName, rc_)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            ' Finally runs on every path, including the Exit Sub lines above, so a later print
            ' never sees this result file or wizard service.
            _reportManager.CurrentResultFile = Nothing
            _reportManager.CurrentWizardService = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' <applicationHelp>_file_preferencesLink.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _preferencesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _preferencesToolStripMenuItem.Click
        Try

            'Implemented so that it is possible to change user preference (Template folder) for My templates and get proofreading
            'effect in the new wizard dialog
            PreferencesDialogBox.DoModal(Me)
            ' My templates are reloaded whatever the dialog returned, so a changed template folder
            ' shows up in the start options at once.
            _startOptionsControl.ReloadMyTemplates()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' <applicationHelp>_internal_gcCollect.htm</applicationHelp>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _gcCollectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _gcCollectToolStripMenuItem.Click

        Try
            ' GC.Collect forces a full, blocking collection of all generations on the UI thread.
            System.GC.Collect()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

#End Region

End Class
