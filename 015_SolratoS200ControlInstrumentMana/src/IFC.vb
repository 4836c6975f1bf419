' Describes the instrument's flow cell cartridge: its type, a recovery flag, and the description,
' flow cell count, spot count and dead volumes read from a CommandConfiguration. An instance is
' built from a type and recovery flag, then LoadIfcInformation fills the remaining fields and
' rebuilds the dead-volume table that GetIFCDeadVolume and IsDeadVolumeCompensationAvailable read.
' Name and PathToIFCOptions are derived from the current type and recovery flag, so SetIFCType and
' SetRecovery change them too.
Imports System.Globalization
Imports System.Text

''' <summary>
''' Describes the integrated flow cell cartridge of the instrument.
''' </summary>
Public Class IFC

    Private _ifcType As String
    Private _recovery As Boolean
    Private _multiDetection As Boolean
    Private _ifcDescription As String = ""
    Private _numberOfFlowCells As Integer = 1
    Private _numberOfSpots As Integer = 1
    Private _referenceCurveRetetionFormula As String = ""
    ''' <summary>
    ''' Maps a key of the form "left side-flow cell" to a Double volume; it is filled only by
    ''' LoadIFCDeadVolumes.
    ''' </summary>
    Private _deadVolumesHashtable As Hashtable = New Hashtable

    ''' <summary>
    ''' Setting keys looked up in the "IFC Config" section by LoadIfcInformation.
    ''' </summary>
    Private Const KEY_REF_CRV_RETETION As String = "RefCrvRetention"
    Private Const KEY_DESC As String = "Desc"
    Private Const KEY_NOFCS As String = "NoFcs"
    Private Const KEY_NOSPOTS As String = "NoSpots"

    Public Shared Function CreateDefaultIFC() As IFC
        Return New IFC(DefaultSettings.IFCType, DefaultSettings.Recovery)
    End Function

    Public ReadOnly Property Name() As String
        Get
            ' The prefix test ignores case, but Substring keeps the stored text, so "TYPE104"
            ' gives "IFC104"; any other type is returned unchanged.
            If _ifcType.ToUpper().StartsWith("TYPE") Then
                Return "IFC" & _ifcType.Substring(4)
            Else
                Return _ifcType
            End If
        End Get
    End Property

    Public ReadOnly Property IFCType() As String
        Get
            Return _ifcType
        End Get
    End Property

    Public ReadOnly Property Recovery() As Boolean
        Get
            Return _recovery
        End Get
    End Property

    Public ReadOnly Property MultiDetection() As Boolean
        Get
            Return _multiDetection
        End Get
    End Property

    Public ReadOnly Property IFCDescription() As String
        Get
            Return _ifcDescription
        End Get
    End Property

    Public ReadOnly Property NumberOfFlowCells() As Integer
        Get
            Return _numberOfFlowCells
        End Get
    End Property

    Public ReadOnly Property NumberOfSpotsPerFlowCell() As Integer
        Get
            Return _numberOfSpots
        End Get
    End Property

    Friend ReadOnly Property PathToIFCOptions() As String
        Get
            ' Builds PathToOptions, then Name, then "Rec" if recovery is set, then the directory separator. No
            ' separator is added after PathToOptions. For example, "C:\Opt\" with TYPE104 and
            ' recovery gives "C:\Opt\IFC104Rec\".
            Dim path As StringBuilder = New StringBuilder(256)
            path.Append(InstrumentManager.Instance.PathToOptions)
            path.Append(Name)
            If _recovery Then
                path.Append("Rec")
            End If
            path.Append(System.IO.Path.DirectorySeparatorChar)
            Return path.ToString()
        End Get
    End Property

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal ifcType As String, ByVal recovery As Boolean)
        _ifcType = ifcType
        _recovery = recovery
    End Sub

    Private Sub LoadIFCDeadVolumes(ByVal configuration As CommandConfiguration)
        ' Clearing first means a reload replaces earlier entries rather than adding to them.
        _deadVolumesHashtable.Clear()
        Dim section As String = configuration.GetSection("IFC Dead Volumes")
        If section IsNot Nothing Then
            Dim index As Integer
            Dim volume As Double
            ' Starts as Nothing so the general catch below can report a line even if splitting
            ' fails before the loop runs.
            Dim line As String = Nothing
            Dim key As String
            Dim parts As String()
            Dim flowcells As String()
            Dim volumes As String()
            Dim lines As String() = section.Split(New Char() {ControlChars.Lf})
            Try
                For Each line In lines
                    ' Only the first "=" splits; lines without one, such as blank lines, are
                    ' skipped.
                    parts = line.Split("=".ToCharArray(), 2)
                    If parts.Length = 2 Then
                        flowcells = parts(0).Split(",".ToCharArray())
                        volumes = parts(1).Split(";".ToCharArray())
                        ' Each flow cell needs exactly one volume: "1,2=0.5" fails here, while
                        ' "1,2=0.5;0.7" passes.
                        If flowcells.Length <> volumes.Length Then
                            Throw New CommandConfigurationException(CommandConfigurationExceptionType.IFCDeadVolumesSectionFlowcellVolumeMismatch, New String() {line})
                        End If
                        For index = 0 To volumes.Length - 1
                            ' The key uses the whole trimmed left side, so "1,2=0.5;0.7" stores
                            ' "1,2-1" as 0.5 and "1,2-2" as 0.7.
                            key = parts(0).Trim() & "-" & flowcells(index).Trim()
                            ' This only checks that the flow cell is an integer; the parsed value
                            ' is overwritten by the volume parse next.
                            If Not Double.TryParse(flowcells(index), NumberStyles.Integer, NumberFormatInfo.InvariantInfo, volume) Then
                                Throw New CommandConfigurationException(CommandConfigurationExceptionType.IFCDeadVolumesSectionParsingError, New String() {line, "invalid flowcell number(" & index.ToString() & "):" & flowcells(index)})
                            End If
                            If Not Double.TryParse(volumes(index), NumberStyles.Float, NumberFormatInfo.InvariantInfo, volume) Then
                                Throw New CommandConfigurationException(CommandConfigurationExceptionType.IFCDeadVolumesSectionParsingError, New String() {line, "invalid volume(" & index.ToString() & "):" & volumes(index)})
                            End If
                            ' A repeated key stops the load with an error instead of overwriting
                            ' the earlier volume.
                            If _deadVolumesHashtable.ContainsKey(key) Then
                                Throw New CommandConfigurationException(CommandConfigurationExceptionType.IFCDeadVolumesSectionDoublicatedEntry, New String() {line, key})
                            End If
                            _deadVolumesHashtable.Add(key, volume)
                        Next
                    End If
                Next
            Catch ex As CommandConfigurationException
                ' Configuration errors raised above are wrapped again, while any other exception
                ' is reported as a parsing error that carries the last line read.
                Throw New CommandConfigurationException(ex)
            Catch ex As Exception
                Throw New CommandConfigurationException(CommandConfigurationExceptionType.IFCDeadVolumesSectionParsingError, New String() {line}, ex)
            End Try
        End If
    End Sub

    Public Function GetIFCDeadVolume(ByVal activeFlowPath As String, ByVal flowcell As String) As Double
        Dim key As String = activeFlowPath.Trim() & "-" & flowcell.Trim()
        ' A missing key returns 0.0, the same as a configured zero;
        ' IsDeadVolumeCompensationAvailable tells whether any entries were loaded at all.
        If Not _deadVolumesHashtable.ContainsKey(key) Then
            Return 0.0
        Else
            Return CDbl(_deadVolumesHashtable(key))
        End If
    End Function

    Public Function IsDeadVolumeCompensationAvailable() As Boolean
        Return _deadVolumesHashtable.Count > 0
    End Function

    Friend Sub LoadIfcInformation(ByVal configuration As CommandConfiguration)
        Try
            _ifcDescription = configuration.GetSetting("IFC Config", KEY_DESC, False)
            _referenceCurveRetetionFormula = configuration.GetSetting("IFC Config", KEY_REF_CRV_RETETION, False)
            ' CInt throws on non-numeric text, and the catch below turns that into
            ' FailedToLoadIFCInformation. Fields already assigned keep their new values.
            _numberOfFlowCells = CInt(configuration.GetSetting("IFC Config", KEY_NOFCS, False))
            _numberOfSpots = CInt(configuration.GetSetting("IFC Config", KEY_NOSPOTS, False))
            ' Dead volumes are loaded last, so a failure in the earlier settings leaves the
            ' previous table in place.
            LoadIFCDeadVolumes(configuration)
        Catch ex As Exception
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToLoadIFCInformation, ex)
        End Try
    End Sub

    Friend Sub SetRecovery(ByVal recovery As Boolean)
        _recovery = recovery
    End Sub

    Friend Sub SetIFCType(ByVal type As String)
        ' The type is stored in upper case, and multi-detection is switched on only for "TYPE104",
        ' compared without regard to case.
        _ifcType = type.ToUpper()
        _multiDetection = False
        If type.ToUpper().Equals("TYPE104") Then
            _multiDetection = True
        End If
    End Sub

End Class
