''' <summary>
''' Contract for reading command configuration: INI strings and integers, overfill amounts, volume,
''' time, dissociation and flow ranges, calculated volumes and defined parameters. Most range
''' lookups return a Boolean and pass the bounds back through ByRef min and max arguments. Overloads
''' differ only by adding an injection, volume or time index, or a ByRef error flag.
''' </summary>
Public Interface ICmdIfcReader
    Function GetCmdIniString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
    Function GetOverfill(ByVal cmd As String) As Integer
    Function GetOverfill(ByVal cmd As String, ByVal InjectionIndex As Integer) As Integer
    ''' <summary>
    ''' errorOccurred is ByRef, so an implementation can report a failure through it alongside the
    ''' returned overfill.
    ''' </summary>
    Function GetOverfill(ByVal cmd As String, ByRef errorOccurred As Boolean) As Integer
    Function GetOverfill(ByVal cmd As String, ByVal injectionIndex As Integer, ByRef errorOccurred As Boolean) As Integer
    ''' <summary>
    ''' When instrumentSpecific is omitted, the language supplies True.
    ''' </summary>
    Function GetSetting(ByVal section As String, ByVal key As String, Optional ByVal instrumentSpecific As Boolean = True) As String
    Function GetCmdIniIntValue(ByVal cmd As String, ByVal key As String) As Integer
    ''' <summary>
    ''' The Boolean result is separate from the bounds, which come back only through the ByRef min
    ''' and max arguments.
    ''' </summary>
    Function GetCmdIniIntRange(ByVal cmd As String, ByVal key As String, ByRef min As Integer, ByRef max As Integer) As Boolean
    Function GetCmdIniRealRange(ByVal cmd As String, ByVal key As String, ByRef min As Double, ByRef max As Double) As Boolean
    Function GetVolRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean
    Function GetVolRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer, ByVal volumeIndex As Integer) As Boolean
    Function GetDissTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean
    Function GetTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer, ByVal timeIndex As Integer) As Boolean
    Function GetTimeRange(ByVal cmd As String, ByRef min As Integer, ByRef max As Integer) As Boolean
    Function GetFlowRange(ByRef min As Integer, ByRef max As Integer) As Boolean
    ''' <summary>
    ''' variableList is passed as a single string rather than as a collection.
    ''' </summary>
    Function GetCalculatedVolume(ByVal commandName As String, ByVal volumeIndex As Integer, ByVal variableList As String) As Integer
    Function GetDefinedParameterId(ByVal commandName As String, ByVal definedParameterName As String, ByVal defaultValue As String) As String
    ''' <summary>
    ''' These Subs return nothing, so the bounds are available only through the ByRef min and max
    ''' arguments.
    ''' </summary>
    Sub GetDefinedParameterIntegerRange(ByVal commandName As String, ByVal definedParameterName As String, ByRef min As Integer, ByRef max As Integer)
    Sub GetDefinedParameterSingleRange(ByVal commandName As String, ByVal definedParameterName As String, ByRef min As Single, ByRef max As Single)
End Interface
