''' <summary>
''' Help topic ids. A unique id is associated with every contex id or
''' topic id defined i the chm file. This class is used to get hold of
''' the context id which is called from the software.
''' </summary>
Public Enum HelpTopics
    ''' <summary>
    ''' Ids follow declaration order from zero, so WaitingForTemperature is 17. Reordering or
    ''' inserting members changes the number each topic carries.
    ''' </summary>
    DegasserFailure
    ExitSoftware
    EjectRackTray
    InsertChip
    EjectChip
    Notebook
    Preferences
    Scale
    SensorgramTitle
    EditWizardTemplate
    RunWizardTemplate
    EditMethod
    RunMethod
    SensorgramMarkers
    SetTemperature
    Tools
    ServiceTools
    WaitingForTemperature
    AuditTrail
    AuditTrail_QuerySave
    EditReportPoint
    AddReportpoint
    DeleteReportPoint
    FileProperties
    ReportPointTableSettings
    ScheduleReminder
    StopRun
    Print
    ChipProperties
End Enum
