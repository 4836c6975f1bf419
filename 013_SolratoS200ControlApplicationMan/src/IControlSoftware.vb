' Declares the host-application surface that wizard and run code call into: the main form, product
' data, method and template directories, import switches, message boxes and exception reporting,
' run start, rack, chip and status-bar handling, and report printing. It fixes only signatures,
' and implementations supply the behaviour. Several members come in pairs where one undoes the
' other, such as showing and hiding a status-bar message or starting and stopping a countdown.
' Several overloads differ only in whether a parent form is passed.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO

Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Utilities
Imports Solrato.S200.SharedModules

#Region "IControlSoftware Interface"

Public Interface IControlSoftware

#Region "Properties"

    ReadOnly Property MainForm() As Form

    ReadOnly Property PerformToolTiming() As Boolean

    ReadOnly Property ResultFileName() As String

    ReadOnly Property ServiceModeLevel() As Integer

#Region "Disable connection lost Message"

    Property DisableConnectionLostMessage() As Boolean

#End Region

#Region "Product Name/Version"
    ReadOnly Property ProductName() As String
    ReadOnly Property ProductVersion() As String
#End Region

#Region "Method/WizardTemplate Directories"

    ''' <summary>
    ''' The current directories can be set, but the root directories are read-only.
    ''' </summary>
    Property CurrentMethodDirectory() As String

    Property CurrentWizardTemplateDirectory() As String

    ReadOnly Property MethodRootDirectory() As String

    ReadOnly Property WizardTemplateRootDirectory() As String

#End Region

    Property ImportExportDirectory() As String


    ReadOnly Property DebugOfflineWizardRun() As Boolean

    ReadOnly Property DebugViewWizardMethods() As Boolean

    ReadOnly Property SampleInformationImportEnabled() As Boolean


    ReadOnly Property AutomaticSampleInformationImportEnabled() As Boolean


    ReadOnly Property AutomaticImportRackPositionsEnabled() As Boolean
    ReadOnly Property ImportRackPositionsEnabled() As Boolean

    ReadOnly Property ImportRackPositionsProgram() As String

#End Region

    ReadOnly Property IsGxpPackageInstalled() As Boolean

#Region "Message Boxes"

    Sub ShowExceptionMessage(ByVal ex As Exception)

    Sub ShowExceptionMessage(ByVal owner As Form, ByVal ex As Exception)

    Sub LogException(ByVal ex As Exception)

    Function MessageBox(ByVal parent As Form, ByVal text As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal icon As System.Windows.Forms.MessageBoxIcon) As DialogResult

    Function MessageBox(ByVal text As String, ByVal buttons As System.Windows.Forms.MessageBoxButtons, ByVal icon As System.Windows.Forms.MessageBoxIcon) As DialogResult

    ''' <summary>
    ''' Buttons are passed as one string rather than a MessageBoxButtons value, and the result is an
    ''' Integer instead of a DialogResult. The default, cancel and abort buttons are given by index.
    ''' </summary>
    Function CustomMessageBox(ByVal parent As Form, ByVal text As String, _
        ByVal buttons As String, ByVal icon As MessageBoxIcon, ByVal defalutButtonIndex As Integer, _
        ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer) As Integer

    ''' <summary>
    ''' Same as the overload above, with an added help topic string.
    ''' </summary>
    Function CustomMessageBox(ByVal parent As Form, ByVal text As String, _
        ByVal buttons As String, ByVal icon As MessageBoxIcon, ByVal defalutButtonIndex As Integer, _
        ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer, ByVal helpTopic As String) As Integer

    Function CustomMessageBox(ByVal text As String, _
        ByVal buttons As String, ByVal icon As MessageBoxIcon, ByVal defalutButtonIndex As Integer, _
        ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer) As Integer

#End Region

