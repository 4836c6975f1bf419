' Holds a method's run sequence as two lists, one of cycle codes and one of cycle instances to
' execute, together with method variable data and position solution names. Instances are added one
' by one, appended from another list, or spliced in as clones of another list around the instances
' that belong to a named block. ExtractCycleRunList then repeats the instance list a given number
' of times, in grouped, stepped or seeded random order, and RandomizeList supplies the
' permutation. CreateAprogCode writes the cycle codes out as text. Clone copies the instances but
' shares the code list.
Imports System.Collections
Imports System.Text
Imports Solrato.MethodRun.Util

Public Class CycleRunList
    Implements ICloneable
    ' the first list contains the CycleCodes .... the second the CycleInstaces.
    ' When working trough the list, often in similar fashion, first the CycleInstance list next get CycleCode for
    ' that instance do something and then next CycleInstacete.....
    Private _cycleCodeList As New ArrayList
    Private _cycleInstanceList As New ArrayList

    Private _methodVariableFields As FieldDataContainer
    Private _methodVariableValues As KeyValueList

    Private _methodMainStartCode As String
    Private _positionSolutionNames As KeyValueList

    'Constructor created so it can not be instansiated outside its own assembly.
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Returns the live list, so callers change this object's contents directly.
    ''' ExtractCycleRunList replaces the list object, so a reference taken before that call no
    ''' longer follows this object afterwards.
    ''' </summary>
    Friend ReadOnly Property cycleInstanceList() As ArrayList
        Get
            Return _cycleInstanceList
        End Get
    End Property

    Friend ReadOnly Property cycleCodeList() As ArrayList
        Get
            Return _cycleCodeList
        End Get
    End Property

    Friend Property methodVariableFields() As FieldDataContainer
        Get
            Return _methodVariableFields
        End Get
        Set(ByVal Value As FieldDataContainer)
            _methodVariableFields = Value
        End Set
    End Property

    Friend Property methodVariableValues() As KeyValueList
        Get
            Return _methodVariableValues
        End Get
        Set(ByVal Value As KeyValueList)
            _methodVariableValues = Value
        End Set
    End Property

    Friend Property methodMainStartCode() As String
        Get
            Return _methodMainStartCode
        End Get
        Set(ByVal Value As String)
            _methodMainStartCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until AddPositionSolutionsNames or ResetPositionSolutionNamesList has run.
    ''' </summary>
    Friend ReadOnly Property PositionSolutionNamesList() As KeyValueList
        Get
            Return _positionSolutionNames
        End Get
    End Property

    Friend Sub AddCycleCode(ByVal cycleCode As CycleCode)
        _cycleCodeList.Add(cycleCode)
    End Sub

    Friend Sub AddCycleInstance(ByVal cycleInstanceObj As CycleInstance)
        _cycleInstanceList.Add(cycleInstanceObj)
    End Sub

    ''' <summary>
    ''' Adds the other list's instance objects themselves, not clones, to the end of this list. The
    ''' other list's cycle codes are left out.
    ''' </summary>
    Friend Sub AppendCycleInstanceList(ByVal cycleRunListToAppend As CycleRunList)
        Dim loopIndex As Integer
        For loopIndex = 0 To cycleRunListToAppend.cycleInstanceList.Count - 1 Step 1
            _cycleInstanceList.Add(cycleRunListToAppend.cycleInstanceList(loopIndex))
        Next loopIndex
    End Sub

    ''' <summary>
    ''' Applies only the first, every-nth and last rules of InsertCycleInstanceList, with the same
    ''' index arithmetic.
    ''' </summary>
    Friend Sub InsertCycleInstanceListOld(ByVal cycleRunListToInsert As CycleRunList, ByVal BlockIdToInsertIn As String, _
                                       ByVal interval As Integer, ByVal first As Boolean, ByVal last As Boolean)
        Dim addindex As Integer
        Dim loopIndex As Integer
        Dim blockCycleInst As CycleInstance
        Dim blockIndexes As ArrayList
        Dim i As Integer = 0
        blockIndexes = New ArrayList
        Dim maxInsert As Integer
        Dim cycleToInsert As CycleRunList

        For loopindex = 0 To cycleInstanceList.Count - 1 Step 1
            blockCycleInst = CType(_cycleInstanceList(loopIndex), CycleInstance)
            If String.Compare(BlockIdToInsertIn, blockCycleInst.blockId) = 0 Then
                'Här kommer vi när vi har hittat den rätta blocket.
                blockIndexes.Add(loopIndex)
            End If
        Next loopIndex

        If first = True Then
            cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
            For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                _cycleInstanceList.Insert(CType(blockIndexes(0), Integer) + addindex, _
                            cycleToInsert.cycleInstanceList(addindex))
            Next addindex
            i = i + 1
        End If

        If interval > 0 Then
            If blockIndexes.Count Mod interval = 0 Then
                maxInsert = CInt(blockIndexes.Count / interval) - 1
            Else
                maxInsert = Decimal.Truncate(CType(blockIndexes.Count / interval, Decimal))
            End If

            For loopIndex = 1 To maxInsert
                cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
                For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                    _cycleInstanceList.Insert(CType(blockIndexes(loopIndex * interval), Integer) + _
                            i * cycleToInsert.cycleInstanceList.Count + addindex, _
                            cycleToInsert.cycleInstanceList(addindex))
                Next addindex
                i = i + 1
            Next loopIndex
        End If

        If last Then
            cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
            For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                _cycleInstanceList.Add(cycleToInsert.cycleInstanceList(addindex))
            Next addindex
            i = i + 1
        End If

    End Sub


    ''' <summary>
    ''' Puts copies of cycleRunListToInsert's instances around the instances whose blockId equals
    ''' BlockIdToInsertIn. The copies can go before the first block instance, between block
    ''' instances (every nth, or spread out), and at the very end. When first is True, or the
    ''' distribute path runs, at least one block instance must exist, or blockIndexes(0) fails.
    ''' </summary>
    Friend Sub InsertCycleInstanceList(ByVal cycleRunListToInsert As CycleRunList, ByVal BlockIdToInsertIn As String, _
                                       ByVal intervalSetting As BlockWhenStatement.IntervalStatus, ByVal interval As Integer, ByVal first As Boolean, ByVal last As Boolean)

        Dim addindex As Integer
        Dim loopIndex As Integer
        Dim blockCycleInst As CycleInstance
        Dim blockIndexes As ArrayList
        Dim i As Integer = 0
        Dim cycleToInsert As CycleRunList
        Dim count As Integer
        Dim distributeInsertAfter As Integer
        Dim maxDistributeInterval As Decimal
        Dim newBlockedList As New ArrayList
        blockIndexes = New ArrayList
        Dim insertAfter As Integer
        Dim firstBlockIndex As Integer
        Dim maxInsert As Integer

        ' Takes a snapshot of block positions before any insertion and never updates it. Each
        ' later index is corrected by i times the inserted count, since every earlier insertion
        ' pushed the block instances right by that many.
        For loopindex = 0 To cycleInstanceList.Count - 1 Step 1
            blockCycleInst = CType(_cycleInstanceList(loopIndex), CycleInstance)
            If String.Compare(BlockIdToInsertIn, blockCycleInst.blockId) = 0 Then
                'Här kommer vi när vi har hittat den rätta blocket.
                blockIndexes.Add(loopIndex)
            End If
        Next loopIndex

        If first = True Then
            cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
            For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                ' Inserts ahead of the first block instance, which moves it and everything after
                ' it right by the inserted count. Incrementing i records that shift.
                _cycleInstanceList.Insert(CType(blockIndexes(0), Integer) + addindex, _
                            cycleToInsert.cycleInstanceList(addindex))
            Next addindex
            i = i + 1
        End If

        ' Insert every nth step case
        If intervalSetting = BlockWhenStatement.IntervalStatus.statusEvery Then

            If interval > 0 Then

                ' when we block EVERY third step for between 2 instances of C

                If blockIndexes.Count Mod interval = 0 Then
                    ' With 6 block instances and interval 3, this gives 1, so one copy goes before
                    ' block instance 3. An exact multiple leaves out the copy that would fall
                    ' after the last block instance.
                    maxInsert = CInt(blockIndexes.Count / interval) - 1
                Else
                    ' With 7 block instances and interval 3, Truncate(2.33) gives 2, so copies go
                    ' before block instances 3 and 6.
                    maxInsert = Decimal.Truncate(CType(blockIndexes.Count / interval, Decimal))
                End If

                For loopIndex = 1 To maxInsert
                    cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
                    For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                        ' Uses the stale position of block instance loopIndex*interval, plus i
                        ' earlier insertions of equal size, plus the offset within this copy.
                        ' Every copy is a clone of the same list, so each insertion has the same
                        ' size.
                        _cycleInstanceList.Insert(CType(blockIndexes(loopIndex * interval), Integer) + _
                                i * cycleToInsert.cycleInstanceList.Count + addindex, _
                                cycleToInsert.cycleInstanceList(addindex))
                    Next addindex
                    i = i + 1
                Next loopIndex
            End If
        ElseIf intervalSetting = BlockWhenStatement.IntervalStatus.statusDistribute Then
            ' In distribute mode, interval means the total number of copies to spread over the
            ' block, not a step.
            count = interval

            Select Case intervalSetting
                Case BlockWhenStatement.IntervalStatus.statusDistribute
                    ' There are at least as many copies as block instances. A mixed list is built
                    ' in which CycleRunList entries stand for copies and Integer entries stand for
                    ' interior block positions. Walking that list decides how many copies go into
                    ' each gap.
                    If count >= blockIndexes.Count Then
                        ' This branch makes a single clone, and its instances are reused for every
                        ' copy.
                        cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
                        For addindex = 1 To count
                            newBlockedList.Add(cycleToInsert)
                        Next
                        For addindex = 1 To blockIndexes.Count - 2
                            ' Example: with 3 block instances and count 4, the one pass gives 4/2
                            ' = 2. The position is then 2, so the list becomes copy, copy, index
                            ' of block instance 1, copy, copy. That puts two copies in each gap.
                            maxDistributeInterval = maxDistributeInterval + CType(count, Double) / CType(blockIndexes.Count - 1, Double)
                            ' Decimal.Round rounds midpoints to the even number, so 2.5 gives 2
                            ' and 3.5 gives 4. Adding addindex-1 allows for the block positions
                            ' already placed into the list.
                            distributeInsertAfter = Convert.ToInt32(System.Decimal.Round(maxDistributeInterval, 0)) + addindex - 1
                            newBlockedList.Insert(distributeInsertAfter, blockIndexes(addindex))
                        Next
                        ' Copies are placed relative to the most recent block position passed,
                        ' starting from the first block instance.
                        insertAfter = CInt(blockIndexes(0))
                        For addindex = 0 To newBlockedList.Count - 1
                            If TypeOf newBlockedList(addindex) Is CycleRunList Then

                                ' Maps the stale insertAfter to its current place by adding the i
                                ' insertions already made. Searching starts one past it, so the
                                ' next block instance found is the one that closes the current
                                ' gap.
                                Dim indexOfNextBlock As Integer = insertAfter + i * cycleToInsert.cycleInstanceList.Count + 1

                                firstBlockIndex = -1
                                For searchIndex As Integer = indexOfNextBlock To _cycleInstanceList.Count - 1
                                    blockCycleInst = CType(_cycleInstanceList(searchIndex), CycleInstance)
                                    If String.Compare(BlockIdToInsertIn, blockCycleInst.blockId) = 0 Then
                                        firstBlockIndex = searchIndex
                                        Exit For
                                    End If
                                Next

                                For loopIndex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1

                                    ' If no later block instance exists, the copy goes to the end
                                    ' of the whole list.
                                    If firstBlockIndex <> -1 Then
                                        _cycleInstanceList.Insert(firstBlockIndex + loopIndex, cycleToInsert.cycleInstanceList(loopIndex))
                                    Else
                                        _cycleInstanceList.Add(cycleToInsert.cycleInstanceList(loopIndex))
                                    End If
                                Next loopIndex
                                i = i + 1
                            Else

                                ' Moves the anchor to this interior block instance, so the
                                ' following copies go into the next gap.
                                insertAfter = CType(newBlockedList(addindex), Integer)

                            End If

                        Next
                    Else
                        For loopIndex = 1 To count
                            ' With fewer copies than block instances, the anchors are spaced at
                            ' blockCount/(count+1). Example: with 5 block instances and 2 copies,
                            ' the step is 1.67, the rounded anchors are 2 and 3, and the copies go
                            ' after block instances 1 and 2. The step is at least 1, so the anchor
                            ' minus one stays between 0 and blockCount-2.
                            maxDistributeInterval = maxDistributeInterval + CType(blockIndexes.Count, Double) / (CType(count + 1, Double))
                            distributeInsertAfter = Convert.ToInt32(System.Decimal.Round(maxDistributeInterval, 0))
                            cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)

                            ' Finds the current position of the anchor block instance by adding i
                            ' earlier insertions. The copy then goes in front of the next block
                            ' instance after it.
                            Dim indexOfNextBlock As Integer = CInt(blockIndexes(distributeInsertAfter - 1)) + i * cycleToInsert.cycleInstanceList.Count + 1

                            firstBlockIndex = -1
                            For addindex = indexOfNextBlock To _cycleInstanceList.Count - 1
                                blockCycleInst = CType(_cycleInstanceList(addindex), CycleInstance)
                                If String.Compare(BlockIdToInsertIn, blockCycleInst.blockId) = 0 Then
                                    firstBlockIndex = addindex
                                    Exit For
                                End If
                            Next

                            For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1

                                If firstBlockIndex <> -1 Then
                                    _cycleInstanceList.Insert(firstBlockIndex + addindex, cycleToInsert.cycleInstanceList(addindex))
                                Else
                                    _cycleInstanceList.Add(cycleToInsert.cycleInstanceList(addindex))
                                End If
                            Next addindex
                            i = i + 1

                        Next
                    End If
            End Select
        End If

        ' Appends at the end of the whole instance list, not after the last block instance.
        If last Then
            cycleToInsert = CType(cycleRunListToInsert.Clone(), CycleRunList)
            For addindex = 0 To cycleToInsert.cycleInstanceList.Count - 1 Step 1
                _cycleInstanceList.Add(cycleToInsert.cycleInstanceList(addindex))
            Next addindex
            i = i + 1
        End If

    End Sub


    ''' <summary>
    ''' The new object gets a fresh instance list holding each instance's own Clone. It shares this
    ''' object's cycle code list. Method variable fields and values, the main start code and
    ''' position solution names are not carried over.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Dim cloneCycleRunList As CycleRunList
        Dim loopIndex As Integer
        cloneCycleRunList = New CycleRunList
        ' Assigns the same ArrayList, so adding a code to either object shows up in both.
        cloneCycleRunList._cycleCodeList = _cycleCodeList


        For loopIndex = 0 To _cycleInstanceList.Count - 1
            cloneCycleRunList.AddCycleInstance(CType(CType(_cycleInstanceList(loopIndex), CycleInstance).Clone, CycleInstance))
        Next

        clone = cloneCycleRunList
    End Function

    ''' <summary>
    ''' Compared as plain integers against runOrder in ExtractCycleRunList, where step is 0, order
    ''' is 1 and random is 2.
    ''' </summary>
    Friend Enum runOrderDefinition
        runOrderStep
        runOrderOrder
        runOrderRandom
    End Enum

    ''' <summary>
    ''' Expands the instance list so each instance appears `times` times. Order mode groups repeats
    ''' together: A A B B. Step and random modes repeat the whole sequence: A B A B. Random mode
    ''' then shuffles that result. The first appearance of each instance is the original object and
    ''' the rest are clones. A times value of 0 or less, or an unmatched runOrder, leaves the list
    ''' empty.
    ''' </summary>
    Friend Sub ExtractCycleRunList(ByVal times As Integer, ByVal runOrder As Integer, ByVal sameVial As Boolean)
        Dim indexLoop As Integer
        Dim loopIndex As Integer
        Dim existingInstance As CycleInstance
        Dim newInstance As CycleInstance
        Dim NewList As New ArrayList
        Dim RandomNumbers As ArrayList
        Dim RandomizedList As New ArrayList

        If runOrder = runOrderDefinition.runOrderOrder Then
            For indexLoop = 0 To cycleInstanceList.Count - 1 Step 1
                existingInstance = CType(_cycleInstanceList(indexLoop), CycleInstance)
                For loopIndex = 1 To times Step 1
                    If loopIndex = 1 Then
                        NewList.Add(existingInstance)
                    Else
                        newInstance = CType(existingInstance.Clone(), CycleInstance)
                        If sameVial Then
                            ' With sameVial, each clone keeps a reference back to the original
                            ' instance it came from.
                            newInstance.cycleInstanceRef = existingInstance
                        End If
                        NewList.Add(newInstance)
                    End If
                Next loopIndex
            Next indexLoop
        End If

        If runOrder = runOrderDefinition.runOrderStep Or runOrder = runOrderDefinition.runOrderRandom Then
            For loopIndex = 1 To times Step 1
                For indexLoop = 0 To cycleInstanceList.Count - 1 Step 1
                    existingInstance = CType(_cycleInstanceList(indexLoop), CycleInstance)
                    If loopIndex = 1 Then
                        NewList.Add(existingInstance)
                    Else
                        newInstance = CType(existingInstance.Clone(), CycleInstance)
                        If sameVial Then
                            newInstance.cycleInstanceRef = existingInstance
                        End If
                        NewList.Add(newInstance)
                    End If

                Next indexLoop
            Next loopIndex
        End If

        If runOrder = runOrderDefinition.runOrderRandom Then
            ' Always seeds from MethodManager.Instance.RandomSeed, so the same seed and list
            ' length give the same shuffle.
            RandomNumbers = RandomizeList(0, NewList.Count - 1, True, MethodManager.Instance.RandomSeed)

            For indexLoop = 0 To RandomNumbers.Count - 1 Step 1
                RandomizedList.Add(NewList(CType(RandomNumbers(indexLoop), Integer)))
            Next indexLoop
            NewList = Nothing
            NewList = RandomizedList
        End If

        ' Replaces the list object rather than clearing it, so lists previously returned by
        ' cycleInstanceList keep their old contents.
        _cycleInstanceList = Nothing
        _cycleInstanceList = NewList

    End Sub

    ''' <summary>
    ''' Returns every integer from startNumber to endNumber exactly once, in random order. Drawing
    ''' repeats, and numbers already taken are thrown away, until all values are collected. If
    ''' endNumber is less than startNumber, the result is empty.
    ''' </summary>
    Friend Shared Function RandomizeList(ByVal startNumber As Integer, ByVal endNumber As Integer, ByVal useSeed As Boolean, ByVal seed As Integer) As ArrayList
        Dim Result As New ArrayList
        Dim randomNumber As Random

        If useSeed Then
            randomNumber = New Random(seed)
        Else
            randomNumber = New Random
        End If

        Do While Result.Count < (endNumber - startNumber + 1)
            ' Random.Next treats its upper bound as exclusive, so endNumber + 1 makes endNumber
            ' reachable.
            Dim randNr As Integer = randomNumber.Next(startNumber, endNumber + 1)
            Dim indexLoop As Integer
            Dim IsInList As Boolean = False
            ' Linear duplicate check, so the whole draw costs about quadratic time in the range
            ' size.
            For indexLoop = 0 To Result.Count - 1 Step 1
                If randNr = CType(Result(indexLoop), Integer) Then
                    IsInList = True
                End If
            Next indexLoop
            If Not IsInList And randNr < endNumber + 1 Then
                Result.Add(randNr)
            End If
        Loop

        Return Result

    End Function

    ''' <summary>
    ''' Appends each cycle code's APROGCode followed by a newline, in list order, to the caller's
    ''' builder.
    ''' </summary>
    Friend Sub CreateAprogCode(ByRef methodString As StringBuilder)
        Dim indexLoop As Integer
        Dim cycleCode As CycleCode
        For indexLoop = 0 To cycleCodeList.Count - 1 Step 1

            cycleCode = CType(cycleCodeList(indexLoop), CycleCode)

            methodString.Append(cycleCode.APROGCode & System.Environment.NewLine)

        Next indexLoop
    End Sub

    Friend Function GetCycleInstance(ByVal index As Integer) As CycleInstance
        Return (CType(_cycleInstanceList(index), CycleInstance))
    End Function

    ''' <summary>
    ''' Creates the list on first use. When Add returns a negative value, the value is written
    ''' through ItemValue instead, so a repeated fieldId updates the existing entry.
    ''' </summary>
    Friend Sub AddPositionSolutionsNames(ByVal fieldId As String, ByVal solutionName As String)
        If _positionSolutionNames Is Nothing Then
            _positionSolutionNames = New KeyValueList
        End If
        If _positionSolutionNames.Add(fieldId, solutionName) < 0 Then
            _positionSolutionNames.ItemValue(fieldId) = solutionName
        End If
    End Sub

    ''' <summary>
    ''' Leaves an empty list rather than Nothing, so later lookups through PositionSolutionNamesList
    ''' find a list.
    ''' </summary>
    Friend Sub ResetPositionSolutionNamesList()
        _positionSolutionNames = Nothing
        _positionSolutionNames = New KeyValueList
    End Sub

    ''' <summary>
    ''' Only overwrites variables that already exist. Unknown fieldIds are ignored.
    ''' methodVariableValues must have been set before this is called.
    ''' </summary>
    Friend Sub UpdateWithPositions(ByVal fieldId As String, ByVal position As String)
        If _methodVariableValues.IndexOf(fieldId) > -1 Then
            _methodVariableValues.ItemValue(fieldId) = position
        End If
    End Sub

    Friend Function GetVariableValue(ByVal variableName As String) As String
        ' Returns Nothing when no variable values have been assigned, rather than failing.
        If _methodVariableValues Is Nothing Then
            Return Nothing
        Else
            Return CType(_methodVariableValues.ItemValue(variableName), String)
        End If

    End Function

End Class
