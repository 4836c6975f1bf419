Imports Solrato.Windows.Forms.ReportControl

#Region "State Enumeration"

''' <summary>
''' Each state has a value of its own, so None and Offline can be separate Case branches.
''' </summary>
Public Enum State

#Region "Enumeration (and State/Number can be used in case statement)"

    ''' <summary>
    ''' -1 is the only negative value, distinct from Undefined at 0.
    ''' </summary>
    FailedToFetchState = -1
    Undefined = 0
    Idle = 1
    None = 2
    Offline = 3

#Region "Run Time State"

    Initialization = 7
    InitializationFailed = 8
    Ready = 9

#End Region

#End Region

End Enum

#End Region

#Region "StateToFetch Enumeration"

Public Enum StateToFetch

#Region "Enumeration"

    InstrumentState

#End Region

End Enum

#End Region

#Region "RunType Enumeration"

Public Enum RunType
    Unknown
    MDLMethod
    Method
    Wizard
    Tool
    Manual
End Enum

#End Region

#Region "Printing Delegates"

Public Delegate Sub DefinePrintSectionDataDelgate(ByVal e As PrepareReportSectionEventArgs)

#End Region
