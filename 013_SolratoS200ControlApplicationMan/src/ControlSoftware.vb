'''-----------------------------------------------------------------------------
''' <summary>
''' Instance dealing with things to be available process wide
''' </summary>
''' <remarks>
''' Shared methods forward to the registered service entry point
''' </remarks>
'''-----------------------------------------------------------------------------
Public Class ControlSoftware

#Region "Attributes"

  ''' <summary>The service entry point</summary>
  Private Shared _controlSoftwareService_st As IControlSoftware

  ''' <summary>
  ''' Created lazily by EventsInstance and used only as the event source for StopRun. It does not
  ''' depend on the registered service.
  ''' </summary>
  Private Shared _instance_st As ControlSoftware

#End Region

#Region "Initialization"

  ''' <summary>
  ''' Must run before any shared member that forwards to the service; until then the field is
  ''' Nothing and those members throw NullReferenceException. A second call replaces the previous
  ''' entry point.
  ''' </summary>
  Friend Shared Sub Initialize(ByVal controlSoftware As IControlSoftware)
    ' Hold service entry point
    _controlSoftwareService_st = controlSoftware
  End Sub

#End Region

#Region "Exception Handling"
  ''' <summary>
  ''' This and every member below that uses the service field pass the call straight through, so the
  ''' behaviour and any exceptions come from the registered IControlSoftware implementation.
  ''' </summary>
  Public Shared Sub LogException(ByVal ex As System.Exception)
    _controlSoftwareService_st.LogException(ex)
  End Sub
  Public Shared Sub ShowExceptionMessage(ByVal ex As System.Exception)
    _controlSoftwareService_st.ShowExceptionMessage(ex)
  End Sub
  Public Shared Sub ShowExceptionMessage(ByVal owner As Form, ByVal ex As System.Exception)
    _controlSoftwareService_st.ShowExceptionMessage(owner, ex)
  End Sub

#End Region

