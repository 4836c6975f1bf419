' Holds one experiment's name, start time, stored run time and flags.
Option Strict Off
Option Explicit On

Friend Class ExperimentItem
    Public szName As String = ""
    Public startTime As Date
    Public lTime As Integer
    Public bInclude As Boolean
    Public bFinished As Boolean
End Class
