' Runs a manual instrument run as a wizard. StartWizard stores the wizard service globally and
' aligns the stored wizard version with the definition. It then repeats the start dialog until an
' MDL method, built from a header plus a template with substituted placeholders, starts. After
' that it attaches report-point handling to the result file, queues a first cycle command and adds
' the manual-run control panel and menus. Abort, OnAppendLines and OnRunReady hand off to
' ManualRunControl.Instance, and OnRunReady detaches from the result file. The remaining interface
' members do nothing or return fixed defaults.
Imports Solrato.S200.Control.Framework
Imports System.Text
Imports Solrato.Data.DataManagement
Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement


' ----------------------------------------------------------------------------------------------------------------------
Public Class WizardMain
   Implements IWizard

  
   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub StartWizard(ByVal wizardMode As WizardMode, _
                         ByVal definition As WizardDefinition, _
                         ByVal wizardService As WizardService) Implements IWizard.StartWizard
      Try
         ' Edit mode is passed to UpdateWizardTemplateVersion as its isPublishedTemplate argument.
         Dim isEditMode As Boolean = (wizardMode = wizardMode.Edit)

         Dim isTemplateAvailabe As Boolean = wizardService.IsTemplateAvailabe()

         ' Stored before any dialog is shown, because the loop below reads the service back
         ' through [Global].
         [Global].myWizardService_gb = wizardService

         ' Updating happens only when a template exists and its stored version is older, for
         ' example stored 1 and current 2; a False result ends the wizard before any run starts.
         If (isTemplateAvailabe AndAlso wizardService.WizardVersion < definition.CurrentVersion) Then
            'update template
            If Not UpdateWizardTemplateVersion(wizardService, isEditMode) Then
               Exit Sub
            End If
         End If

         ' The version is then set to the current one in every remaining case, including a newer
         ' stored version or no template.
         If (wizardService.WizardVersion <> definition.CurrentVersion) Then
            wizardService.WizardVersion = definition.CurrentVersion
         End If

         ' The dialog is shown again whenever no data manager is prepared or StartMDLMethod
         ' returns False; only a successful start leaves the loop.
         While True
            ' Close leaves the whole wizard with nothing attached, Next attempts a start, and any
            ' other value throws and ends in the Catch below.
            Select Case StartRunWizardStep.DoModal()
               Case WizardReturnValue.Close
                  Exit Sub

               Case WizardReturnValue.[Next]
                  With [Global].myWizardService_gb.RunSettings
                     .RunGeneratesResultFile = True  'Manual Run alway generate a resultfile.
                     ' The data manager is assigned before the Nothing check, so a failed
                     ' preparation leaves Nothing in RunSettings.
                     .DataManager = ControlSoftware.PrepareNewRunDataManager(ControlSoftware.MainForm)

                     If (Not .DataManager Is Nothing) Then
                        [Global].myDataManager_gb = .DataManager

                        Dim myMethod As StringBuilder
                        myMethod = New StringBuilder
                        ' Each header line begins with "!" and ends with a line feed, and the
                        ' extra line feed appended after them separates the header from the
                        ' template body.
                        myMethod.Append("! Generated from Manual Run")
                        myMethod.Append(ControlChars.Lf)

                        myMethod.Append("! Date:    " & _
                              Date.Now.ToString("dd-MMM-yyyy"))
                        myMethod.Append(ControlChars.Lf)

                        myMethod.Append("! Version: " & _
                           Application.ProductName & "  " & _
                           ControlSoftware.ProductVersion)
                        myMethod.Append(ControlChars.Lf)

                        myMethod.Append(ControlChars.Lf)

                        ' The template text is read from the wizard definition; any placeholders
                        ' it lacks are simply left untouched by the replacements.
                        myMethod.Append([Global].myWizardService_gb.WizardDefinition.GetString("MethodTemplate", "Method"))

                        Dim methodStr As String = myMethod.ToString()
                        ' CompareMethod.Text makes matching case-insensitive, so "$(flow)" is
                        ' replaced too, and every occurrence is replaced.
                        methodStr = Replace(methodStr, "$(Flow)", StartRunWizardStep.Flow.ToString(), , , CompareMethod.Text)
                        methodStr = Replace(methodStr, "$(Detection)", StartRunWizardStep.DetectionMode, , , CompareMethod.Text)
                        methodStr = Replace(methodStr, "$(ModeCollectionRate)", "-d0.1 -f1", , , CompareMethod.Text)

                        ' The status is written before the start attempt, so a failed attempt
                        ' leaves these values until the next pass overwrites them.
                        CurrentStatus.Flow = StartRunWizardStep.Flow
                        CurrentStatus.Flowpath = StartRunWizardStep.Flowpath
                        CurrentStatus.DetectionMode = StartRunWizardStep.DetectionMode

                        If wizardService.StartMDLMethod(methodStr, False) Then
                           Exit While
                        End If
                     End If
                  End With

               Case Else
                  Throw New ManualRunException(ManualRunExceptionType.BackSelectedFromNextCycleWizardStep)

            End Select
         End While

         ' The steps from here on run only after a method has started successfully.
         wizardService.AllowEditResultsDuringRun = True
         ReportPointHandler.AttachToResultFile(wizardService.RunSettings.DataManager)

         ' The queued command uses the same detection mode and flow that were substituted into the
         ' method text.
         ManualRunControl.Instance.AddFakedFirstCycleCommandToQueue( _
            StartRunWizardStep.DetectionMode, _
            StartRunWizardStep.Flow)

         ControlSoftware.AddWizardControlPanel(ManualRunControl.Instance)
         ManualRunControl.Instance.AddMenusToMainForm()

      Catch ex As Exception
         ' Exceptions are shown rather than rethrown, and steps already done before the failure
         ' are not undone.
         ControlSoftware.ShowExceptionMessage(ex)
      End Try
   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub Abort() Implements IWizard.Abort
      ManualRunControl.Instance.Abort()
   End Sub


   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub OnAppendLines(ByRef lines As String) Implements IWizard.OnAppendLines
      ManualRunControl.Instance.AppendLines(lines)
   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub OnRunReady(ByVal err As Boolean) Implements IWizard.OnRunReady
      Try
         ' Reverses the attach made in StartWizard; the err flag is not consulted.
         ReportPointHandler.DettachFromResultFile()
         ManualRunControl.Close()

      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(ex)
      End Try
   End Sub


   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub ShowWizardResults(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements ApplicationManagement.IWizard.ShowWizardResults

   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub DefineResultsPrintSections(ByVal report As Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As WizardService) Implements ApplicationManagement.IWizard.DefineResultsPrintSections
   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub DefineTemplatePrintSections(ByVal report As Windows.Forms.ReportControl.ReportConfiguration) Implements ApplicationManagement.IWizard.DefineTemplatePrintSections
   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Sub DefinePrintSectionData(ByVal e As Windows.Forms.ReportControl.PrepareReportSectionEventArgs, ByVal wizardService As WizardService) Implements ApplicationManagement.IWizard.DefinePrintSectionData

   End Sub

   ' ----------------------------------------------------------------------------------------------------------------
   Public Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String Implements ApplicationManagement.IWizard.GetTemplateAsHTML
      ' No HTML is produced for the template.
      Return Nothing
   End Function
   Public Function GetMdlCode() As String Implements IWizard.GetMdlCode
      Return Nothing
   End Function

   Public ReadOnly Property DisallowedChips() As List(Of String) Implements IWizard.DisallowedChips
      Get
         ' A new empty list is returned on each read, so no chip is disallowed.
         Return New List(Of String)
      End Get
   End Property

   Public Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowTemporaryWizardResult
   End Sub


   ' ---------------------------------------------------------------------------
   Private Function UpdateWizardTemplateVersion(ByVal wizardService As WizardService, _
                              ByVal isPublishedTemplate As Boolean) As Boolean

      ' Always returns True, so the version check in StartWizard never stops the wizard.
      Return True
   End Function

   ' ---------------------------------------------------------------------------
   Public ReadOnly Property RequiresHighDataSamplingRate() As Boolean Implements ApplicationManagement.IWizard.RequiresHighDataSamplingRate
      Get
         ' The manual run does not request the high data sampling rate.
         Return False
      End Get
   End Property

End Class
