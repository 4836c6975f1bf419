Option Explicit On
Option Strict On

Imports Solrato.ExceptionManagement
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.MethodRun.Util
Imports Solrato.S200.WizardsUtil
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Xml
Imports CS = Solrato.Data.ControlDataManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

''' <summary>
''' Wizard entry class
''' </summary>
''' <remarks></remarks>
Public Class WizMain
    Implements IWizard, IControlSoftwareAdapter
    Private Const PRINT_METHOD_SECTION As String = "printMethodTransformation"
    Private Const PRINT_RUN_SETTINGS_SECTION As String = "printSetupRunTransformation"

    Private WithEvents _wizardService As WizardService
    ''' <summary>
    ''' This is built by CreateMDLMethod in the cycle run step and used for MDL code, positions
    ''' and prepare-run.
    ''' </summary>
    Private _dummyExperiment As Mdl.MDLMethod

    ''' <summary>
    ''' Both fields are WithEvents: assigning an instance subscribes the Handles methods, and
    ''' assigning Nothing unsubscribes them.
    ''' </summary>
    Private WithEvents _resultFile As DataManager
    Private WithEvents _instrumentManager As InstrumentManager

    ''' <summary>
    ''' The counter is not reset between runs.
    ''' </summary>
    Private _subSequenceCounter As Integer

    'Custom commands
    Private _custcommandList As Hashtable
    'Datamembers for disposal
    Private _isDisposed As Boolean

    ''' <summary>
    ''' These are the keys of the stored template. Renaming them makes existing templates load
    ''' as empty strings.
    ''' </summary>
    Private Const BAG_METHOD_RUN As String = "MethodRun"

    Private Const BAG_KEY_METHOD_RUN_FILE As String = "MethodRunFile"
    Private Const BAG_KEY_RUN_SETTINGS As String = "RunSettings"

    ''' <summary>
    ''' This must match the display name registered in DefineTemplatePrintSections, because
    ''' DefinePrintSectionData compares against it.
    ''' </summary>
    Private Const _PRINT_METHOD_TEMPLATE As String = "Method Builder method"
    Private Const _PRINT_RUN_SETTINGS_TEMPLATE As String = "Method Builder run settings"

    Public Sub Abort() Implements IWizard.Abort
        ' nothing to dispose in wizard
    End Sub


    ''' <summary>Appends lines from the Method to the code</summary>
    ''' <param name="lines"></param>
    Public Sub OnAppendLines(ByRef lines As String) Implements IWizard.OnAppendLines
        lines = MethodRunEngine.Instance.AppendLine(lines)
    End Sub

    ''' <summary>
    ''' Clearing the field stops sub-sequence and custom command events once the run ends, and
    ''' RunSubSeq can no longer reach the instrument. err is not inspected.
    ''' </summary>
    Public Sub OnRunReady(ByVal err As Boolean) Implements IWizard.OnRunReady
        _instrumentManager = Nothing
    End Sub

    ''' <summary>
    ''' Each instrument error code maps onto the engine code of the same name. Any other code is
    ''' not forwarded.
    ''' </summary>
    Public Sub OnSubSeqReady(ByVal sequenceId As String, ByVal errorCode As SubSequenceErrorType)
        Select Case errorCode
            Case SubSequenceErrorType.Ok
                MethodRunEngine.Instance.OnSubSeqReady(sequenceId, MethodRunEngine.SubSeqError.subSeqOk)
            Case SubSequenceErrorType.Compile
                MethodRunEngine.Instance.OnSubSeqReady(sequenceId, MethodRunEngine.SubSeqError.subSeqCompile)
            Case SubSequenceErrorType.RunTime
                MethodRunEngine.Instance.OnSubSeqReady(sequenceId, MethodRunEngine.SubSeqError.subSeqRun)
            Case SubSequenceErrorType.InitCommandSet
                MethodRunEngine.Instance.OnSubSeqReady(sequenceId, MethodRunEngine.SubSeqError.subSeqInitCmdSet)
        End Select

    End Sub

    Public Sub ShowWizardResults(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowWizardResults
        'Only for T200 
    End Sub

    ''' <summary>
    ''' The main entry point for the creation/edit Method Run Wizard
    ''' </summary>
    ''' <param name="definition"></param>
    ''' <param name="wizardService"></param>
    ''' <remarks></remarks>
    Public Sub StartWizard(ByVal wizardMode As WizardMode, ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.StartWizard
        Try

            Dim publishedTemplateMode As Boolean
            Dim newMethod As Boolean

            ' Published mode skips the method editor and goes straight to run setup.
            If wizardMode = WizardMode.RunPublished Then
                publishedTemplateMode = True
            Else
                publishedTemplateMode = False
            End If

            ' With no template a new method is built, and the editor opens on the blocks view.
            If wizardService.IsTemplateAvailabe() = False Then
                newMethod = True
            Else
                newMethod = False
            End If

            ' _wizardService is set in InitializeWizard, and the template steps below read it,
            ' so this call must come first.
            InitializeWizard(wizardService, publishedTemplateMode)

            If Not newMethod Then
                ' The dirty flag is captured before the chip settings are stripped, so this
                ' housekeeping alone does not mark an opened template as changed. The flag is
                ' restored only if the removal altered it.
                Dim oldDirtyFlag As Boolean = _wizardService.PropertyBags.Dirty
                _wizardService.RemoveChipSettingsFromTemplate()
                If Not oldDirtyFlag = _wizardService.PropertyBags.Dirty Then
                    _wizardService.PropertyBags.Dirty = oldDirtyFlag
                End If
                ' convert from previous version
                If wizardService.WizardVersion < definition.CurrentVersion Then

                    'Note: if template update fails, then make sure to not overwrite
                    'the current template version with definiton.CurrentVersion
                    '
                    If Not UpdateWizardTemplateVersion(wizardService, publishedTemplateMode) Then
                        ' Returning here leaves WizardVersion untouched, so a template whose
                        ' conversion failed is not stamped with the current definition
                        ' version.
                        Return
                    End If

                End If
            End If

            'set definition version in template 
            'Note: only set the definition version in the template after successful template conversion
            If wizardService.WizardVersion <> definition.CurrentVersion Then
                ' This is reached only after any needed conversion succeeded. Stamping earlier
                ' would make a failed conversion look complete the next time the template is
                ' opened.
                wizardService.WizardVersion = definition.CurrentVersion
            End If

            If publishedTemplateMode Then
                WizardSequencePublishedMode()
            Else
                WizardSequence(newMethod)
            End If

        Catch ex As Exception
            ' Errors are shown in a dialog and not rethrown, so callers of StartWizard never
            ' see an exception.
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Convert from previous version of wizard to latest version of the wizard 
    ''' </summary>
    ''' <param name="wizardService"></param>
    ''' <param name="isPublishedTemplate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateWizardTemplateVersion(ByVal wizardService As WizardService, ByVal isPublishedTemplate As Boolean) As Boolean
        '' no conversion is needed

        Return True
    End Function

    ''' <summary>
    ''' Defines print out content for this wizard
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="wizardService"></param>
    ''' <remarks></remarks>
    Public Sub DefinePrintSectionData(ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs, ByVal wizardService As WizardService) Implements IWizard.DefinePrintSectionData
        Try
            ' Printing can be requested without the wizard having been started. In that case
            ' the method is loaded here and temperature input is switched off.
            If _wizardService Is Nothing Then
                InitializeWizard(wizardService, False)
                wizardService.RunSettings.SystemPreparation.TemperatureInputEnabled = False
            End If

            ' Only the section registered in DefineTemplatePrintSections is filled.
            If e.ReportSection.DisplayName = _PRINT_METHOD_TEMPLATE Then
                Dim xmlDoc As System.Xml.XmlDocument
                Dim methodString As String
                Dim runSettingsString As String

                ' Buffer settings are updated before SaveMethod so the printed method includes
                ' them.
                BufferHandler.UpdateBufferSettingsForPrintout(_wizardService)

                xmlDoc = MethodManager.Instance.SaveMethod()
                methodString = wizardService.TransformXMLtoHTML(xmlDoc, PRINT_METHOD_SECTION)

                xmlDoc = MethodManager.Instance.SaveRunSetup()
                runSettingsString = wizardService.TransformXMLtoHTML(xmlDoc, PRINT_RUN_SETTINGS_SECTION)

                ' The method HTML comes first and the run settings second, joined into one
                ' section.
                wizardService.DefineTemplateOrMethodPrintSectionData(e, methodString & runSettingsString)
            End If



        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike DefinePrintSectionData, this does not initialize the wizard. It prints whatever
    ''' MethodManager currently holds.
    ''' </summary>
    Public Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String Implements IWizard.GetTemplateAsHTML
        Dim xmlDoc As System.Xml.XmlDocument

        Dim methodString As String
        Dim runSettingsString As String

        xmlDoc = MethodManager.Instance.SaveMethod()
        methodString = wizardService.TransformXMLtoHTML(xmlDoc, PRINT_METHOD_SECTION)

        xmlDoc = MethodManager.Instance.SaveRunSetup()
        runSettingsString = wizardService.TransformXMLtoHTML(xmlDoc, PRINT_RUN_SETTINGS_SECTION)

        Return methodString & runSettingsString
    End Function

    Public Sub DefineResultsPrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As WizardService) Implements IWizard.DefineResultsPrintSections
        'Method Run does not generate results
    End Sub

    Public Sub DefineTemplatePrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration) Implements IWizard.DefineTemplatePrintSections
        report.AddReportSection("Template-MethodOrTemplate", _PRINT_METHOD_TEMPLATE, Me, True)
    End Sub

    ''' <summary>
    ''' Used to create the DebugStartOrViewMethodWizardStep which allows the user 
    ''' the opportunity to debug or view the MDL code file used to run the method.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMdlCode() As String Implements IWizard.GetMdlCode
        Try
            ' _dummyExperiment is Nothing until the sequence reaches the cycle run list.
            Return MDLHandler.GetCompleteMDLCode(_wizardService, _dummyExperiment)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Disallowed Chips as List of strings
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Required by Interface, but rarely used.</remarks>
    Public ReadOnly Property DisallowedChips() As System.Collections.Generic.List(Of String) Implements IWizard.DisallowedChips
        Get
            Return New List(Of String) ' T100 style... it does the job
        End Get
    End Property

    Public Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowTemporaryWizardResult
        'Method Run does not generate results 
    End Sub

    ''' <summary>
    ''' RequiresHighDataSampleingRate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Required by Interface</remarks>
    Public ReadOnly Property RequiresHighDataSamplingRate() As Boolean Implements IWizard.RequiresHighDataSamplingRate
        Get
            ' This is True only when the data collection rate is above 10. A rate of exactly
            ' 10 gives False.
            Return 10 < MethodManager.Instance.MethodSettingDataCollectionRateAsInteger
        End Get
    End Property


