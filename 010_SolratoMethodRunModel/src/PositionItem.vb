''' -----------------------------------------------------------------------------
''' Project	 : Solrato.Methodrun.Model
''' Class	 : PositionItem
''' -----------------------------------------------------------------------------
''' <summary>
''' This class stores the required detals for each position
''' </summary>
''' -----------------------------------------------------------------------------
Public Class PositionItem

#Region " CLASS MEMBERS "

    ''' <summary>
    ''' Integer amounts stay 0 when the owning command has no field of the matching type, because
    ''' Positions.FindPositionItems resets them to Nothing (0) before it scans the command's fields.
    ''' </summary>
    Private _volume As Integer
    Private _mixVialVolume As Integer
    Private _mixVialOverfill As Integer
    Private _overfill As Integer

    ''' <summary>
    ''' Text values are stored as Positions.FindPositionItems builds them: concentration and
    ''' molecule weight end with a space and the unit from the method settings (e.g. "5 mM"), and
    ''' dilution has no unit.
    ''' </summary>
    Private _solution As String
    Private _concentration As String
    Private _dilution As String
    Private _moleculeWeight As String
    ''' <summary>
    ''' Only this field and _solutionNameForRackEditor can change after construction, because their
    ''' properties have setters.
    ''' </summary>
    Private _position As String
    Private _solutionNameForRackEditor As String
    Private _positionField As String
    ''' <summary>
    ''' Index into the run list's cycleInstanceList, or -1 for a position taken from the run list's
    ''' own variables; the update methods in Positions use it both to choose the target and as the
    ''' list index.
    ''' </summary>
    Private _cycleInstanceNumber As Integer
    ''' <summary>
    ''' For run-list positions, block type, block id and cycle id all hold the literal "RunList", so
    ''' those positions form one block of their own when sorted.
    ''' </summary>
    Private _blockType As String
    Private _solutionType As Model.SolutionType
    Private _cycleId As String
    Private _blockId As String
    ''' <summary>
    ''' The constructor sets neither flag, so both start False.
    ''' </summary>
    Private _placedInRack As Boolean
    Private _groupId As Integer
    Private _commandId As String
    ''' <summary>
    ''' Ordering key within a block for Positions.ListOrderedAsEntered; it is -1 for run-list
    ''' positions.
    ''' </summary>
    Private _originalCycleInstanceNumber As Integer
    Private _skipCycleUsingThisPosition As Boolean
    ''' <summary>
    ''' FindPositionItems creates a fresh list for each position, so items never share the same list
    ''' instance.
    ''' </summary>
    Private _userDefinedColumns As Util.KeyValueList
#End Region

#Region " CONSTRUCTOR "

    ''' <summary>
    ''' Friend, so only code in this assembly builds items; Positions.CreatePosition fills every
    ''' argument from FindPositionItems' ByRef outputs plus the instance data.
    ''' </summary>
    Friend Sub New(ByVal volumeValue As Integer, ByVal overfillValue As Integer, _
                   ByVal mixVialVolume As Integer, ByVal mixVialOverfill As Integer, _
                   ByVal solutionValue As String, ByVal concentrationValue As String, _
                   ByVal dilutionValue As String, ByVal moleculeWeightValue As String, _
                   ByVal positionValue As String, ByVal positionFieldId As String, _
                   ByVal cycleInstanceIndex As Integer, ByVal blockTypeValue As String, _
                   ByVal solutionTypeValue As Model.SolutionType, ByVal blockIdValue As String, _
                   ByVal cycleIdValue As String, ByVal rackEditorSolutionName As String, _
                   ByVal groupId As Integer, ByVal commandId As String, _
                   ByVal originalCycleInstanceNumber As Integer, ByVal userDefinedColumns As Util.KeyValueList)
        _volume = volumeValue
        _overfill = overfillValue
        _mixVialVolume = mixVialVolume
        _mixVialOverfill = mixVialOverfill
        _solution = solutionValue
        _concentration = concentrationValue
        _dilution = dilutionValue
        _moleculeWeight = moleculeWeightValue
        _position = positionValue
        _positionField = positionFieldId
        _cycleInstanceNumber = cycleInstanceIndex
        _blockType = blockTypeValue
        _solutionType = solutionTypeValue
        _blockId = blockIdValue
        _cycleId = cycleIdValue
        _solutionNameForRackEditor = rackEditorSolutionName
        _groupId = groupId
        _commandId = commandId
        _originalCycleInstanceNumber = originalCycleInstanceNumber
        _userDefinedColumns = userDefinedColumns
    End Sub

#End Region

#Region " PROPERTIES "

    Public ReadOnly Property volume() As Integer
        Get
            Return _volume
        End Get
    End Property

    Public ReadOnly Property overfill() As Integer
        Get
            Return _overfill
        End Get
    End Property

    Public ReadOnly Property solution() As String
        Get
            Return _solution
        End Get
    End Property

    Public ReadOnly Property concentration() As String
        Get
            Return _concentration
        End Get
    End Property

    Public ReadOnly Property dilution() As String
        Get
            Return _dilution
        End Get
    End Property

    Public ReadOnly Property moleculeWeight() As String
        Get
            Return _moleculeWeight
        End Get
    End Property

    ''' <summary>
    ''' Positions.UpdateCycleInstancesWithPosition reads this value and writes it back into the
    ''' cycle instance or run list under positionField, so a change here reaches the method only
    ''' through that call.
    ''' </summary>
    Public Property position() As String
        Get
            Return _position
        End Get
        Set(ByVal Value As String)
            '
            ' Added the set property because when we read a file from any version earlier than 1.4, the position will be corrected on the fly.
            ' If the file being read is version 1.4 or later, then the postion will be correctly read.
            '
            _position = Value
        End Set
    End Property

    ''' <summary>
    ''' Positions.UpdateCycleInstancesWithSolutionNames rebuilds each owner's solution-name list
    ''' from this value, so edits take effect when that method runs.
    ''' </summary>
    Public Property solutionNameForRackEditor() As String
        Get
            Return _solutionNameForRackEditor
        End Get
        Set(ByVal Value As String)
            '
            ' Added the set property because when we read a file from any version earlier than 1.4, the solutionnameforackeditor will be corrected on the fly.
            ' If the file being read is version 1.4 or later, then the solutionnameforackeditor will be correctly read.
            '
            _solutionNameForRackEditor = Value
        End Set
    End Property

    Public ReadOnly Property positionField() As String
        Get
            Return _positionField
        End Get
    End Property

    Public ReadOnly Property cycleInstanceNumber() As Integer
        Get
            Return _cycleInstanceNumber
        End Get
    End Property


    Public ReadOnly Property blockType() As String
        Get
            Return _blockType
        End Get
    End Property

    Public ReadOnly Property solutionType() As Model.SolutionType
        Get
            Return _solutionType
        End Get
    End Property

    Public ReadOnly Property BlockId() As String
        Get
            Return _blockId
        End Get
    End Property

    Public ReadOnly Property CycleId() As String
        Get
            Return _cycleId
        End Get
    End Property

    ''' <summary>
    ''' Starts False, and the setter is the only way to change it.
    ''' </summary>
    Public Property PlacedInRack() As Boolean
        Get
            Return _placedInRack
        End Get
        Set(ByVal Value As Boolean)
            _placedInRack = Value
        End Set
    End Property

    Public ReadOnly Property GroupId() As Integer
        Get
            Return _groupId
        End Get
    End Property

    Public ReadOnly Property CommandId() As String
        Get
            Return _commandId
        End Get
    End Property

    ''' <summary>
    ''' Exposes _originalCycleInstanceNumber, which can differ from cycleInstanceNumber because the
    ''' latter is the current list index.
    ''' </summary>
    Public ReadOnly Property OriginalInstanceNumber() As Integer
        Get
            Return _originalCycleInstanceNumber
        End Get

    End Property

    ''' <summary>
    ''' When True, UpdateCycleInstancesWithPosition sets DoNotRunCycle on the owning cycle instance.
    ''' False never clears that flag, and run-list positions (instance -1) do not look at this
    ''' value.
    ''' </summary>
    Public Property SkipCycleUsingThisPosition() As Boolean
        Get
            Return _skipCycleUsingThisPosition
        End Get
        Set(ByVal value As Boolean)
            _skipCycleUsingThisPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list object itself, so callers that change it change the item's columns. Keys
    ''' are the column headers and values are the raw entries.
    ''' </summary>
    Public ReadOnly Property UserDefinedColums() As Util.KeyValueList
        Get
            Return _userDefinedColumns
        End Get
    End Property

    Public ReadOnly Property MixedVialVolume() As Integer
        Get
            Return _mixVialVolume
        End Get
    End Property
    Public ReadOnly Property MixVialOverfill() As Integer
        Get
            Return _mixVialOverfill
        End Get
    End Property

#End Region

End Class
