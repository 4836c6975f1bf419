' Implements the host's wizard contract for a tool driver, keeping its working state in shared
' globals such as wizardService_gb, MyTool_gb and mdlMethod_gb. StartWizard initializes that
' state, reloads the tool from its property bag and enters Run, a loop that shows dialogs and then
' builds and starts an MDL method. While a method runs, instrument file tags and custom commands
' are routed back here to drive the countdown timer, experiment timing and chip handling. When the
' host later calls OnRunReady, it either cleans up and reports the outcome or advances to the next
' dialog and calls Run again. Results are evaluated from a copy of the result file, rendered as
' RTF and stored as numbered data streams plus a "ResultsSection" bag, which ShowWizardResults
' reads back to rebuild the result tabs.
Option Strict Off
Option Explicit On

Imports BWToolDriver.Resources
Imports log4net
Imports System.Reflection
Imports System.IO

Imports Solrato.IO
Imports Solrato.Data.DataManagementBase
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.ControlDataManagement.DataReader
Imports Solrato.Data.ControlDataManagement.DataModifier
Imports Solrato.Text.RTFReportGenerator

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.InstrumentManagement.InstrumentServicesResultCode

Public Class WizMain

    Implements Solrato.S200.Control.ApplicationManagement.IWizard

    Private Const _RESULT_VARIABLE_NAME As String = "_reportResult"


    Private szMethFile_lc As String
    ''' <summary>
    ''' Form of the run or download dialog, shown modeless in Run; the "Start" commands start its
    ''' timer, and it is closed by UnloadForms or when a method fails to start.
    ''' </summary>
    Private frmRun_lc As TimerDlg
    ''' <summary>
    ''' Slot number of the final result stream. SaveResultToFile sets it to 1, and GetTempRTFReport
    ''' writes temporary results one slot above it, so after a saved result the temporary report
    ''' goes to "Results2"; before any save the field is 0 and the temporary report goes to
    ''' "Results1".
    ''' </summary>
    Private lResultCount_lc As Integer

    'Dialog limits
    Private lMaxDlgWidth_lc As Integer
    ''' <summary>
    ''' Read from MyTool_gb in Initialize and passed to SetupInitialWizardPosition after each wizard
    ''' step that is shown.
    ''' </summary>
    Private lMaxDlgHeight_lc As Integer

    Private RackPosCol_lc As RackCol

    ''' <summary>
    ''' Set in DisposeWizard's Finally block; it stops a second dispose and makes the file tag
    ''' handler ignore events that arrive after the wizard has closed.
    ''' </summary>
    Private _isDisposed As Boolean
    ''' <summary>
    ''' Non-Nothing only while this instance's two instrument handlers are attached;
    ''' AddInstrumentEvents and SetInsturmentManagerToNothing keep the field and the handlers in
    ''' step.
    ''' </summary>
    Private _instrumentManager As InstrumentManager
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _tempResultDialog_RefreshData follows whatever
    ''' form is assigned; assigning Nothing stops refresh events.
    ''' </summary>
    Private WithEvents _tempResultDialog As TempResultForm

    ''' <summary>
    ''' Set when an EjectChip or InsertChip command fails; OnRunReady then takes the cleanup path
    ''' and shows the exit-method message instead of the run error.
    ''' </summary>
    Private _exitMethod As Boolean

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Logger creation is wrapped in an empty Catch, so _log can be Nothing; every logging call in
    ''' the class therefore tests it first.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            _log = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        Catch
        End Try
    End Sub

