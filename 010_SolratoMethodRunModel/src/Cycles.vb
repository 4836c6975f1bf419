' Keeps the method's Cycle objects keyed by Id and moves them to and from the cycles element of
' the method XML. Load requires that element, restores the id generator from it and then each
' cycle child; Save writes generator and cycles back in the same order. New ids come from the
' generator, so its state travels with the cycles. After Reset the collection and generator are
' Nothing and the object is not usable again.
Imports System.Collections
Imports System.Xml
Imports Solrato.MethodRun.Util


Friend Class Cycles

    Private Const _CYCLES_SECTION_NAME As String = "cycles"
    Private _cycleCollection As New KeyValueList
    ''' <summary>
    ''' Supplies new cycle ids; its state is saved and loaded with the cycles section.
    ''' </summary>
    Private _idGeneratorObj As New IdGenerator("Cycle", 1)

    Friend Sub New()
    End Sub

    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)

        Dim cyclesNode As XmlNode
        cyclesNode = node.SelectSingleNode(_CYCLES_SECTION_NAME)
        If cyclesNode Is Nothing Then
            Throw New ModelException("CYCLES_SECTION_DOES_NOT_EXIST")
        End If

        _idGeneratorObj.Load(cyclesNode, version)

        Dim childNode As XmlNode
        Dim cycle As Cycle
        ' Reads only elements named cycle; each is built from its cycleid attribute and stored
        ' under the resulting Id, and other child nodes are skipped.
        For Each childNode In cyclesNode
            If childNode.Name.Equals("cycle") Then

                cycle = New Cycle(childNode.Attributes("cycleid").Value)
                cycle.Load(childNode, version)
                _cycleCollection.Add(cycle.Id, cycle)
            End If
        Next
    End Sub

    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim cyclesNode As XmlElement
        cyclesNode = method.CreateElement(_CYCLES_SECTION_NAME)
        node.AppendChild(CType(cyclesNode, XmlNode))

        _idGeneratorObj.Save(method, CType(cyclesNode, XmlNode))
        Dim cycleEntry As DictionaryEntry
        For Each cycleEntry In _cycleCollection
            CType(cycleEntry.Value, Cycle).Save(method, CType(cyclesNode, XmlNode))
        Next
        Return
    End Sub

    Friend Function GetCycle(ByVal cycleId As String) As Cycle

        Return CType(_cycleCollection.ItemValue(cycleId), Cycle)

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on name, returning the first hit in collection order or Nothing;
    ''' CycleNameExist, by contrast, ignores case.
    ''' </summary>
    Friend Function GetCycleByName(ByVal cycleName As String) As Cycle

        Dim indexEntry As DictionaryEntry
        Dim currentCycle As Cycle
        Dim Result As Cycle = Nothing
        For Each indexEntry In _cycleCollection
            currentCycle = CType(indexEntry.Value, Cycle)

            If currentCycle.name.Equals(cycleName) Then
                Return currentCycle
            End If
        Next
        Return Result

    End Function

    Friend Function GetNextFreeCycleId() As String

        Return _idGeneratorObj.GetNextId()

    End Function

    Friend Function GetCycles() As ArrayList

        Dim indexLoop As Integer
        Dim cycle As Cycle
        Dim cycleList As New ArrayList()

        For indexLoop = 0 To _cycleCollection.Count - 1 Step 1

            cycle = CType(_cycleCollection.Item(indexLoop).Value, Cycle)
            cycleList.Add(cycle)
        Next indexLoop
        Return cycleList

    End Function

    ''' <summary>
    ''' Returns False when the KeyValueList's Add reports -1, True for any other result.
    ''' </summary>
    Friend Function Add(ByVal cycleItem As Cycle) As Boolean

        If _cycleCollection.Add(cycleItem.Id, cycleItem) = (-1) Then
            Return (False)
        Else 'success
            Return (True)
        End If

    End Function

    ''' <summary>
    ''' Returns False for an unknown id. A cycle still connected to blocks is first disconnected
    ''' through MethodManager, then removed, and the collection's Remove result is returned.
    ''' </summary>
    Friend Function Remove(ByVal cycleId As String) As Boolean

        Dim cycle As Cycle

        cycle = GetCycle(cycleId)
        If cycle Is Nothing Then
            Return (False)
        Else
            ' check connected: Disconnect from methodds
            If cycle.IsCycleConnectedToBlock() Then
                MethodManager.Instance.DisconnectCycleFromBlocks(cycleId)
            End If
            Return (_cycleCollection.Remove(cycleId))
        End If

    End Function

    ''' <summary>
    ''' Takes the maximum only over cycles connected to a block; the result is 0 when none is
    ''' connected.
    ''' </summary>
    Friend Function GetHighestDataCollectionRate() As Integer
        Dim indexLoop As Integer
        Dim currentCycle As Cycle
        Dim result As Integer = 0

        For indexLoop = 0 To _cycleCollection.Count - 1 Step 1
            currentCycle = CType(_cycleCollection.Item(indexLoop).Value, Cycle)
            If currentCycle.IsCycleConnectedToBlock() Then
                If currentCycle.GetHighestDataCollectionRate() > result Then

                    result = currentCycle.GetHighestDataCollectionRate()

                End If
            End If
        Next indexLoop
        Return result

    End Function

    ''' <summary>
    ''' Case-insensitive comparison, so a name differing only in case counts as existing.
    ''' </summary>
    Friend Function CycleNameExist(ByVal cycleName As String) As Boolean
        Dim indexLoop As Integer
        Dim currentCycle As Cycle
        For indexLoop = 0 To _cycleCollection.Count - 1 Step 1
            currentCycle = CType(_cycleCollection.Item(indexLoop).Value, Cycle)
            If String.Compare(cycleName, currentCycle.name, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resets each cycle, then drops the collection and id generator; any later call on this object
    ''' finds them Nothing.
    ''' </summary>
    Public Sub Reset()
        Dim index As Integer
        For index = 0 To _cycleCollection.Count - 1
            CType(_cycleCollection.Item(index).Value, Cycle).Reset()
        Next
        _cycleCollection = Nothing
        _idGeneratorObj = Nothing
    End Sub

End Class
