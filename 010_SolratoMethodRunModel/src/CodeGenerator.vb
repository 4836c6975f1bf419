' Turns a method's blocks and cycles into one CycleRunList that holds the ordered cycle instances
' for a run. Both shared functions follow the same path. They collect a CycleCode for each cycle
' connected to a block and check each block's cycle link and reoccurrence target. They get a
' CycleRunList per block and apply each block's Times, RunOrder and SameVial. They then merge
' reoccurring blocks into the block they name and append the non-reoccurring lists in GetBlocks
' order. A last pass, using MethodManager.Instance and its instrument-specific generator, attaches
' settings-transition code wherever consecutive instances change block.
Option Explicit On 

Imports System
Imports Solrato.MethodRun.Util
Imports Solrato.LogManagement

Friend Class CodeGenerator

    ''' <summary>
    ''' Assigned by the constructor and used by both shared functions to log each error just before
    ''' the matching MethodGenerationException is thrown.
    ''' </summary>
    Private Shared _log As log4net.ILog

    Friend Sub New()
        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub

    ''' <summary>
    ''' Only cycles connected to a block get code. Throws MethodGenerationException when a block
    ''' has no cycle, when it reoccurs in itself, in a missing block or in a reoccurring block,
    ''' or when its code cannot be stored.
    ''' </summary>
    Friend Shared Function GenerateMethod(ByVal cycleCollection As Cycles, ByVal blockCollection As Blocks) As CycleRunList
        ' Maps cycle Id to the CycleCode generated for that cycle. Cycles not connected to any
        ' block are left out, and each block later fetches its cycle's code from here by Id.
        Dim cyclesDictionary As New KeyValueList
        For Each cycle As Cycle In cycleCollection.GetCycles
            If (cycle.IsCycleConnectedToBlock) Then
                Dim cycleCode As CycleCode = cycle.GenerateMdlCode
                cyclesDictionary.Add(cycleCode.cycleId, cycleCode)
            End If
        Next
        Dim currentBlock As Block = Nothing

        ' Maps block Id to the CycleRunList returned by that block's GenerateMDLCode. Entries are
        ' added in GetBlocks order.
        Dim blockGeneratedCodesDictionary As New KeyValueList

        'call generate on each block and put it in list
        For Each tmpBlock As Block In blockCollection.GetBlocks
            currentBlock = tmpBlock
            ' Checked first, so an unconnected block fails before any reoccurrence check or code
            ' generation, and the function returns nothing partial.
            If Not currentBlock.IsBlockConnectedToCycle Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " is not connected to a cycle.")
                Throw New MethodGenerationException(MethodGenerationExceptionType.connectionFailure, "Block: " & currentBlock.Name & " is not connected to a cycle.")
            End If
            ' A reoccurring block must name another block that exists and is not reoccurring.
            ' A self-reference is rejected before the existence check.
            If currentBlock.Reoccurring Then
                'If the block reoccures in it self, we have a failure -> exception must be thrown
                If currentBlock.BlockWhenStatement.ReoccurringInBlock = currentBlock.Id Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in itself.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Block: " & currentBlock.Name & " reoccure in itself.")
                End If
                ' GetBlock is called a second time, only when the first call finds the target, to
                ' read its Reoccurring flag. Example: if A reoccurs in B and B reoccurs in C, then
                ' when A is checked B is reoccurring, so A is rejected.
                If blockCollection.GetBlock(currentBlock.BlockWhenStatement.ReoccurringInBlock) Is Nothing Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in a non existing block.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Block: " & currentBlock.Name & " reoccure in a non existing block.")
                ElseIf blockCollection.GetBlock(currentBlock.BlockWhenStatement.ReoccurringInBlock).Reoccurring Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in a reoccurring block.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Block: " & currentBlock.Name & " reoccure in a reoccurring block.")
                End If
            End If
            ' The block's cycle is looked up by Id in cyclesDictionary, so every block that uses
            ' the same cycle receives the CycleCode stored for that cycle.
            Dim currentCycle As Cycle = currentBlock.CycleReference
            Dim cc As CycleCode = cyclesDictionary.ItemValue(currentCycle.Id)
            Dim addedIndex As Integer
            ' A result of -1 from Add is treated as failure and aborts the whole generation.
            addedIndex = blockGeneratedCodesDictionary.Add(currentBlock.Id, currentBlock.GenerateMDLCode(cc))
            If addedIndex = -1 Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " it is not possible to add item to the keyValueList.")
                Throw New MethodGenerationException(MethodGenerationExceptionType.keyValueListFailure, "It is not possible to generate code for the whole method.")
            End If
        Next

        Dim j As Integer
        ' Runs over every generated list before any merging starts. This means each block's list
        ' already reflects its Times, RunOrder (cast to Integer) and SameVial when the
        ' reoccurrence merge below reads it.
        For j = 0 To blockGeneratedCodesDictionary.Count - 1
            Dim blockInDic As Block = blockCollection.GetBlock(blockGeneratedCodesDictionary(j).Key)
            If blockInDic Is Nothing Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " does not exist but method has been generated for that block.")
                Throw New MethodGenerationException(MethodGenerationExceptionType.missingData, "Block: " & currentBlock.Name & "does not exist but method has been generated for that block.")
            End If
            CType(blockGeneratedCodesDictionary(j).Value, CycleRunList).ExtractCycleRunList(blockInDic.Times, CType(blockInDic.RunOrder, Integer), blockInDic.SameVial)
        Next

        Dim cycleCodes As New CycleRunList
        Dim i As Integer
        ' Copies each cycle's CycleCode into the result in the dictionary's index order, looking
        ' each key up again to get its value.
        For i = 0 To cyclesDictionary.Count - 1
            cycleCodes.AddCycleCode(cyclesDictionary.ItemValue(cyclesDictionary(i).Key))
        Next

        'insert all reoccuring blocks into the non reoccuring blocks
        Dim cr As CycleRunList
        Dim rcr As CycleRunList
        For Each nonReoccuringBlock As Block In blockCollection.GetBlocks
            ' Only non-reoccurring blocks are appended; a reoccurring block appears only
            ' inside the block it names. One that names another reoccurring block is rejected
            ' by the checks above.
            If Not nonReoccuringBlock.Reoccurring Then
                ' cr is the non-reoccurring block's own list. Every reoccurring list that names
                ' this block is inserted into it before it is appended, so its instances enter
                ' cycleCodes once, in GetBlocks order.
                cr = CType(blockGeneratedCodesDictionary.ItemValue(nonReoccuringBlock.Id), CycleRunList)
                For Each reoccuringBlock As Block In blockCollection.GetBlocks
                    ' String.Compare without options is case-sensitive, and a result of 0 means
                    ' this reoccurring block names the current non-reoccurring block.
                    If reoccuringBlock.Reoccurring AndAlso String.Compare(nonReoccuringBlock.Id, reoccuringBlock.BlockWhenStatement.ReoccurringInBlock) = 0 Then
                        rcr = CType(blockGeneratedCodesDictionary.ItemValue(reoccuringBlock.Id), CycleRunList)
                        ' every is 0 when the interval is statusNone, otherwise the Every or
                        ' Distribute value. When none of the three states is set it is not
                        ' assigned here, and VB keeps a loop-local Dim's value from the
                        ' previous pass, which is 0 on the first pass.
                        Dim every As Integer
                        If reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone Then
                            every = 0
                        ElseIf reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                            every = reoccuringBlock.BlockWhenStatement.Every
                        ElseIf reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                            every = reoccuringBlock.BlockWhenStatement.Distribute
                        End If
                        ' Example: a reoccurring block with IntervalSettings statusEvery and Every
                        ' 3 passes every = 3 along with its First and Last values. With
                        ' statusDistribute it passes Distribute instead, and with statusNone it
                        ' passes 0.
                        cr.InsertCycleInstanceList(rcr, reoccuringBlock.BlockWhenStatement.ReoccurringInBlock, reoccuringBlock.BlockWhenStatement.IntervalSettings, every, reoccuringBlock.BlockWhenStatement.First, reoccuringBlock.BlockWhenStatement.Last)
                    End If
                Next
                cycleCodes.AppendCycleInstanceList(cr)
            End If
        Next
        'establish set of initial settings
        Dim codeAt As String = ""
        ' codeAt holds the block Id of the previous instance. Example with instances of blocks A,
        ' A, B, A: instance 0 gets code from the method settings to A, instance 1 gets none,
        ' instance 2 gets code from A to B, and instance 3 gets code from B to A.
        For cic As Integer = 0 To cycleCodes.cycleInstanceList.Count - 1
            ' New containers are created on each pass, so each instance that gets code owns its
            ' own field and variable data. An instance with no block change has none of the three
            ' members assigned.
            Dim ifData As New FieldDataContainer
            Dim ivData As New KeyValueList

            Dim ci As CycleInstance = CType(cycleCodes.cycleInstanceList.Item(cic), CycleInstance)
            ' Blocks are looked up through MethodManager.Instance rather than blockCollection, so
            ' each instance's blockId must be known to MethodManager.
            Dim block As Block = MethodManager.Instance.GetBlock(ci.blockId)
            If Not String.IsNullOrEmpty(codeAt) Then
                If Not codeAt.Equals(ci.blockId) Then
                    Dim previusBlock As Block = MethodManager.Instance.GetBlock(codeAt)
                    ci.initialSettingsMDLCode = MethodManager.Instance.InstrumentSpecificMdlDll.GenerateBlockCode(block.BlockSettingsItem, previusBlock.BlockSettingsItem, ifData, ivData, "CycleInstance" & cic).ToString
                    ci.codeBetweenCyclesFields = ifData
                    ci.codeBetweenCyclesVariables = ivData
                End If
            Else
                ' Only the first instance's block can set the method's pre-run temperature, and
                ' only when both flags are true. It is set before that block's code is generated.
                If (MethodManager.Instance.useMethodSettingTemperatureBeforeRun And block.useTemperature) Then
                    MethodManager.Instance.MethodSettingTemperatureBeforeRunValue = block.TemperatureValue
                End If
                ' The first instance's transition is generated against the method-wide settings
                ' instead of a previous block. Each call gets a name of "CycleInstance" plus the
                ' index, for example CycleInstance0.
                ci.initialSettingsMDLCode = MethodManager.Instance.InstrumentSpecificMdlDll.GenerateBlockCode(block.BlockSettingsItem, _
                    MethodManager.Instance.MethodSettingsItem, ifData, ivData, "CycleInstance" & cic).ToString
                ci.codeBetweenCyclesFields = ifData
                ci.codeBetweenCyclesVariables = ivData
            End If
            codeAt = ci.blockId
        Next

        'method area
        Dim fd As FieldDataContainer = New FieldDataContainer
        Dim ml As KeyValueList = New KeyValueList
        ' Start code is generated once from the method and run settings. fd and ml are passed to
        ' the call and then stored on the result next to the code.
        cycleCodes.methodMainStartCode = MethodManager.Instance.InstrumentSpecificMdlDll.GenerateMainStartCode(MethodManager.Instance.MethodSettingsItem, MethodManager.Instance.RunSettingsItem, fd, ml).ToString
        cycleCodes.methodVariableFields = fd
        cycleCodes.methodVariableValues = ml

        ' The result holds the cycle codes, the merged instance list with per-instance transition
        ' code, and the method start code.
        Return cycleCodes
    End Function


    ''' <summary>
    ''' Uses the same validation, merging and settings pass as GenerateMethod, but asks cycles for
    ''' no code and produces no method start code. cycleCounters is read by block position, so it
    ''' needs at least one entry per block, in GetBlocks order.
    ''' </summary>
    Public Shared Function SimulateMethodGeneration(ByVal cycleCollection As Cycles, ByVal blockCollection As Blocks, ByVal cycleCounters As ArrayList) As CycleRunList
        Dim cyclesDictionary As New KeyValueList
        For Each cycle As Cycle In cycleCollection.GetCycles
            If (cycle.IsCycleConnectedToBlock) Then
                ' Cycles are not asked to generate code here. Each CycleCode is created from the
                ' cycle Id alone.
                Dim cycleCode As New CycleCode(cycle.Id)
                cyclesDictionary.Add(cycleCode.cycleId, cycleCode)
            End If
        Next
        Dim currentBlock As Block = Nothing

        Dim blockGeneratedCodesDictionary As New KeyValueList

        'call simulate on each block and put it in list
        Dim z As Integer
        ' Uses an index loop rather than For Each, so block z can be paired with cycleCounters
        ' item z. If there are fewer counters than blocks, ArrayList.Item throws.
        For z = 0 To blockCollection.GetBlocks.Count - 1
            currentBlock = CType(blockCollection.GetBlocks.Item(z), Block)
            If Not currentBlock.IsBlockConnectedToCycle Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " is not connected to a cycle.")
                ' User messages here call a block an assay step, while the log lines keep the
                ' GenerateMethod prefix.
                Throw New MethodGenerationException(MethodGenerationExceptionType.connectionFailure, "Assay step """ & currentBlock.Name & """ is not connected to a cycle.")
            End If
            If currentBlock.Reoccurring Then
                'If the block reoccures in it self, we have a failure -> exception must be thrown
                If currentBlock.BlockWhenStatement.ReoccurringInBlock = currentBlock.Id Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in itself.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Assay step """ & currentBlock.Name & """ reoccur in itself.")
                End If
                If blockCollection.GetBlock(currentBlock.BlockWhenStatement.ReoccurringInBlock) Is Nothing Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in a non existing block.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Assay step """ & currentBlock.Name & """ reoccur in a non existing assay step.")
                ElseIf blockCollection.GetBlock(currentBlock.BlockWhenStatement.ReoccurringInBlock).Reoccurring Then
                    _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " reoccure in a reoccurring block.")
                    Throw New MethodGenerationException(MethodGenerationExceptionType.reoccuringFailure, "Assay step """ & currentBlock.Name & """ reoccur in a reoccurring assay step.")
                End If
            End If
            Dim currentCycle As Cycle = currentBlock.CycleReference
            Dim cc As CycleCode = cyclesDictionary.ItemValue(currentCycle.Id)
            Dim addedIndex As Integer
            ' Each block simulates from its cycle's CycleCode and its own counter instead of
            ' generating MDL code. The resulting list is stored under the block Id, just as in
            ' GenerateMethod.
            addedIndex = blockGeneratedCodesDictionary.Add(currentBlock.Id, currentBlock.SimulateCodeGeneration(cc, cycleCounters.Item(z)))
            If addedIndex = -1 Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " it is not possible to add item to the keyValueList.")
                Throw New MethodGenerationException(MethodGenerationExceptionType.keyValueListFailure, "It is not possible to generate code for the whole method.")
            End If
        Next

        Dim j As Integer
        For j = 0 To blockGeneratedCodesDictionary.Count - 1
            Dim blockInDic As Block = blockCollection.GetBlock(blockGeneratedCodesDictionary(j).Key)
            If blockInDic Is Nothing Then
                _log.Error("GenerateMethod: The block " & currentBlock.Id & " " & currentBlock.Name & " does not exist but method has been generated for that block.")
                Throw New MethodGenerationException(MethodGenerationExceptionType.missingData, "Block: " & currentBlock.Name & "does not exist but method has been generated for that block.")
            End If
            ' As in GenerateMethod, every list gets its block's Times, RunOrder and SameVial
            ' before any reoccurring list is inserted.
            CType(blockGeneratedCodesDictionary(j).Value, CycleRunList).ExtractCycleRunList(blockInDic.Times, CType(blockInDic.RunOrder, Integer), blockInDic.SameVial)
        Next

        Dim cycleCodes As New CycleRunList
        Dim i As Integer
        For i = 0 To cyclesDictionary.Count - 1
            cycleCodes.AddCycleCode(cyclesDictionary.ItemValue(cyclesDictionary(i).Key))
        Next

        'insert all reoccuring blocks into the non reoccuring blocks
        Dim cr As CycleRunList
        Dim rcr As CycleRunList
        For Each nonReoccuringBlock As Block In blockCollection.GetBlocks
            If Not nonReoccuringBlock.Reoccurring Then
                cr = CType(blockGeneratedCodesDictionary.ItemValue(nonReoccuringBlock.Id), CycleRunList)
                For Each reoccuringBlock As Block In blockCollection.GetBlocks
                    If reoccuringBlock.Reoccurring AndAlso String.Compare(nonReoccuringBlock.Id, reoccuringBlock.BlockWhenStatement.ReoccurringInBlock) = 0 Then
                        rcr = CType(blockGeneratedCodesDictionary.ItemValue(reoccuringBlock.Id), CycleRunList)
                        Dim every As Integer
                        If reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusNone Then
                            every = 0
                        ElseIf reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery Then
                            every = reoccuringBlock.BlockWhenStatement.Every
                        ElseIf reoccuringBlock.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusDistribute Then
                            every = reoccuringBlock.BlockWhenStatement.Distribute
                        End If
                        ' every follows the same rule as in GenerateMethod: 0 for statusNone,
                        ' otherwise the Every or Distribute value.
                        cr.InsertCycleInstanceList(rcr, reoccuringBlock.BlockWhenStatement.ReoccurringInBlock, reoccuringBlock.BlockWhenStatement.IntervalSettings, every, reoccuringBlock.BlockWhenStatement.First, reoccuringBlock.BlockWhenStatement.Last)
                    End If
                Next
                cycleCodes.AppendCycleInstanceList(cr)
            End If
        Next

        'establish set of initial settings
        Dim codeAt As String = ""
        For cic As Integer = 0 To cycleCodes.cycleInstanceList.Count - 1
            Dim ifData As New FieldDataContainer
            Dim ivData As New KeyValueList

            Dim ci As CycleInstance = CType(cycleCodes.cycleInstanceList.Item(cic), CycleInstance)
            Dim block As Block = MethodManager.Instance.GetBlock(ci.blockId)
            ' Transition code is generated only when the block changes between consecutive
            ' instances. The first instance is compared with the method-wide settings.
            If Not String.IsNullOrEmpty(codeAt) Then
                If Not codeAt.Equals(ci.blockId) Then
                    Dim previusBlock As Block = MethodManager.Instance.GetBlock(codeAt)
                    ci.initialSettingsMDLCode = MethodManager.Instance.InstrumentSpecificMdlDll.GenerateBlockCode(block.BlockSettingsItem, previusBlock.BlockSettingsItem, ifData, ivData, "CycleInstance" & cic).ToString
                    ci.codeBetweenCyclesFields = ifData
                    ci.codeBetweenCyclesVariables = ivData
                End If
            Else
                ci.initialSettingsMDLCode = MethodManager.Instance.InstrumentSpecificMdlDll.GenerateBlockCode(block.BlockSettingsItem, _
                    MethodManager.Instance.MethodSettingsItem, ifData, ivData, "CycleInstance" & cic).ToString
                ci.codeBetweenCyclesFields = ifData
                ci.codeBetweenCyclesVariables = ivData
                ' Unlike GenerateMethod, the pre-run temperature is set after the first instance's
                ' block code is generated, not before it.
                If (MethodManager.Instance.useMethodSettingTemperatureBeforeRun And block.useTemperature) Then
                    MethodManager.Instance.MethodSettingTemperatureBeforeRunValue = block.TemperatureValue
                End If
            End If
            codeAt = ci.blockId
        Next
        ' No main start code is generated here, so the start code and method variable members stay
        ' as the new CycleRunList left them.
        Return cycleCodes
    End Function
End Class
