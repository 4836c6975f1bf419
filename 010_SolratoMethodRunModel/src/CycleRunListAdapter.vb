' Exposes a CycleRunList's run to code outside the assembly by instance index, reading the run
' list's live instance list on each call. Block and cycle names come from adapters that
' MethodManager.Instance looks up by the instance's blockId or by its cycle code's cycleId.
Imports Solrato.MethodRun.Util

Public Class CycleRunListAdapter

    Private _cycleRunList As CycleRunList

    Public Sub New(ByVal runList As CycleRunList)
        _cycleRunList = runList
    End Sub

    Public Function GetNrOfCycleInstances() As Integer
        Return _cycleRunList.cycleInstanceList.Count
    End Function

    ''' <summary>
    ''' Counts instances whose DoNotRunCycle is False, so the result never exceeds
    ''' GetNrOfCycleInstances.
    ''' </summary>
    Public Function CountNonBlockedCycleInstances() As Integer
        Dim counter As Integer = 0

        For loopIndex As Integer = 0 To _cycleRunList.cycleInstanceList.Count - 1
            If Not CType(_cycleRunList.cycleInstanceList(loopIndex), CycleInstance).DoNotRunCycle Then
                counter = counter + 1
            End If
        Next
        Return counter
    End Function

    ''' <summary>
    ''' Copies the instance's command data into a new KeyValueList, with keys converted to String.
    ''' Adding or removing entries in the result leaves the instance's own data unchanged. An
    ''' instance without command data gives an empty list, and an index outside the run throws.
    ''' </summary>
    Public Function GetCycleInstanceData(ByVal cycleInstanceNumber As Integer) As KeyValueList

        Dim loopIndex As Integer
        Dim cycleInstanceData As KeyValueList
        Dim cycleInstance As CycleInstance

        cycleInstance = CType(_cycleRunList.cycleInstanceList(cycleInstanceNumber), CycleInstance)
        cycleInstanceData = New KeyValueList(True)

        If Not cycleInstance.commandDataForCycle Is Nothing Then
            For loopIndex = 0 To cycleInstance.commandDataForCycle.Count - 1
                cycleInstanceData.Add(CStr(cycleInstance.commandDataForCycle.Item(loopIndex).Key), cycleInstance.commandDataForCycle.Item(loopIndex).Value)
            Next loopIndex
        End If

        Return (cycleInstanceData)
    End Function

    Public Function IsBlocked(ByVal cycleInstanceNumber As Integer) As Boolean

        Return (CType(_cycleRunList.cycleInstanceList(cycleInstanceNumber), CycleInstance).DoNotRunCycle)
    End Function

    Public Function GetBlockNameForInstance(ByVal cycleInstanceNumber As Integer) As String
        Dim cycleInstance As CycleInstance

        cycleInstance = CType(_cycleRunList.cycleInstanceList(cycleInstanceNumber), CycleInstance)
        ' The blockId must be known to MethodManager, as the fetched adapter is used without a
        ' Nothing check.
        Return (MethodManager.Instance.FetchBlockAdapter(cycleInstance.blockId)).BlockName
    End Function

    Public Function GetBlockTypeForInstance(ByVal cycleInstanceNumber As Integer) As String
        Dim cycleInstance As CycleInstance

        cycleInstance = CType(_cycleRunList.cycleInstanceList(cycleInstanceNumber), CycleInstance)
        Return (MethodManager.Instance.FetchBlockAdapter(cycleInstance.blockId)).BlockType

    End Function

    Public Function GetCycleNameForInstance(ByVal cycleInstanceNumber As Integer) As String
        Dim cycle As CycleCode
        cycle = CType(_cycleRunList.cycleInstanceList(cycleInstanceNumber), CycleInstance).cycleCodeReference

        Return (MethodManager.Instance.FetchCycleAdapter(cycle.cycleId)).Name
    End Function

    ''' <summary>
    ''' Creates a Positions object and fills it from the whole run list, passing asEntered through
    ''' to CreatePosition.
    ''' </summary>
    Public Function GetPositionsList(ByVal asEntered As Boolean) As Positions
        'This is a factory method that will create the object and then populate it with data
        Dim positions As New Positions

        positions.CreatePosition(_cycleRunList, asEntered)
        Return (positions)
    End Function

End Class