#Region "Instance Access"

  ''' <summary>
  ''' Creates the single instance on first access and returns that same object afterwards. Code that
  ''' subscribes to StopRun and code that calls FireStopRunEvent must both go through this property
  ''' to meet on one event.
  ''' </summary>
  Public Shared ReadOnly Property EventsInstance() As ControlSoftware
    Get
      If _instance_st Is Nothing Then
        _instance_st = New ControlSoftware
      End If
      Return _instance_st
    End Get
  End Property

  ''' <summary>
  ''' These properties query the service on every read and cache nothing, so changes made inside the
  ''' service are seen immediately.
  ''' </summary>
  Public Shared ReadOnly Property MainForm() As Form
    Get
      Return _controlSoftwareService_st.MainForm
    End Get
  End Property

  Public Shared ReadOnly Property ResultFileName() As String
    Get
      Return _controlSoftwareService_st.ResultFileName
    End Get
  End Property

  Public Shared ReadOnly Property PerformToolTiming() As Boolean
    Get
      Return _controlSoftwareService_st.PerformToolTiming
    End Get
  End Property

#End Region

#Region "InstrumentManager"

  ''' <summary>
  ''' This and the next two properties read the InstrumentManager singleton rather than the service,
  ''' so they do not depend on Initialize. The port number is converted to Short with CType.
  ''' </summary>
  Public Shared ReadOnly Property ComPort() As Short
    Get
      Return CType(InstrumentManagement.InstrumentManager.Instance.comPort, Short)
    End Get
  End Property

  Public Shared ReadOnly Property PathToSystem() As String
    Get
      Return InstrumentManagement.InstrumentManager.Instance.PathToSystem
    End Get
  End Property

  Public Shared ReadOnly Property PathToIFCOptions() As String
    Get
      Return InstrumentManagement.InstrumentManager.Instance.PathToIFCOptions
    End Get
  End Property
#End Region

#Region "ControlSoftware Service Entry Point"

  Public Shared ReadOnly Property ServiceModeLevel() As Integer
    Get
      Return _controlSoftwareService_st.ServiceModeLevel
    End Get
  End Property

  ''' <summary>
  ''' The setter writes through to the service, so the flag is shared with every other user of the
  ''' service.
  ''' </summary>
  Public Shared Property DisableConnectionLostMessage() As Boolean
    Get
      Return _controlSoftwareService_st.DisableConnectionLostMessage
    End Get
    Set(ByVal newValue As Boolean)
      _controlSoftwareService_st.DisableConnectionLostMessage = newValue
    End Set
  End Property

  Public Shared ReadOnly Property ProductName() As String
    Get
      Return _controlSoftwareService_st.ProductName
    End Get
  End Property

  Public Shared ReadOnly Property ProductVersion() As String
    Get
      Return _controlSoftwareService_st.ProductVersion
    End Get
  End Property

  ''' <summary>
  ''' Writable directory properties store their value in the service, not here, and reading one back
  ''' returns whatever the service holds.
  ''' </summary>
  Public Shared Property CurrentMethodDirectory() As String
    Get
      Return _controlSoftwareService_st.CurrentMethodDirectory
    End Get
    Set(ByVal value As String)
      _controlSoftwareService_st.CurrentMethodDirectory = value
    End Set
  End Property

  Public Shared ReadOnly Property IsGxpPackageInstalled() As Boolean
    Get
      Return _controlSoftwareService_st.IsGxpPackageInstalled
    End Get
  End Property

  Public Shared Property CurrentWizardTemplateDirectory() As String
    Get
      Return _controlSoftwareService_st.CurrentWizardTemplateDirectory
    End Get
    Set(ByVal value As String)
      _controlSoftwareService_st.CurrentWizardTemplateDirectory = value
    End Set
  End Property

  Public Shared ReadOnly Property MethodRootDirectory() As String
    Get
      Return _controlSoftwareService_st.MethodRootDirectory
    End Get
  End Property

  Public Shared ReadOnly Property WizardTemplateRootDirectory() As String
    Get
      Return _controlSoftwareService_st.WizardTemplateRootDirectory
    End Get
  End Property

  Public Shared Property ImportExportDirectory() As String
    Get
      Return _controlSoftwareService_st.ImportExportDirectory
    End Get
    Set(ByVal value As String)
      _controlSoftwareService_st.ImportExportDirectory = value
    End Set
  End Property

  Public Shared ReadOnly Property AutomaticImportRackPositionsEnabled() As Boolean
    Get
      Return _controlSoftwareService_st.AutomaticImportRackPositionsEnabled
    End Get
  End Property

  Public Shared ReadOnly Property ImportRackPositionsEnabled() As Boolean
    Get
      Return _controlSoftwareService_st.ImportRackPositionsEnabled
    End Get
  End Property

  Public Shared ReadOnly Property ImportRackPositionsProgram() As String
    Get
      Return _controlSoftwareService_st.ImportRackPositionsProgram
    End Get
  End Property

  Public Shared ReadOnly Property DebugOfflineWizardRun() As Boolean
    Get
      Return _controlSoftwareService_st.DebugOfflineWizardRun
    End Get
  End Property

  Public Shared ReadOnly Property DebugViewWizardMethods() As Boolean
    Get
      Return _controlSoftwareService_st.DebugViewWizardMethods
    End Get
  End Property

#End Region

#Region "Message Boxes"
  ''' <summary>Zero-based index of the default button of CustomMessageBox.</summary>
  Public Enum CustomMessageBoxDefaultButton
    ''' <summary>
    ''' Each value equals the zero-based button index expected by CustomMessageBox, so Button1
    ''' selects the first button and Button3 (value 2) selects the third.
    ''' </summary>
    Button1 = 0
    Button3 = 2
  End Enum

  ''' <summary>
  ''' Defaults to a single OK button with an exclamation icon. This overload passes an owner form,
  ''' the next one omits it; both return the service's DialogResult unchanged.
  ''' </summary>
  Public Shared Shadows Function MessageBox(ByVal parent As Form, _
                                            ByVal text As String, _
                                            Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                            Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
    Return _controlSoftwareService_st.MessageBox(parent, text, buttons, icon)
  End Function

  Public Shared Shadows Function MessageBox(ByVal text As String, _
                                            Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                            Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
    Return _controlSoftwareService_st.MessageBox(text, buttons, icon)
  End Function

  ''' <summary>
  ''' Buttons are described by one string and the result is an integer button index rather than a
  ''' DialogResult. The default, cancel and abort indexes (defaults -1, -1 and 0) are forwarded
  ''' unchanged, so their meaning is decided by the service.
  ''' </summary>
  Public Shared Function CustomMessageBox(ByVal parent As Form, _
                                          ByVal text As String, _
                                          ByVal buttons As String, _
                                          Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                                          Optional ByVal defalutButtonIndex As Integer = -1 _
                                          , Optional ByVal cancelButtonIndex As Integer = -1 _
                                          , Optional ByVal abortButtonIndex As Integer = 0 _
                                          ) As Integer
    Return _controlSoftwareService_st.CustomMessageBox(parent, text, buttons, icon, defalutButtonIndex, cancelButtonIndex, abortButtonIndex)
  End Function

  ''' <summary>
  ''' Same as the overload above plus a help topic, which is passed as the last argument of the
  ''' service call even though it is the fourth parameter here.
  ''' </summary>
  Public Shared Function CustomMessageBox(ByVal parent As Form, _
                                        ByVal text As String, _
                                        ByVal buttons As String, _
                                        ByVal helpTopic As String, _
                                        Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                                        Optional ByVal defalutButtonIndex As Integer = -1 _
                                        , Optional ByVal cancelButtonIndex As Integer = -1 _
                                        , Optional ByVal abortButtonIndex As Integer = 0 _
                                        ) As Integer
    Return _controlSoftwareService_st.CustomMessageBox(parent, text, buttons, icon, defalutButtonIndex, cancelButtonIndex, abortButtonIndex, helpTopic)
  End Function

  ''' <summary>
  ''' Variant without an owner form; the remaining arguments and defaults match the other overloads.
  ''' </summary>
  Public Shared Function CustomMessageBox(ByVal text As String, _
                                         ByVal buttons As String, _
                                         Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                                         Optional ByVal defalutButtonIndex As Integer = -1 _
                                         , Optional ByVal cancelButtonIndex As Integer = -1 _
                                         , Optional ByVal abortButtonIndex As Integer = 0 _
                                         ) As Integer
    Return _controlSoftwareService_st.CustomMessageBox(text, buttons, icon, defalutButtonIndex, cancelButtonIndex, abortButtonIndex)
  End Function

#End Region

#Region "Sample Information"
  Public Shared ReadOnly Property SampleInformationImportEnabled() As Boolean
    Get
      Return _controlSoftwareService_st.SampleInformationImportEnabled
    End Get
  End Property

  Public Shared ReadOnly Property AutomaticSampleInformationImportEnabled() As Boolean
    Get
      Return _controlSoftwareService_st.AutomaticSampleInformationImportEnabled
    End Get
  End Property
#End Region


  ''' <summary>
  ''' Only StateToFetch.InstrumentState is supported; any other request throws
  ''' CannotFetchUnknownState. The connection state of the InstrumentManager singleton is mapped one
  ''' to one, for example READY gives State.Ready and INIT_FAILED gives State.InitializationFailed.
  ''' A connection state with no case here throws UnknownInstrumentState instead of returning a
  ''' value.
  ''' </summary>
  Public Shared Function GetCurrentState(ByVal stateToGet As StateToFetch) As State

    Dim instrumentManager As InstrumentManagement.InstrumentManager = InstrumentManagement.InstrumentManager.Instance

    If stateToGet = StateToFetch.InstrumentState Then
      Select Case instrumentManager.InstrumentState.InstrumentConnectionState

        Case InstrumentManagement.ConnectionState.INIT
          Return Solrato.S200.Control.ApplicationManagement.State.Initialization

        Case InstrumentManagement.ConnectionState.INIT_FAILED
          Return Solrato.S200.Control.ApplicationManagement.State.InitializationFailed

        Case InstrumentManagement.ConnectionState.Offline
          Return Solrato.S200.Control.ApplicationManagement.State.Offline

        Case InstrumentManagement.ConnectionState.READY
          Return Solrato.S200.Control.ApplicationManagement.State.Ready

        Case InstrumentManagement.ConnectionState.UNDEF
          Return Solrato.S200.Control.ApplicationManagement.State.Undefined

        Case Else
          Throw New ApplicationManagementException(ApplicationManagementExceptionType.UnknownInstrumentState)

      End Select

    Else
      Throw New ApplicationManagementException(ApplicationManagementExceptionType.CannotFetchUnknownState)
    End If
  End Function

  ''' <summary>
  ''' Private so that EventsInstance is the only way to obtain an instance.
  ''' </summary>
  Private Sub New()
  End Sub

#Region "Method handling"
  Friend Shared Function DebugStartOrViewMethodWizardStep(ByVal methodText As String) As WizardReturnValue
    Return _controlSoftwareService_st.DebugStartOrViewMethodWizardStep(methodText)
  End Function

  ''' <summary>
  ''' All arguments go to the service unchanged; allowStartWithoutChip is False unless the caller
  ''' passes True.
  ''' </summary>
  Friend Shared Function StartMDLMethod(ByVal mdlMethodText As String, _
                                     ByVal internalRunTypeId As String, _
                                     ByVal runTypeNameThatWillBeDisplayed As String, _
                                     ByVal runSettings As RunSettings, _
                                     ByVal wizardService As WizardService, _
                                     Optional ByVal allowStartWithoutChip As Boolean = False _
                                     ) As Boolean
    Return _controlSoftwareService_st.StartMDLMethod(mdlMethodText, internalRunTypeId, runTypeNameThatWillBeDisplayed, runSettings, wizardService, allowStartWithoutChip)
  End Function

  Public Shared Sub EjectRack(ByVal parentForm As System.Windows.Forms.Form)
    _controlSoftwareService_st.EjectRack(parentForm)
  End Sub

  Public Shared Function IsAborting() As Boolean
    Return _controlSoftwareService_st.IsAborting()
  End Function

  Public Shared Function GetResultFile() As Data.ControlDataManagement.DataManager
    Return _controlSoftwareService_st.GetResultFile()
  End Function

  ''' <summary>
  ''' Writes wizard results into the current result file and saves it at once. Nothing happens when
  ''' the wizard has no results or no result file is open, and in that case the property bags keep
  ''' their Dirty flag.
  ''' </summary>
  Public Shared Sub SaveWizardResults(ByVal wizardService As WizardService)
    Dim dataManager As Data.ControlDataManagement.DataManager = _controlSoftwareService_st.GetResultFile

    If wizardService.IsResultsAvailable AndAlso Not dataManager Is Nothing Then
      dataManager.GetDataModifier.AddAppDataStream(Data.DataManagementBase.AppDataStreams.WizardResults, wizardService.ResultsPropertyBags.GetXMLData)
      ' Cleared only after the XML has been added as the WizardResults stream, because from then
      ' on the data manager holds the current content.
      wizardService.ResultsPropertyBags.Dirty = False
      dataManager.SaveResultFile()
    End If
  End Sub

  ''' <summary>
  ''' Same flow as SaveWizardResults but for the template property bags. The commit flag decides
  ''' whether the file is written now: with commit False the stream is only added in memory and
  ''' Dirty is still cleared, leaving the disk write to a later save of the result file.
  ''' </summary>
  Public Shared Sub SaveWizardTemplate(ByVal wizardService As WizardService, ByVal commit As Boolean)
    Dim dataManager As Data.ControlDataManagement.DataManager = _controlSoftwareService_st.GetResultFile
    If wizardService.IsTemplateAvailabe AndAlso Not dataManager Is Nothing Then
      dataManager.GetDataModifier.AddAppDataStream(Data.DataManagementBase.AppDataStreams.WizardTemplate, wizardService.PropertyBags.GetXMLData)
      wizardService.PropertyBags.Dirty = False
      If (commit) Then dataManager.SaveResultFile()
    End If
  End Sub

  Public Shared Function IsMethodLocationValid(ByVal element As String) As Boolean
    Return _controlSoftwareService_st.IsMethodLocationValid(element)
  End Function

  Public Shared Function IsWizardTemplateLocationValid(ByVal element As String) As Boolean
    Return _controlSoftwareService_st.IsWizardTemplateLocationValid(element)
  End Function

  ''' <summary>
  ''' Returns the service's Boolean for the given rack; this class adds no checks of its own.
  ''' </summary>
  Public Shared Function SetupRackBaseForRun(ByVal parentForm As System.Windows.Forms.Form, ByVal rackBase As InstrumentManagement.RackBase) As Boolean

    Return _controlSoftwareService_st.SetupRackBaseForRun(parentForm, rackBase)
  End Function

  ''' <summary>
  ''' Two overloads obtain a new run data manager, one from a parent form and one from a file name;
  ''' both return what the service creates.
  ''' </summary>
  Public Shared Function PrepareNewRunDataManager(ByVal parentForm As System.Windows.Forms.Form) As Data.ControlDataManagement.DataManager
    Return _controlSoftwareService_st.PrepareNewRunDataManager(parentForm)
  End Function

  Public Shared Function PrepareNewRunDataManager(ByVal fileName As String) As Data.ControlDataManagement.DataManager
    Return _controlSoftwareService_st.PrepareNewRunDataManager(fileName)
  End Function


#End Region


  ''' <summary>
  ''' Paired with RemoveWizardControlPanel; this class does not track which panel was added.
  ''' </summary>
  Public Shared Sub AddWizardControlPanel(ByVal controlPanel As System.Windows.Forms.UserControl)
    _controlSoftwareService_st.AddWizardControlPanel(controlPanel)
  End Sub


  Public Shared Sub RemoveWizardControlPanel()
    _controlSoftwareService_st.RemoveWizardControlPanel()
  End Sub

  ''' <summary>
  ''' Paired with RemoveTransferredMainMenuItems, which is called without arguments, so the service
  ''' has to remember which items it transferred.
  ''' </summary>
  Public Shared Sub TransferMenuItemsToMainMenu(ByVal sourceMenu As System.Windows.Forms.MenuStrip)
    _controlSoftwareService_st.TransferMenuItemsToMainMenu(sourceMenu)
  End Sub

  Public Shared Sub RemoveTransferredMainMenuItems()
    _controlSoftwareService_st.RemoveTransferredMainMenuItems()
  End Sub

  Public Shared Sub FinalSaveAfterRun()
    _controlSoftwareService_st.FinalSaveAfterRun()
  End Sub

  ''' <summary>
  ''' By default the printer dialog is shown and the report is not associated with the result
  ''' file. The overload below supplies section data through a delegate instead of a
  ''' WizardService.
  ''' </summary>
  Public Shared Overloads Sub PrintReport(ByVal report As Windows.Forms.ReportControl.ReportConfiguration _
                                          , ByVal wizardService As WizardService _
                                          , Optional ByVal associatedWithResultFile As Boolean = False _
                                          , Optional ByVal showPrinterDialog As Boolean = True _
                                          )
    _controlSoftwareService_st.PrintReport(report, wizardService, associatedWithResultFile, showPrinterDialog)
  End Sub

  Public Shared Overloads Sub PrintReport(ByVal report As Windows.Forms.ReportControl.ReportConfiguration _
                                         , ByVal definePrintSectionData As DefinePrintSectionDataDelgate _
                                         , Optional ByVal associatedWithResultFile As Boolean = False _
                                         , Optional ByVal showPrinterDialog As Boolean = True _
                                         )
    _controlSoftwareService_st.PrintReport(report, definePrintSectionData, associatedWithResultFile, showPrinterDialog)
  End Sub


  Public Shared Function ImportSamleInformation(ByVal file As String, ByVal parentForm As System.Windows.Forms.Form) As Boolean
    Return _controlSoftwareService_st.ImportSamleInformation(file, parentForm)
  End Function

  Public Shared Sub UpdateUserInterface()
    _controlSoftwareService_st.UpdateUserInterface()
  End Sub


  Public Shared Sub UpdateChipInInstrument(ByVal chip As Data.ControlDataManagement.ChipInformation)
    _controlSoftwareService_st.UpdateChipInInstrument(chip)
  End Sub


  Public Shared Function GetInstrumentChip() As Data.ControlDataManagement.ChipInformation
    Return _controlSoftwareService_st.GetInstrumentChip()
  End Function


  Public Shared Sub ShowStatusBarMessage(ByVal itemId As StatusBarItemId, ByVal message As String)
    _controlSoftwareService_st.ShowStatusBarMessage(itemId, message)
  End Sub


  Public Shared Sub HideStatusBarMessage(ByVal itemId As StatusBarItemId)
    _controlSoftwareService_st.HideStatusBarMessage(itemId)
  End Sub


  ''' <summary>
  ''' The default of -1 seconds is forwarded as is, and the service decides what it means.
  ''' </summary>
  Public Shared Sub StartStatusBarCountdown(ByVal message As String, Optional ByVal seconds As Integer = -1)
    _controlSoftwareService_st.StartStatusBarCountdown(message, seconds)
  End Sub


  Public Shared Sub StopStatusBarCountdown()
    _controlSoftwareService_st.StopStatusBarCountdown()
  End Sub


  ''' <summary>
  ''' The flow cell is emptied before undocking unless the caller passes False.
  ''' </summary>
  Public Shared Shadows Function EjectChip(ByVal parentForm As Form, Optional ByVal emptyFlowCellBeforeUndock As Boolean = True) As Boolean
    Return _controlSoftwareService_st.EjectChip(parentForm, emptyFlowCellBeforeUndock)
  End Function

  ''' <summary>
  ''' By default no specific chip is required and priming follows docking; both defaults are
  ''' forwarded unchanged.
  ''' </summary>
  Public Shared Shadows Function InsertChip(ByVal parentForm As Form, Optional ByVal requiredChipId As String = "", Optional ByVal primeAfterDock As Boolean = True) As Boolean
    Return _controlSoftwareService_st.InsertChip(parentForm, requiredChipId, primeAfterDock)
  End Function

#Region "Stop Run Event"
  ''' <summary>
  ''' An instance event, so handlers must be attached to EventsInstance; attaching to any other
  ''' instance would not receive FireStopRunEvent.
  ''' </summary>
  Public Event StopRun(ByVal sender As Object, ByVal e As StopRunEventArgs)

  ''' <summary>
  ''' Raises the StopRun event
  ''' </summary>
  ''' <returns>true if at least one subscriber handled the event</returns>
  Public Function FireStopRunEvent() As Boolean
    ' A new argument object is created for each call, so a Handled value from one raise never
    ' carries over to the next. With no subscribers, RaiseEvent does nothing and the function
    ' returns the initial Handled value of StopRunEventArgs.
    Dim e As New StopRunEventArgs
    RaiseEvent StopRun(Me, e)
    Return e.Handled
  End Function
#End Region

End Class 'ControlSoftware