#End Region

    Private _log As ILog

    ''' <summary>
    ''' Raises the shared abort flag, which Run checks before building the method and OnRunReady
    ''' checks to suppress the error message and skip a further Run, and then closes all dialogs.
    ''' </summary>
    Public Sub Abort() Implements IWizard.Abort

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.Abort") ' - Debug entry and exit points
        Try

            bDoAbort_gb = True
            CleanUp()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    Public Sub OnAppendLines(ByRef lines As String) Implements IWizard.OnAppendLines

    End Sub

    ''' <summary>
    ''' Host entry point for a new run. The template's availability is read before Initialize, so
    ''' the version step below applies only to a template that already existed; a new template is
    ''' simply stamped with the current version.
    ''' </summary>
    Public Sub StartWizard(ByVal wizardMode As WizardMode, ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.StartWizard

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.StartWizard") ' - Debug entry and exit points

        Try

            Dim bIsPublishedTemplate As Boolean

            ' Only the version upgrade step uses this flag.
            If wizardMode = WizardMode.RunPublished Then
                bIsPublishedTemplate = True
            Else
                bIsPublishedTemplate = False
            End If

            Dim bTemplateAlreadyExisted As Boolean = wizardService.IsTemplateAvailabe()

            Initialize(definition, wizardService)

            If bTemplateAlreadyExisted = True Then

                ' Example: stored version 2 and current version 3 calls
                ' UpdateWizardTemplateVersion; because that returns True here, the version is then
                ' set to 3 below and the wizard continues.
                If wizardService.WizardVersion < definition.CurrentVersion Then
                    If UpdateWizardTemplateVersion(wizardService, bIsPublishedTemplate) = False Then
                        Exit Sub
                    End If
                End If

            End If

            If wizardService.WizardVersion <> definition.CurrentVersion Then
                wizardService.WizardVersion = definition.CurrentVersion 'modified when there is an upgrade
            End If

            wizardService.SetupInitialWizardPosition(lMaxDlgWidth_lc, lMaxDlgHeight_lc)

            ' Need to bagio before running anything to make sure we run the correct file if they change the template 
            MyTool_gb.BagIO(BagIODirection.FromBag)
            ' The Boolean result of Run is not checked here; failures inside Run are reported by
            ' Run itself.
            Run()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Called by the host when a started method ends. The err flag, the abort flag and _exitMethod
    ''' select either the cleanup path, which returns early, or the continue path, which moves to
    ''' the next dialog.
    ''' </summary>
    Public Sub OnRunReady(ByVal err As Boolean) Implements IWizard.OnRunReady

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.OnRunReady err = " & err.ToString) ' - Debug entry and exit points

        Try

            ' Handlers are detached first so no file tag or custom command reaches this instance
            ' while forms are closed; a later Run attaches them again.
            SetInsturmentManagerToNothing()

            'Check whether an error has occured
            If err OrElse bDoAbort_gb OrElse _exitMethod Then

                CleanUp()

                ' Message choice: a failed chip command shows the exit-method notice, a user abort
                ' shows nothing, and any other error shows the run error.
                If _exitMethod Then 'Custom command failed - no error message required

                    Resources.MessageBox(MessageResourceId.ExitMethod, MessageBoxButtons.OK, MessageBoxIcon.Information)

                ElseIf bDoAbort_gb = False Then ' Error -  Show Run Error message

                    Resources.MessageBox(MessageResourceId.RunError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If

                ' Results are still evaluated and saved after a failed or aborted run; any
                ' exception here is swallowed so the early return is reached.
                Try
                    If MyTool_gb IsNot Nothing Then
                        SaveResultToFile(MyTool_gb.GetResultDialog)
                    End If
                Catch
                End Try

                Exit Sub

            Else


                ' We are coming from the results dialog -> > >  attempt to get rid of any temp results dlg opened earlier
                Try
                    ' On success the temporary result window opened during the run is closed
                    ' before the next dialog is shown.
                    If Not _tempResultDialog Is Nothing Then
                        _tempResultDialog.Close()
                        _tempResultDialog = Nothing
                    End If
                Catch
                End Try


            End If

            'Called after a run to update stored expected times.
            If ControlSoftware.PerformToolTiming Then
                MyTool_gb.StoreExpTimes()
            End If

            'Destroy all forms
            UnloadForms()

            ' A fresh MDL method object is created so the next pass through Run generates its
            ' method from a clean start.
            mdlMethod_gb = wizardService_gb.CreateMDLMethod

            'Next Dialog
            Select Case (MyTool_gb.NextDlg())
                Case DlgSeqCls.eNextDlg.eNext
                Case DlgSeqCls.eNextDlg.eStart
                    If Run() = False Then
                        Resources.MessageBox(MessageResourceId.FailedToRunExperiment, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Exit Sub
                Case DlgSeqCls.eNextDlg.eEnd
                    'Nothing to do
                    Exit Sub
            End Select

            If bDoAbort_gb = False Then
                Run()
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the results view from stored data only, without a run. It reads "ResultsCount" and
    ''' then the streams "Results1" to "ResultsN" with their "ResultsTabN" names, so a count of 2
    ''' gives two tabs and a count of 0 gives none.
    ''' </summary>
    Public Sub ShowWizardResults(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowWizardResults

        Try

            Initialize(definition, wizardService)

            ' If no result was ever saved there is no section, and the method returns without
            ' showing anything.
            If Not wizardService.ResultsPropertyBags.ContainsBag("ResultsSection") Then
                Exit Sub
            End If

            Dim xbReporting As XmlBag = wizardService.ResultsPropertyBags.GetOrCreateXmlBag("ResultsSection")
            Dim nResultCount As Integer = xbReporting.GetInteger("ResultsCount", 0)

            Dim colResults As New Microsoft.VisualBasic.Collection
            Dim colTabNames As New Microsoft.VisualBasic.Collection

            For nIndex As Integer = 1 To nResultCount
                Dim sRtf As String = CType(ControlSoftware.GetResultFile.GetDataReader.AppDataStreams("Results" & nIndex), AppDataStreamItemBase).StreamData
                colResults.Add(sRtf)
                colTabNames.Add(xbReporting.GetString("ResultsTab" & nIndex, ""))
            Next

            Dim RtDlg As DlgCls = New DlgCls
            ' Stored dialog size, defaulting to 8000 high and 12000 wide when the keys are
            ' missing.
            RtDlg.lHeight = xbReporting.GetInteger("Height", 8000)
            RtDlg.lWidth = xbReporting.GetInteger("Width", 12000)
            ' The dialog is view-only: start and back are disabled and only the end button is
            ' offered.
            RtDlg.bStart = False
            RtDlg.bBack = False
            RtDlg.bEnd = True

            RtDlg.eType = DlgCls.eDlgType.eResult
            ResultDlg.DefInstance.DlgData = RtDlg
            ResultDlg.DefInstance.Text = "Results - " & xbReporting.GetString("ResultsTitle", "Tool")

            ResultDlg.DefInstance.ResultsDoModal(colResults, colTabNames)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Forwarded to the default ResultDlg instance, which fills the report section data from the
    ''' wizard service.
    ''' </summary>
    Public Sub DefinePrintSectionData(ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs, ByVal wizardService As WizardService) Implements IWizard.DefinePrintSectionData

        Try
            ResultDlg.DefInstance.DefineReportSectionData(e, wizardService)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Forwarded to the default ResultDlg instance, which declares the result print sections.
    ''' </summary>
    Public Sub DefineResultsPrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As WizardService) Implements IWizard.DefineResultsPrintSections

        Try
            ResultDlg.DefInstance.DefineReportSections(report, wizardService)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    Public Sub DefineTemplatePrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration) Implements IWizard.DefineTemplatePrintSections

    End Sub

    Public Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String Implements IWizard.GetTemplateAsHTML
        Return ""
    End Function

    Public Function GetMdlCode() As String Implements IWizard.GetMdlCode
        Return Nothing
    End Function

    Public ReadOnly Property DisallowedChips() As List(Of String) Implements IWizard.DisallowedChips
        Get
            Return New List(Of String)
        End Get
    End Property

    ''' <summary>
    ''' Handles instrument file tags while a method runs. Tags starting with "CMD=" drive experiment
    ''' start and stop, tags starting with "TIMESTAMP" are logged to the usage log, and any other
    ''' tag is left with e.Handled unchanged.
    ''' </summary>
    Private Sub _instrumentManager_FileTagCommand(ByVal sender As Object, ByVal e As FileTagCommandEventArgs)

        If Me._isDisposed OrElse e Is Nothing Then
            Exit Sub
        End If

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then
            Dim msg As String = String.Empty
            If Not String.IsNullOrEmpty(e.Tag) Then
                msg = e.Tag
            End If
            _log.Debug("Tooldriver.WizMain._instrumentManager_FileTagCommand e = " & msg)
        End If

        Try
            Dim szExpName As String
            Dim sTagValue As String

            ' Upper case is used only to test the prefixes; the command text itself is taken from
            ' the original e.Tag below, so command names must be written exactly as "Start" or
            ' "Stop". For example "cmd=Start_A" matches the prefix and gives "Start", while
            ' "CMD=START_A" reaches Case Else.
            sTagValue = If(String.IsNullOrEmpty(e.Tag), String.Empty, e.Tag.ToUpper)

            If (sTagValue.StartsWith("CMD=")) Then

                e.Handled = True
                ' Every underscore becomes a space, including those in the argument. For example
                ' "CMD=Start_Run_1" gives "Start Run 1", which splits into "Start" and "Run 1".
                sTagValue = e.Tag.Replace("_"c, " "c) ' Convert underscores to spaces
                sTagValue = sTagValue.Substring(4)    ' Strip off the command moniker
                'Split at the first space into the command and all of its arguments
                Dim sResult() As String = sTagValue.Split(" ".ToCharArray(), 2)

                ' A tag with no argument, such as "CMD=Stop", yields a one-element array, so
                ' reading sResult(1) raises an exception that the Catch below reports.
                Select Case sResult(0)

                    Case "Start"
                        szExpName = sResult(1)

                        ' With no current dialog the tag is ignored silently; the custom command
                        ' path below ends the command with an error code instead.
                        Dim dlgCurrent As DlgCls = MyTool_gb.GetDlg
                        If (dlgCurrent Is Nothing) Then
                            Exit Sub
                        End If
                        ' The countdown timer starts only when the current dialog is a run dialog;
                        ' timing of the named experiment is recorded regardless, whenever tool
                        ' timing is enabled.
                        If dlgCurrent.eType = DlgCls.eDlgType.eRun Then
                            If (frmRun_lc Is Nothing = False) Then
                                frmRun_lc.StartTimer()
                            End If
                            MyTool_gb.SetTimerStarted(True)
                        End If

                        If ControlSoftware.PerformToolTiming Then
                            MyTool_gb.SetStartTime(szExpName)
                        End If

                    Case "Stop"
                        szExpName = sResult(1)
                        ' Marks the named experiment finished and records its end time when tool
                        ' timing is on.
                        MyTool_gb.SetExpFinished(szExpName, True)
                        If ControlSoftware.PerformToolTiming Then
                            MyTool_gb.SetEndTime(szExpName)
                        End If
                    Case Else
                        ' Reported by the Catch below; e.Handled has already been set, so the host
                        ' treats the tag as handled.
                        Throw New ToolDriverException(ToolDriverExceptionType.InvalidFileTagCommand)


                End Select


            ElseIf sTagValue.StartsWith("TIMESTAMP") Then
                e.Handled = True
                ' "TIMESTAMP@" is ten characters long, so Substring(10) keeps the supplied name in
                ' its original casing; for example "TIMESTAMP@Batch1" logs "Batch1".
                If sTagValue.StartsWith("TIMESTAMP@") Then
                    'User provided the name to log in the filetag.  We'll use it instead of the Wizard name
                    UsageLog.LogToolTimestamp(e.Tag.Substring(10))
                Else
                    'No name provided, we'll use the Wizard name by default
                    UsageLog.LogToolTimestamp(wizardDefinition_gb.Name)
                End If
            End If


        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Both arguments must be present; the dialog is then built anew rather than refreshed in
    ''' place.
    ''' </summary>
    Public Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowTemporaryWizardResult

        If (Not definition Is Nothing) AndAlso (Not wizardService Is Nothing) Then
            DisplayTempResultDialog(True)
        End If

    End Sub


    Public ReadOnly Property RequiresHighDataSamplingRate() As Boolean Implements IWizard.RequiresHighDataSamplingRate
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Forwards the custom command to OnCustomCommandStart; any exception that escapes is shown to
    ''' the user.
    ''' </summary>
    Private Sub _instrumentManager_CustomCommandStart(ByVal sender As Object, ByRef e As CustomCommandEventArgs)
        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain._instrumentManager_CustomCommandStart") ' - Debug entry and exit points
        Try
            OnCustomCommandStart(e.CustomCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs one custom command from the MDL method. A handled command ends with
    ''' Terminate(ExitCommand) so the method continues, a failed chip command ends the whole method,
    ''' and any exception, including an unknown command, also ends the method through the Catch.
    ''' </summary>
    Public Sub OnCustomCommandStart(ByVal customCommand As CustomCommand)
        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.OnCustomCommandStart") ' - Debug entry and exit points
        Try

            Select Case customCommand.Command
                Case "TimerEnabled"


                    ' The shared timer flag and the tool's clock are resumed together;
                    ' TimerDisabled below reverses both.
                    bTimer_gb = True
                    MyTool_gb.ContinueTime()

                Case "TimerDisabled"

                    ' With no arguments a resource string is shown; otherwise everything up to the
                    ' first tab or space of the trimmed command line is dropped. Example: a line
                    ' of "TimerDisabled  Add reagent " trims to "TimerDisabled  Add reagent", the
                    ' first space is at index 13, and the remainder trims to "Add reagent".
                    If customCommand.Arguments.Count = 0 Then
                        szTimerMsg_gb = Resources.GetString(StringResourceId.CountdownPause)
                    Else
                        szTimerMsg_gb = customCommand.CommandLine.Trim(ControlChars.Tab, " "c) 'Trim the leading tabs and spaces
                        Dim index As Integer = szTimerMsg_gb.IndexOfAny(New Char() {ControlChars.Tab, " "c})
                        If index > -1 Then
                            szTimerMsg_gb = szTimerMsg_gb.Substring(index + 1).Trim(ControlChars.Tab, " "c) 'Grab the message and trim any tabs and spaces
                        End If
                    End If

                    bTimer_gb = False
                    MyTool_gb.PauseTime()

                Case "Start"

                    ' The experiment name is the first argument; a command without arguments
                    ' raises an exception that ends the method.
                    Dim szExpName As String = customCommand.Arguments.Item(0)

                    Dim dlgCurrent As DlgCls = MyTool_gb.GetDlg
                    ' Without a current dialog the command ends with a program-flow error code and
                    ' returns before the normal ExitCommand termination.
                    If (dlgCurrent Is Nothing) Then
                        customCommand.TerminateWithErrorCode(Errortype.ToolDriverError, ToolDriverError.ProgramFlowError)
                        Exit Sub
                    End If
                    If dlgCurrent.eType = DlgCls.eDlgType.eRun Then
                        If (frmRun_lc Is Nothing = False) Then
                            frmRun_lc.StartTimer()
                        End If
                        MyTool_gb.SetTimerStarted(True)
                    End If

                    If ControlSoftware.PerformToolTiming Then
                        MyTool_gb.SetStartTime(szExpName)
                    End If


                Case "Stop"

                    Dim szExpName As String = customCommand.Arguments.Item(0)

                    MyTool_gb.SetExpFinished(szExpName, True)
                    If ControlSoftware.PerformToolTiming Then
                        MyTool_gb.SetEndTime(szExpName)
                    End If

                    'Tool added new commands to be used inside an MDL method

                    
                Case "EjectChip"

                    ' The current dialog supplies the owner form and whether the flow cell is
                    ' emptied before undocking; on failure the method is ended and _exitMethod
                    ' makes OnRunReady show the exit message.
                    Dim dlgCurrent As DlgCls = MyTool_gb.GetDlg()
                    If Not ControlSoftware.EjectChip(MyTool_gb.GetDlg().GetFrm, dlgCurrent.bEmptyFlowCellBeforeUndock) Then
                        customCommand.Terminate(CustomCommandExitAction.ExitMethod)
                        _exitMethod = True
                        Exit Sub
                    End If

                    
                Case "InsertChip"

                    Dim dGen As DlgCls = MyTool_gb.GetDlg

                    ' The chip must match the current dialog's required chip id; a failure is
                    ' handled the same way as EjectChip.
                    If Not ControlSoftware.InsertChip(dGen.GetFrm, dGen.sRequiredChipId, True) Then
                        customCommand.Terminate(CustomCommandExitAction.ExitMethod)
                        _exitMethod = True
                        Exit Sub
                    End If


                Case Else
                    Throw New ToolDriverException(ToolDriverExceptionType.InvalidCustomCommand)
            End Select

            ' Reached only when the command succeeded; only this command ends and the method
            ' carries on.
            customCommand.Terminate(CustomCommandExitAction.ExitCommand)


        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            ' Any exception ends the whole method, so a bad custom command cannot leave the method
            ' waiting.
            customCommand.Terminate(CustomCommandExitAction.ExitMethod)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the shared state every other method relies on: the wizard service, the definition, a
    ''' new MDL method and a new ToolCls. It also subscribes to WizardClosed so DisposeWizard runs
    ''' when the host closes the wizard, and returns False if the tool fails to initialise or an
    ''' exception is caught.
    ''' </summary>
    Private Function Initialize(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) As Boolean

        Try

            wizardService_gb = wizardService
            AddHandler wizardService_gb.WizardClosed, AddressOf WizardService_gb_WizardClosed

            wizardDefinition_gb = definition
            mdlMethod_gb = wizardService_gb.CreateMDLMethod

            RackPosCol_lc = New RackCol

            MyTool_gb = New ToolCls
            ' The dialog limits are read before MyTool_gb.Init runs, and the abort, print-abort
            ' and timer flags are reset so no state from an earlier run remains.
            lMaxDlgWidth_lc = MyTool_gb.GetMaxWidth()
            lMaxDlgHeight_lc = MyTool_gb.GetMaxHeight()
            bDoAbort_gb = False
            bPrintAbort_gb = False
            bTimer_gb = True

            If Not MyTool_gb.Init Then
                Return False
            End If

            Return True

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Detaches instrument handlers and the WizardClosed handler and clears the shared references.
    ''' Errors in that work are only logged, and the Finally block marks the wizard disposed so a
    ''' second call returns at once.
    ''' </summary>
    Private Sub DisposeWizard()
       
        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.DisposeWizard  _isDisposed = " & _isDisposed) ' - Debug entry and exit points

        If _isDisposed Then
            Return
        End If

        Try
            Try
                Me.SetInsturmentManagerToNothing()
                RemoveHandler wizardService_gb.WizardClosed, AddressOf WizardService_gb_WizardClosed

                wizardService_gb = Nothing
                wizardDefinition_gb = Nothing
                Me._tempResultDialog = Nothing
            Catch ex As Exception
                _log.Debug("Tooldriver.WizMain.DisposeWizard threw an error. " & ex.Message)
            End Try
        Finally
            _isDisposed = True
        End Try

    End Sub
    ''' <summary>
    ''' Goto-driven dialog loop. Again shows the current dialog, DoRunDlg builds and starts the
    ''' method, and EndOfWizard leaves with True. The function returns True after the start step is
    ''' reached, and False if the method cannot be started or an exception is caught.
    ''' </summary>
    Private Function Run() As Boolean
        Dim dlgResult As WizardReturnValue
        ' Holds the bDownloadVars flag of the last result dialog shown in this call; being local,
        ' it starts False on each Run.
        Dim bWasDownload As Boolean
        Dim szMethFile As String

        Try

            ' This default is what the function returns when a start fails on a tool without a
            ' rack.
            Run = False

