' Contract a wizard implements for the host. It reports disallowed chips and its sampling-rate
' need, starts in a WizardMode with a definition and service, shows final or temporary results,
' supplies MDL code, defines print sections and their data, and receives appended lines, run-ready
' and abort calls.
Imports System
Imports System.Collections.Generic

Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.ExceptionManagement
Imports Solrato.Enumerations
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Math.ExpressionEvaluator

#Region "IWizard Interface"

Public Interface IWizard

#Region "Properties"

    ReadOnly Property DisallowedChips() As List(Of String)

#End Region

#Region "Abort Handling"

    Sub Abort()

#End Region

#Region "Printing Support Methods"

    Sub DefineTemplatePrintSections(ByVal report As ReportConfiguration)

    ''' <summary>
    ''' Results printing receives the WizardService, while template printing does not.
    ''' </summary>
    Sub DefineResultsPrintSections(ByVal report As ReportConfiguration, ByVal wizardService As WizardService)

    Sub DefinePrintSectionData(ByVal e As PrepareReportSectionEventArgs, ByVal wizardService As WizardService)

    ''' <summary>
    ''' Get the css-formatted template in HTML format.
    ''' This template can be used as master for the printing formats.
    ''' </summary>
    Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String

#End Region

#Region "Wizard Methods run in a thread"

    Sub StartWizard(ByVal wizardMode As WizardMode, ByVal definition As WizardDefinition, _
                    ByVal wizardService As WizardService)

#End Region

#Region "Wizard Methods run on the main thread"

    Sub ShowWizardResults(ByVal definition As WizardDefinition, _
                          ByVal wizardService As WizardService)

    ''' <summary>
    ''' lines is ByRef, so the implementation can replace the text the caller keeps.
    ''' </summary>
    Sub OnAppendLines(ByRef lines As String)

    Sub OnRunReady(ByVal err As Boolean)
#End Region

    Function GetMdlCode() As String

    Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService)

    ReadOnly Property RequiresHighDataSamplingRate() As Boolean

End Interface

#End Region
