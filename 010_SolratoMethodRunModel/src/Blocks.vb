Imports Solrato.MethodRun.Util
Imports System.Xml
Imports log4net

''' <summary>
''' Ordered list of blocks keyed by id; list order is run order. Each reoccurring block is
''' expected to sit in an unbroken run directly after its parent top-level block.
''' SetBlockAsReoccurring and MoveTopLevelBlock keep this layout, and RemoveReoccurringBlocks
''' only collects that run.
''' </summary>
Friend Class Blocks

    Private Const _BLOCKS_SECTION_NAME As String = "blocks"
    Private Const _EXCEPTION_MOVE_BLOCK_RECOVERY_FALIED As String = "It was not possible to insert the block in it's original position"
    Private Const _EXCEPTION_COULD_NOT_GENERATE_UNIQUE_BLOCK_NAME As String = "It was not possible to create a unique block name."

    Private _blocksCollection As KeyValueList
    Private _idGenerator As IdGenerator
    Private Shared _log As ILog

    Friend Sub New()
        _blocksCollection = New KeyValueList()
        _idGenerator = New IdGenerator("Block", 1)
        _log = Solrato.LogManagement.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    ''' <summary>
    ''' Appends to the current collection without clearing it. Block elements are added in
    ''' document order, which becomes run order, and other child elements are skipped.
    ''' </summary>
    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)
        Dim lBlocksNode As XmlNode = node.SelectSingleNode(_BLOCKS_SECTION_NAME)
        If lBlocksNode Is Nothing Then Throw New ModelException("Blocks.Load: Section does not exist (blocks).")

        ' The id generator is read from the same blocks element that Save writes it to.
        _idGenerator.Load(lBlocksNode, version)
        Dim blockNode As XmlNode
        Dim newBlock As Block
        For Each blockNode In lBlocksNode
            If blockNode.Name.Equals("block") Then
                newBlock = New Block(blockNode.Attributes("blockid").Value)
                newBlock.Load(blockNode, version)
                _blocksCollection.Add(newBlock.Id, newBlock)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only updates blocks already added by Load. Block elements with unknown ids are ignored,
    ''' and their order in the file does not change the run order.
    ''' </summary>
    Friend Sub LoadRunSettings(ByVal node As XmlNode, ByVal version As String)
        Dim lBlocksNode As XmlNode = node.SelectSingleNode(_BLOCKS_SECTION_NAME)
        If lBlocksNode Is Nothing Then Throw New ModelException("Blocks.LoadRunSettings: Section does not exist (blocks).")

        ' Load Blocks
        Dim blockNode As XmlNode
        Dim existingBlock As Block
        For Each blockNode In lBlocksNode
            If blockNode.Name.Equals("block") Then
                existingBlock = GetBlock(blockNode.Attributes("blockid").Value)
                If existingBlock IsNot Nothing Then
                    existingBlock.LoadRunSettings(blockNode, version)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always appends a new blocks element under node. With saveMethodTemplate True, whole
    ''' blocks are written; otherwise only their run settings are written.
    ''' </summary>
    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode, ByVal saveMethodTemplate As Boolean)
        Dim blocksNode As XmlElement
        blocksNode = method.CreateElement(_BLOCKS_SECTION_NAME)
        node.AppendChild(blocksNode)

        _idGenerator.Save(method, blocksNode)

        For Each entry As DictionaryEntry In _blocksCollection
            With CType(entry.Value, Block)
                If saveMethodTemplate Then
                    .Save(method, blocksNode)
                Else
                    .SaveRunSettings(method, blocksNode)
                End If
            End With
        Next 'entry
    End Sub

    ''' <returns>A free id to use for a block</returns>
    Friend Function GetNextFreeBlockId() As String
        Return _idGenerator.GetNextId()
    End Function

    ''' <summary>
    ''' Returns the prefix plus the lowest unused positive number. Example: with Block1 and
    ''' Block2 taken and prefix "Block", it returns "Block3". The match is case-sensitive,
    ''' unlike BlockNameExist. It throws once 10000 candidates are taken.
    ''' </summary>
    Friend Function GetNewDefaultBlockName(ByVal prefix As String) As String
        Dim counter As Integer = 0
        Dim newDefaultBlockName As String
        Dim nameFound As Boolean = False
        Do
            counter = counter + 1
            newDefaultBlockName = prefix & counter.ToString()

            ' To avoid an endless loop...
            If counter > 10000 Then
                Throw New BlocksException(_EXCEPTION_COULD_NOT_GENERATE_UNIQUE_BLOCK_NAME)
            End If

            nameFound = True
            For Each entry As DictionaryEntry In _blocksCollection
                If CType(entry.Value, Block).Name.Equals(newDefaultBlockName) Then
                    nameFound = False
                    Exit For
                End If
            Next 'entry
        Loop While Not nameFound

        Return newDefaultBlockName
    End Function

    Friend Function GetBlock(ByVal blockId As String) As Block
        Return CType(_blocksCollection.ItemValue(blockId), Block)
    End Function

    Friend Function GetAllBlockKeys() As ArrayList
        Return _blocksCollection.GetAllKeys
    End Function

    ''' <summary>
    ''' Appends at the end, because GetBlockIndex(Nothing) returns Count. Returns False if the
    ''' id is already present.
    ''' </summary>
    Friend Function InsertBlock(ByVal blockItem As Block) As Boolean
        ' If block already exist, then do nothing
        If GetBlock(blockItem.Id) IsNot Nothing Then Return False

        Dim index As Integer = GetBlockIndex(Nothing)
        If index = -1 Then
            ' Block not too be placed in this instance
            Return False
        End If

        Return InsertBlock(index, blockItem)
    End Function

    Friend Function InsertBlock(ByVal positionBlockId As String, ByVal blockItem As Block) As Boolean
        Return InsertBlock(positionBlockId, blockItem, True)
    End Function

    ''' <summary>
    ''' Inserts a block based upon where it should be inserted
    ''' </summary>
    ''' <param name="positionBlockId">the id of the block the new block should be inserted before or after</param>
    ''' <param name="blockItem">the block to be inserted</param>
    ''' <param name="before">are we to insert before or after the ID specified in positionBlockId</param>
    Friend Function InsertBlock(ByVal positionBlockId As String, ByVal blockItem As Block, ByVal before As Boolean) As Boolean
        ' If block already exist, then do nothing
        If GetBlock(blockItem.Id) IsNot Nothing Then Return False

        Dim targetBlock As Block = GetBlock(positionBlockId)
        If targetBlock Is Nothing Then
            ' Position does not exist
            Return False
        End If

        Dim index As Integer = GetBlockIndex(targetBlock)
        If index = -1 Then
            ' Block not too be placed in this instance
            Return False
        End If

        ' A found block always has an index below Count, so inserting after the last block
        ' appends at Count. Positions are in the flat list, regardless of level.
        If Not before And _blocksCollection.Count > index Then
            index = index + 1
        End If

        Return InsertBlock(index, blockItem)
    End Function

    ''' <summary>
    ''' Blocks that reoccur in the removed block keep its id in ReoccurringInBlock; nothing here
    ''' updates them.
    ''' </summary>
    Friend Function RemoveBlock(ByVal blockId As String) As Boolean
        Dim targetBlock As Block = GetBlock(blockId)
        If targetBlock Is Nothing Then
            Return False
        End If
        Return _blocksCollection.Remove(targetBlock.Id)
    End Function

    ''' <summary>
    ''' Moves a block before or after a SAMELEVEL block
    ''' </summary>
    ''' <param name="blockId">the id of the block that should be moved</param>
    ''' <param name="newPosition">the id of the block the moving block should be moved after or before</param>
    ''' <returns>true or false based upon if the move was performed</returns>
    ''' <remarks>For this method to work the positionId must be the same level as the moving block, either topLevel or reoccurring In.
    ''' This is not the case when a block is set as reoccurring through the user interface. Use the method SetBlockAsReOccurring to
    ''' move reoccurring blocks.</remarks>
    Friend Function MoveBlock(ByVal blockId As String, ByVal newPosition As String) As Boolean
        Return MoveBlock(blockId, newPosition, True)
    End Function

    ''' <summary>
    ''' Works by removing and then reinserting. If any step after removal fails, the block goes
    ''' back to its original index and False is returned. If even that fails, BlocksException is
    ''' thrown and the block is no longer in the list.
    ''' </summary>
    Friend Function MoveBlock(ByVal blockId As String, ByVal newPosition As String, ByVal before As Boolean) As Boolean

        Dim targetBlock As Block = GetBlock(blockId)
        If targetBlock Is Nothing Then
            ' Block does not exist
            Return False
        End If

        ' Taken before removal, so recovery restores the original position.
        Dim targetIndex As Integer = GetBlockIndex(targetBlock)

        ' Remove item
        If Not RemoveBlock(blockId) Then
            Return False
        End If

        ' Insert at new position

        Dim positionBlock As Block = GetBlock(newPosition)
        If positionBlock Is Nothing Then
            ' Position does not exist, try to recover
            If Not InsertBlock(targetIndex, targetBlock) Then
                _log.Error("MoveBlock: Excpetion1, it is not possible to insert block at it's original position. BlockID=" & targetBlock.Id & " Position: " & targetIndex)
                Throw New BlocksException(_EXCEPTION_MOVE_BLOCK_RECOVERY_FALIED)
            End If
            Return False
        End If

        ' This index is in the list without the moving block. Example: moving A after C in
        ' A,B,C,D gives B,C,D with C at 1, so A is inserted at 2 and the list becomes B,C,A,D.
        Dim positionIndex As Integer = GetBlockIndex(positionBlock)
        If positionIndex = -1 Then
            ' Block not too be placed in this instance, try to recover
            If Not InsertBlock(targetIndex, targetBlock) Then
                _log.Error("MoveBlock: Exception2, it is not possible to insert block at it's original position. BlockID=" & targetBlock.Id & " Position: " & targetIndex)
                Throw New BlocksException(_EXCEPTION_MOVE_BLOCK_RECOVERY_FALIED)
            End If
            Return False
        End If

        If Not before And _blocksCollection.Count > positionIndex Then
            positionIndex = positionIndex + 1
        End If

        If Not InsertBlock(positionIndex, targetBlock) Then
            ' Could not insert the block at its new position, try to recover
            If Not InsertBlock(targetIndex, targetBlock) Then
                _log.Error("MoveBlock: Exception3, it is not possible to insert block at it's original position. BlockID=" & targetBlock.Id & " Position: " & targetIndex)
                Throw New BlocksException(_EXCEPTION_MOVE_BLOCK_RECOVERY_FALIED)
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets a toplevel block to run in another toplevel block based upon the idOfBlockToMove parameter, 
    ''' the new block id is based upon choosing the "default" toplevel block. It's not possible to set 
    ''' reoccurring blocks within another reoccurring block. For more ability an overloaded method is 
    ''' implemented "SetBlockAsReoccurring(ByVal idOfBlockToMove As String, ByVal idOfBlockToReoccurIn As String). 
    ''' This method is used in the 5.1 UI.
    ''' </summary>
    ''' <param name="idOfBlockToMove">The id of the block to be set as reoccurring</param>
    ''' <returns>True/False based upon if the command succeeed or not</returns>
    Friend Function SetBlockAsReoccurring(ByVal idOfBlockToMove As String) As Boolean
        ' Find new position for the block
        Dim blockToReOccurIn = GetDefaultTopLevelBlock(idOfBlockToMove)

        ' If not found, return false. This should not happen in 5.x.
        If String.IsNullOrEmpty(blockToReOccurIn) Then
            Return False
        Else
            ' Set block in position
            Return SetBlockAsReoccurring(idOfBlockToMove, blockToReOccurIn)
        End If
    End Function

    ''' <summary>
    ''' The block goes after the last block already reoccurring in the target, or directly after
    ''' the target if there is none, so the target's group stays contiguous.
    ''' </summary>
    Friend Function SetBlockAsReoccurring(ByVal idOfBlockToMove As String, ByVal idOfBlockToReoccurIn As String) As Boolean

        Dim positionBlockId As String = GetLastReoccurringBlock(idOfBlockToReoccurIn)
        If String.IsNullOrEmpty(positionBlockId) Then
            positionBlockId = idOfBlockToReoccurIn
        End If
        Return SetBlockAsReoccurring(idOfBlockToMove, idOfBlockToReoccurIn, positionBlockId, False)
    End Function

    ''' <summary>
    ''' Sets toplevel block as reoccurring
    ''' </summary>
    ''' <param name="idOfBlockToMove">The id of the toplevel block to move</param>
    ''' <param name="idOfBlockToReoccurIn">The block to reoccur in</param>
    ''' <param name="positionRelativeToBlockId">The block to  move before or after (must be a reoccuring block)</param>
    ''' <param name="before">True = before, False = after</param>
    Friend Function SetBlockAsReoccurring(ByVal idOfBlockToMove As String, ByVal idOfBlockToReoccurIn As String, ByVal positionRelativeToBlockId As String, ByVal before As Boolean) As Boolean
        ' Block to move must exist
        Dim BlockToMove As Block = GetBlock(idOfBlockToMove)
        If BlockToMove Is Nothing Then
            _log.Debug("SetBlockAsReoccurring: Block to move does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' positionRelativeToBlockId='" & positionRelativeToBlockId & "' before='" & before.ToString())
            Return False
        End If

        ' Relative block must exist
        If GetBlock(positionRelativeToBlockId) Is Nothing Then
            _log.Debug("SetBlockAsReoccurring: New block position does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' positionRelativeToBlockId='" & positionRelativeToBlockId & "' before='" & before.ToString())
            Return False
        End If

        ' Block to reoccur In must exist
        If GetBlock(idOfBlockToReoccurIn) Is Nothing Then
            _log.Debug("SetBlockAsReoccurring: New block position does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' positionRelativeToBlockId='" & positionRelativeToBlockId & "' before='" & before.ToString())
            Return False
        End If

        ' Moves first and changes flags only if the move succeeded. A block that was top level
        ' gets default reoccurrence settings; an already reoccurring block keeps its settings
        ' and only changes its parent. Only the existence of the three blocks is checked
        ' above.
        Dim moveSucceeded As Boolean = MoveBlock(idOfBlockToMove, positionRelativeToBlockId, before)
        If moveSucceeded Then
            If Not BlockToMove.Reoccurring Then
                BlockToMove.BlockWhenStatement.ReoccurringInBlock = idOfBlockToReoccurIn
                BlockToMove.Reoccurring = True
                BlockToMove.BlockWhenStatement.Every = 1
                BlockToMove.BlockWhenStatement.Distribute = 1
                BlockToMove.BlockWhenStatement.First = False
                BlockToMove.BlockWhenStatement.Last = False
                BlockToMove.BlockWhenStatement.IntervalSettings = BlockWhenStatement.IntervalStatus.statusEvery
            Else
                BlockToMove.BlockWhenStatement.ReoccurringInBlock = idOfBlockToReoccurIn
            End If
        End If
        Return moveSucceeded
    End Function

    ''' <summary>
    ''' Sets a reoccurring block as top level, based upon no first, no last. The first block
    ''' to move it before is based upon the "first choice" block in the get default top level 
    ''' block. The next block is "in place" right after block in design time UI.
    ''' </summary>
    ''' <param name="idOfBlockToMove">The id of the block to be set as toplevel block</param>
    ''' <returns>True/False based upon if the command succeeed or not</returns>
    Friend Function SetBlockAsTopLevel(ByVal idOfBlockToMove As String) As Boolean
        ' Get block id of block to set in toplevel mode
        Dim blockToMove As Block = GetBlock(idOfBlockToMove)
        If blockToMove Is Nothing Then
            _log.Debug("SetBlockAsTopLevel: Block to move does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove)
            Return False
        End If

        ' Find last reoccurring block (if any) within current top level block
        Dim positionBlockId As String = GetLastReoccurringBlock(blockToMove.BlockWhenStatement.ReoccurringInBlock, idOfBlockToMove)
        If String.IsNullOrEmpty(positionBlockId) Then
            ' No reoccurring blocks found, block must be moved calculated toplevel id 
            positionBlockId = blockToMove.BlockWhenStatement.ReoccurringInBlock
        End If

        ' Set block in position
        Return SetBlockAsTopLevel(idOfBlockToMove, positionBlockId, False)

    End Function

    ''' <summary>
    ''' Used to set a reoccurring block as toplevel, does not update "reoccurred in" or similar values 
    ''' from the block when statement but will clear it.
    ''' </summary>
    ''' <param name="idOfBlockToMove">The id of the block that should be set as toplevel block</param>
    ''' <param name="positionRelativeToBlockId">The toplevel block to move before or after</param>
    ''' <param name="before">True = before, False = after</param>
    ''' <returns>True/False based upon if the command succeeded</returns>
    Friend Function SetBlockAsTopLevel(ByVal idOfBlockToMove As String, ByVal positionRelativeToBlockId As String, ByVal before As Boolean) As Boolean
        ' Block to move must exist
        Dim BlockToMove As Block = GetBlock(idOfBlockToMove)
        If BlockToMove Is Nothing Then
            _log.Debug("SetBlockAsTopLevel: Block to move does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' positionRelativeToBlockId='" & positionRelativeToBlockId & "' before='" & before.ToString())
            Return False
        End If

        ' Relative block must exist
        If GetBlock(positionRelativeToBlockId) Is Nothing Then
            _log.Debug("SetBlockAsTopLevel: New block position does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' positionRelativeToBlockId='" & positionRelativeToBlockId & "' before='" & before.ToString())
            Return False
        End If

        ' Only the flag and the parent id are cleared. Every, Distribute, First, Last and
        ' IntervalSettings keep their values, unlike the reocurredInBlock setter in
        ' BlockAdapter.
        Dim moveSucceeded As Boolean = MoveBlock(idOfBlockToMove, positionRelativeToBlockId, before)
        If moveSucceeded And BlockToMove.Reoccurring Then
            BlockToMove.Reoccurring = False
            BlockToMove.BlockWhenStatement.ReoccurringInBlock = ""
        End If
        Return moveSucceeded
    End Function

    ''' <summary>
    ''' A reoccurring block moves one place within its group. A top-level block moves past a
    ''' whole neighbouring group and takes its own reoccurring blocks with it.
    ''' </summary>
    Friend Function MoveBlock(ByVal idOfBlockToMove As String, ByVal direction As MoveDirection) As Boolean

        ' First locate the block
        Dim blockToMove As Block = GetBlock(idOfBlockToMove)
        If blockToMove Is Nothing Then
            _log.Debug("MoveBlock: Block to move does not exist. " & _
                "idOfBlockToMove='" & idOfBlockToMove & "' direction='" & direction.ToString())
            Return False
        End If

        ' Locate the block to "move it before"
        Dim moveResult As Boolean = False
        If blockToMove.Reoccurring Then
            moveResult = MoveReoccurringBlock(blockToMove, direction)
        Else
            ' Moving a toplevel block
            moveResult = MoveTopLevelBlock(blockToMove, direction)
        End If

        Return moveResult
    End Function

    ''' <summary>
    ''' Returns a new list in run order. Changing the list does not change the collection, but
    ''' the Block objects are the same instances.
    ''' </summary>
    Friend Function GetBlocks() As ArrayList
        Dim block As Block
        Dim result As ArrayList = New ArrayList()
        For counter As Integer = 0 To _blocksCollection.Count - 1
            block = CType(_blocksCollection.Item(counter).Value, Block)
            result.Add(block)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Keeps verifying after a failure, so message collects the problems of every block.
    ''' </summary>
    Friend Function VerifyBlocks(ByRef message As Text.StringBuilder, ByVal verifyMode As VerificationMode) As Boolean
        Dim ret As Boolean = True

        For index As Integer = 0 To _blocksCollection.Count - 1
            If Not CType(_blocksCollection.Item(index).Value, Block).Verify(message, _
                                                        Block.VerificationType.verifyAll, _
                                                        verifyMode) _
            Then
                ret = False
            End If
        Next index

        Return ret
    End Function

    ''' <summary>
    ''' The id is taken before insertion, so a failed copy still uses up an id. The copy is
    ''' appended at the end, not next to the original, and is removed again if copying returns
    ''' False or throws.
    ''' </summary>
    Friend Function CopyBlock(ByVal originalBlockId As String, ByVal blockname As String) As String
        Dim newId As String = GetNextFreeBlockId()
        Dim newBlock As New Block(blockname, newId)

        If InsertBlock(newBlock) = False Then
            Return Nothing
        End If

        Try
            If newBlock.CopyCurrentData(originalBlockId) = False Then
                RemoveBlock(newId)
                Return Nothing
            End If
        Catch ex As Exception
            RemoveBlock(newId)
            Throw
        End Try

        Return newId
    End Function

    ''' <summary>
    ''' Resets every block, then drops the collection and the id generator.
    ''' </summary>
    Friend Sub Reset()
        For index As Integer = 0 To _blocksCollection.Count - 1
            CType(_blocksCollection.Item(index).Value, Block).Reset()
        Next
        _blocksCollection = Nothing
        _idGenerator = Nothing
    End Sub

    ''' <summary>
    ''' Ignores case, so "Block1" and "block1" count as the same name.
    ''' </summary>
    Friend Function BlockNameExist(ByVal blockName As String) As Boolean
        Dim block As Block
        For counter As Integer = 0 To _blocksCollection.Count - 1
            block = CType(_blocksCollection.Item(counter).Value, Block)
            If String.Compare(blockName, block.Name, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

#Region "Private functions"
    ''' <summary>
    ''' Moved a reoccirring block either before a reoccurring block or after a reoccurring block
    ''' </summary>
    ''' <returns>True - block was moved
    ''' False - block was not moved</returns>
    Private Function MoveReoccurringBlock(ByVal blockToMove As Block, ByVal direction As MoveDirection) As Boolean
        Dim moveToPositionBlockId As String
        Dim nextBlockId As String
        Dim lCurrentIndex As Integer
        Dim moveResult As Boolean = False
        lCurrentIndex = _blocksCollection.IndexOf(blockToMove.Id)
        If direction = MoveDirection.RunBeforePreviousBlock AndAlso lCurrentIndex > 0 Then
            moveToPositionBlockId = CType(_blocksCollection.Item(lCurrentIndex - 1).Key, String)
            If GetBlock(moveToPositionBlockId).Reoccurring = blockToMove.Reoccurring Then
                moveResult = MoveBlock(blockToMove.Id, moveToPositionBlockId, True)
            End If
        ElseIf direction = MoveDirection.RunAfterNextBlock AndAlso lCurrentIndex < _blocksCollection.Count - 1 Then
            nextBlockId = CType(_blocksCollection.Item(lCurrentIndex + 1).Key, String)
            If GetBlock(nextBlockId).Reoccurring = blockToMove.Reoccurring Then
                moveResult = MoveBlock(blockToMove.Id, nextBlockId, False)
            End If
        End If

        Return moveResult
    End Function


    ''' <summary>
    ''' Moves a toplevel block, either before the next toplevel block, or after the previous toplevel block.
    ''' Should also push the reoccurring blocks.
    ''' </summary>
    ''' <param name="blockToMove">THe toplevel block to move</param>
    ''' <param name="direction">Direction to move the block</param>
    ''' <returns>True - block was moved
    ''' False - block was not moved</returns>
    Private Function MoveTopLevelBlock(ByVal blockToMove As Block, ByVal direction As MoveDirection) As Boolean
        Dim moveResult As Boolean = False
        ' Looked up before any child is removed, so a refused move at either end of the list
        ' leaves the list unchanged.
        Dim blockToStayBeforeOrAfterId As String = GetNextTopLevelBlock(blockToMove.Id, direction)
        If String.IsNullOrEmpty(blockToStayBeforeOrAfterId) Then
            ' Could not find any blocks in source, we have to cancel the move
            Return False
        End If

        ' Find all reoccurring blocks in path
        Dim reoccurringBlocks As ArrayList = RemoveReoccurringBlocks(blockToMove.Id)

        ' Move block, but before or after depends on the direction we are moving the block.
        If direction = MoveDirection.RunAfterNextBlock Then
            moveResult = MoveBlock(blockToMove.Id, blockToStayBeforeOrAfterId, False)
        Else
            moveResult = MoveBlock(blockToMove.Id, blockToStayBeforeOrAfterId, True)
        End If

        If Not moveResult Then
            ' Something went wrong
            Throw New Exception("MoveTopLevelBlock: Failed to move block. No recovery have been implemented for this case " & _
                "because it should not occur unless there are bugs in the code.")
        End If

        ' Insert all blocks before or after, but directly after the block we insert BEFORE
        Dim insertAfterBlockId As String = blockToMove.Id
        ' insertAfterBlockId advances after each insert, so the children keep their original
        ' order behind the moved block.
        For Each reoccurringBlock As Block In reoccurringBlocks
            moveResult = InsertBlock(insertAfterBlockId, reoccurringBlock, False)
            If Not moveResult Then
                ' Something went wrong
                Throw New Exception("MoveTopLevelBlock: Failed to reinsert reoccurring block. No recovery have been implemented for this case " & _
                    "because it should not occur unless there are bugs in the code.")
            End If
            insertAfterBlockId = reoccurringBlock.Id
        Next

        Return moveResult
    End Function

    ''' <summary>
    ''' Removes the consecutive blocks after blockId that reoccur in blockId and returns them in
    ''' list order. It stops at the first block that does not, or at the end of the list. The
    ''' index is not advanced because each removal shifts the next block into
    ''' currentBlockIdIndex + 1.
    ''' </summary>
    Private Function RemoveReoccurringBlocks(ByVal blockId As String) As ArrayList
        Dim result As ArrayList = New ArrayList()
        Dim reoccuringBlock As Block
        Dim lookForReoccurringBlock As Boolean = True
        Dim reoccuringBlockId As String
        Dim currentBlockIdIndex As Integer = _blocksCollection.IndexOf(blockId)

        ' Locate all reoccurring blocks from "blockId" block and until next top level block
        While lookForReoccurringBlock And currentBlockIdIndex <> _blocksCollection.Count - 1
            reoccuringBlockId = CType(_blocksCollection.Item(currentBlockIdIndex + 1).Key, String)
            reoccuringBlock = GetBlock(reoccuringBlockId)
            If reoccuringBlock.Reoccurring AndAlso reoccuringBlock.BlockWhenStatement.ReoccurringInBlock.Equals(blockId) Then
                If Not RemoveBlock(reoccuringBlockId) Then
                    ' Something went wrong
                    Throw New Exception("RemoveReoccurringBlocks: Failed to remove a reoccurring block. No recovery have been implemented for this case " & _
                        "because it should not occur unless there are bugs in the code. " & _
                        "Block being processed: " & reoccuringBlock.Name & " (id=" & reoccuringBlock.Id & ")")
                End If
                ' Add the block in the array list
                result.Add(reoccuringBlock)
            Else
                lookForReoccurringBlock = False
            End If
        End While

        Return result
    End Function

    ''' <summary>
    ''' A down move returns the next top-level block's last reoccurring child, or that block
    ''' itself if it has none, so the moved block lands after the whole group. An up move
    ''' returns the previous top-level block. Reoccurring blocks are skipped, and Nothing is
    ''' returned at either end of the list.
    ''' </summary>
    Private Function GetNextTopLevelBlock(ByVal blockId As String, ByVal direction As MoveDirection) As String
        Dim moveToPositionBlockId As String = Nothing
        Dim lookForTopLevelBlock As Boolean = True
        Dim currentBlockIdIndex As Integer = _blocksCollection.IndexOf(blockId)

        If direction = MoveDirection.RunAfterNextBlock Then
            ' Run the next block
            While lookForTopLevelBlock
                currentBlockIdIndex = currentBlockIdIndex + 1
                If currentBlockIdIndex < _blocksCollection.Count Then
                    If Not CType(_blocksCollection.Item(currentBlockIdIndex).Value, Block).Reoccurring Then
                        moveToPositionBlockId = CType(_blocksCollection.Item(currentBlockIdIndex).Value, Block).Id
                        Dim lRelatedBlockId As String = GetLastReoccurringBlock(moveToPositionBlockId)
                        If Not String.IsNullOrEmpty(lRelatedBlockId) Then
                            moveToPositionBlockId = lRelatedBlockId
                        End If
                        lookForTopLevelBlock = False
                    End If
                Else
                    lookForTopLevelBlock = False
                End If
            End While
        Else
            ' Run the previous block 
            While lookForTopLevelBlock
                currentBlockIdIndex = currentBlockIdIndex - 1
                If currentBlockIdIndex >= 0 Then
                    If Not CType(_blocksCollection.Item(currentBlockIdIndex).Value, Block).Reoccurring Then
                        moveToPositionBlockId = CType(_blocksCollection.Item(currentBlockIdIndex).Value, Block).Id
                        lookForTopLevelBlock = False
                    End If
                Else
                    lookForTopLevelBlock = False
                End If
            End While
        End If
        Return moveToPositionBlockId
    End Function

    ''' <summary>
    ''' Used to find out the default toplevel block id (used when making reoccurring blocks from save protocol)
    ''' </summary>
    ''' <param name="blockPosition">The block to search from</param>
    ''' <returns>The default top level block id or nothing if none found </returns>
    ''' <remarks>Used when setting a block to be reoccurrent and is not blocks are available to set it to run in</remarks>
    Private Function GetDefaultTopLevelBlock(ByVal blockPosition As String) As String
        Dim sourceBlockIndex As Integer = _blocksCollection.IndexOf(blockPosition)
        Dim blockToRunInId As String = ""

        ' Run up!
        For i As Integer = _blocksCollection.Count - 1 To 0 Step -1
            If i = sourceBlockIndex Then
                If Not String.IsNullOrEmpty(blockToRunInId) Then
                    Return blockToRunInId
                End If
            Else
                If i > sourceBlockIndex Then
                    If Not CType(_blocksCollection.Item(i).Value, Block).Reoccurring Then
                        blockToRunInId = CType(_blocksCollection.Item(i).Value, Block).Id
                    End If
                Else
                    ' Walking downwards we will encouter a toplevel block (which is above the source block)
                    If Not CType(_blocksCollection.Item(i).Value, Block).Reoccurring And String.IsNullOrEmpty(blockToRunInId) Then
                        blockToRunInId = CType(_blocksCollection.Item(i).Value, Block).Id
                        Return blockToRunInId
                    End If
                End If
            End If
        Next
        Return blockToRunInId
    End Function

    Private Function GetLastReoccurringBlock(ByVal idOfTopLevelBlock As String) As String
        Return GetLastReoccurringBlock(idOfTopLevelBlock, "")
    End Function

    ''' <summary>
    ''' Find the last reoccurring block within a top level block
    ''' </summary>
    ''' <param name="idOfTopLevelBlock">If of the top level block, not reoccurring</param>
    ''' <returns>Nothing if no reoccurring block found, otherwise the id of the last reoccurring block (if any)</returns>
    Private Function GetLastReoccurringBlock(ByVal idOfTopLevelBlock As String, ByVal idOfReoccurringBlockToIgnore As String) As String
        Dim result As String = ""

        For Each entry As DictionaryEntry In _blocksCollection
            With CType(entry.Value, Block)
                If .Reoccurring Then
                    If .BlockWhenStatement.ReoccurringInBlock.Equals(idOfTopLevelBlock) Then
                        If Not .Id.Equals(idOfReoccurringBlockToIgnore) Then
                            ' We found the block, store the block
                            result = .Id
                        End If
                    End If
                End If
            End With
        Next 'entry
        Return result
    End Function

    ''' <summary>
    ''' Returns the index of a block, so it can be insert after, or before a given block
    ''' </summary>
    ''' <param name="blockItem">the block the target block needs to be before or after</param>
    ''' <returns>the index of the block, -1 if the block cannot be places</returns>
    Private Function GetBlockIndex(ByVal blockItem As Block) As Integer
        If blockItem Is Nothing Then
            Return _blocksCollection.Count
        Else
            Return _blocksCollection.IndexOf(blockItem.Id)
        End If
    End Function

    Private Function InsertBlock(ByVal position As Integer, ByVal blockItem As Block) As Boolean
        Return _blocksCollection.Insert(position, blockItem.Id, blockItem)
    End Function

#End Region
End Class