Again:

            ' Re-read on each pass because NextDlg and BackDlg move the tool's current dialog.
            Dim CurrentDlg As DlgCls = MyTool_gb.GetDlg()

            If CurrentDlg Is Nothing = True Then
                Throw New ToolDriverException(ToolDriverExceptionType.UnknownDialog)
            End If

            ' The run dialog never gets a view. A download dialog goes to the run step only when
            ' the preceding result dialog set bDownloadVars; otherwise it is built silently (its
            ' form has no modal view) and the wizard goes on to the next dialog.
            If CurrentDlg.eType = DlgCls.eDlgType.eRun Then
                'No need to show a view, load vars and wait for run to finish
                GoTo DoRunDlg
            ElseIf CurrentDlg.eType = DlgCls.eDlgType.eDownload Then
                If bWasDownload Then
                    'No need to show a view, load vars and wait for run to finish
                    GoTo DoRunDlg
                Else
                    ' A download dialog is opened in Edit mode, while the general case below uses
                    ' Run mode.
                    dlgResult = wizardService_gb.EditOrBuild(WizardMode.Edit, MyTool_gb.GetFrm())
                End If
            ElseIf CurrentDlg.eType = DlgCls.eDlgType.eResult Then
                dlgResult = ShowResults()
                ' Taken after the result dialog closes, so the next download dialog either runs
                ' directly or is edited, depending on this result dialog.
                bWasDownload = CurrentDlg.bDownloadVars
            Else
                dlgResult = wizardService_gb.EditOrBuild(WizardMode.Run, MyTool_gb.GetFrm())
            End If

            ' Next and Back move through the dialog sequence; any other return value ends the
            ' wizard with Run returning True.
            Select Case dlgResult

                Case WizardReturnValue.Next
                    GoTo NextDlg
                Case WizardReturnValue.Back
                    GoTo GoBackDlg
                Case Else
                    GoTo EndOfWizard
            End Select

