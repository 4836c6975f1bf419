' Event argument classes that each carry one value from the wizard steps and WizardContext to
' their listeners. The values are a step's validation result (with its explanation and the control
' to focus), an information row, a file name to save to, a status provider for data collection, an
' exception, and how the wizard closed. Each value is set only in the constructor and is read
' through a read-only property afterwards. Only WizCloseEventArgs is public.
Imports ProblemReportShared

''' <summary>
''' Event arguments of the wizard steps (WizStepBase) and of WizardContext.
''' </summary>
Friend Class WizStepValidationArgs
    Inherits EventArgs

    ''' <summary>
    ''' These fields are assigned only in the constructor, so an instance is a fixed record of one
    ''' validation outcome.
    ''' </summary>
    Private _stepIsValid As Boolean
    Private _stepNotValidExplanation As String
    Private _controlThatNeedsFocus As Control

    Friend Sub New(ByVal stepIsValid As Boolean, ByVal stepNotValidExplanation As String, ByVal controlThatNeedsFocus As Control)
        _stepIsValid = stepIsValid
        _stepNotValidExplanation = stepNotValidExplanation
        _controlThatNeedsFocus = controlThatNeedsFocus
    End Sub

    Friend ReadOnly Property StepIsValid() As Boolean
        Get
            Return _stepIsValid
        End Get
    End Property

    Friend ReadOnly Property StepNotValidExplanation() As String
        Get
            Return _stepNotValidExplanation
        End Get
    End Property

    Friend ReadOnly Property ControlThatNeedsFocus() As Control
        Get
            Return _controlThatNeedsFocus
        End Get
    End Property
End Class

''' <summary>
''' Carries the information row a step sends; the step's order number is the row's StepOrderNo.
''' </summary>
Friend Class WizStepInfoArgs
    Inherits EventArgs

    ''' <summary>
    ''' The row is passed on as given, not copied, so a listener that changes it changes the step's
    ''' row.
    ''' </summary>
    Private _stepInfo As ProblemReportDs.InformationTypeRow

    Friend Sub New(ByVal stepInfo As ProblemReportDs.InformationTypeRow, ByVal orderNoBaseOne As Integer)
        _stepInfo = stepInfo
    End Sub

    Friend ReadOnly Property StepInfo() As ProblemReportDs.InformationTypeRow
        Get
            Return _stepInfo
        End Get
    End Property
End Class

Friend Class WizSaveEventArgs
    Inherits EventArgs

    Private _fileName As String

    Friend Sub New(ByVal fileName As String)
        _fileName = fileName
    End Sub

    Friend ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property
End Class

Friend Class WizCollectDataEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The provider is handed through unchanged; the handler of the data collection event decides
    ''' how to use it.
    ''' </summary>
    Private _statusProvider As StatusProvider

    Friend Sub New(ByVal statusProvider As StatusProvider)
        _statusProvider = statusProvider
    End Sub

    Friend ReadOnly Property StatusProvider() As StatusProvider
        Get
            Return _statusProvider
        End Get
    End Property
End Class

Friend Class WizStepErrorEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The exception travels inside the event arguments, so the step reports the error to a
    ''' listener without throwing it.
    ''' </summary>
    Private _theException As Exception

    Friend Sub New(ByVal theException As Exception)
        _theException = theException
    End Sub

    Friend ReadOnly Property TheException() As Exception
        Get
            Return _theException
        End Get
    End Property
End Class

''' <summary>
''' Raised when the wizard ends. ProblemReportForm closes for every close type, except a cancel with
''' changed wizard information where the user answers No.
''' </summary>
Public Class WizCloseEventArgs
    Inherits EventArgs

    Private _closeEventType As WizCloseEventType

    Public Sub New(ByVal closeEventType As WizCloseEventType)
        _closeEventType = closeEventType
    End Sub

    ''' <summary>
    ''' ProblemReportForm compares this with WIZARD_CANCELLED to decide whether to ask before
    ''' closing.
    ''' </summary>
    Public ReadOnly Property CloseEventType() As WizCloseEventType
        Get
            Return _closeEventType
        End Get
    End Property
End Class
