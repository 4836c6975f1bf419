' Two plain data classes with public fields and no behaviour: a set of Boolean flags plus a nested
' SensorgramConfiguration, created with the object (as is its selectedRange collection) so it is
' not Nothing unless reassigned.
Option Strict On
Option Explicit On

Imports System.Collections.Specialized

Friend Class PrinterDialogConfiguration

    Public containsProperties As Boolean
    Public containsAuditTrail As Boolean
    Public containsMDLMethod As Boolean
    Public containsSensorgram As New SensorgramConfiguration
    Public containsWizardTemplate As Boolean
    Public containsMethod As Boolean
    Public containsWizardResults As Boolean

End Class 'PrinterDialogConfiguration

Friend Class SensorgramConfiguration
    Friend selection As SensorgramSelection
    Friend selectedRange As New StringCollection
    Friend includeEventLog As Boolean
    Friend numberOfAvailableCycles As Integer
End Class
