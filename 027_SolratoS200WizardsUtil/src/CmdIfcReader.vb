' Implements ICmdIfcReader by forwarding each call to the command configuration held by the
' InstrumentManager singleton, so results reflect that configuration at call time and the class
' keeps no state of its own. Range lookups pass their ByRef min and max straight through, letting
' the configuration write into the caller's variables. Overloads that take an index ask for one of
' several times, volumes or injections of a command; the plain ones leave it out.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.MethodRun.Model
Imports Solrato.Framework

Public Class CmdIfcReader
    Implements ICmdIfcReader
    Public Sub New(ByVal wizardService As WizardService)

    End Sub

    ''' <summary>
    ''' Returns the configuration's integer for the command and key unchanged; unlike
    ''' GetCmdIniString, no fallback value is applied here.
    ''' </summary>
    Public Function GetCmdIniIntValue(ByVal commandName As String, ByVal key As String) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetCmdIniIntValue
        Return InstrumentManager.Instance.CommandConfiguration.GetIntegerValue(commandName, key)
    End Function

    Public Function GetCmdIniIntRange(ByVal commandName As String, ByVal key As String, _
     ByRef min As Integer, ByRef max As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetCmdIniIntRange
        InstrumentManager.Instance.CommandConfiguration.GetIntegerRange(commandName, key, min, max)
    End Function

    Public Function GetCmdIniRealRange(ByVal cmd As String, ByVal key As String, _
     ByRef min As Double, ByRef max As Double) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetCmdIniRealRange
    End Function

    ''' <summary>
    ''' The True argument asks for the instrument-specific setting. Only Nothing or an empty string
    ''' is replaced: a stored "0" comes back as "0", while an empty value with defaultValue "10"
    ''' returns "10".
    ''' </summary>
    Public Function GetCmdIniString(ByVal section As String, ByVal key As String, _
     ByVal defaultValue As String) As String Implements Solrato.MethodRun.Model.ICmdIfcReader.GetCmdIniString
        Dim value As String = InstrumentManager.Instance.CommandConfiguration.GetSetting(section, key, True)
        If String.IsNullOrEmpty(value) Then Return defaultValue
        Return value
    End Function

    Public Function GetDissTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetDissTimeRange
        InstrumentManager.Instance.CommandConfiguration.GetDissasociationTimeRange(commandName, min, max)
    End Function
    ''' <summary>
    ''' Takes no command name, so a single flow range is read for all commands.
    ''' </summary>
    Public Function GetFlowRange(ByRef min As Integer, ByRef max As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetFlowRange
        InstrumentManager.Instance.CommandConfiguration.GetFlowRange(min, max)
    End Function

    Public Function GetOverfill(ByVal commandName As String) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetOverfill
        Return InstrumentManager.Instance.CommandConfiguration.GetOverfill(commandName)
    End Function
    Public Function GetOverfill(ByVal cmd As String, ByRef errorOccurred As Boolean) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetOverfill
    End Function

    ''' <summary>
    ''' Same overfill lookup narrowed to one injection of the command; the index is forwarded
    ''' without any bounds check in this method.
    ''' </summary>
    Public Function GetOverfill(ByVal commandName As String, ByVal InjectionIndex As Integer) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetOverfill
        Return InstrumentManager.Instance.CommandConfiguration.GetOverfill(commandName, InjectionIndex)
    End Function
    Public Function GetOverfill(ByVal cmd As String, ByVal injectionIndex As Integer, ByRef errorOccurred As Boolean) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetOverfill
    End Function

    Public Function GetTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetTimeRange
        InstrumentManager.Instance.CommandConfiguration.GetTimeRange(commandName, min, max)
    End Function

    ''' <summary>
    ''' timeIndex selects one of several time parameters of the command and is forwarded as the last
    ''' argument.
    ''' </summary>
    Public Function GetTimeRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer, ByVal timeIndex As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetTimeRange
        InstrumentManager.Instance.CommandConfiguration.GetTimeRange(commandName, min, max, timeIndex)
    End Function
    Public Function GetVolRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetVolRange
        InstrumentManager.Instance.CommandConfiguration.GetVolumeRange(commandName, min, max)
    End Function
    ''' <summary>
    ''' volumeIndex selects one of several volume parameters of the command, as timeIndex does for
    ''' times.
    ''' </summary>
    Public Function GetVolRange(ByVal commandName As String, ByRef min As Integer, ByRef max As Integer, ByVal volumeIndex As Integer) As Boolean Implements Solrato.MethodRun.Model.ICmdIfcReader.GetVolRange
        InstrumentManager.Instance.CommandConfiguration.GetVolumeRange(commandName, min, max, volumeIndex)
    End Function
    ''' <summary>
    ''' variableList is handed on as one string; this method does not split or evaluate it before
    ''' asking for the volume.
    ''' </summary>
    Public Function GetCalculatedVolume(ByVal commandName As String, ByVal volumeIndex As Integer, ByVal variableList As String) As Integer Implements Solrato.MethodRun.Model.ICmdIfcReader.GetCalculatedVolume
        Return InstrumentManager.Instance.CommandConfiguration.GetCalculatedVolume(commandName, volumeIndex, variableList)
    End Function

    ''' <summary>
    ''' defaultValue is passed on rather than applied here, so the fallback rule is the
    ''' configuration's, unlike GetCmdIniString, which substitutes its default itself.
    ''' </summary>
    Public Function GetDefinedParameterId(ByVal commandName As String, ByVal definedParameterName As String, ByVal defaultValue As String) As String Implements Solrato.MethodRun.Model.ICmdIfcReader.GetDefinedParameterId
        Return InstrumentManager.Instance.CommandConfiguration.GetDefinedParameterId(commandName, definedParameterName, defaultValue)
    End Function

    ''' <summary>
    ''' Being a Sub, it delivers the range only through the ByRef min and max.
    ''' </summary>
    Public Sub GetDefinedParameterIntegerRange(ByVal commandName As String, _
            ByVal definedParameterName As String, ByRef min As Integer, ByRef max As Integer) Implements Solrato.MethodRun.Model.ICmdIfcReader.GetDefinedParameterIntegerRange

        InstrumentManager.Instance.CommandConfiguration.GetDefinedParameterIntegerRange(commandName, _
                                                                                        definedParameterName, min, max)

    End Sub

    ''' <summary>
    ''' Single counterpart of the integer range lookup above, for defined parameters whose limits
    ''' may be fractional.
    ''' </summary>
    Public Sub GetDefinedParameterSingleRange(ByVal commandName As String, _
        ByVal definedParameterName As String, ByRef min As Single, ByRef max As Single) Implements Solrato.MethodRun.Model.ICmdIfcReader.GetDefinedParameterSingleRange

        InstrumentManager.Instance.CommandConfiguration.GetDefinedParameterSingleRange(commandName, _
                                                                                       definedParameterName, min, max)

    End Sub

    ''' <summary>
    ''' instrumentSpecific defaults to True, matching the fixed argument in GetCmdIniString, but the
    ''' value is returned as is, with no default substituted for an empty result.
    ''' </summary>
    Public Function GetSetting(ByVal section As String, ByVal key As String, Optional ByVal instrumentSpecific As Boolean = True) As [String] Implements Solrato.MethodRun.Model.ICmdIfcReader.GetSetting
        Return InstrumentManager.Instance.CommandConfiguration.GetSetting(section, key, instrumentSpecific)
    End Function

End Class
