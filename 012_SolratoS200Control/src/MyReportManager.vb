' Extends ReportManager with printing context that is kept between calls, plus a timestamp of the
' latest print request. Each of the four print entry points stores Now in _currentPrintDateAndTime
' before calling the matching base method. The time is therefore already set when the base
' printing begins, and it can be read through CurrentPrintDateAndTime both during the run and
' afterwards. The wizard service, section-data delegate, result file and printer dialog
' configuration are plain read/write slots that callers fill, and this class itself does not read
' them.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms.ReportControl

Friend Class MyReportManager
    Inherits ReportManager
    Public Sub New(ByVal reportDefinitionsPath As String)
        ' The definitions path is passed on together with a fixed False second argument.
        MyBase.New(reportDefinitionsPath, False)
    End Sub

    ''' <summary>
    ''' Set only by the print methods below; it holds the default Date until the first print.
    ''' </summary>
    Private _currentPrintDateAndTime As Date
    Private _currentWizardService As WizardService
    ''' <summary>
    ''' Stores whatever delegate the caller assigns, and is Nothing until set.
    ''' </summary>
    Private _currentDefinePrintSectionDataDelegate As DefinePrintSectionDataDelgate
    Private _currentResultFile As Data.ControlDataManagement.DataManager
    Private _printerDialogConfiguration As PrinterDialogConfiguration

    Public ReadOnly Property CurrentPrintDateAndTime() As Date
        Get
            Return _currentPrintDateAndTime
        End Get
    End Property
    Public Property CurrentWizardService() As WizardService
        Get
            Return _currentWizardService
        End Get
        Set(ByVal Value As WizardService)
            _currentWizardService = Value
        End Set
    End Property

    Public Property CurrentDefinePrintSectionDataDelegate() As DefinePrintSectionDataDelgate
        Get
            Return _currentDefinePrintSectionDataDelegate
        End Get
        Set(ByVal Value As DefinePrintSectionDataDelgate)
            _currentDefinePrintSectionDataDelegate = Value
        End Set
    End Property

    Public Property CurrentResultFile() As Data.ControlDataManagement.DataManager
        Get
            Return _currentResultFile
        End Get
        Set(ByVal Value As Data.ControlDataManagement.DataManager)
            _currentResultFile = Value
        End Set
    End Property

    Public Property PrinterDialogConfiguration() As PrinterDialogConfiguration
        Get
            Return _printerDialogConfiguration
        End Get
        Set(ByVal Value As PrinterDialogConfiguration)
            _printerDialogConfiguration = Value
        End Set
    End Property

    Public Overloads Sub PrintReport(ByVal parent As Form, ByVal printerName As String, ByVal reportConfiguration As ReportConfiguration)
        _currentPrintDateAndTime = Now
        ' Stamping before the base call makes this request's time, not the previous one's, the
        ' value available while the base method runs.
        MyBase.PrintReport(parent, printerName, reportConfiguration)
    End Sub

    Public Overloads Function PrintReportToPreviewFile(ByVal parent As Form, ByVal printerName As String, ByVal report As ReportConfiguration) As Windows.Forms.ReportControl.PreviewFile
        _currentPrintDateAndTime = Now
        ' Preview output is stamped the same way, and the base PreviewFile is returned unchanged.
        Return MyBase.PrintReportToPreviewFile(parent, printerName, report)
    End Function

    Public Overloads Sub PrintReportWithPrinterDialog(ByVal parent As Form, ByVal report As ReportConfiguration)
        _currentPrintDateAndTime = Now
        ' The stamp is taken before the printer dialog opens, so it records when the request was
        ' made, not when the user confirms.
        MyBase.PrintReportWithPrinterDialog(parent, report)
    End Sub

    Public Overloads Function PrintReportToPreviewFileWithPrinterDialog(ByVal parent As Form, ByVal report As ReportConfiguration) As PreviewFile
        _currentPrintDateAndTime = Now
        Return MyBase.PrintReportToPreviewFileWithPrinterDialog(parent, report)
    End Function

   
End Class