DoRunDlg:

            ' Handlers from an earlier start are removed before rebuilding, so they are attached
            ' only once when the method is started again below.
            SetInsturmentManagerToNothing()

            CurrentDlg = MyTool_gb.GetDlg()

            If CurrentDlg Is Nothing = True Then
                Throw New ToolDriverException(ToolDriverExceptionType.UnknownDialog)
            End If

            ' Only run and download dialogs build variables and set racks and preparation; another
            ' dialog type reaching here, for example after NextDlg returns eStart, goes straight
            ' to method generation.
            If CurrentDlg.eType = DlgCls.eDlgType.eRun Or CurrentDlg.eType = DlgCls.eDlgType.eDownload Then

                CurrentDlg.VerifyAndBuild()

                ' An empty rack string leaves that position unlocked; the reagent rack goes to
                ' position R2 and the micro rack to R1.
                If CurrentDlg.szRackReag <> "" Then
                    wizardService_gb.RunSettings.LockRack(RackPosition.R2, True, CurrentDlg.szRackReag)
                End If
                If CurrentDlg.szRackMicro <> "" Then
                    wizardService_gb.RunSettings.LockRack(RackPosition.R1, True, CurrentDlg.szRackMicro)
                End If
                wizardService_gb.RunSettings.SystemPreparation.Enabled = CurrentDlg.bSysPrepUsed
                ' The result file is generated only when the tool closes its files on start.
                If MyTool_gb.CloseFilesOnStart Then
                    wizardService_gb.RunSettings.RunGeneratesResultFile = True
                Else
                    wizardService_gb.RunSettings.RunGeneratesResultFile = False

                End If

                ' The host's own prepare step is turned off and shown explicitly below, only when
                ' a rack or system preparation is used.
                wizardService_gb.RunSettings.ShowPrepareRunWizardStep = False

                If CurrentDlg.bRackUsed OrElse wizardService_gb.RunSettings.SystemPreparation.Enabled = True Then
                    Select Case wizardService_gb.ShowPrepareRunWizardSteps(mdlMethod_gb, Nothing, Nothing, -1)

                        Case WizardReturnValue.Next
                            'Carry on with run options
                        Case WizardReturnValue.Back
                            ' Back returns to the previous dialog when one exists; otherwise
                            ' DoRunDlg repeats, so the prepare step is offered again.
                            If MyTool_gb.BackDlg() <> DlgSeqCls.eBackDlg.eNoBack Then GoTo Again
                            GoTo DoRunDlg
                        Case Else
                            GoTo EndOfWizard
                    End Select
                End If
            End If

            'There are times when Viewer aborts..see button click cancel event
            If bDoAbort_gb Then
                GoTo EndOfWizard
            End If

            If CurrentDlg.bSysPrepUsed Then
                wizardService_gb.RunSettings.DisableAutomaticMethodProcedures = False
            Else
                'Only if no sysprep they wish, turn off sysprep hence no prefix.
                wizardService_gb.RunSettings.DisableAutomaticMethodProcedures = True
            End If
            ' The method is generated only after every run setting above has been applied; the
            ' resulting file is used both for the debug or view step and for starting.
            szMethFile = mdlMethod_gb.GenerateMethod()

            Select Case wizardService_gb.DebugStartOrViewMethodWizardStep(szMethFile)
                Case WizardReturnValue.Next
                    'Carry on this is what we want to do
                Case WizardReturnValue.Back
                    ' Without a rack, Back steps to the previous dialog; with a rack it returns to
                    ' DoRunDlg so the prepare step is shown again.
                    If Not CurrentDlg.bRackUsed Then
                        'Go to Previous dialog
                        Select Case MyTool_gb.BackDlg()
                            Case DlgSeqCls.eBackDlg.eBack
                                GoTo Again
                            Case DlgSeqCls.eBackDlg.eNoBack
                                Throw New ToolDriverException(ToolDriverExceptionType.UnknownDialog)
                        End Select
                    Else
                        GoTo DoRunDlg
                    End If
                Case Else
                    GoTo EndOfWizard
            End Select

            wizardService_gb.SetupInitialWizardPosition(lMaxDlgWidth_lc, lMaxDlgHeight_lc)

            'this is a modeless form
            If CurrentDlg.eType = DlgCls.eDlgType.eRun OrElse CurrentDlg.eType = DlgCls.eDlgType.eDownload Then
                ' The run form is shown modeless so the instrument events below can start its
                ' timer while the method runs.
                frmRun_lc = CurrentDlg.GetFrm
                frmRun_lc.DoModeless()
            End If
            Me.SetInsturmentManagerToNothing()
            ' Handlers are attached just before the start, so file tags and custom commands from
            ' this method reach this instance.
            Me._instrumentManager = InstrumentManager.Instance

            Me.AddInstrumentEvents()


            If MyTool_gb.CloseFilesOnStart Then
                If wizardService_gb.WizardState = WizardService.WizardStates.InOnRunReady Then
                    ' A further run of the tool (started from OnRunReady) is appended to the existing result file.
                    wizardService_gb.RunSettings.AppendRunToExistingResultFile = True
                End If
                ' If the start fails, the run form is closed and handlers are detached. With a
                ' rack the prepare step is offered again; without one, Run returns False.
                If Not wizardService_gb.StartMDLMethod(szMethFile, CurrentDlg.bAllowStartWithoutChip) Then
                    'Unable to start run
                    frmRun_lc.Close()
                    Me.SetInsturmentManagerToNothing()

                    If CurrentDlg.bRackUsed Then ' Skip if Uses a Rack
                        GoTo DoRunDlg
                    End If
                    ' Run is still False here, so the caller sees the failed start.
                    Exit Function
                End If
            Else
                'This Tool doesn't need to close the files on start of method therefore just start the method
                If Not wizardService_gb.StartMDLMethod(szMethFile, CurrentDlg.bAllowStartWithoutChip) Then

                    frmRun_lc.Close()
                    Me.SetInsturmentManagerToNothing()

                    If CurrentDlg.bRackUsed Then ' Skip if the Tool uses a Rack
                        GoTo DoRunDlg
                    End If
                    Exit Function
                End If

            End If

            ' The method has started; OnRunReady continues the wizard when it ends.
            Run = True
            Exit Function

