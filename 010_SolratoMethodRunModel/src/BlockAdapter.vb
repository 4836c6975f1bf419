' Wraps one Block and exposes its recurrence ("when") settings, its design properties and its
' wizard settings to callers. Nearly every member forwards straight to the wrapped Block or to its
' BlockWhenStatement, and the adapter keeps no state of its own beyond that reference, so every
' change made through it is a change to the block itself. The public enums are translated to and
' from the block's own enums, by cast for run order and by member-by-member comparison for
' interval status. Only code in the same assembly can create an adapter, because the constructor
' is Friend.
Imports Solrato.MethodRun.Util

Public Class BlockAdapter

    ''' <summary>
    ''' RunOrder converts with a plain numeric CType, so these values (0, 1, 2) must line up with
    ''' Block.RunOrderDefinition in the same order; reordering or inserting members here would
    ''' silently change which run order the block gets.
    ''' </summary>
    Public Enum runOrderDefinition
        runOrderStep = 0
        runOrderOrder
        runOrderRandom
    End Enum

    ''' <summary>
    ''' The constructor does not check for Nothing, so a Nothing block surfaces as a
    ''' NullReferenceException on the first property access rather than at construction.
    ''' </summary>
    Private _block As Block

    Friend Sub New(ByVal blockItem As Block)
        _block = blockItem
    End Sub

#Region "While"
    Public Property First() As Boolean
        Get
            Return _block.BlockWhenStatement.First
        End Get
        Set(ByVal Value As Boolean)
            _block.BlockWhenStatement.First = Value
        End Set
    End Property

    Public Property Last() As Boolean
        Get
            Return _block.BlockWhenStatement.Last
        End Get
        Set(ByVal Value As Boolean)
            _block.BlockWhenStatement.Last = Value
        End Set
    End Property

    Public Property Every() As Integer
        Get
            Return _block.BlockWhenStatement.Every
        End Get
        Set(ByVal Value As Integer)
            _block.BlockWhenStatement.Every = Value
        End Set
    End Property

    Public Property Distribute() As Integer
        Get
            Return _block.BlockWhenStatement.Distribute
        End Get
        Set(ByVal Value As Integer)
            _block.BlockWhenStatement.Distribute = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike runOrderDefinition, this enum is mapped member by member in IntervalSettings, so its
    ''' numeric values need not match BlockWhenStatement.IntervalStatus.
    ''' </summary>
    Public Enum intervalStatus
        statusNone = 0
        statusEvery = 1
        statusDistribute = 2
    End Enum

    Public Property IntervalSettings() As intervalStatus
        Get
            ' If the block holds a value matching none of the three members, no Return runs and
            ' the getter yields the Integer default 0, which is statusNone.
            If _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                Return intervalStatus.statusEvery
            ElseIf _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                Return intervalStatus.statusDistribute
            Else
                If _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone Then
                    Return intervalStatus.statusNone
                End If
            End If
        End Get
        Set(ByVal Value As intervalStatus)
            ' A value outside the three known members matches no branch, and the block's setting
            ' is left unchanged.
            If Value = intervalStatus.statusEvery Then
                _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery
            ElseIf Value = intervalStatus.statusDistribute Then
                _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute
            Else
                If Value = intervalStatus.statusNone Then
                    _block.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting an empty string or Nothing turns the block back into a top-level block: Reoccurring
    ''' is cleared and Every, Last and First are reset through this adapter's own properties.
    ''' Distribute and IntervalSettings keep their old values. A non-empty id marks the block as
    ''' reoccurring without checking that the id exists. Unlike Blocks.SetBlockAsReoccurring,
    ''' nothing here moves the block within the collection.
    ''' </summary>
    Public Property reocurredInBlock() As String
        Get
            Return _block.BlockWhenStatement.ReoccurringInBlock
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                _block.Reoccurring = False
                Every = 1
                Last = False
                First = False
            Else
                _block.Reoccurring = True
            End If
            ' Stored in both branches after the flag is set, so clearing keeps the empty string or
            ' Nothing exactly as it was passed in.
            _block.BlockWhenStatement.ReoccurringInBlock = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the flag changes only as a side effect of the reocurredInBlock setter or on
    ''' the Block itself.
    ''' </summary>
    Public ReadOnly Property Reocurring() As Boolean
        Get
            Return _block.Reoccurring
        End Get
    End Property

#End Region

