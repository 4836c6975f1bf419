' Answers the ICmdIfcReader queries of the model with fixed numbers, so model tests get the same
' limits on any machine. MethodManagerTests hands an instance to the MethodManager singleton
' before each reset. Every range function returns True after filling its ByRef bounds, and the two
' Subs only fill the bounds. Range results never depend on the command, key or index passed in.
' The two string lookups that take a default hand it straight back.
Imports Solrato.MethodRun.Model

''' <summary>
''' Test stand-in for the instrument's command interface file: fixed ranges of an S200
''' (flow 1-100 ul/min, volumes 1-500 ul, times up to one hour, overfill 20 ul).
''' </summary>
Public Class InstrumentLimits
    Implements ICmdIfcReader

    ''' <summary>
    ''' Whatever the section or key, the caller's default comes back, so the caller's own fallback
    ''' is what counts.
    ''' </summary>
    Public Function GetCmdIniString(section As String, key As String, defaultValue As String) As String Implements ICmdIfcReader.GetCmdIniString
        Return defaultValue
    End Function
    ''' <summary>
    ''' All four GetOverfill overloads give 20 for any command and index and never assign
    ''' errorOccurred, which keeps the value the caller passed in.
    ''' </summary>
    Public Function GetOverfill(cmd As String) As Integer Implements ICmdIfcReader.GetOverfill
        Return 20
    End Function
    Public Function GetOverfill(cmd As String, index As Integer) As Integer Implements ICmdIfcReader.GetOverfill
        Return 20
    End Function
    Public Function GetOverfill(cmd As String, ByRef errorOccurred As Boolean) As Integer Implements ICmdIfcReader.GetOverfill
        Return 20
    End Function
    Public Function GetOverfill(cmd As String, index As Integer, ByRef errorOccurred As Boolean) As Integer Implements ICmdIfcReader.GetOverfill
        Return 20
    End Function
    Public Function GetSetting(section As String, key As String, Optional instrumentSpecific As Boolean = True) As String Implements ICmdIfcReader.GetSetting
        Return ""
    End Function
    ''' <summary>
    ''' 0 for every command and key.
    ''' </summary>
    Public Function GetCmdIniIntValue(cmd As String, key As String) As Integer Implements ICmdIfcReader.GetCmdIniIntValue
        Return 0
    End Function
    ''' <summary>
    ''' The integer and real generic ranges are both 0 to 100000 for every command and key, so no
    ''' per-command limit is modelled.
    ''' </summary>
    Public Function GetCmdIniIntRange(cmd As String, key As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements ICmdIfcReader.GetCmdIniIntRange
        min = 0 : max = 100000 : Return True
    End Function
    Public Function GetCmdIniRealRange(cmd As String, key As String, ByRef min As Double, ByRef max As Double) As Boolean Implements ICmdIfcReader.GetCmdIniRealRange
        min = 0 : max = 100000 : Return True
    End Function
    ''' <summary>
    ''' Both GetVolRange overloads give 1 to 500, whatever the index.
    ''' </summary>
    Public Function GetVolRange(cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements ICmdIfcReader.GetVolRange
        min = 1 : max = 500 : Return True
    End Function
    Public Function GetVolRange(cmd As String, ByRef min As Integer, ByRef max As Integer, index As Integer) As Boolean Implements ICmdIfcReader.GetVolRange
        min = 1 : max = 500 : Return True
    End Function
    ''' <summary>
    ''' The dissociation range starts at 0, while GetTimeRange starts at 1; both end at 3600
    ''' seconds.
    ''' </summary>
    Public Function GetDissTimeRange(cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements ICmdIfcReader.GetDissTimeRange
        min = 0 : max = 3600 : Return True
    End Function
    Public Function GetTimeRange(cmd As String, ByRef min As Integer, ByRef max As Integer, index As Integer) As Boolean Implements ICmdIfcReader.GetTimeRange
        min = 1 : max = 3600 : Return True
    End Function
    Public Function GetTimeRange(cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements ICmdIfcReader.GetTimeRange
        min = 1 : max = 3600 : Return True
    End Function
    ''' <summary>
    ''' Flow 1 to 100: the 500 set in VerificationFlagsAFlowRateOutOfRange lies above this maximum
    ''' and the 30 it sets afterwards lies inside it.
    ''' </summary>
    Public Function GetFlowRange(ByRef min As Integer, ByRef max As Integer) As Boolean Implements ICmdIfcReader.GetFlowRange
        min = 1 : max = 100 : Return True
    End Function
    ''' <summary>
    ''' 0 whatever the command, index or variable list.
    ''' </summary>
    Public Function GetCalculatedVolume(commandName As String, index As Integer, variableList As String) As Integer Implements ICmdIfcReader.GetCalculatedVolume
        Return 0
    End Function
    Public Function GetDefinedParameterId(commandName As String, name As String, defaultValue As String) As String Implements ICmdIfcReader.GetDefinedParameterId
        Return defaultValue
    End Function
    ''' <summary>
    ''' These Subs report no status, only the 0 to 100000 bounds.
    ''' </summary>
    Public Sub GetDefinedParameterIntegerRange(commandName As String, name As String, ByRef min As Integer, ByRef max As Integer) Implements ICmdIfcReader.GetDefinedParameterIntegerRange
        min = 0 : max = 100000
    End Sub
    Public Sub GetDefinedParameterSingleRange(commandName As String, name As String, ByRef min As Single, ByRef max As Single) Implements ICmdIfcReader.GetDefinedParameterSingleRange
        min = 0 : max = 100000
    End Sub
End Class