#Region "IControlSoftwareAdapter Interface"
    Public Function GetLigandName(ByVal flowCell As Integer, ByVal spot As Integer) As String Implements IControlSoftwareAdapter.GetLigandName
        ' DisposeWizard clears _wizardService, so after closing this returns "N/A".
        If _wizardService IsNot Nothing Then
            Return _wizardService.GetLigandName(flowCell, spot)
        Else
            Return "N/A"
        End If
    End Function

    ''' <summary>
    ''' Gets the Report Point data from the result file.
    ''' </summary>
    ''' <param name="reportPoint">Id of the report point</param>
    ''' <param name="cycleInstance">Cycle Instance</param>
    ''' <param name="flowCell">Flowcell of the report point (starts at '1')</param>
    ''' <param name="resultReportPoint">The report point from the Result file</param>
    ''' <returns>True if successful, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function GetResultReportPoint(ByVal reportPoint As String, ByVal cycleInstance As String, ByVal flowCell As String, ByRef resultReportPoint As IResultReportPoint) As Boolean Implements IControlSoftwareAdapter.GetResultReportPoint
        ' _resultFile is assigned only when a CONDITION custom command starts. Before that it
        ' is Nothing and this call cannot read report points.
        Dim reader As DataReader = _resultFile.GetDataReader()
        Dim result As Boolean = False

        Dim lastCycle As Integer = _resultFile.Cycles.Count
        Dim selection As New DataSelection(lastCycle.ToString())
        selection.AddReportPoint(reportPoint)
        selection.AddCycle(cycleInstance)
        For Each report As ReportPointItem In reader.GetReportPoints(selection)
            ' The flow cell is compared as text, so "1" matches but "01" does not.
            If report.Curve.FlowCell = flowCell Then
                resultReportPoint.id = report.Name
                resultReportPoint.time = report.Time
                resultReportPoint.window = report.Window
                resultReportPoint.absoluteResponse = report.AbsoluteResponse
                resultReportPoint.quality = report.IsValid
                resultReportPoint.standardDeviation = report.SD
                resultReportPoint.slope = report.Slope
                resultReportPoint.linearRegressionStandardDeviation = report.LRSD
                resultReportPoint.isRelativeResponeValid = report.IsRelativeResponseValid

                ' When the relative response is not valid, relativeResponse keeps whatever the
                ' caller passed in. Callers must check isRelativeResponeValid before reading
                ' it.
                If (report.IsRelativeResponseValid = True) Then
                    resultReportPoint.relativeResponse = report.RelativeResponse
                End If
                result = True
                ' Only the first report point matching the flow cell is returned. The result
                ' stays False when none in that cycle matches.
                Exit For
            End If
        Next

        Return (result)
    End Function

    ''' <summary>
    ''' Abort Custom Command
    ''' </summary>
    ''' <param name="id">Id of the custom command</param>
    ''' <param name="exitCode">Exit code returned by custom command</param>
    ''' <param name="exitAction">Action for terminating ongoing custom command and kill the command</param>
    ''' <returns>True if successful, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function CustomCommandKill(ByVal id As Integer, ByVal exitCode As Integer, ByVal exitAction As IControlSoftwareAdapter.ExitCode) As Boolean Implements IControlSoftwareAdapter.CustomCommandKill
        ' Only CONDITION commands are ever added to _custcommandList. An id that was never
        ' added gives Nothing here.
        Dim cmd As CustomCommand = CType(_custcommandList(id), CustomCommand)
        If cmd.IsRunning Then
            Select Case exitAction
                Case IControlSoftwareAdapter.ExitCode.errorExit
                    cmd.TerminateWithErrorCode(exitCode)
                Case IControlSoftwareAdapter.ExitCode.exitAprog
                    cmd.Terminate(CustomCommandExitAction.ExitAProg)
                Case IControlSoftwareAdapter.ExitCode.exitMethod
                    cmd.Terminate(CustomCommandExitAction.ExitMethod)
                Case IControlSoftwareAdapter.ExitCode.exitCmd
                    cmd.Terminate(CustomCommandExitAction.ExitCommand)
                Case IControlSoftwareAdapter.ExitCode.keepRunning
                    cmd.KeepRunning = True
            End Select
        End If

        ' The entry is removed whether the command was terminated, kept running or not running
        ' at all. A second kill for the same id therefore finds nothing in the list.
        _custcommandList.Remove(id)
        Return True
    End Function

    Private Function GetSubSeqFileName() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Run SubSequence
    ''' </summary>
    ''' <param name="subSeqCode">Mdl code to be executed as a subsequence</param>
    ''' <returns>Id for the executing subsequence</returns>
    ''' <remarks></remarks>
    Public Function RunSubSeq(ByVal subSeqCode As String, ByVal subSeqProgramType As IControlSoftwareAdapter.SubSeqType) As String Implements IControlSoftwareAdapter.RunSubSeq
        ' The counter is never reset in this class, so ids stay unique for the life of this
        ' object. The first call gives subSequenceId1, the next subSequenceId2.
        _subSequenceCounter += 1
        Dim subSeqId As String = "subSequenceId" & _subSequenceCounter
        ' _instrumentManager is set only from the method start until OnRunReady. Outside that
        ' window it is Nothing.
        _instrumentManager.RunSubSequence(subSeqId, subSeqCode, CType(subSeqProgramType, SubSequenceType))
        Return subSeqId
    End Function


    ''' <summary>
    ''' Each item's cycle instance is looked up as a sub method named "Cycle" plus the number,
    ''' e.g. 3 gives "Cycle3".
    ''' </summary>
    Public Function GetPositions(ByRef positionsList As Positions) As Boolean Implements IControlSoftwareAdapter.GetPositions
        Try
            For i As Integer = 0 To positionsList.Count - 1
                Dim item As PositionItem = positionsList.GetPositionItem(i)
                Dim subMethod As MDLSubMethod = _dummyExperiment.GetSubMethod("Cycle" & item.cycleInstanceNumber)
                If subMethod Is Nothing Then
                    Throw New Exception("Sub method does not exist, WizMain.GetPositions")
                End If
                item.position = subMethod.GetPositionValue(item.positionField)
            Next
        Catch ex As Exception
            ' A missing sub method stops the loop at that item. The error is shown, False is
            ' returned and later items are not filled.
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
            Return False
        End Try
        Return True
    End Function

    Public Function LoadCycleTemplate(ByRef cycleTemplate As System.Xml.XmlDocument, ByVal parent As System.Windows.Forms.IWin32Window) As Boolean Implements IControlSoftwareAdapter.LoadCycleTemplate
        ' no load cycle template wizard for methodrun
        Return False
    End Function

    Public Function SaveCycleTemplate(ByVal cycleTemplate As System.Xml.XmlDocument, ByVal parent As System.Windows.Forms.IWin32Window) As Boolean Implements IControlSoftwareAdapter.SaveCycleTemplate
        ' no save cycle template wizard for methodrun
        Return False

    End Function

    Public Sub AddPos(ByVal varName As String, ByVal content As String, ByVal volume As Integer, ByVal defaultPosition As String, ByVal vialFlag As IControlSoftwareAdapter.VialTypes)

    End Sub

    Public Function GeneratePositions(ByRef positionsList As Positions) As Boolean Implements IControlSoftwareAdapter.GeneratePositions
        Dim warningOutString As New Text.StringBuilder

        Dim vialCarouselLargeVialses As New PositionInformation(RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Row, AnchorPosition.BottomRight)
        Dim vialCarouselSmallVials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Row, AnchorPosition.BottomRight)
        Dim vialCarouselHugeVials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)
        Dim rack1Level2Vials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Row, AnchorPosition.BottomRight)
        Dim regionR2Vials As New PositionInformation(RegionRackType.Sample, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)
        Dim vialCarouselPureHugeVials As New PositionInformation(RegionRackType.Sample, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)
        Dim rack2Level1Vials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Row, AnchorPosition.BottomRight)

        Dim rack1Level1Vials As New PositionInformation(RegionRackType.Sample, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)
        Dim widerVials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)
        Dim rack2Level2Vials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Row, AnchorPosition.BottomRight)
        Dim regionR1Vials As New PositionInformation(RegionRackType.Reagent, UseVialSize.Big, FillOrder.Row, AnchorPosition.BottomRight)


        ' The argument order is what PositionGenerator receives. Reordering arguments changes
        ' which rack region each setting applies to.
        Dim posGen As New PositionGenerator(positionsList, _wizardService, _dummyExperiment, vialCarouselLargeVialses, _
                                            vialCarouselSmallVials, vialCarouselHugeVials, vialCarouselPureHugeVials, _
                                            rack2Level1Vials, rack1Level1Vials, rack2Level2Vials, rack1Level2Vials, _
                                            regionR2Vials, regionR1Vials, widerVials, vialCarouselLargeVialses)

        ' False is returned when position generation fails.
        If Not posGen.GeneratePositions() Then
            Return (False)
        End If
        ' The RACKWASH commands in method run are kept small so no need to check that
        Return (True)

    End Function

#End Region

    Private Sub FinalizeInitialization(ByVal wizardService As WizardService)
        Dim xmlDoc, xmlDoc2 As XmlDocument
        Dim loadedMethodRunBag As String
        Dim loadedMethodRunRunSettingsBag As String

        ' The bag is rewritten with what MethodManager now holds, either after loading or
        ' after defaults for a new method.
        xmlDoc = MethodManager.Instance.SaveMethod()
        xmlDoc2 = MethodManager.Instance.SaveRunSetup()
        loadedMethodRunBag = GetStringWithoutReturnFromXMLDocument(xmlDoc)
        loadedMethodRunRunSettingsBag = GetStringWithoutReturnFromXMLDocument(xmlDoc2)
        ResetMethodRunBag(wizardService, loadedMethodRunBag, loadedMethodRunRunSettingsBag)

    End Sub


    Private Function GetStringWithoutReturnFromXMLDocument(ByVal xmlDoc As XmlDocument) As String
        'remove any meaningless line break or chriage return from XML document
        Dim buf As New System.Text.StringBuilder
        Dim file As System.IO.StringWriter = New System.IO.StringWriter(buf)
        Dim xtw As XmlTextWriter = New XmlTextWriter(file)
        xmlDoc.WriteTo(xtw)
        ' Only Environment.NewLine sequences are removed. A lone line feed is kept.
        buf.Replace(System.Environment.NewLine, "")
        Return (buf.ToString)
    End Function

    Private Sub ResetMethodRunBag(ByVal wizardService As WizardService, ByVal loadedMethodRunBag As String, ByVal loadedMethodRunRunSettingsBag As String)
        Dim bag As XmlBag = wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)
        ' The flag is captured before SetString so that writing start-up state does not count
        ' as a user change.
        Dim dirty As Boolean = bag.Dirty
        bag.SetString(BAG_KEY_METHOD_RUN_FILE, loadedMethodRunBag)
        bag.SetString(BAG_KEY_RUN_SETTINGS, loadedMethodRunRunSettingsBag)

        'this is to make sure changing default settings will not make the template as dirty
        bag.Dirty = dirty

    End Sub
    Private Sub WizardSequence(ByVal newMethod As Boolean)
        Dim view As MainForm.SelectedView
        Dim methodRunModuleString As Text.StringBuilder


        ' A new method always gets one block holding one cycle named Cycle_1. Later code that
        ' reads FetchAllBlocks.Item(0) relies on at least one block existing.
        If newMethod Then
            MethodManager.Instance.InsertBlock()
            Dim cycleId As String = MethodManager.Instance.InsertCycle()
            MethodManager.Instance.FetchCycleAdapter(cycleId).Name = "Cycle_1"
            view = MainForm.SelectedView.BlocksView
        Else
            view = MainForm.SelectedView.Overview
        End If

        Dim positionsGenerated As Boolean
WizardStartPoint:
        Using methodForm As New MainForm(view, _wizardService, AddressOf SaveBag)
            ' A result other than OK, Cancel or Abort keeps the previous view and carries on
            ' to run setup.
            Select Case methodForm.ShowDialog(ControlSoftware.MainForm)
                Case DialogResult.OK
                    view = methodForm.GetCurrentView
                Case DialogResult.Cancel, DialogResult.Abort
                    Exit Sub
            End Select
        End Using


        ' Run Setup, by ShowLine or by RunMethod we do not always show the Run Setup now. 
RunSetupEntryPoint:
        ' If template-mode verification fails, a new editor opens on the verification view.
        ' The error text collected during verification is not passed on.
        If Not VerifyMethodTemplatemode() Then
            view = MainForm.SelectedView.VerificationView
            GoTo WizardStartPoint
        End If

        'Show Run Setup
        Using runsetup As New RunSetUp(_wizardService, AddressOf SaveBag, False)
            _wizardService.SetWizardPosition(runsetup)
            Dim runSetupResult As DialogResult = runsetup.ShowDialog(ControlSoftware.MainForm)

            ' Results other than OK, Retry and Cancel fall through and proceed like OK.
            Select Case runSetupResult
                Case DialogResult.OK
                    ' proceed
                Case DialogResult.Retry
                    ' restart Method Run Wizard completely because editing user defined field variables is not supported in run time
                    GoTo WizardStartPoint
                Case DialogResult.Cancel
                    Exit Sub
            End Select
        End Using


EnterVariables:
        If ShowEnterRunVariablesForm() = True Then
            Using evf As New EnterRunVariablesForm(_wizardService, AddressOf SaveBag)
                _wizardService.SetWizardPosition(evf)
                Select Case evf.ShowDialog(ControlSoftware.MainForm)
                    Case DialogResult.OK
                        ' proceed
                    Case DialogResult.Retry
                        ' back to Run Setup
                        GoTo RunSetupEntryPoint
                    Case DialogResult.Cancel
                        Exit Sub
                End Select
            End Using
        End If

' This is the restart target of the prepare-run steps. Everything below it is regenerated on each
' pass.
CycleRangeTime:

        ' GeneratePositions a first time to make sure that we know its legal
        MethodManager.Instance.GenerateMethod()
        ' Generate the real experiment that we will send to the MDL generating
        _dummyExperiment = _wizardService.CreateMDLMethod()
        ' The result is checked only after the run list returns OK, so the user always sees
        ' the run list even when position generation failed.
        positionsGenerated = MethodManager.Instance.GeneratePositions(True)

        Using runList As New CycleRunList(_wizardService, AddressOf SaveBag)
            _wizardService.SetWizardPosition(runList)
            Select Case runList.ShowDialog(ControlSoftware.MainForm)
                Case DialogResult.OK
                    If Not positionsGenerated Then
                        ' position generation failed: too many solutions for the rack editor, try again
                        MessageManager.Instance.ShowDialog(ControlSoftware.MainForm, "There is too many solution for the rackEditor", _wizardService.WizardDefinition.Name, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
                        ' This loops until position generation succeeds or the user cancels
                        ' the run list. Each pass regenerates the method, the MDL method and
                        ' the positions.
                        GoTo CycleRangeTime
                    End If
                Case DialogResult.Cancel
                    Exit Sub
                Case DialogResult.Retry
                    ' Edit method was selected, check if user defined fields are used and if we should show enter run variables form
                    ' if it is not then jump to RunSetup
                    If ShowEnterRunVariablesForm() Then
                        GoTo EnterVariables
                    Else
                        GoTo RunSetupEntryPoint
                    End If

            End Select
        End Using


' This is the restart target of the debug/view step. The bag is saved and buffers and temperatures
' are reapplied on every pass.
RunMethod:
        ' Save the state of the wizard in the template (for soft mode animations).
        SaveBag()
        ' Update BufferManager with used buffers in the method
        SetupUsedBuffers()

        ' Stored preparation settings are read first (FromReceptor) and the temperature and
        ' buffer values set below are written back (ToReceptor). Swapping the two calls would
        ' lose those values.
        _wizardService.RunSettings.SystemPreparation.BagIO(_wizardService, BagIODirection.FromBag)

        _wizardService.RunSettings.SystemPreparation.TemperatureInputEnabled = False
        ' Analysis temperature always comes from the before-run temperature. Rack temperature
        ' uses its own setting unless it varies, in which case it also takes the before-run
        ' value.
        _wizardService.RunSettings.SystemPreparation.AnalysisTemperature = MethodManager.Instance.MethodSettingTemperatureBeforeRunValue
        If Not MethodManager.Instance.MethodSettingsRackTemperatureVaries Then
            _wizardService.RunSettings.SystemPreparation.RackTemperature = MethodManager.Instance.MethodSettingsRackTemperature
        Else
            _wizardService.RunSettings.SystemPreparation.RackTemperature = MethodManager.Instance.MethodSettingTemperatureBeforeRunValue
        End If
        ' need the buffering setting from the first block to place the buffer
        ' since this block is already set up to be using a non fixed Buffer-A
        Dim blockEntry As DictionaryEntry = MethodManager.Instance.FetchAllBlocks.Item(0)
        ' Item(0) requires at least one block. The buffer value must name a BufferPosition
        ' member, case ignored, or Enum.Parse throws and StartWizard shows the error.
        Dim bufferPos As String = MethodManager.Instance.FetchBlockAdapter(CType(blockEntry.Key, String)).BufferChangeVAlue
        _wizardService.RunSettings.SystemPreparation.InitialBufferPos = CType(System.Enum.Parse(GetType(BufferPosition), bufferPos, True), BufferPosition)
        _wizardService.RunSettings.SystemPreparation.BagIO(_wizardService, BagIODirection.ToBag)

        ' The method's data collection rate is passed here. Published mode passes -1 instead.
        Select Case _wizardService.ShowPrepareRunWizardSteps(_dummyExperiment, Nothing, Nothing, MethodManager.Instance.MethodSettingDataCollectionRateAsInteger)
            Case WizardReturnValue.Back
                GoTo CycleRangeTime
            Case WizardReturnValue.Close
                Exit Sub
        End Select

        'GeneratePositions
        MethodManager.Instance.GetPositionsFromRackEditor(True)

        methodRunModuleString = MethodRunEngine.Instance.RunMethod()

        ' The main section of the generated code is replaced with the MethodLines from system
        ' preparation.
        methodRunModuleString = MDLHandler.ReplaceMDLMainCode(methodRunModuleString, _wizardService.RunSettings.SystemPreparation.MethodLines)

        ' The debug view gets a copy with the append lines substituted. The unmodified
        ' methodRunModuleString is what is later sent to the instrument, so changes made only
        ' to this copy never run.
        Dim methodRunModuleDebugResult As New System.Text.StringBuilder(methodRunModuleString.ToString)
        MDLHandler.ReplaceAppendLinesInMDLMethod(methodRunModuleDebugResult)
        MethodRunEngine.Instance.ResetCurrentCycleInMethod()

        Select Case _wizardService.DebugStartOrViewMethodWizardStep(methodRunModuleDebugResult.ToString)
            Case WizardReturnValue.Back
                GoTo RunMethod
            Case WizardReturnValue.Close
                Exit Sub
            Case WizardReturnValue.Next
                ' proceed
        End Select
        ' ok, fire it up by sending the whole method to instrument manager
        ' this is the last step before actually starting the method.
        _instrumentManager = InstrumentManager.Instance
        Try
            If Not _wizardService.StartMDLMethod(methodRunModuleString.ToString, False) Then
                _instrumentManager = Nothing
            End If
        Catch ex As Exception
            _instrumentManager = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' These are the same steps as WizardSequence, but without the method editor and template
    ''' verification. Retry in run variables or in the run list returns to run setup.
    ''' </summary>
    Private Sub WizardSequencePublishedMode()
        Dim methodRunModuleString As Text.StringBuilder

        Dim positionsGenerated As Boolean
WizardStartPoint:
        ' Run Setup, by ShowLine or by RunMethod we do not always show the Run Setup now. 
        Using runsetup As New RunSetUp(_wizardService, AddressOf SaveBag, True)
            _wizardService.SetWizardPosition(runsetup)
            Select Case runsetup.ShowDialog(ControlSoftware.MainForm)
                Case DialogResult.OK
                    ' proceed
                Case DialogResult.Cancel
                    Exit Sub
            End Select
        End Using

EnterVariables:
        If ShowEnterRunVariablesForm() = True Then
            Using evf As New EnterRunVariablesForm(_wizardService, AddressOf SaveBag)
                _wizardService.SetWizardPosition(evf)
                Select Case evf.ShowDialog(ControlSoftware.MainForm)
                    Case DialogResult.OK
                        ' proceed
                    Case DialogResult.Retry
                        ' restart Method Run Wizard completely when editing user defined field variables is not supported in run time
                        GoTo WizardStartPoint
                    Case DialogResult.Cancel
                        Exit Sub
                End Select
            End Using
        End If

CycleRangeTime:
        ' GeneratePositions a first time to make sure that we know its legal
        MethodManager.Instance.GenerateMethod()
        ' Generate the real experiment that we will send to the MDL generating
        _dummyExperiment = _wizardService.CreateMDLMethod()
        positionsGenerated = MethodManager.Instance.GeneratePositions(True)

        Using runList As New CycleRunList(_wizardService, AddressOf SaveBag)
            _wizardService.SetWizardPosition(runList)
            Select Case runList.ShowDialog(ControlSoftware.MainForm)
                Case DialogResult.OK
                    If Not positionsGenerated Then
                        ' position generation failed: too many solutions for the rack editor, try again
                        MessageManager.Instance.ShowDialog(ControlSoftware.MainForm, "There is too many solution for the rackEditor", _wizardService.WizardDefinition.Name, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "")
                        GoTo CycleRangeTime
                    End If
                Case DialogResult.Cancel
                    Exit Sub
                Case DialogResult.Retry
                    ' Edit method was selected, check if user defined fields are used and if we should show enter run variables form
                    If ShowEnterRunVariablesForm() Then
                        GoTo EnterVariables
                    Else
                        ' restart Method Run Wizard since editing user defined field variables is not supported in run time
                        GoTo WizardStartPoint
                    End If
            End Select
        End Using


RunMethod:
        ' Save the state of the wizard in the template (for soft mode animations).
        SaveBag()
        ' Update BufferManager with used buffers in the method
        SetupUsedBuffers()

        _wizardService.RunSettings.SystemPreparation.BagIO(_wizardService, BagIODirection.FromBag)

        _wizardService.RunSettings.SystemPreparation.TemperatureInputEnabled = False
        _wizardService.RunSettings.SystemPreparation.AnalysisTemperature = MethodManager.Instance.MethodSettingTemperatureBeforeRunValue
        If Not MethodManager.Instance.MethodSettingsRackTemperatureVaries Then
            _wizardService.RunSettings.SystemPreparation.RackTemperature = MethodManager.Instance.MethodSettingsRackTemperature
        Else
            _wizardService.RunSettings.SystemPreparation.RackTemperature = MethodManager.Instance.MethodSettingTemperatureBeforeRunValue
        End If
        ' need the buffering setting from the first block to place the buffer
        ' since this block is already set up to be using a non fixed Buffer-A
        Dim blockEntry As DictionaryEntry = MethodManager.Instance.FetchAllBlocks.Item(0)
        Dim bufferPos As String = MethodManager.Instance.FetchBlockAdapter(CType(blockEntry.Key, String)).BufferChangeVAlue
        _wizardService.RunSettings.SystemPreparation.InitialBufferPos = CType(System.Enum.Parse(GetType(BufferPosition), bufferPos, True), BufferPosition)
        _wizardService.RunSettings.SystemPreparation.BagIO(_wizardService, BagIODirection.ToBag)

        ' Published mode passes -1 as the data collection rate, unlike WizardSequence.
        Select Case _wizardService.ShowPrepareRunWizardSteps(_dummyExperiment, Nothing, Nothing, -1)
            Case WizardReturnValue.Back
                GoTo CycleRangeTime
            Case WizardReturnValue.Close
                Exit Sub
        End Select

        'GeneratePositions
        MethodManager.Instance.GetPositionsFromRackEditor(True)

        methodRunModuleString = MethodRunEngine.Instance.RunMethod()

        methodRunModuleString = MDLHandler.ReplaceMDLMainCode(methodRunModuleString, _wizardService.RunSettings.SystemPreparation.MethodLines)

        Dim methodRunModuleDebugResult As New System.Text.StringBuilder(methodRunModuleString.ToString)
        MDLHandler.ReplaceAppendLinesInMDLMethod(methodRunModuleDebugResult)
        MethodRunEngine.Instance.ResetCurrentCycleInMethod()

        Select Case _wizardService.DebugStartOrViewMethodWizardStep(methodRunModuleDebugResult.ToString)
            Case WizardReturnValue.Back
                GoTo RunMethod
            Case WizardReturnValue.Close
                Exit Sub
            Case WizardReturnValue.Next
                ' proceed
        End Select
        ' ok, fire it up by sending the whole method to instrument manager
        ' this is the last step before actually starting the method.
        _instrumentManager = InstrumentManager.Instance
        Try
            If Not _wizardService.StartMDLMethod(methodRunModuleString.ToString, False) Then
                _instrumentManager = Nothing
            End If
        Catch ex As Exception
            _instrumentManager = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Buffer A is always registered, with an empty name when it is neither used nor named. B,
    ''' C and D are registered with an empty name when no block uses them.
    ''' </summary>
    Private Sub SetupUsedBuffers()
        Dim bufferString As String = ""
        Dim methodBlocks As KeyValueList
        Dim blockEntry As DictionaryEntry

        Dim usingBufferA As Boolean = False
        Dim usingBufferB As Boolean = False
        Dim usingBufferC As Boolean = False
        Dim usingBufferD As Boolean = False

        Try
            methodBlocks = MethodManager.Instance.FetchAllBlocks
            For Each blockEntry In methodBlocks

                ' The letter is compared in upper case, so "a" and "A" both count. Any other
                ' value marks no buffer.
                Select Case MethodManager.Instance.FetchBlockAdapter(CType(blockEntry.Key, String)).BufferChangeVAlue.ToUpper()
                    Case "A"
                        usingBufferA = True
                    Case "B"
                        usingBufferB = True
                    Case "C"
                        usingBufferC = True
                    Case "D"
                        usingBufferD = True
                End Select
            Next

            ' A name stored under BufferPos1 takes precedence over the default label "Buffer
            ' A".
            If (MethodManager.Instance.GenericMethodSettings.Contains("BufferPos1")) Then
                bufferString = CType(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos1"), GenericSetting).Value
            End If
            If usingBufferA = True AndAlso bufferString = "" Then
                bufferString = "Buffer A"
            End If
            _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.A, bufferString)
            If (usingBufferB = True) Then
                bufferString = ""
                If (MethodManager.Instance.GenericMethodSettings.Contains("BufferPos2")) Then
                    bufferString = CType(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos2"), GenericSetting).Value
                End If
                If bufferString = "" Then
                    bufferString = "Buffer B"
                End If
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.B, bufferString)
            Else
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.B, "")
            End If
            If (usingBufferC = True) Then
                bufferString = ""
                If (MethodManager.Instance.GenericMethodSettings.Contains("BufferPos3")) Then
                    bufferString = CType(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos3"), GenericSetting).Value
                End If
                If bufferString = "" Then
                    bufferString = "Buffer C"
                End If
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.C, bufferString)
            Else
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.C, "")
            End If
            If (usingBufferD = True) Then
                bufferString = ""
                If (MethodManager.Instance.GenericMethodSettings.Contains("BufferPos4")) Then
                    bufferString = CType(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos4"), GenericSetting).Value
                End If
                If bufferString = "" Then
                    bufferString = "Buffer D"
                End If
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.D, bufferString)
            Else
                _wizardService.RunSettings.SpecifyBufferInUse(BufferPosition.D, "")
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only pass or fail matters here. The collected error text is not used.
    ''' </summary>
    Private Function VerifyMethodTemplatemode() As Boolean
        Dim errorTextBuilder As New Text.StringBuilder
        If (MethodManager.Instance.VerifyMethod(errorTextBuilder, VerificationMode.TemplateMode)) Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' This returns True as soon as any block's cycle table has user defined fields, and False
    ''' for a method with no blocks.
    ''' </summary>
    Private Function ShowEnterRunVariablesForm() As Boolean
        Dim blockEntry As System.Collections.DictionaryEntry
        Dim blocks As KeyValueList = MethodManager.Instance.FetchAllBlocks

        For Each blockEntry In blocks
            If MethodManager.Instance.FetchBlockAdapter(CType(blockEntry.Key, String)).GetCycleDataTableAdapter.HasUserDefinedFields Then ' Show form
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub LoadBag(ByVal publishedMode As Boolean)
        Dim doc As New XmlDocument()

        Try
            Dim bag As XmlBag = _wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)

            Dim xrb As String = bag.GetString(BAG_KEY_METHOD_RUN_FILE, "")
            'Need to replace the NameSpace, from "T100" to "S200"
            xrb = xrb.Replace("Solrato.T100.MethodRun.Command", "Solrato.S200.MethodRun.Command")

            ' An empty or missing stored string makes LoadXml throw. The error is shown and
            ' MethodManager keeps its reset state.
            doc.LoadXml(xrb)
            ' The method is loaded before the run setup.
            MethodManager.Instance.LoadMethod(doc)

            'When template is opened with published mode do not load the run setup of executing method instance
            If publishedMode = False Then

                'LOAD AND IMPORT THE RUN SETTINGS
                xrb = bag.GetString(BAG_KEY_RUN_SETTINGS, "")

                doc = New XmlDocument()

                doc.LoadXml(xrb)
                MethodManager.Instance.LoadRunSetup(doc)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the save callback of every wizard form and also runs before each start. The
    ''' template therefore holds the latest method and run settings.
    ''' </summary>
    Private Sub SaveBag()
        Try
            Dim bag As XmlBag = _wizardService.PropertyBags.GetOrCreateXmlBag(BAG_METHOD_RUN)

            Dim xrb As String = MethodManager.Instance.SaveMethod().InnerXml
            bag.SetString(BAG_KEY_METHOD_RUN_FILE, xrb)

            'SAVE THE RUN-SETTINGS
            xrb = MethodManager.Instance.SaveRunSetup().InnerXml
            bag.SetString(BAG_KEY_RUN_SETTINGS, xrb)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub


    'Draw event on result file
    Private Sub WriteToEventLog(ByVal message As String)
        ' Until a CONDITION command has started, _resultFile is Nothing and messages are
        ' dropped.
        If Not (_resultFile Is Nothing) Then

            Dim reader As DataReader = _resultFile.GetDataReader()
            Dim modifier As DataModifier = _resultFile.GetDataModifier()
            Dim lastcycle As CycleItem

            ' At least one cycle must exist in the result file for this index to be valid.
            lastcycle = reader.Cycles(reader.Cycles.Count - 1)
            Dim curvelist As ArrayList = _
                    reader.GetCurves(New DataSelection(lastcycle.Name, CS.CurveReferenceSubtractionType.Active Or CS.CurveReferenceSubtractionType.ReferenceSubtracted))

            ' The event is placed at the last X value of the first curve of the last cycle.
            ' With no curves nothing is written.
            If (curvelist.Count <> 0) Then
                Dim curve As CS.CurveItem = CType(curvelist(0), CS.CurveItem)
                modifier.AddEvent(lastcycle, CS.EventType.MDLLine, curve.BDataCurve.GetLastX(), message)
            End If
        End If
    End Sub


    Private Sub ShowErrorMessage(ByVal message As String)
        MessageManager.Instance.ShowDialog(ControlSoftware.MainForm, _
                                           message, _
                                           _wizardService.WizardDefinition.Name, _
                                           MessageBoxButtons.OK, _
                                           MessageBoxIcon.Error, _
                                           MessageBoxDefaultButton.Button1, _
                                           "")
    End Sub

    ''' <summary>
    ''' routine to reset the Detection path issued from MTM and Method Run.
    ''' Review and adapt to the new iControl solution !.
    ''' </summary>
    ''' <remarks>T100 Legacy</remarks>
    Private Sub ResetFlowPath()
        DetectionHandler.SetFlowCellForCurrentDetection(String.Empty)
    End Sub

    ''' <summary>
    ''' This is called on every wizard start and before printing when not started. It resets the
    ''' shared MethodManager, so any method already loaded there is discarded.
    ''' </summary>
    Private Sub InitializeWizard(ByVal wizardService As WizardService, ByVal publishedMode As Boolean)
        ' set references to wizard objects
        _wizardService = wizardService

        ' A new table replaces the old one, so custom commands tracked by an earlier run are
        ' dropped.
        _custcommandList = New Hashtable()

        Dim ifcReader As New WizardsUtil.CmdIfcReader(_wizardService)

        ' initialize MethodManager
        MethodManager.Instance.Reset()

        Dim tempRangeMin, tempRangeMax As Integer
        Try
            ' Each assignment has its own Try, so a failure setting one reference still lets
            ' the other be set.
            MethodManager.Instance.ControlSoftwareAdapterReference = Me
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
        Try
            MethodManager.Instance.CmdIfcIniAdapterReference = ifcReader
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try

        ' These pair with the RemoveHandler calls in DisposeWizard.
        AddHandler MethodManager.Instance.EventLogMessage, AddressOf WriteToEventLog
        AddHandler MethodManager.Instance.ShowErrorMessage, AddressOf ShowErrorMessage

        ' set Temperature Range
        MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange("TEMP", "PRM1", tempRangeMin, tempRangeMax)
        ' The TEMP PRM1 range bounds both the before and the after temperature. The rack range
        ' comes from TEMP_T PRM1.
        MethodManager.Instance.SetMethodSettingTemperatureBeforeMin(tempRangeMin)
        MethodManager.Instance.SetMethodSettingTemperatureBeforeMax(tempRangeMax)
        MethodManager.Instance.SetMethodSettingTemperatureAfterMin(tempRangeMin)
        MethodManager.Instance.SetMethodSettingTemperatureAfterMax(tempRangeMax)
        MethodManager.Instance.CmdIfcReader.GetCmdIniIntRange("TEMP_T", "PRM1", tempRangeMin, tempRangeMax)
        MethodManager.Instance.SetMethodSettingsRackTemperatureMax(tempRangeMax)
        MethodManager.Instance.SetMethodSettingsRackTemperatureMin(tempRangeMin)

        ' Initializes the actually definitions of detectors and detection methods to be exchanged with the Prepare Run widget.
        Try
            Dim detsett As New DetectionSettings()
            detsett.AddMethodRunDetectionSettings()

            ' An existing template is loaded with its run setup, except in published mode.
            If wizardService.IsTemplateAvailabe() = False Then
                MethodManager.Instance.PrepareRunInformation = "Enter text for prepare run protocol"
            Else
                LoadBag(publishedMode)
            End If

            ' This runs for both new and loaded methods and writes MethodManager's current
            ' state back to the bag.
            FinalizeInitialization(wizardService)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The guard makes a second WizardClosed do nothing. The flag is set in Finally even if a
    ''' step throws.
    ''' </summary>
    Private Sub DisposeWizard()
        If Not _isDisposed Then
            Try
                ' Assigning Nothing to WithEvents fields detaches their Handles event
                ' handlers.
                _resultFile = Nothing
                _instrumentManager = Nothing

                _wizardService = Nothing

                ' release MethodEditor object references
                MethodManager.Instance.ControlSoftwareAdapterReference = Nothing
                MethodManager.Instance.CmdIfcIniAdapterReference = Nothing

                ' remove event handlers
                RemoveHandler MethodManager.Instance.EventLogMessage, AddressOf WriteToEventLog
                RemoveHandler MethodManager.Instance.ShowErrorMessage, AddressOf ShowErrorMessage
            Catch ex As Exception
                ' This occurs in dispose, but since we are already disposing and we can't do anything about it it's
                ' not a interesting to the end user.
            Finally
                _isDisposed = True
            End Try
        End If
    End Sub

    '*********************************************************
    '     Eventhandler for MethodRunEngine
    '*********************************************************
    Private Sub _resultFile_NewReportPoint(ByVal sender As Object, ByVal e As NewReportPointEventArgs) Handles _resultFile.NewReportPoint
        MethodRunEngine.Instance.OnNewRPoint()
    End Sub

    Private Sub _instrumentManager_SubSequenceReady(ByVal sender As Object, ByVal e As SubSequenceReadyEventArgs) Handles _instrumentManager.SubSequenceReady
        Try
            ' Exceptions are shown here rather than propagated back to the instrument manager.
            OnSubSeqReady(e.SequenceId, e.ErrorCode)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub _instrumentManager_CustomCommandStart(ByVal sender As Object, ByRef e As CustomCommandEventArgs) Handles _instrumentManager.CustomCommandStart
        'Condition command is supported in S200
        Try
            ' StartsWith is case-sensitive here, so a command line beginning with "condition"
            ' is marked not handled.
            If e.CustomCommand.CommandLine.StartsWith("CONDITION") Then
                ' The result file is fetched here because GetResultReportPoint and
                ' WriteToEventLog need it from this point on.
                _resultFile = ControlSoftware.GetResultFile()
                ' Hashtable.Add throws if this id is already present. The catch then shows the
                ' error and the engine is never told about the command.
                _custcommandList.Add(e.CustomCommand.Id, e.CustomCommand)
                e.CustomCommand.KeepRunning = True
                AddHandler e.CustomCommand.OnClosed, AddressOf OnCustomCommandClosed
                MethodRunEngine.Instance.OnCustCommandStart(e.CustomCommand.Id, e.CustomCommand.CommandLine)
            Else
                e.CustomCommand.Handled = False
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub OnCustomCommandClosed(ByVal sender As Object, ByVal e As CustomCommandEventArgs)
        Try
            MethodRunEngine.Instance.OnCustCommandExit(e.CustomCommand.Id)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        Finally
            ' The handler is removed in Finally, so it is detached once per command even if
            ' the engine call throws.
            RemoveHandler e.CustomCommand.OnClosed, AddressOf OnCustomCommandClosed
        End Try
    End Sub

    '*********************************************************
    '     Eventhandler for WizardService
    '*********************************************************
    Private Sub _wizardService_WizardClosed(ByVal sender As Object, ByVal e As WizardClosedEventArgs) Handles _wizardService.WizardClosed
        ' Teardown happens only on WizardClosed, not when StartWizard returns. This keeps the
        ' run's event handlers and adapter references alive after the last dialog closes.
        DisposeWizard()
    End Sub

    Friend Delegate Sub SaveBagDelegate()

End Class