#Region "Design"
    Public Property BlockType() As String
        Get
            Return _block.BlockType
        End Get
        Set(ByVal value As String)
            _block.BlockType = value
        End Set
    End Property

    Public Property BlockName() As String
        Get
            Return _block.Name
        End Get
        Set(ByVal value As String)
            _block.Name = value
        End Set
    End Property

    Public ReadOnly Property BlockId() As String
        Get
            Return _block.Id
        End Get
    End Property

    Public Property Times() As Integer
        Get
            Return _block.Times
        End Get
        Set(ByVal value As Integer)
            _block.Times = value
        End Set
    End Property

    Public Property RunOrder() As runOrderDefinition
        Get
            ' Cast back by numeric value; see the enum above for the ordering rule.
            Return CType(_block.RunOrder, runOrderDefinition)
        End Get
        Set(ByVal value As runOrderDefinition)
            _block.RunOrder = CType(value, Block.RunOrderDefinition)
        End Set
    End Property

    Public Property SameVial() As Boolean
        Get
            Return _block.SameVial
        End Get
        Set(ByVal value As Boolean)
            _block.SameVial = value
        End Set
    End Property

    Public ReadOnly Property CycleReference() As String
        Get
            ' Returns an empty string instead of Nothing when no cycle is attached, so callers can
            ' compare the result without a null check.
            If _block.CycleReference IsNot Nothing Then
                Return _block.CycleReference.Id
            Else
                Return ""
            End If
        End Get
    End Property
#End Region

#Region "wizardSettings"
    ''' <summary>
    ''' The use* flags have no setters on the adapter, so they can be changed only on the Block
    ''' itself.
    ''' </summary>
    Public ReadOnly Property useRefresh() As Boolean
        Get
            Return _block.useReferesh
        End Get
    End Property

    Public ReadOnly Property useBaselineFlow() As Boolean
        Get
            Return _block.useBaseLineFlow
        End Get
    End Property

    Public ReadOnly Property useTemperature() As Boolean
        Get
            Return _block.useTemperature
        End Get
    End Property

    Public ReadOnly Property useBufferChange() As Boolean
        Get
            Return _block.useBufferChange
        End Get
    End Property

    ''' <summary>Method to determine if the block shall use the normalize on temperature setting</summary>
    Public ReadOnly Property useNormalizeOnTemperatureChange() As Boolean
        Get
            Return _block.useNormalizeOnTemperatureChange
        End Get
    End Property

    ''' <summary>Is the block to be refreshed?</summary>
    Public Property RefreshValue() As Boolean
        Get
            Return _block.RefreshValue
        End Get
        Set(ByVal value As Boolean)
            _block.RefreshValue = value
        End Set
    End Property

    ''' <summary>The temperature of the block</summary>
    Public Property TemperatureValue() As Integer
        Get
            Return _block.TemperatureValue
        End Get
        Set(ByVal value As Integer)
            _block.TemperatureValue = value
        End Set
    End Property

    ''' <summary>The normalize on temperature change value</summary>
    Public Property NormalizeOnTemperatureChangeValue() As Boolean
        Get
            Return _block.NormalizeOnTemperatureChangeValue
        End Get
        Set(ByVal value As Boolean)
            _block.NormalizeOnTemperatureChangeValue = value
        End Set
    End Property

    ''' <summary>Baselineflow setting</summary>
    Public Property BaselineFlowValue() As Integer
        Get
            Return _block.BaselineFlowValue
        End Get
        Set(ByVal value As Integer)
            _block.BaselineFlowValue = value
        End Set
    End Property

    ''' <summary>Bufferchange setting</summary>
    Public Property BufferChangeVAlue() As String
        Get
            Return _block.BufferChange
        End Get
        Set(ByVal value As String)
            _block.BufferChange = value
        End Set
    End Property

#End Region

#Region "Public functions"
    Public Function GetCycleDataTableAdapter() As CycleDataTableAdapter
        Return _block.GetCycleDataTableAdapter()
    End Function

    Public Function IsBlockConnectedToCycle() As Boolean
        Return _block.IsBlockConnectedToCycle()
    End Function

    ''' <summary>Get the temperature max value for the block</summary>
    Public Function GetTemperatureMax() As Integer
        Return _block.GetTemperatureMax()
    End Function

    ''' <summary>Get the temperature min value for the block</summary>
    Public Function GetTemperatureMin() As Integer
        Return _block.GetTemperatureMin()
    End Function

    Public Function GetAvaliableBaselineFlowValues() As KeyValueList
        Return _block.GetAvaliableBaselineFlowValues()
    End Function

    Public Function GetAvaliableBufferChangeValues() As KeyValueList
        Return _block.GetAvaliableBufferChangeValues()
    End Function

    ''' <summary>
    ''' Shared, so a candidate name can be checked before any adapter or block exists.
    ''' </summary>
    Public Shared Function VerifyBlockName(ByVal blockName As String) As Boolean
        Return Block.VerifyBlockName(blockName)
    End Function

    Public Function VerifyAllInBlock(ByRef message As Text.StringBuilder, ByVal verifyMode As VerificationMode) As Boolean
        ' The scope is always verifyAll; only the verification mode comes from the caller. Because
        ' message is passed ByRef, Block.Verify receives the caller's variable itself, and the
        ' Boolean result is the block's own verdict.
        Return _block.Verify(message, Block.VerificationType.verifyAll, verifyMode)
    End Function
#End Region
End Class
