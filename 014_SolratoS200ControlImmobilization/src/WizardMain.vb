Option Strict On
Option Explicit On

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Text
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Windows.Forms.ReportControl

''' Implementation of a wizard

Public Class WizardMain
    Implements IWizard
#Region " Member variables "

    Private _currentCustomCommand As CustomCommand
    Private _currentAimForTargetLevel As AimForTargetLevel
    Private _instrumentManager As InstrumentManager
    Private _isDisposed As Boolean

#End Region

#Region " Trival functions "

    ''' <summary>
    ''' Verifies the version of the template.
    ''' If version 1 or 0, no update is needed.
    ''' </summary>
    ''' <returns>Is the template up to date?</returns>
    ''' <remarks>If the version is ok or recieved one was old, new version number is saved.</remarks>
    Private Function VerifyAndSaveTemplateVersion() As Boolean
        Dim XmlBag As XmlBag = WizardService_gb.PropertyBags.GetOrCreateXmlBag("Version")
        ' A missing "Version" entry reads as 1, so templates with version 0, 1 or no entry
        ' pass and are stamped as 1. Any higher value, e.g. 2, returns False and StartWizard
        ' stops with the "different product" message.
        If XmlBag.GetInteger("Version", 1) <= 1 Then
            XmlBag.SetInteger("Version", 1)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub Abort() Implements Solrato.S200.Control.ApplicationManagement.IWizard.Abort

    End Sub

#End Region

#Region " Trival functions "

    ''' Extends the generated mdl method with any commands
    ''' <summary>
    ''' Extends the generated mdl method with any commands
    ''' </summary>
    Public Sub OnAppendLines(ByRef lines As String) Implements IWizard.OnAppendLines

        'No need for any extensions for Immobilization method

    End Sub

    ''' <summary>
    ''' Updates the chip after run, and shows the wizard result form.
    ''' </summary>
    ''' <param name="err">Error event from method, e.g. the run has been aborted.</param>
    ''' <remarks></remarks>
    Public Sub OnRunReady(ByVal err As Boolean) Implements IWizard.OnRunReady

        Try

            Dim sb As New StringBuilder
            Dim aimForTargetLevelLogger As AimForTargetLevel '* added instance of object for logger  *
            Dim countcyc As Integer
            Dim cycleNr As Integer
            Dim instrumentChip As ChipInformation = Nothing
            Dim immobilizedDate As Date = Now.Date
            ' Instrument event handlers are removed before results are read, so no further
            ' cycle or custom command events reach this wizard while the chip is updated.
            SetInsturmentManagerToNothing()
            countcyc = Run.CycleCount
            For cycleNr = 1 To countcyc
                aimForTargetLevelLogger = Run.Cycle(cycleNr).AimForLigandLevel
                If (Not aimForTargetLevelLogger Is Nothing) Then
                    sb.Append(aimForTargetLevelLogger.GetLoggedData())
                    ' Two line feeds leave one blank line between the logs of consecutive
                    ' cycles.
                    sb.Append(ControlChars.Lf) 'add extra line feed to separate each cycle
                    sb.Append(ControlChars.Lf)
                End If
            Next

            ' A failure to write the log is ignored, so the chip update and result form below
            ' still happen.
            Try
                ' * Writes a log to the result file when the user uses e.g. "aim for targetlevel"
                If (sb.Length > 0) Then
                    ' The stream is written only when at least one cycle had an
                    ' AimForLigandLevel logger that returned text.
                    ControlSoftware.GetResultFile().GetDataModifier.AddAppDataStream("AimForLigandLevelLog", sb.ToString)
                End If
            Catch ex As Exception
            End Try

            'update the information in database
            'we don't know what the ligand used as there are not sample positions.

            'The IDs for each flowcell is only filled in, if it is immobilized 
            Dim data As DataReader = Nothing
            ' If reading the result file failed, data stays Nothing. Every cycle then falls
            ' into the catch below, and no spot information is changed.
            Dim invalidComputation As Boolean = False
            Dim cycleInResultFile As Boolean
            Dim bindingLevelMax As ReportPointItem
            Dim relaxedValueMin As ReportPointItem
            Dim selection As DataSelection
            Dim myFlowcell As FlowcellResults
            Try
                instrumentChip = ControlSoftware.GetInstrumentChip
                data = ControlSoftware.GetResultFile().GetDataReader()
            Catch ex As Exception
                'There is no difference between "no results file exsists" or there was a problem reading the results file
                'Both cases, we just won't update the chip information, and show the result form (without the results).

            End Try
            For cycleCounter As Integer = 1 To Run.CycleCount
                ' Reset for each cycle, so a failed computation in one cycle does not mark the
                ' others.
                invalidComputation = False
                Try
                    ' The first flowcell result's cycle number is the key into the result
                    ' data. When Results is empty, this line throws and the cycle is treated
                    ' as an invalid computation.
                    cycleInResultFile = data.Cycles.ContainsKey(Run.Cycle(cycleCounter).Results(0).CycleNumber.ToString())
                    selection = New DataSelection(Run.Cycle(cycleCounter).Results(0).CycleNumber.ToString())

                    Dim curves As System.Collections.ArrayList
                    curves = data.GetCurves(selection)

                    For Each curve As CurveItem In curves
                        bindingLevelMax = Nothing
                        relaxedValueMin = Nothing
                        myFlowcell = Nothing
                        For Each flowcell As FlowcellResults In Run.Cycle(cycleCounter).Results
                            ' Curves are matched to flowcell results by flowcell number. A
                            ' curve with no matching result is skipped.
                            If flowcell.Flowcell = CInt(curve.FlowCell) Then
                                myFlowcell = flowcell
                                Exit For
                            End If
                        Next
                        If Not myFlowcell Is Nothing Then

                            For Each rp As ReportPointItem In curve.ReportPoints
                                ' Case-insensitive match, and only the first "Ligand" report
                                ' point is used.
                                If [String].Compare(rp.Name, "Ligand", True) = 0 Then
                                    bindingLevelMax = rp
                                    Exit For
                                End If
                            Next
                            If (Not bindingLevelMax Is Nothing) Then
                                ' The search starts from the first report point, whatever its
                                ' name or time. Each later non-Pulse point strictly between
                                ' the current choice and the Ligand time replaces it. Example:
                                ' Baseline 100 s, Pulse1 200 s, Wash 300 s, Ligand 500 s gives
                                ' Wash. The Ligand point itself is never chosen after the
                                ' first position.
                                For Each rp As ReportPointItem In curve.ReportPoints
                                    If relaxedValueMin Is Nothing Then
                                        relaxedValueMin = rp
                                    Else
                                        If Not rp.Name.StartsWith("Pulse") Then
                                            If rp.Time > relaxedValueMin.Time AndAlso rp.Time < bindingLevelMax.Time Then
                                                relaxedValueMin = rp
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' FinalResponse is set only from an "Immobilized" point with a
                            ' valid relative response. Otherwise it keeps whatever value it
                            ' already had.
                            For Each rp As ReportPointItem In curve.ReportPoints
                                If rp.IsRelativeResponseValid Then
                                    If [String].Compare(rp.Name, "Immobilized", True) = 0 Then
                                        myFlowcell.FinalResponse = rp.RelativeResponse
                                        Exit For
                                    End If
                                End If
                            Next
                            ' A non-blank flowcell needs both points found above. Without a
                            ' "Ligand" point this line throws, and the whole cycle is marked
                            ' invalid. Example: 15200 RU at Ligand minus 12000 RU at the
                            ' relaxed point gives a bound response of 3200.
                            If (myFlowcell.Procedure <> ImmobilizationProcedure.Blank) Then
                                myFlowcell.BoundResponse = bindingLevelMax.AbsoluteResponse - relaxedValueMin.AbsoluteResponse
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' One failing curve marks the whole cycle. Values already written to
                    ' earlier flowcells in this cycle stay set.
                    invalidComputation = True
                End Try
                For Each flowcell As FlowcellResults In Run.Cycle(cycleCounter).Results
                    ' Each flowcell maps to spot 1 of that flowcell on the chip.
                    Dim ssInfo As SpotInformationItem = Nothing

                    ' Without result data no spot is touched, and the chip keeps its previous
                    ' ligand information.
                    If (Not data Is Nothing) AndAlso (Not instrumentChip Is Nothing) Then
                        ssInfo = instrumentChip.SpotInformations(flowcell.Flowcell, 1)
                        If Not invalidComputation Then
                            If (flowcell.Procedure = ImmobilizationProcedure.Blank) Then
                                ssInfo.SetLigandName("[Blank]")
                                ' Blank flowcells get a fixed name and NaN as ligand level
                                ' instead of a measured response.
                                ssInfo.SetLigandLevel(Double.NaN)
                            Else
                                ssInfo.SetLigandName(flowcell.LigandSolution)
                                If (flowcell.LigandMolecularWeightIsAvailable) Then
                                    ssInfo.SetLigandMolecularWeight(flowcell.LigandMolecularWeight)
                                Else
                                    ' -1 is stored when the molecular weight is not available.
                                    ssInfo.SetLigandMolecularWeight(-1)
                                End If
                                ssInfo.SetLigandLevel(flowcell.FinalResponse)
                            End If
                            ssInfo.SetImmobilizationResultFile(ControlSoftware.ResultFileName)
                            ssInfo.SetImmobilizationDate(immobilizedDate)
                            ssInfo.SetImmobilizationComment("")
                        ElseIf cycleInResultFile Then
                            ssInfo.SetLigandName("[Incomplete results]")
                            ssInfo.SetLigandLevel(Double.NaN)
                            ssInfo.SetImmobilizationResultFile(ControlSoftware.ResultFileName)
                            ssInfo.SetImmobilizationDate(immobilizedDate)
                            ssInfo.SetImmobilizationComment("")
                        End If
                    End If
                    ' Results are packed for every flowcell, whether or not the computation
                    ' succeeded, so the stored bag reflects the responses set above.
                    flowcell.BagIO(BagIODirection.ToBag)

                Next

            Next

            If Not data Is Nothing Then
                ' Chip information goes into the result file only when the result data could
                ' be read.
                ControlSoftware.GetResultFile().GetDataModifier().SetChipInformation(instrumentChip.Clone())
            End If

            ' An offline destination file is ignored silently. Other transacted file errors
            ' are shown, and the run completion still continues with the final save.
            Try
                ControlSoftware.SaveWizardResults(WizardService_gb)
            Catch cex As Solrato.IO.TransactedFileException
                If (Not cex.IsDestinationFileOffline) Then
                    ControlSoftware.ShowExceptionMessage(cex)
                End If
            End Try

            ' Runs after the wizard results are saved, so the final save includes them.
            ControlSoftware.FinalSaveAfterRun()

            'Update changes in database
            If Not instrumentChip Is Nothing Then
                ControlSoftware.UpdateChipInInstrument(instrumentChip)
            End If

            'if the run was not aborted or an error occured we show the 
            'result form
            If Not WizardService_gb.Aborted AndAlso Not err Then
                ' show the results (there is an ok button only)
                ResultsDialogBox.DoModal(ControlSoftware.MainForm)
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Show the wizard results without updating the chip.
    ''' </summary>
    ''' <param name="definition"></param>
    ''' <param name="wizardService"></param>
    ''' <remarks></remarks>
    Public Sub ShowWizardResults(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowWizardResults
        Try

            WizardDefinition_gb = definition
            WizardService_gb = wizardService
            ' Registering WizardClosed makes DisposeWizard run when the results view is
            ' closed.
            AddHandler WizardService_gb.WizardClosed, AddressOf WizardService_gb_WizardClosed
            ' show the results (there is an ok button only)
            ResultsDialogBox.DoModal(ControlSoftware.MainForm)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Function GetMdlCode() As String Implements IWizard.GetMdlCode
        Try

            If (WizardService_gb.RunSettings.SystemPreparation.Enabled = True) Then
                ' System preparation lines are added before the method text is generated. This
                ' wizard never requests the high data sampling rate.
                WizardService_gb.RunSettings.SystemPreparation.PrepareMethodLinesAfterPositioning(Run.MDLMethod, RequiresHighDataSamplingRate)
            End If
            ' On any exception the error is shown and Nothing is returned instead of method
            ' text.
            Return Run.MDLMethod.GenerateMethodIgnorePositions(WizardService_gb.RunSettings)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a list of chip revisions that are not allowed for the method.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property DisallowedChips() As System.Collections.Generic.List(Of String) Implements IWizard.DisallowedChips
        Get
            ' An empty list means no chip revision is excluded. A new list is returned on each
            ' call.
            Return New List(Of String)
        End Get
    End Property

    Public Sub StartWizard(ByVal wizardMode As WizardMode, ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.StartWizard
        Try
            Dim isPublishedTemplate As Boolean = (wizardMode = wizardMode.RunPublished)
            Dim templateAvailable As Boolean = wizardService.IsTemplateAvailabe()

            'Save reference to WizardService and WizardDefinition
            WizardService_gb = wizardService
            AddHandler WizardService_gb.WizardClosed, AddressOf WizardService_gb_WizardClosed
            WizardDefinition_gb = definition

            ' A new, empty chip collection is created on every start.
            Chips_gb = New ChipCollection()

            'Only clear the dialog settings when showing a published wizard.
            'Results evaluation needs to remember the selection of dialog from previous functions.
            If (wizardMode = WizardMode.RunPublished) Then
                ' Only the published mode resets the dialog settings. Other modes keep the
                ' selections made earlier.
                PublishedImmobilizationWizardStep.ResetDialogSettings()
            End If

            ' The template version is checked before any run setting is changed.
            If Not VerifyAndSaveTemplateVersion() Then
                ControlSoftware.MessageBox("The template was created for a different Solrato product and cannot be used in Solrato S200.", MessageBoxButtons.OK, _
                 MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Update template if needed
            If (templateAvailable AndAlso wizardService.WizardVersion < definition.CurrentVersion AndAlso _
                Not UpdateWizardTemplateVersion(wizardService, isPublishedTemplate)) Then
                Exit Sub
            ElseIf (wizardService.WizardVersion <> definition.CurrentVersion) Then
                wizardService.WizardVersion = definition.CurrentVersion
            End If

            'Position the carousel's
            Dim runSettings As RunSettings = wizardService.RunSettings
            ' Settings are cleared first. Default rack names from the "Config" section are
            ' then set before the template racks are loaded.
            runSettings.Clear()
            runSettings.DefaultRackName(RackPosition.R1) = WizardDefinition_gb.GetString("Config", "Rack1")
            runSettings.DefaultRackName(RackPosition.R2) = WizardDefinition_gb.GetString("Config", "Rack2")
            runSettings.LoadRacksFromTemplate(wizardService)

            ' Stop from any dialog step returns here to the first wizard step. Any result
            ' other than Continue or Stop leaves without starting a run, and then no
            ' instrument events are handled.
            Do
                If (wizardMode = wizardMode.RunPublished) Then
                    Dim returnValue As WizardReturnValue = PublishedImmobilizationWizardStep.DoModal()
                    If (returnValue = WizardReturnValue.Back) Then
                        Continue Do

                    ElseIf (returnValue <> WizardReturnValue.[Next]) Then
                        Exit Sub
                    End If
                Else
                    Dim returnValue As WizardReturnValue
                    ' In non-published mode a new step dialog is created on every pass.
                    Dim wizardStep As New ImmobilizationWizardStep
                    returnValue = wizardStep.DoModal()
                    If (returnValue = WizardReturnValue.Back) Then
                        Continue Do

                    ElseIf (returnValue <> WizardReturnValue.[Next]) Then
                        Exit Sub
                    End If
                End If


                'Now preparing the method, by adding prepare runlist, carousel and bulk solution commands
                Run.PrepareMethod()

                'The mdl method needs to be verified
                While True
                    ' A failed verification sends the user back to the first wizard step.
                    If (Not Run.VerifyMethods(ControlSoftware.MainForm)) Then
                        Continue Do
                    End If

                    'Create any system preparation wizard steps
                    Dim returnValue As WizardReturnValue = wizardService.ShowPrepareRunWizardSteps(Run.MDLMethod, runSettings, Nothing, -1)
                    If (returnValue = WizardReturnValue.Back) Then
                        Continue Do

                    ElseIf (returnValue <> WizardReturnValue.[Next]) Then
                        Exit Sub
                    End If

                    'Save rack positions in template
                    runSettings.SaveRacksInTemplate(wizardService)

                    Dim mdlMethod As String = Run.MDLMethod.GenerateMethod(runSettings)

                    'Show method wizard step, note the start button tries to start the run.
                    Dim wizardResult As WizardReturnValue = wizardService.DebugStartOrViewMethodWizardStep(mdlMethod)
                    If (wizardResult = WizardReturnValue.Back) Then
                        ' Stop on the method step repeats verification and the prepare-run
                        ' steps, but not the first wizard step.
                        Continue While

                    ElseIf (wizardResult <> WizardReturnValue.[Next]) Then
                        Exit Sub

                    End If

                    'Show warning if AimForTarget is used but no samples are defined,
                    'a pop up to the user asking for fake data to be used.
                    If Run.IsAimForTargetLevelUsed Then
                        ' Asked before every start attempt, and only when aim for target level
                        ' is used.
                        AimForTargetLevel.CheckIfFakeDataShouldBeUsed(ControlSoftware.MainForm)
                    End If

                    'Try to start run.
                    If wizardService.StartMDLMethod(mdlMethod, runSettings) Then
                        ' A failed start loops back to verification. Only a successful start
                        ' leaves both loops.
                        Exit While
                    End If
                End While
                Exit Do
            Loop

            ' Reached only after a successful start. Old result bags are cleared, then
            ' handlers move from any previous manager to the current instance, so this run's
            ' cycle and custom command events reach the wizard.
            ClearResultPropertyBags()
            SetInsturmentManagerToNothing()
            _instrumentManager = InstrumentManager.Instance()
            AddInstrumentEventHandlers()
            Exit Sub

        Catch ex As Exception
            ' On any failure the instrument events are detached, so no handler stays attached
            ' to a half-started wizard.
            SetInsturmentManagerToNothing()
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defines the variables inside the wizard for printing. 
    ''' </summary>
    ''' <param name="e">Object that defines the report. </param>
    ''' <param name="wizardService"> Provides services for the wizard.</param>
    ''' <remarks></remarks>
    Public Sub DefinePrintSectionData(ByVal e As PrepareReportSectionEventArgs, ByVal wizardService As WizardService) Implements IWizard.DefinePrintSectionData

        'Need to save reference to WizardDefinition and WizardService
        'This hack is needed because mulitple wizards can be active at the same time.
        'For example evaluation, then preview report. Evaluation should use the WizardDefinition and WizardService
        'for printing the Template. Preview report can not change these references (the most recent),
        'it should use evaluation result. Therefore, need to save the old references.
        Dim old_wizardService As WizardService = WizardService_gb
        Dim old_wizardDefinition As WizardDefinition = WizardDefinition_gb
        Try
            '1. Save references for method template print
            WizardService_gb = wizardService
            WizardDefinition_gb = wizardService.WizardDefinition

            'If we are showing the template then add the text
            If e.ReportSection.ReportSectionName = "Template-MethodOrTemplate" Then
                wizardService.DefineTemplateOrMethodPrintSectionData(e, CreatePrintoutXMLDocument())

            ElseIf e.ReportSection.ReportSectionName = "ImmobilizationWizardResults" Then
                ' The page title is the wizard definition name plus " Wizard results".
                e.Variables.SetVariable("PageHeader.Title", wizardService.WizardDefinition.Name & " Wizard results")
                'Need to make and use a global result set, which are needed to create the table for the wizard steps.
                e.Variables.SetVariable("ImmobResultsRTF", ResultsDialogBox.GetResultsFormattedAsRTFText)

            End If

        Finally
            'Restore old references
            WizardService_gb = old_wizardService
            ' The Finally block restores the references even when defining the section throws.
            WizardDefinition_gb = old_wizardDefinition
        End Try
    End Sub

    ''' <summary>
    ''' Returns a HTML document of the wizard contents.
    ''' </summary>
    ''' <param name="wizardService"> Provides services for the wizard.</param>
    ''' <remarks></remarks>
    Public Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String Implements IWizard.GetTemplateAsHTML
        'Save reference to WizardDefinition and WizardService
        'This hack is needed because mulitple wizards can be active at the same time.
        'It can happen when evaluation and preview report is active.
        Dim old_wizardService As WizardService = WizardService_gb
        Try
            WizardService_gb = wizardService
            Return wizardService.TransformXMLtoHTML(CreatePrintoutXMLDocument(), "printTemplate")

        Finally
            'Restore old reference to wizard service.
            'In this case old reference might be nothing.
            WizardService_gb = old_wizardService
        End Try
    End Function

    ''' <summary>
    ''' Defines the sections of the template that are available for printing.
    ''' </summary>
    ''' <param name="report">The ReportConfiguration object used for printing the template.</param>
    ''' <param name="wizardService"> Provides services for the wizard.</param>
    ''' <remarks></remarks>
    Public Sub DefineResultsPrintSections(ByVal report As Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As WizardService) Implements IWizard.DefineResultsPrintSections
        report.AddReportSection("ImmobilizationWizardResults", "Immobilization result", Me, True)
    End Sub


    Public Sub DefineTemplatePrintSections(ByVal report As ReportConfiguration) Implements IWizard.DefineTemplatePrintSections
        report.AddReportSection("Template-MethodOrTemplate", "Immobilization", Me, True)
    End Sub

    Private Sub ClearResultPropertyBags()
        'Need to build col of result propertybags to remove first,
        'if we loop through the collection and remove it at the same
        'time we get an exception
        Dim resultPropertyBag As XmlBag
        Dim bagsToRemove As New Specialized.StringCollection
        For Each resultPropertyBag In WizardService_gb.ResultsPropertyBags
            bagsToRemove.Add(resultPropertyBag.Name)
        Next

        '2. Remove filter settings bag with filters from WizardService.ResultsPropertyBags
        Dim bagName As String
        For Each bagName In bagsToRemove
            WizardService_gb.ResultsPropertyBags.RemoveBag(bagName)
        Next
    End Sub

    ''' <summary>
    ''' Tries to update the wizard template version. 
    ''' The ImmobilizationWizardResults also contains information about response, that needs to be copied to wizardService.
    ''' </summary>
    ''' <param name="wizardService"> Provides services for the wizard.</param>
    ''' <param name="isPublishedTemplate"> Is the wizard started from non evaluation? </param>
    ''' <returns>True if update successful, False else.</returns>
    ''' <remarks></remarks>
    Private Function UpdateWizardTemplateVersion(ByVal wizardService As WizardService, ByVal isPublishedTemplate As Boolean) As Boolean
        'Nothing to do at the moment, assume temlate always up to date, with current version 0.

        Return True
    End Function

    Public Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowTemporaryWizardResult
    End Sub

    ''' <summary>
    ''' The Immobilization wizard does not support a high data sampling rate (HDSR).
    ''' </summary>
    ''' <value>Is high data sampling rate needed? False because the immobilization wizard does not need it.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RequiresHighDataSamplingRate() As Boolean Implements IWizard.RequiresHighDataSamplingRate
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Handle customcommands "

    ''' <summary>
    ''' Start a custom command
    ''' </summary>
    ''' <param name="customCommand"></param>
    ''' <remarks></remarks>
    Public Sub OnCustomCommandStart(ByVal customCommand As CustomCommand)
        Dim cycleNumber As Integer
        Dim flowcell As Integer
        Try
            _currentCustomCommand = customCommand
            ' Command names are matched case-insensitively. Argument 0 is a cycle number used
            ' with the 1-based Run.Cycle.
            Select Case customCommand.Command.ToUpper()
                Case "PRECONCEVAL"
                    cycleNumber = CInt(customCommand.Arguments(0))
                    flowcell = CInt(customCommand.Arguments(1))
                    _currentAimForTargetLevel = Run.Cycle(cycleNumber).AimForLigandLevel
                    _currentAimForTargetLevel.PreConcentrationEvaluation(customCommand)

                Case "PULSEINJECT"
                    ' Set before pulse handling starts. OnSubSeqReady continues the pulses
                    ' only while this command reports IsRunning.
                    customCommand.KeepRunning = True
                    cycleNumber = CInt(customCommand.Arguments(0))
                    flowcell = CInt(customCommand.Arguments(1))
                    _currentAimForTargetLevel = Run.Cycle(cycleNumber).AimForLigandLevel
                    ' Arguments 2 and 3 give the ligand vial position and the report point
                    ' name that marks the pulse start.
                    _currentAimForTargetLevel.LigandVialPosition = customCommand.Arguments(2)
                    _currentAimForTargetLevel.PulseStartReportPointName = CStr(customCommand.Arguments(3))
                    _currentAimForTargetLevel.HandleLigandPulse(customCommand)

                Case Else
                    ' An unknown command is thrown here, so it ends in the catch below and
                    ' terminates the command.
                    Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidMDLCustomCommand, customCommand.CommandLine)
            End Select
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            If customCommand.IsRunning Then
                ' Error code 4 here, against 5 in OnSubSeqReady, tells a failure at command
                ' start apart from one after a subsequence. A command that is no longer
                ' running is not terminated again.
                customCommand.TerminateWithErrorCode(EXITCODE_MODULEID, EXCEPTION_EXITCODE)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles when the next subsequence is ready
    ''' </summary>
    ''' <param name="sequenceId"></param>
    ''' <param name="errorCode"></param>
    ''' <remarks></remarks>
    Public Sub OnSubSeqReady(ByVal sequenceId As String, ByVal errorCode As SubSequenceErrorType)
        Try
            ' Any non-OK subsequence result raises an exception, which terminates the current
            ' command if it is still running.
            If Not errorCode = SubSequenceErrorType.Ok Then
                Throw New ImmobilizationException(ImmobilizationExceptionType.SubSequenceFailure, New String() {errorCode.ToString(), sequenceId})
            Else
                If Not _currentCustomCommand Is Nothing Then
                    If _currentCustomCommand.IsRunning Then
                        ' The pulse continues with the AimForTargetLevel chosen when the
                        ' command started.
                        _currentAimForTargetLevel.HandleLigandPulse(_currentCustomCommand)
                    End If
                End If
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            If (Not _currentCustomCommand Is Nothing) AndAlso _currentCustomCommand.IsRunning Then
                _currentCustomCommand.TerminateWithErrorCode(EXITCODE_MODULEID, SUBSEQUENCE_EXITCODE)
            End If
        End Try
    End Sub

#End Region

#Region " Clean up after wizard "

    ''' Remove references and event handlers
    Private Sub DisposeWizard()
        ' Makes cleanup run once. _isDisposed is set in Finally, so a failing removal does not
        ' cause another attempt.
        If Not _isDisposed Then
            Try
                SetInsturmentManagerToNothing()
                RemoveHandler WizardService_gb.WizardClosed, AddressOf WizardService_gb_WizardClosed
                WizardService_gb = Nothing
                WizardDefinition_gb = Nothing
                Chips_gb = Nothing

            Catch ex As Exception
             Finally
                _isDisposed = True
            End Try
        End If
    End Sub

#End Region

#Region " Handle instrument events "

    ''' Handle the instrument events
    Private Sub AddInstrumentEventHandlers()
        ' No handlers are added when no manager is set.
        If Not _instrumentManager Is Nothing Then
            AddHandler _instrumentManager.CycleStart, AddressOf _instrumentManager_CycleStart
            AddHandler _instrumentManager.CycleEnd, AddressOf _instrumentManager_CycleEnd
            AddHandler _instrumentManager.CustomCommandStart, AddressOf _instrumentManager_CustomCommandStart
            AddHandler _instrumentManager.SubSequenceReady, AddressOf _instrumentManager_SubSequenceReady
        End If
    End Sub

    'Stop handling the instrument events
    Private Sub SetInsturmentManagerToNothing()
        If Not _instrumentManager Is Nothing Then
            RemoveHandler _instrumentManager.CycleStart, AddressOf _instrumentManager_CycleStart
            RemoveHandler _instrumentManager.CycleEnd, AddressOf _instrumentManager_CycleEnd
            RemoveHandler _instrumentManager.CustomCommandStart, AddressOf _instrumentManager_CustomCommandStart
            RemoveHandler _instrumentManager.SubSequenceReady, AddressOf _instrumentManager_SubSequenceReady
            ' Clearing the reference makes repeated calls do nothing and stops duplicate
            ' removal.
            _instrumentManager = Nothing
        End If
    End Sub

    'Handle when the cycle starts, so we can log the start of each cycle
    Private Sub _instrumentManager_CycleStart(ByVal sender As Object, ByVal e As CycleEventArgs)
        Try
            'Log the start of the cycle
            If e.Cycle <= Run.CycleCount Then
                Dim sb As New StringBuilder()
                Dim currentCycle As Cycle = Run.Cycle(e.Cycle)

                sb.Append("Method:")
                If currentCycle.MethodIsCustom Then
                    sb.Append("Custom")
                Else
                    sb.Append(currentCycle.MethodName)
                End If
                ' Each cycle start writes three entries: method, chip with procedure, and the
                ' procedure alone.
                UsageLog.LogUsage(sb.ToString(), LogClass.SURFACE_PREPARATION, LogType.COUNT Or LogType.TIMINGSTART)

                'log run information
                '"chip-procedure" eg: "CM5-PreparationOfChip"
                sb = New StringBuilder()
                sb.Append("Chip:")
                sb.Append(currentCycle.UseChip.Name)
                sb.Append("-")
                sb.Append(currentCycle.Procedure.ToString())
                UsageLog.LogUsage(sb.ToString(), LogClass.SURFACE_PREPARATION, LogType.COUNT Or LogType.TIMINGSTART)

                'previously logged "Procedure:[procedure name]" message at beginning of run only
                'now log it here, since this method is called for each cycle
                UsageLog.LogUsage(currentCycle.Procedure.ToString(), LogClass.SURFACE_PREPARATION, LogType.COUNT Or LogType.TIMINGSTART)

            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    'Handle when the cycle ends, so we can log the end of each cycle
    Private Sub _instrumentManager_CycleEnd(ByVal sender As Object, ByVal e As CycleEventArgs)

        Try
            'Log the end of the cycle
            If e.Cycle <= Run.CycleCount Then
                Dim sb As New StringBuilder
                Dim currentCycle As Cycle = Run.Cycle(e.Cycle)

                'log the method name
                sb.Append("Method:")
                If currentCycle.MethodIsCustom Then
                    '"Custom" for custom methods
                    sb.Append("Custom")
                Else
                    'Method name for "view/rehydrate"
                    sb.Append(currentCycle.MethodName)
                End If
                ' Cycle end writes the same three entries as cycle start, under
                ' ImmobilisationCompleted.
                UsageLog.LogUsage(sb.ToString(), LogClass.SURFACE_PREPARATION, LogType.TIMINGEND)


                'log run information
                '"chip-procedure" eg: "CM5-PreparationOfChip"
                sb = New StringBuilder()
                sb.Append("Chip:")
                sb.Append(currentCycle.UseChip.Name)
                sb.Append("-")
                sb.Append(currentCycle.Procedure.ToString())
                UsageLog.LogUsage(sb.ToString(), LogClass.SURFACE_PREPARATION, LogType.TIMINGEND)

                'previously logged "Procedure:[procedure name]" message at beginning of run only
                'now log it here, since this method is called for each cycle
                'NOTE that this may effect the Usage Report!!!
                UsageLog.LogUsage(currentCycle.Procedure.ToString(), LogClass.SURFACE_PREPARATION, LogType.TIMINGEND)

            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    'Let the user handle the custom commands
    Private Sub _instrumentManager_CustomCommandStart(ByVal sender As Object, ByRef e As CustomCommandEventArgs)
        Try
            ' Exceptions are caught here, so errors never reach the instrument manager's event
            ' raising.
            OnCustomCommandStart(e.CustomCommand)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_SubSequenceReady(ByVal sender As Object, ByVal e As SubSequenceReadyEventArgs)
        Try
            ' Errors are shown here instead of reaching the instrument manager.
            OnSubSeqReady(e.SequenceId, e.ErrorCode)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub
#End Region

#Region " Handle Wizard events "

    Private Sub WizardService_gb_WizardClosed(ByVal sender As Object, ByVal e As WizardClosedEventArgs)
        ' Closing the wizard releases the instrument handlers and the shared references.
        DisposeWizard()
    End Sub

#End Region

End Class
