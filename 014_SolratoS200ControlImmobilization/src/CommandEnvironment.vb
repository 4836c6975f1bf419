Imports System.Collections
Imports System.Text.RegularExpressions

''' <summary>
''' Context over the command stream, holds information about current state
''' </summary>
''' <remarks> Things like current report point name, current flow, position id:s etc</remarks>
Friend Class CommandEnvironment
    ''' <summary>
    ''' A fresh environment reports "Baseline -b" until another report point name is set.
    ''' </summary>
    Private _reportPointName As String = "Baseline"
    Private _baseline As Boolean = True
    Private _positionId As Integer = 0
    Private _uniquePositionId As Integer = 0
    Private _regionName As String = "uninitialized"
    Private _initialFlow As Integer = -1
    Private _lastFlow As Integer = FlowSupport.DEFAULT_FLOW
    Private _lastInjectVolume As Integer = 50
    ' Hashtable of content -> position id:s, used when creating confs in the method
    Private _positionMap As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
    ' Hashtable of report point names already used, used when producing new report point names
    Private _usedReportPointNames As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

    ''' <summary>
    ''' Reports 10 until a positive flow has been set through LastFlow.
    ''' </summary>
    Public ReadOnly Property InitialFlow() As Integer
        Get
            If _initialFlow <= 0 Then
                Return FlowSupport.DEFAULT_FLOW
            Else
                Return _initialFlow
            End If
        End Get
    End Property

    Public Property LastFlow() As Integer
        Get
            Return _lastFlow
        End Get
        Set(ByVal Value As Integer)
            ' Only the first positive flow becomes the initial flow, and zero or negative
            ' values leave it open. For example, setting 0 and then 30 gives InitialFlow 30,
            ' while setting 30 and then 50 keeps 30.
            If _initialFlow <= 0 Then
                _initialFlow = Value
            End If
            _lastFlow = Value
        End Set
    End Property

    Public Property LastInjectionVolume() As Integer
        Get
            Return _lastInjectVolume
        End Get
        Set(ByVal Value As Integer)
            _lastInjectVolume = Value
        End Set
    End Property

    Public Property RegionName() As String
        Get
            Return _regionName
        End Get
        Set(ByVal Value As String)
            _regionName = Value
        End Set
    End Property

    Public Sub New()
        ' Reserving these names makes a suggested "Ligand" come back as "Ligand_2", so the
        ' fixed report points never get duplicate names.
        _usedReportPointNames.Add("Baseline", "Baseline")
        _usedReportPointNames.Add("Ligand", "Ligand")
        _usedReportPointNames.Add("Immobilized", "Immobilized")
    End Sub

    ''' <summary>
    ''' Sets a new report point name for the next report point
    ''' </summary>
    Public Sub SetNextReportPointName(ByVal suggestedName As String, ByVal baseline As Boolean)
        _reportPointName = MangleReportPointName(suggestedName)
        _baseline = baseline
    End Sub

    Public Sub SetLigandRPoint()
        _reportPointName = "Ligand"
        _baseline = False
    End Sub

    Public Function IsLigandRPointPending() As Boolean
        ' True only after SetLigandRPoint until the next SetNextReportPointName, because
        ' mangled names can never equal the reserved "Ligand".
        Return _reportPointName = "Ligand"
    End Function

    ''' <summary>
    ''' Get the report point name currently used
    ''' </summary>
    Public Function GetReportPointName() As String
        Dim s As String = _reportPointName
        If _baseline Then
            Return s & " -b"
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' Get a positionid for given content
    ''' </summary>
    ''' <param name="content">Content to get a position id for, or null to get a unique id that is not shared with any other content</param>
    Public Function GetPositionId(ByVal content As String) As String
        ' Nothing gets a private key, so it never shares a position. Ids count up across
        ' shared and unique requests: "EDC" gives "_pos1", Nothing gives "_pos2", and " edc "
        ' gives "_pos1" again, since content is trimmed and compared ignoring case.
        If content Is Nothing Then
            Me._uniquePositionId += 1
            content = "!" & Me._uniquePositionId.ToString()
        End If

        If _positionMap.ContainsKey(content.Trim()) Then
            Return CStr(_positionMap(content.Trim()))
        Else
            _positionId += 1
            Dim newId As String = "_pos" & _positionId.ToString()
            _positionMap.Add(content.Trim(), newId)
            Return newId
        End If
    End Function

    ''' <summary>
    ''' Example: "Ligand 1 (EDC)" becomes "Ligand_1_EDC". The 20-character cap is applied before
    ''' the underscore prefix and the counter, so results can be longer. Names starting with
    ''' PreConc or Pulse get a leading underscore. A Nothing name throws NullReferenceException.
    ''' </summary>
    Private Function MangleReportPointName(ByVal name As String) As String
        name = name.Replace(" ", "_")
        name = Regex.Replace(name, "[^A-Za-z_0-9\-/åäöÅÄÖüÜ]", "")
        If name.Length > 20 Then
            name = name.Substring(0, 20)
        End If

        Dim counter As Integer = 1

        ' If name begins with PreConc then prepend _ to name
        If name.ToUpper.StartsWith("PreConc".ToUpper) Then
            name = "_" & name
        End If

        ' If name begins with Pulse then prepend _ to name
        If name.ToUpper.StartsWith("Pulse".ToUpper) Then
            name = "_" & name
        End If

        Dim rval As String = name

        ' Duplicates, compared ignoring case, get a counter starting at 2: a second "Wash"
        ' becomes "Wash_2" and a third becomes "Wash_3". Every returned name is recorded as
        ' used.
        While _usedReportPointNames.ContainsKey(rval)
            counter += 1
            rval = name & "_" & counter.ToString()
        End While
        _usedReportPointNames.Add(rval, rval)
        Return rval
    End Function
End Class