' Back from a shown dialog: eBack shows the previous dialog, eNoBack raises an exception, and any
' other value goes to the run step.
GoBackDlg:
            Select Case MyTool_gb.BackDlg()
                Case DlgSeqCls.eBackDlg.eBack
                    GoTo Again
                Case DlgSeqCls.eBackDlg.eNoBack
                    Throw New ToolDriverException(ToolDriverExceptionType.UnknownDialog)
            End Select
            GoTo DoRunDlg
' Next from a shown dialog: eNext shows the next dialog, eStart and any unlisted value go to the
' run step, and eEnd ends the wizard.
NextDlg:
            Select Case MyTool_gb.NextDlg()
                Case DlgSeqCls.eNextDlg.eNext
                    GoTo Again
                Case DlgSeqCls.eNextDlg.eStart
                    GoTo DoRunDlg
                Case DlgSeqCls.eNextDlg.eEnd
                    GoTo EndOfWizard
            End Select
            GoTo DoRunDlg

EndOfWizard:
            Run = True
            Exit Function

        Catch ex As Exception
            ' On any exception, handlers are detached and all forms closed before the message is
            ' shown; Run stays False.
            SetInsturmentManagerToNothing()   
            UnloadForms()
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Evaluates and saves the current result dialog through SaveResultToFile and shows its report
    ''' as a single tab, returning the button the user chose. If the current dialog is not a result
    ''' dialog, or an exception is caught, the function's default value is returned.
    ''' </summary>
    Private Function ShowResults() As WizardReturnValue

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.ShowResults") ' - Debug entry and exit points

        Try
            Dim dlgCurrent As DlgCls = MyTool_gb.GetDlg()
            If dlgCurrent Is Nothing = True Then
                Throw New ToolDriverException(ToolDriverExceptionType.ResultDialogNotFound)
            End If

            If dlgCurrent.eType = DlgCls.eDlgType.eResult Then

                Dim resultReport As RTFReport = SaveResultToFile(dlgCurrent)
                Dim frmResult As ResultDlg = DirectCast(dlgCurrent.GetFrm, ResultDlg)

                Dim col As New Microsoft.VisualBasic.Collection
                col.Add(resultReport.RtfText)
                ' No tab names are passed because only one report is shown.
                ShowResults = frmResult.ResultsDoModal(col, Nothing)

                wizardService_gb.SetupInitialWizardPosition(lMaxDlgWidth_lc, lMaxDlgHeight_lc)

            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Evaluates the result dialog's report definition against a temporary copy of the current
    ''' result file, sets bVarsOk, renders the RTF report and stores it in the live result file as
    ''' stream "Results1" with matching "ResultsSection" entries. Returns Nothing when the dialog is
    ''' Nothing or not a result dialog.
    ''' </summary>
    Private Function SaveResultToFile(ByVal dlgTmp As DlgCls) As Solrato.Text.RTFReportGenerator.RTFReport

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.SaveResultToFile") ' - Debug entry and exit points

        Dim resultReport As RTFReport = Nothing
        Dim resultFile As ResultFile
        Dim batchEval As BatchEvaluator
        Dim tempFile As New TempFile("td~")

        If Not dlgTmp Is Nothing AndAlso dlgTmp.eType = DlgCls.eDlgType.eResult Then

            ' The evaluator reads the copy, while the new stream below is written to the live
            ' result file.
            File.Copy(ControlSoftware.GetResultFile.FileName, tempFile.TempFileName, True)

            resultFile = New ResultFile(tempFile.TempFileName, ControlSoftware.GetResultFile.FileName)

            batchEval = New BatchEvaluator(dlgTmp.szReportDefFile, resultFile)
            batchEval.Run()

            'get the result value
            Dim vResult As Solrato.Math.ExpressionEvaluator.Token

            ' The definition must define "Ok"; a missing or NA value gives bVarsOk False,
            ' otherwise its Boolean value is used.
            If batchEval.Variables.GetVariableValue("Ok", vResult) Then    'The "Ok" variable must be defined
                'Test if the result variable is NA
                If vResult.IsNA Then
                    dlgTmp.bVarsOk = False
                Else
                    dlgTmp.bVarsOk = vResult.GetBoolean
                End If
            Else
                dlgTmp.bVarsOk = False
            End If

            ' The RTF template path is the definition path with ".brd" replaced by ".brt", so
            ' "Report.brd" becomes "Report.brt"; every occurrence in the path is replaced.
            resultReport = New RTFReport(dlgTmp.szReportDefFile.Replace(".brd", ".brt"), True, "test", batchEval)

            'This part stores the result report
            'Note that lResultCount_lc starts from 1, not 0
            lResultCount_lc = 1

            ' Each call writes the stream named "Results1".
            ControlSoftware.GetResultFile.GetDataModifier.AddAppDataStream("Results" & lResultCount_lc, resultReport.RtfText)

            'This part stores information so that the results can be retrieved in the Manager wizard
            wizardService_gb.ResultsPropertyBags.FallbackHandler = Me.GetType.Assembly.GetName.Name & ".dll" & _
                                                                ";" & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString
            'The fallbackhandler argument is necessary as it is a backward compatible hack for Runviewer to find the tool driver code
            'to then run the correct ShowWizardResults() method.  This can be removed in version 3 release.

            Dim xbReporting As XmlBag = wizardService_gb.ResultsPropertyBags.GetOrCreateXmlBag("ResultsSection")

            ' These keys are exactly the ones ShowWizardResults reads back: count, title, tab name
            ' for each slot, and the dialog size.
            xbReporting.SetInteger("ResultsCount", lResultCount_lc)

            xbReporting.SetString("ResultsTitle", MyTool_gb.Name)

            xbReporting.SetString("ResultsTab" & lResultCount_lc, dlgTmp.szTabName)

            xbReporting.SetInteger("Height", dlgTmp.lHeight)
            xbReporting.SetInteger("Width", dlgTmp.lWidth)

            ' Persists the property bags so the stored results survive after the wizard closes.
            ControlSoftware.SaveWizardResults(wizardService_gb)

        End If


        Return resultReport

    End Function

    ''' <summary>
    ''' Closes the run form and then any open instance of each dialog class, clearing the run form
    ''' reference so a later Run starts without one.
    ''' </summary>
    Private Function UnloadForms() As Boolean

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.UnloadForms") ' - Debug entry and exit points
        'Unloads all dialogs, clears any references
        If (frmRun_lc Is Nothing) = False Then
            frmRun_lc.Close()
            frmRun_lc = Nothing
        End If

        ComboDlg.CloseIfOpen()
        OptionDlg.CloseIfOpen()
        PowerDlg.CloseIfOpen()
        ResultDlg.CloseIfOpen()
        TextDlg.CloseIfOpen()
        TimerDlg.CloseIfOpen()

    End Function

    ''' <summary>
    ''' Cleanup consists only of closing forms; instrument handlers are detached separately by
    ''' callers.
    ''' </summary>
    Private Sub CleanUp()
        UnloadForms()
    End Sub

    ''' <summary>
    ''' Returns True for every input, so StartWizard never stops at the version step.
    ''' </summary>
    Private Function UpdateWizardTemplateVersion(ByVal wizardService As WizardService, ByVal isPublishedTemplate As Boolean) As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Produces a temporary results report for the tool's result dialog, following the same steps
    ''' as SaveResultToFile but writing to slot lResultCount_lc + 1. Example: after a saved result
    ''' in slot 1 it writes "Results2" and sets the count to 2, so ShowWizardResults shows both
    ''' tabs; repeated calls reuse the same slot.
    ''' </summary>
    Private Function GetTempRTFReport() As RTFReport

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.GetTempRTFReport") ' - Debug entry and exit points

        Dim resultReport As RTFReport = Nothing
        Dim resultFile As ResultFile
        Dim batchEval As BatchEvaluator
        Dim tempFile As New TempFile("td~")
        Dim resultDialog As DlgCls = MyTool_gb.GetResultDialog


        ' A tool without a result dialog produces no report, and DisplayTempResultDialog then
        ' returns without a window.
        If resultDialog Is Nothing Then
            Return resultReport
        End If

        If resultDialog.eType = DlgCls.eDlgType.eResult Then

            File.Copy(ControlSoftware.GetResultFile.FileName, tempFile.TempFileName, True)

            resultFile = New ResultFile(tempFile.TempFileName, ControlSoftware.GetResultFile.FileName)

            batchEval = New BatchEvaluator(resultDialog.szReportDefFile, resultFile)
            batchEval.Run()

            'get the result value
            Dim vResult As Solrato.Math.ExpressionEvaluator.Token

            If batchEval.Variables.GetVariableValue("Ok", vResult) Then    'The "Ok" variable must be defined
                'Test if the result variable is NA
                If vResult.IsNA Then
                    resultDialog.bVarsOk = False
                Else
                    resultDialog.bVarsOk = vResult.GetBoolean
                End If
            Else
                resultDialog.bVarsOk = False
            End If

            resultReport = New RTFReport(resultDialog.szReportDefFile.Replace(".brd", ".brt"), True, "test", batchEval)

            'This part stores the result report
            'Note that lResultCount_lc starts from 1, not 0
            Dim nResultCount As Integer = lResultCount_lc + 1


            ControlSoftware.GetResultFile().GetDataModifier().AddAppDataStream("Results" & nResultCount, resultReport.RtfText)

            'This part stores information so that the results can be retrieved in the Manager wizard
            wizardService_gb.ResultsPropertyBags.FallbackHandler = Me.GetType.Assembly.GetName.Name & ".dll" & _
                                                                ";" & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString
            'The fallbackhandler argument is necessary as it is a backward compatible hack for Runviewer to find the tool driver code
            'to then run the correct ShowWizardResults() method.  This can be removed in version 3 release.

            Dim xbReporting As XmlBag = wizardService_gb.ResultsPropertyBags.GetOrCreateXmlBag("ResultsSection")

            xbReporting.SetInteger("ResultsCount", nResultCount)

            xbReporting.SetString("ResultsTitle", MyTool_gb.Name)

            xbReporting.SetString("ResultsTab" & nResultCount, resultDialog.szTabName)

            xbReporting.SetInteger("Height", resultDialog.lHeight)
            xbReporting.SetInteger("Width", resultDialog.lWidth)
            ControlSoftware.SaveWizardResults(wizardService_gb)

        End If

        Return resultReport

    End Function

    ''' <summary>
    ''' Shows or refreshes the temporary results window. With createNewDialog True the window is
    ''' rebuilt, keeping the previous size; with False the existing window's text is updated, or
    ''' nothing happens if no window is open.
    ''' </summary>
    Private Sub DisplayTempResultDialog(ByVal createNewDialog As Boolean)

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.DisplayTempResultDialog") ' - Debug entry and exit points

        If createNewDialog = False AndAlso _tempResultDialog Is Nothing Then
            Return
        End If

        ' The exception is raised before any report is built.
        If Not (MyTool_gb.SupportsTemporaryResultDialog) Then
            Throw New Exception("This tool does not support temporary results")
        End If

        Dim tempResults As RTFReport = GetTempRTFReport()

        If (tempResults Is Nothing) Then
            Return
        End If

        'bug where instrument is not connected
        'Not sure why Instrumentid would be #NA unless .mdl had never been saved...
        If (tempResults.Text.Contains("Instrument id:" & ControlChars.Tab & "#NA")) Then
            tempResults = GetTempRTFReport()
        End If

        Dim founddialog As Boolean
        Dim lWidth As Integer
        Dim lHeight As Integer

        ' A new window is built when asked for, or when none exists.
        If createNewDialog OrElse _tempResultDialog Is Nothing Then

            If _tempResultDialog Is Nothing = False Then
                founddialog = True
                lWidth = _tempResultDialog.Width
                lHeight = _tempResultDialog.Height
                'dialog exists, so close it 
                _tempResultDialog.Close()
                _tempResultDialog = Nothing
            Else
                founddialog = False
            End If
            If (tempResults Is Nothing) Then
                Return
            End If
            _tempResultDialog = New TempResultForm(tempResults.RtfText)
            ' Cache the size of the form so we can set it back to the way it was before the close
            If founddialog Then
                _tempResultDialog.Width = lWidth
                _tempResultDialog.Height = lHeight
            End If
            ' The window takes the main form's icon and is owned by it.
            _tempResultDialog.SetIcon(ControlSoftware.MainForm.Icon)
            _tempResultDialog.Show(ControlSoftware.MainForm)
        Else
            ' Refresh path: the open window keeps its position and size and only its RTF text is
            ' replaced.
            _tempResultDialog.UpdateRTFText(tempResults.RtfText)
        End If

    End Sub
    ''' <summary>
    ''' Subscribes to the two instrument events; it does nothing without a manager, so callers must
    ''' assign _instrumentManager first.
    ''' </summary>
    Private Sub AddInstrumentEvents()

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.AddInstrumentEvents") ' - Debug entry and exit points
        If Me._instrumentManager Is Nothing Then
            Return
        End If

        AddHandler Me._instrumentManager.FileTagCommand, AddressOf _instrumentManager_FileTagCommand
        AddHandler Me._instrumentManager.CustomCommandStart, AddressOf _instrumentManager_CustomCommandStart

    End Sub

    ''' <summary>
    ''' Removes the same two handlers AddInstrumentEvents added and clears the field; a call when
    ''' the field is already Nothing just returns.
    ''' </summary>
    Private Sub SetInsturmentManagerToNothing()

        If (_log Is Nothing = False) AndAlso _log.IsDebugEnabled Then _log.Debug("Tooldriver.WizMain.SetInsturmentManagerToNothing") ' - Debug entry and exit points
        If Me._instrumentManager Is Nothing Then
            Return
        End If

        RemoveHandler Me._instrumentManager.FileTagCommand, AddressOf _instrumentManager_FileTagCommand
        RemoveHandler Me._instrumentManager.CustomCommandStart, AddressOf _instrumentManager_CustomCommandStart

        Me._instrumentManager = Nothing

    End Sub

    ''' <summary>
    ''' A refresh request from the window updates the open window in place rather than rebuilding
    ''' it.
    ''' </summary>
    Private Sub _tempResultDialog_RefreshData(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tempResultDialog.RefreshData
        DisplayTempResultDialog(False)
    End Sub

    ''' <summary>
    ''' The host closing the wizard releases the service, definition and instrument handlers.
    ''' </summary>
    Private Sub WizardService_gb_WizardClosed(ByVal sender As Object, ByVal e As WizardClosedEventArgs)
        DisposeWizard()
    End Sub

End Class
