''' <summary>
''' The reply MethodAlertDialogBox gives the method server for an alert: a button of the alert
''' template was pressed, or the alert was aborted.
''' </summary>
Public Enum TemplateBoxType
    TemplateButton
    TemplateButtonAbort
End Enum
