' Keeps the main window's menus, toolbar and start tab in line with the instrument and the user.
' It also builds the Tools menu entries for loaded wizard tools and manages the sensorgram and
' method MDI child windows. InitializeToolbar and InitializeDynamicMenuTools do one-time or reload
' setup. UpdateUserInterface then recomputes every Enabled, Visible and Checked flag from the
' instrument state, the busy flag, the service mode level, the GxP package and the user's access
' level. The tool entries and their wizard definitions are shared through _loadedMenuTools and
' _loadedMenuToolsSortedArray. UpdateUserInterface walks the ordered list that
' InitializeDynamicMenuTools fills, so the tools are expected to be loaded before their states are
' refreshed.
Imports System.IO
Imports System.Text
Imports System.Timers

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules
Partial Public Class MainForm
       Inherits Form


       ''' <summary>
       ''' Prepares toolbar buttons once: tooltips come from the string table and each ImageIndex is
       ''' a position in _toolBarImageList. A few buttons start disabled or hidden until
       ''' UpdateUserInterface sets their real state.
       ''' </summary>
       Private Sub InitializeToolbar()
           ' Set up transparent color
           _toolBarImageList.TransparentColor = Color.FromArgb(0, 255, 0)

           ' Set up ImageList
           _mainToolStrip.ImageList = _toolBarImageList

           ' Set Tooltip texts
           ' Set imagelist indexes
           _homeToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonHomeTooltip)
           ' The home button uses image 11 while the open button uses image 0, so the image order
           ' in the list need not follow the button order.
           _homeToolStripButton.ImageIndex = 11

           _openToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonOpenTooltip)
           _openToolStripButton.ImageIndex = 0

           _saveToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonSaveTooltip)
           _saveToolStripButton.ImageIndex = 1
           ' Save stays disabled until UpdateUserInterface finds an active sensorgram or method
           ' window with no run in progress.
           _saveToolStripButton.Enabled = False

           _insertChipToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonInsertChipTooltip)
           _insertChipToolStripButton.ImageIndex = 3
           ' Insert and eject chip share one toolbar slot; UpdateUserInterface shows exactly one
           ' of them, so insert starts hidden.
           _insertChipToolStripButton.Visible = False

           _ejectChipToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonEjectChipTooltip)
           _ejectChipToolStripButton.ImageIndex = 2

           _ejectRackTrayToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonEjectRackTooltip)
           _ejectRackTrayToolStripButton.ImageIndex = 4

           _referenceLineToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonReferenceLineTooltip)
           _referenceLineToolStripButton.ImageIndex = 5
           _referenceLineToolStripButton.Enabled = False


           _addReportPointToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonAddReportPointTooltip)
           _addReportPointToolStripButton.ImageIndex = 6
           _addReportPointToolStripButton.Visible = False

           _runPublishedToolStripButton.ToolTipText = StringTable.GetString(StringTable.StringResourceId.ToolbarButtonRunPublishedTooltip)
           _runPublishedToolStripButton.ImageIndex = 10
           ' The published-run button exists only when the GxP add-on package is installed; its
           ' Enabled flag is handled later in UpdateUserInterface.
           _runPublishedToolStripButton.Visible = InstalledAddonPackages.GxpPackagedInstalled

           ' This button takes its picture straight from the resources instead of from the shared
           ' image list.
           _manualRunToolstripButton.Image = My.Resources.ImageResource.manualRun_16x16

           ' Support for MDI What is open
           _mainMenu.MdiWindowListItem = _windowPopupToolStripMenuItem
       End Sub

       ''' <summary>
       ''' Rebuilds the Tools menu entries for the loaded menu tools and records each entry with its
       ''' wizard definition. This lets the click handler and UpdateUserInterface find the wizard
       ''' behind an item. Errors are shown in the exception dialog rather than thrown.
       ''' </summary>
       Private Sub InitializeDynamicMenuTools()
           Dim toolStripMenuItem As ToolStripMenuItem
           Dim mergeIndex As Integer


           Try
               'Remove old items from menu
               For Each entry As DictionaryEntry In _loadedMenuTools
                   ' Only items recorded in the previous load are removed, so the menu's fixed
                   ' items stay where they are.
                   _toolsPopupToolStripMenuItem.DropDownItems.Remove(CType(entry.Key, ToolStripMenuItem))
               Next
               _loadedMenuTools.Clear()
               _afterDynamicallyLoadedSeparator.Visible = False

               ' The ArrayList keeps entries in insertion order, and UpdateUserInterface walks it
               ' in that order when setting visibility.
               _loadedMenuToolsSortedArray = New ArrayList()

               'Dynamically Add New Tools
               mergeIndex = _dynamicallyLoadedToolsToolStripMenuItem.MergeIndex
               ' New items go right after the placeholder item: if its MergeIndex is 4, the first
               ' tool lands at position 5 in the drop-down, the next at 6, and so on across all
               ' groups.
               For Each wizardGroup As WizardCollection.WizardGroup In ApplicationManager.MenuTools.Groups
                   For Each wizardDefinition As WizardDefinition In wizardGroup

                       mergeIndex += 1
                       toolStripMenuItem = New ToolStripMenuItem
                       toolStripMenuItem.MergeIndex = mergeIndex
                       toolStripMenuItem.Visible = True
                       ' Every dynamic item shares one click handler, which can look up the wizard
                       ' through _loadedMenuTools using the clicked item as key.
                       AddHandler toolStripMenuItem.Click, New EventHandler(AddressOf _dynamicallyLoadedToolsToolStripMenuItem_Click)
                       toolStripMenuItem.Text = wizardDefinition.MenuName

                       _toolsPopupToolStripMenuItem.DropDownItems.Insert(mergeIndex, toolStripMenuItem)

                       _loadedMenuTools.Add(toolStripMenuItem, wizardDefinition)
                       _loadedMenuToolsSortedArray.Add(New DictionaryEntry(toolStripMenuItem, wizardDefinition))
                   Next
                   ' The separator is shown once any group has been walked, even a group with no
                   ' definitions.
                   _afterDynamicallyLoadedSeparator.Visible = True
               Next

           Catch ex As Exception
               ' On failure, items added before the error stay in the menu and in both
               ' collections.
               ExceptionDialogBox.ShowDialog(Me, ex)
           End Try
       End Sub

       ''' <summary>
       ''' These read-only properties hand form-owned controls to other classes so they can update
       ''' the status bar or toggle these buttons directly.
       ''' </summary>
       Public ReadOnly Property StatusBar() As S200StatusBar
           Get
               Return _statusBar
           End Get
       End Property

       Public ReadOnly Property SaveToolbarButton() As ToolStripButton
           Get
               Return _saveToolStripButton
           End Get
       End Property

       Public ReadOnly Property ReferenceLineToolbarButton() As ToolStripButton
           Get
               Return _referenceLineToolStripButton
           End Get
       End Property

       Public ReadOnly Property AddReportPointToolbarButton() As ToolStripButton
           Get
               Return _addReportPointToolStripButton
           End Get
       End Property

       ''' <summary>
       ''' The flag is set before Close so that it is already in place when Close raises the form's
       ''' closing events.
       ''' </summary>
       Public Sub CloseWithoutQuestions()
           _closeWithoutQuestions = True
           Me.Close()
       End Sub

       ''' <summary>
       ''' Asks the user to confirm standby with a message read from the tools ini file. On OK it
       ''' starts standby on the instrument and returns True; on Cancel it returns False without
       ''' touching the instrument.
       ''' </summary>
       Public Function QueryStartStandby() As Boolean
           'Ini files do not handle newlines well, so the message marks line breaks with "\n"
           Dim message As String = S200Settings.GetToolsIniSetting(ToolsIniSections.Tools, ToolsIniKeys.StandbyStartMsg)
           If message <> "" Then
               ' The literal two characters backslash and n are replaced by a line feed everywhere
               ' in the text: "Line1\nLine2" becomes two lines. An empty setting skips this and
               ' the dialog shows an empty message.
               message = Replace(message, "\n", Chr(10), 1, -1, CompareMethod.Text)
           End If
           If (MessageDialogBox.MessageBox(Me, _
                                           message, _
                                           MessageBoxButtons.OKCancel, _
                                           MessageBoxIcon.Asterisk) = System.Windows.Forms.DialogResult.OK) Then
               InstrumentManager.Instance.StartStandby(True)
               Return True
           Else
               Return False
           End If
       End Function

       ''' <summary>
       ''' Recomputes the state of every menu item, toolbar button and start-tab button from one
       ''' snapshot of the instrument and user state. Throughout, MethodState &lt;= IDLE means no
       ''' method is running, and &gt; IDLE means a run is active. Exceptions are reported in a
       ''' dialog and the remaining items keep their old state.
       ''' </summary>
       Public Sub UpdateUserInterface()
           Try
               'Get some commoly used values
               Dim serviceModeLevel As ServiceModeLevels = StateManager.Instance.ServiceModeLevel
               Dim instrumentState As InstrumentState = _instrumentManager.InstrumentState
               Dim instrumentIsBusy As Boolean = StateManager.Instance.InstrumentBusy
               Dim haveActiveSensorgram As Boolean = (TypeOf Me.ActiveMdiChild Is SensorgramForm)
               Dim haveActiveMethod As Boolean = (TypeOf Me.ActiveMdiChild Is MethodForm)
               ' "GxP build" means the add-on is installed and the user has exactly the User
               ' access level, not a higher one. Administrators therefore still see the normal
               ' menus even with the package installed.
               Dim gxpBuild As Boolean = InstalledAddonPackages.GxpPackagedInstalled _
                               AndAlso CurrentUserAccessLevel.HaveExacltyRequiredAccessLevel(SolratoUserAccessLevels.User)
               Dim isMethodBuilderInstalled As Boolean = Not (ApplicationManager.MethodBuilder Is Nothing)
               Dim areAnyWizardsDefined As Boolean = ApplicationManager.Wizards.Count > 0

               'Update File Menu
               _newMDLMethodToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE AndAlso serviceModeLevel >= ServiceModeLevels.Service
               _newMDLMethodToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service

               _fileSeparatorAfterNewMDLMethodToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service

               _fileNewMethodToolStripMenuItem.Visible = Not gxpBuild AndAlso isMethodBuilderInstalled
               _fileNewMethodToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE


               _fileSeparatorAfterNewWizardToolStripMenuItem.Visible = Not gxpBuild AndAlso (isMethodBuilderInstalled OrElse areAnyWizardsDefined)

               _openToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE
               ' The toolbar open button and all eight recent-file entries copy this flag, so
               ' opening files by any route follows the same rule.
               _openToolStripButton.Enabled = _openToolStripMenuItem.Enabled

               _printToolStripMenuItem.Enabled = (haveActiveSensorgram OrElse haveActiveMethod) AndAlso instrumentState.MethodState <= MethodState.IDLE

               _fileSeparatorBeforePublishedProcedures.Visible = gxpBuild AndAlso CurrentUserAccessLevel.HaveAtleastRequiredAccessLevel(SolratoUserAccessLevels.User)
               _publishedProceduresToolStripMenuItem.Visible = InstalledAddonPackages.GxpPackagedInstalled AndAlso CurrentUserAccessLevel.HaveAtleastRequiredAccessLevel(SolratoUserAccessLevels.User)
               _publishedProceduresToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE AndAlso Not instrumentIsBusy

               _recentFile1ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile2ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile3ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile4ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile5ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile6ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile7ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled
               _recentFile8ToolStripMenuItem.Enabled = _openToolStripMenuItem.Enabled

               _saveToolStripButton.Enabled = (haveActiveSensorgram OrElse haveActiveMethod) AndAlso instrumentState.MethodState <= MethodState.IDLE
               _homeToolStripButton.Enabled = _fileNewMethodToolStripMenuItem.Enabled
               ' The start tab and home button follow the New Method item, so both are shown only
               ' when no method is running.
               _startOptionsControl.Visible = _fileNewMethodToolStripMenuItem.Enabled

               ' This method only ever clears this button; when a sensorgram is active it leaves
               ' the button's current state alone.
               If Not haveActiveSensorgram Then _addReportPointToolStripButton.Enabled = False

               _exitToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE AndAlso Not instrumentIsBusy

               'Update View Menu
               _manualRunToolstripButton.Enabled = instrumentState.MethodState = MethodState.IDLE AndAlso _
                   instrumentState.ChipState = ChipState.Docked AndAlso Not instrumentIsBusy

               _viewPopupToolStripMenuItem.Enabled = True
               _chipPropertiesToolStripMenuItem.Enabled = instrumentState.InstrumentOnline AndAlso _
                                                          instrumentState.ChipState = ChipState.Docked

               'Update Run Menu
               'Hide the manual run wizard, in Gxp build.
               _manualRunToolStripMenuItem.Visible = Not (ApplicationManager.ManualRunWizard Is Nothing) AndAlso _
                                                           Not gxpBuild
               ' A manual run needs an idle method state, a docked chip and an instrument that is
               ' not busy.
               _manualRunToolStripMenuItem.Enabled = instrumentState.MethodState = MethodState.IDLE AndAlso _
                   instrumentState.ChipState = ChipState.Docked AndAlso Not instrumentIsBusy

               _manualRunSeparatorToolStripMenuItem.Visible = Not gxpBuild

               'Moved from Hide Run as a workaround in order to allow offline wizard runs.
               'All wizards are disabled online during runs anyway.
               ' Templates are not enabled now that AllowUndocked=false
               _runTemplateToolStripMenuItem.Visible = If(gxpBuild, False, isMethodBuilderInstalled)
               _runTemplateToolStripMenuItem.Enabled = (instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                        instrumentState.ChipState = ChipState.Docked AndAlso Not instrumentIsBusy) OrElse _
                                                       ((instrumentState.MethodState < MethodState.IDLE AndAlso _
                                                               S200Settings.DebugOfflineWizardRun))

               _runTemplateToolStripMenuItem.Visible = If(gxpBuild, False, areAnyWizardsDefined)
               _runTemplateToolStripMenuItem.Enabled = (instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                        instrumentState.ChipState = ChipState.Docked AndAlso Not instrumentIsBusy) OrElse _
                                                       ((instrumentState.MethodState < MethodState.IDLE AndAlso _
                                                               S200Settings.DebugOfflineWizardRun))

               _runSeparatorBeforePublishedProcedureToolStripMenuItem.Visible = InstalledAddonPackages.GxpPackagedInstalled AndAlso Not gxpBuild

               ' This Published Procedure run settings is only for the Published Procedure Menu and ToolBar button.
               ' So enable the Published procedure run, only when startup wizard/manual run/run template are all disabled.
               _runPublishedProcedureToolStripMenuItem.Enabled = (instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                       instrumentState.ChipState = ChipState.Docked AndAlso Not instrumentIsBusy) OrElse _
                                                       ((instrumentState.MethodState < MethodState.IDLE AndAlso _
                                                               S200Settings.DebugOfflineWizardRun))
               _runPublishedProcedureToolStripMenuItem.Visible = InstalledAddonPackages.GxpPackagedInstalled
               ' The toolbar button mirrors the menu item so both routes to a published run agree.
               _runPublishedToolStripButton.Enabled = _runPublishedProcedureToolStripMenuItem.Enabled

               ' The stop entry appears only while a run is active. It stays disabled while the
               ' instrument is busy or already stopping, so a second stop cannot be issued.
               _stopRunSeparatorToolStripMenuItem.Visible = instrumentState.MethodState > MethodState.IDLE
               _stopRunToolStripMenuItem.Visible = instrumentState.MethodState > MethodState.IDLE
               _stopRunToolStripMenuItem.Enabled = Not instrumentIsBusy AndAlso Not instrumentState.StoppingMethod

               _evaluationSoftareToolStripMenuItem.Enabled = EvaluationSoftwareLoader.IsEvaluationSoftwareInstalled

               'Update Tools Menu
               _standbyToolStripMenuItem.Enabled = instrumentState.StandbyState = StandbyState.IDLE AndAlso _
                                                    instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                    instrumentState.ChipState = ChipState.Docked AndAlso _
                                                    Not instrumentIsBusy


               _stopStandbyToolStripMenuItem.Enabled = instrumentState.StandbyState = StandbyState.RUN AndAlso _
                                                    instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                    Not instrumentIsBusy


               _ejectRackToolStripMenuItem.Enabled = instrumentState.MethodState = MethodState.IDLE AndAlso _
                                                     Not instrumentIsBusy
               _ejectRackTrayToolStripButton.Enabled = _ejectRackToolStripMenuItem.Enabled

               _insertChipToolStripMenuItem.Enabled = instrumentState.ChipState = ChipState.Undocked AndAlso _
                                                      instrumentState.MethodState = MethodState.IDLE AndAlso Not instrumentIsBusy
               _ejectChipToolStripMenuItem.Enabled = instrumentState.ChipState = ChipState.Docked AndAlso _
                                                     instrumentState.MethodState = MethodState.IDLE AndAlso Not instrumentIsBusy

               ' Exactly one of the two chip buttons is visible: eject when a chip can be ejected,
               ' insert otherwise. Insert may then be visible yet disabled, for example during a
               ' run.
               _ejectChipToolStripButton.Visible = _ejectChipToolStripMenuItem.Enabled
               _insertChipToolStripButton.Visible = Not _ejectChipToolStripButton.Visible
               _insertChipToolStripButton.Enabled = _insertChipToolStripMenuItem.Enabled

               _rackIlluminationToolStripMenuItem.Enabled = instrumentState.InstrumentOnline
               _rackIlluminationToolStripMenuItem.Checked = instrumentState.RackIllumination

               'Update Start Tab
               Dim idleMethodState As Boolean = (instrumentState.MethodState = MethodState.IDLE) AndAlso _
                                                Not instrumentIsBusy
               _startOptionsControl._ejectChipButton.Enabled = (instrumentState.ChipState = ChipState.Docked) AndAlso idleMethodState
               _startOptionsControl._insertChipButton.Enabled = (instrumentState.ChipState = ChipState.Undocked) AndAlso idleMethodState
               _startOptionsControl._ejectRackButton.Enabled = idleMethodState
               _startOptionsControl._primeButton.Enabled = idleMethodState
               _startOptionsControl._multiPrimeButton.Enabled = idleMethodState
               _startOptionsControl._normalizeButton.Enabled = idleMethodState
               _startOptionsControl._shutdownButton.Enabled = idleMethodState
               _startOptionsControl._desorbButton.Enabled = idleMethodState
               _startOptionsControl._desorbAndSanitizeButton.Enabled = idleMethodState
               _startOptionsControl._emptyBufferTubingButton.Enabled = idleMethodState
               _startOptionsControl._washBufferTubingButton.Enabled = idleMethodState
               _startOptionsControl._superCleanButton.Enabled = idleMethodState
               _startOptionsControl._systemCheckButton.Enabled = idleMethodState
               _startOptionsControl._flowSystemWashButton.Enabled = idleMethodState

               ' Offline, both illumination buttons are off. Online, only the one that changes the
               ' current state is enabled: with the lamp on, only Off is active.
               If Not instrumentState.InstrumentOnline Then
                   _startOptionsControl._rackIlluminationOnButton.Enabled = False
                   _startOptionsControl._rackIlluminationOffButton.Enabled = False
               Else
                   _startOptionsControl._rackIlluminationOffButton.Enabled = _rackIlluminationToolStripMenuItem.Checked
                   _startOptionsControl._rackIlluminationOnButton.Enabled = Not _startOptionsControl._rackIlluminationOffButton.Enabled
               End If

               _startOptionsControl._stopStandbyButton.Enabled = (instrumentState.StandbyState = StandbyState.RUN) AndAlso idleMethodState
               _startOptionsControl._standbyButton.Enabled = (instrumentState.StandbyState = StandbyState.IDLE) AndAlso _
                                                             (instrumentState.ChipState = ChipState.Docked) AndAlso idleMethodState
               _startOptionsControl._setTemperatureButton.Enabled = idleMethodState

               _setTemperatureToolStripMenuItem.Enabled = idleMethodState

               ' With the GxP package installed, preferences are shown only to users with exactly
               ' the Administrator level.
               _preferencesToolStripMenuItem.Visible = Not InstalledAddonPackages.GxpPackagedInstalled OrElse CurrentUserAccessLevel.HaveExacltyRequiredAccessLevel(SolratoUserAccessLevels.Administrator)
               _preferencesToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE

               _toolsSeparatorAfterPreferencesToolStripMenuItem.Visible = Not InstalledAddonPackages.GxpPackagedInstalled OrElse CurrentUserAccessLevel.HaveExacltyRequiredAccessLevel(SolratoUserAccessLevels.Administrator)
               _moreToolsToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE

               ' Walks the tool entries in load order. A tool is visible when its required service
               ' level is at most the current one. An entry whose value is Nothing acts as a group
               ' separator: it is shown only if at least one tool since the previous separator was
               ' visible, and the count then restarts.
               Dim nbMenuToolsVisible As Integer = 0
               Dim toolStripMenuItem As ToolStripMenuItem
               For Each entry As DictionaryEntry In _loadedMenuToolsSortedArray
                   toolStripMenuItem = CType(entry.Key, ToolStripMenuItem)
                   If Not entry.Value Is Nothing Then
                       Dim wizardDefinition As WizardDefinition = CType(entry.Value, WizardDefinition)
                       If wizardDefinition.RequiredServiceModeLevel <= CInt(serviceModeLevel) Then
                           toolStripMenuItem.Visible = True
                           nbMenuToolsVisible += 1

                           ' Example: a tool with AllowOffline False and AllowUndocked True,
                           ' online, not busy, chip Undocked, method IDLE is enabled. With the
                           ' chip state UNDEF it would be disabled, since undocked use still needs
                           ' a known chip state.
                           toolStripMenuItem.Enabled = (wizardDefinition.AllowOffline OrElse _
                               (instrumentState.InstrumentOnline AndAlso Not instrumentIsBusy)) _
                               AndAlso _
                               ((wizardDefinition.AllowUndocked AndAlso Not instrumentState.ChipState = ChipState.UNDEF) OrElse _
                               (instrumentState.ChipState = ChipState.Docked)) AndAlso _
                               instrumentState.MethodState <= MethodState.IDLE
                       Else
                           toolStripMenuItem.Visible = False
                       End If
                   Else
                       toolStripMenuItem.Visible = nbMenuToolsVisible > 0
                       nbMenuToolsVisible = 0
                   End If
               Next

               ' Only visible MDI children are counted, so a running method window that
               ' CleanWorkSpace hid does not count toward showing the Window menu.
               Dim count As Integer = 0
               For Each frm As Form In Me.MdiChildren
                   If frm.Visible = True Then
                       count += 1
                   End If
               Next
               If count > 1 Then
                   _windowPopupToolStripMenuItem.Visible = True
               Else
                   _windowPopupToolStripMenuItem.Visible = False
               End If
               _arrangeWindowsToolStripMenuItem.Enabled = (count > 1)

               ' debug menu - initially invisible
               _debugPopupMenuItem.Visible = False

               ' update these menus after deciding whether menus are visible.
               If StateManager.Instance.ServiceModeLevel = ServiceModeLevels.None Then
                   _servicePopupMenuItem.Visible = False
               Else
                   Dim servicePopupText As String = _servicePopupMenuItem.Text
                   ' A previous call may have added a level digit; a trailing 2, 3 or 4 is
                   ' stripped first so digits do not pile up on repeated updates.
                   If servicePopupText.EndsWith("2") OrElse servicePopupText.EndsWith("3") OrElse servicePopupText.EndsWith("4") Then
                       servicePopupText = servicePopupText.Substring(0, servicePopupText.Length - 1)
                   End If
                   If serviceModeLevel <> ServiceModeLevels.User Then
                       ' Example: with the text "Service" and a level whose integer value is 3,
                       ' the menu reads "Service3"; a later update at User level strips it back to
                       ' "Service".
                       servicePopupText &= CInt(serviceModeLevel).ToString()
                   End If
                   _servicePopupMenuItem.Text = servicePopupText
                   _servicePopupMenuItem.Visible = True

                   _serviceToolsToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.User
                   _serviceToolsToolStripMenuItem.Enabled = True

                   _traceSeparatorToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   _viewMethodTraceToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   ' Checked only when a trace form exists and is set to display the trace during
                   ' a run.
                   _viewMethodTraceToolStripMenuItem.Checked = ((_traceForm IsNot Nothing) AndAlso _
                                                                   _traceForm.DisplayTraceDuringRun)
                   _openToolToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   _degasserInformationToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service

                   _serviceSettingsSeparatorToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   _autoExportReportPointTableToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   _autoExportReportPointTableToolStripMenuItem.Checked = S200Settings.InternalAutoSaveReportPointFiles

                   _serviceRemindersToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Service
                   _serviceRemindersToolStripMenuItem.Enabled = instrumentState.MethodState <= MethodState.IDLE AndAlso _
                                                               Not instrumentIsBusy


                   ' allow the method recorder if this is a developer machine.
                   _serviceLevel4SeparatorToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Internal OrElse Debugger.IsAttached
                   _reloadCommandConfigurationToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Internal
                   _reloadCommandConfigurationToolStripMenuItem.Enabled = Not instrumentIsBusy

                   _debugViewWizardMethodToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Internal
                   _debugViewWizardMethodToolStripMenuItem.Checked = S200Settings.DebugViewWizardMethods
                   _gcCollectToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Internal
                   _debugPopupToolStripMenuItem.Visible = Debugger.IsAttached

                   _debugEnableOfflineWizardRunToolStripMenuItem.Visible = serviceModeLevel >= ServiceModeLevels.Internal
                   _debugEnableOfflineWizardRunToolStripMenuItem.Checked = S200Settings.DebugOfflineWizardRun
               End If

           Catch ex As Exception
               ExceptionDialogBox.ShowDialog(Me, ex)
           End Try
       End Sub

       ''' <summary>
       ''' Sets the Enabled flag of every top-level menu item and every toolbar item at once and
       ''' shows or hides the start tab. Passing True enables them regardless of instrument state;
       ''' the per-item rules live only in UpdateUserInterface. Errors go to the exception dialog.
       ''' </summary>
       Public Sub EnableUserInterface(ByVal enable As Boolean)
           Try
               For Each control As ToolStripMenuItem In _mainMenu.Items
                   control.Enabled = enable
               Next

               For Each control As ToolStripItem In _mainToolStrip.Items
                   control.Enabled = enable
               Next

               _mainToolStrip.Enabled = enable
               ' Exit sits inside the File drop-down, not at the top level, so the loop above does
               ' not reach it.
               _exitToolStripMenuItem.Enabled = enable
               _startOptionsControl.Visible = enable
           Catch ex As Exception
               ExceptionDialogBox.ShowDialog(Me, ex)
           End Try
       End Sub

       ''' <summary>
       ''' Returns the result file of the first sensorgram window in MdiChildren order, or Nothing
       ''' when no sensorgram window is open.
       ''' </summary>
       Public Function GetResultFile() As DataManager

           For Each form As Form In MdiChildren
               If TypeOf form Is SensorgramForm Then
                   Return CType(form, SensorgramForm).ResultFile
               End If
           Next

           Return Nothing
       End Function
       ''' <summary>
       ''' Collects the open sensorgram windows in MdiChildren order; the list is empty, never
       ''' Nothing, when none are open.
       ''' </summary>
       Public Function GetSensorgramForms() As ArrayList
           Dim formParams As New ArrayList

           For Each form As Form In MdiChildren
               If TypeOf form Is SensorgramForm Then
                   formParams.Add(form)
               End If
           Next
           Return formParams
       End Function

       ''' <summary>
       ''' Same as GetSensorgramForms but for method windows.
       ''' </summary>
       Public Function GetMethodForms() As ArrayList
           Dim formParams As New ArrayList

           For Each form As Form In MdiChildren
               If TypeOf form Is MethodForm Then
                   formParams.Add(form)
               End If
           Next
           Return formParams
       End Function

       ''' <summary>
       ''' Asks each open sensorgram window to refresh its display.
       ''' </summary>
       Public Sub UpdateAllSensorgramForms()
           Dim sensorgrams As ArrayList = GetSensorgramForms()
           For Each form As SensorgramForm In sensorgrams
               form.UpdateAll()
           Next
       End Sub

       ''' <summary>
       ''' Only the first sensorgram window is asked whether to save. If the user cancels, nothing
       ''' is closed and False is returned. Otherwise every sensorgram window is closed without
       ''' further prompts. With no sensorgram windows it simply returns True.
       ''' </summary>
       Public Function QueryCloseAnyResultFile() As Boolean
           Dim sensorgramForms As ArrayList = GetSensorgramForms()
           If sensorgramForms.Count > 0 AndAlso Not CType(sensorgramForms(0), SensorgramForm).QuerySave() Then
               Return False
           End If

           If sensorgramForms.Count > 0 Then
               For Each form As SensorgramForm In sensorgramForms
                   form.CloseWithoutQuestions()
               Next
           End If

           Return True
       End Function

       ''' <summary>
       ''' Closes every sensorgram window with no save prompt, so unsaved changes in them are
       ''' dropped.
       ''' </summary>
       Public Sub CloseAnyResultFileWithoutQuestions()
           Dim sensorgramForms As ArrayList = GetSensorgramForms()
           For Each form As SensorgramForm In sensorgramForms
               form.CloseWithoutQuestions()
           Next
       End Sub


       ''' <summary>
       ''' Hands the name to the recent file list.
       ''' </summary>
       Public Sub AddRecentFile(ByVal fileName As String)
           _recentFileList.AddFileInEval(fileName)
       End Sub

       ''' <summary>
       ''' Closes the workspace, first asking to save if requested. Every prompt comes before
       ''' anything closes, so a single cancel returns False and leaves all windows open. Any
       ''' exception is shown and also yields False.
       ''' </summary>
       Public Function CleanWorkSpace(ByVal askSaveChanges As Boolean) As Boolean
           Try
               If askSaveChanges Then
                   Dim sensorgrams As ArrayList = GetSensorgramForms()
                   If sensorgrams.Count > 0 Then
                       ' As in QueryCloseAnyResultFile, only the first sensorgram window is asked;
                       ' each method window is then asked in turn.
                       If Not CType(sensorgrams.Item(0), SensorgramForm).QuerySave Then
                           Return False
                       End If
                   End If

                   Dim methodForm As MethodForm
                   For Each form As Form In Me.MdiChildren
                       If TypeOf form Is MethodForm Then
                           methodForm = CType(form, MethodForm)
                           If Not methodForm.QuerySave Then
                               Return False
                           End If
                       End If
                   Next
               End If

               Dim methodForm2 As MethodForm
               For Each form As Form In Me.MdiChildren
                   If TypeOf form Is SensorgramForm Then
                       CType(form, SensorgramForm).CloseWithoutQuestions()
                   ElseIf TypeOf form Is MethodForm Then
                       methodForm2 = CType(form, MethodForm)
                       ' The window of the method that is currently running is hidden rather than
                       ' closed, so it survives the cleanup while the run goes on.
                       If methodForm2.IsThisTheRunningMethod Then
                           methodForm2.Visible = False
                       Else
                           methodForm2.CloseWithoutQuestions()
                       End If
                   End If
               Next

           Catch ex As Exception
               ExceptionDialogBox.ShowDialog(Me, ex)
               Return False
           End Try
           Return True

       End Function

       ''' <summary>
       ''' Form.ActivateMdiChild is protected, so this public wrapper lets other classes bring a
       ''' given child window to the front.
       ''' </summary>
       Public Sub MyActivateMdiChild(ByVal form As Form)
           Me.ActivateMdiChild(form)
       End Sub

       ''' <summary>
       ''' Arranges the MDI windows around the active one by exact runtime type. A lone window of
       ''' its type is maximized. With several, windows of that type are restored and tiled while
       ''' all others are minimized. With no active child the main panel is shown. Exceptions
       ''' propagate, but layout is resumed in Finally either way.
       ''' </summary>
       Public Sub ArrangeMdiWindows()
           Try
               Me.SuspendLayout()

               Dim openFormNb As Integer = 0
               Dim currentActiveForm As Form = Me.ActiveMdiChild
               If currentActiveForm IsNot Nothing Then
                   For formNb As Integer = 0 To Me.MdiChildren.Length - 1
                       ' Types are compared exactly, so a subclass of SensorgramForm does not
                       ' count as the same kind as SensorgramForm.
                       If Me.MdiChildren(formNb).[GetType]() Is currentActiveForm.[GetType]() Then
                           openFormNb += 1
                       End If
                   Next

                   If openFormNb = 1 Then
                       'The only form of this type => just maximize it
                       currentActiveForm.WindowState = FormWindowState.Maximized
                   Else
                       'Normalize the windows of the same type
                       For Each form As Form In Me.MdiChildren
                           If form.[GetType]() Is currentActiveForm.[GetType]() Then
                               form.WindowState = FormWindowState.Normal
                           Else
                               'Then minimize all other windows
                               form.WindowState = FormWindowState.Minimized
                           End If
                       Next

                       ' Example: two sensorgram windows and one method window with a sensorgram
                       ' active: the sensorgrams are tiled one above the other and the method
                       ' window is minimized. With a method window active they are tiled side by
                       ' side.
                       If TypeOf currentActiveForm Is SensorgramForm Then
                           Me.LayoutMdi(MdiLayout.TileHorizontal)
                       Else
                           Me.LayoutMdi(MdiLayout.TileVertical)
                       End If
                   End If
               Else
                   Me._mainPanel.Visible = True
               End If

           Finally
               Me.ResumeLayout()
           End Try
       End Sub
   End Class