#Region "Methds used during a wizard run"

    ''' <summary>
    ''' StateToFetch has the single member InstrumentState. The State result can also be
    ''' FailedToFetchState (-1) or Undefined (0), not only a run-time state.
    ''' </summary>
    Function GetCurrentState(ByVal stateToFetch As StateToFetch) As State

    Function DebugStartOrViewMethodWizardStep(ByVal methodText As String) As WizardReturnValue

    ''' <summary>
    ''' Two overloads build a DataManager for a new run, one from a parent form and one from a file
    ''' name.
    ''' </summary>
    Function PrepareNewRunDataManager(ByVal parentForm As Form) As DataManager

    Function PrepareNewRunDataManager(ByVal fileName As String) As DataManager

    ''' <summary>
    ''' The run type is given twice, as an internal id and as the name to display.
    ''' allowStartWithoutChip is False when omitted.
    ''' </summary>
    Function StartMDLMethod(ByVal mdlMethodText As String, ByVal internalRunTypeId As String, _
                                    ByVal runTypeNameThatWillBeDisplayed As String, _
                                    ByVal runSettings As RunSettings, _
                                    ByVal wizardService As WizardService, Optional ByVal allowStartWithoutChip As Boolean = False) As Boolean

    Sub EjectRack(ByVal parentForm As Form)

    Function IsAborting() As Boolean

    Function GetResultFile() As DataManager

    Function SetupRackBaseForRun(ByVal parentForm As Form, ByVal rackBase As RackBase) As Boolean

    Function IsMethodLocationValid(ByVal element As String) As Boolean

    Function IsWizardTemplateLocationValid(ByVal element As String) As Boolean

    ''' <summary>
    ''' RemoveWizardControlPanel and RemoveTransferredMainMenuItems take no argument, so an
    ''' implementation has to remember what the matching add or transfer call installed.
    ''' </summary>
    Sub AddWizardControlPanel(ByVal controlPanel As UserControl)

    Sub RemoveWizardControlPanel()

    Sub TransferMenuItemsToMainMenu(ByVal sourceMenu As MenuStrip)

    Sub RemoveTransferredMainMenuItems()

    Sub FinalSaveAfterRun()

    ''' <summary>
    ''' The second overload takes a DefinePrintSectionDataDelgate instead of a WizardService. That
    ''' delegate's signature matches IWizard.DefinePrintSectionData without the WizardService
    ''' parameter.
    ''' </summary>
    Sub PrintReport(ByVal report As ReportConfiguration, ByVal wizardService As WizardService, _
          ByVal associatedWithResultFile As Boolean, ByVal showPrinterDialog As Boolean)

    Sub PrintReport(ByVal report As ReportConfiguration, _
                    ByVal definePrintSectionData As DefinePrintSectionDataDelgate, _
                    ByVal associatedWithResultFile As Boolean, ByVal showPrinterDialog As Boolean)

    Function ImportSamleInformation(ByVal file As String, ByVal parentForm As Form) As Boolean

#End Region

#Region "UI Handling Methods"

    Sub UpdateUserInterface()

    Sub UpdateChipInInstrument(ByVal newChip As ChipInformation)

    Function GetInstrumentChip() As ChipInformation

#End Region

#Region "ShowStatusBarMessage"

    Sub ShowStatusBarMessage(ByVal itemId As StatusBarItemId, ByVal message As String)

    Sub HideStatusBarMessage(ByVal itemId As StatusBarItemId)

    ''' <summary>
    ''' seconds defaults to -1 when omitted.
    ''' </summary>
    Sub StartStatusBarCountdown(ByVal message As String, _
                Optional ByVal seconds As Integer = -1)

    Sub StopStatusBarCountdown()

#End Region

#Region "Chip related"

    ''' <summary>
    ''' Both chip calls take a parent form and return a Boolean. InsertChip can also name a required
    ''' chip id and ask for priming after docking.
    ''' </summary>
    Function EjectChip(ByVal parentForm As Form, ByVal emptyFlowCellBeforeUndock As Boolean) As Boolean

    Function InsertChip(ByVal parentForm As Form,
                        ByVal requiredChipId As String, ByVal primeAfterDock As Boolean) As Boolean

#End Region

End Interface

#End Region
