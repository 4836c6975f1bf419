' Builds plain-text diagnostic reports of the method currently loaded in the MethodManager
' singleton: its blocks, its cycle types, the commands inside each cycle, and the global buffer
' settings. GetMethodManagerInfo walks every block and every cycle and passes each one to
' GetBlockInfo or GetCycleTypeInfo. GetCycleTypeInfo hands each command to GetCommandInfo, and
' GetBlockInfo hands the block's field tree to GetFieldsData. Each report builds its text in a
' local StringBuilder and returns it, either as the function result or through a ByRef string. All
' data is read from MethodManager.Instance at call time, so a report shows whatever method is
' loaded at that moment.
Imports Solrato.S200.Control.BioProcedure
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model

Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.S200.MethodRun.CommandCarryOver
Imports Solrato.S200.MethodRun.CommandEnhancement
Imports Solrato.S200.MethodRun.CommandRegeneration
Imports Solrato.S200.MethodRun.CommandSample
Imports Solrato.S200.MethodRun.CommandGeneral
Imports Solrato.S200.MethodRun.CommandSolventCorrection
Imports Solrato.Windows.Forms
Imports Solrato.Windows.Forms.Rack
Imports System.Text
Imports System.Environment
Imports System.IO.Path

''' <summary>
''' This module is to be used for displaying various information about the 
''' content in the Method Manager
''' </summary>
Public NotInheritable Class RunInformation

    Private Shared _debugDialog As DebugHelpForm
    ' --------------------------------------------------------------------------------
    ' When debug show is selected then these flags decides what to show.
    ' --------------------------------------------------------------------------------
    Friend Shared Property ViewBlocks() As Boolean
    Friend Shared Property ViewReportPoints() As Boolean

    ''' <summary>
    ''' Number of spaces added for each level of depth when GetFieldsData prints the field tree.
    ''' Root-level fields start at column 0, their children at 3 and grandchildren at 6.
    ''' </summary>
    Private Const INDENT_APPEND As Integer = 3

    Public Shared Sub ShowMethodManagerInfo()
    End Sub

    Public Shared Sub WriteMethodManagerInfoToConsole(Optional ByVal showReportPoints As Boolean = False)
    End Sub

    ''' <summary>
    ''' Produces the full method report: a block section followed by a cycle section. Each entry's
    ''' text comes from GetBlockInfo or GetCycleTypeInfo. The Boolean verification results those
    ''' functions return are discarded here. Failures appear only as "Verified ... = False" lines
    ''' inside the text, so callers cannot detect an invalid method from this return value.
    ''' </summary>
    Friend Shared Function GetMethodManagerInfo(ByVal showReportPoints As Boolean) As String

        Dim sb As New StringBuilder
        ' One buffer receives each entry's text through ByRef. Both callees always assign it
        ' before returning, so no text from a previous entry leaks into the next one.
        Dim info As String = Nothing

        With sb
            'Extract block definitions
            .AppendLine()
            .AppendLine()
            ' The header count comes from a separate FetchAllBlocks call. It matches the number of
            ' entries listed below as long as the MethodManager contents do not change while the
            ' report is built.
            .Append("START BLOCK DEFINITION , Number of blocks = " & CStr(NumberOfBlocks) & Environment.NewLine)
            .Append("----------------------------------------------------------------------" & Environment.NewLine)
            ' Each DictionaryEntry key is a block id. It is converted to a string and looked up
            ' again inside GetBlockInfo, so every key must resolve through FetchBlockAdapter.
            For Each block As System.Collections.DictionaryEntry In MethodManager.Instance.FetchAllBlocks()
                GetBlockInfo(CStr(block.Key), info)
                .Append(info & Environment.NewLine)
            Next
            .Append("End block definition" & Environment.NewLine)

            ' Extract cycle definitions
            .AppendLine()
            .Append("START CYCLE DEFINITION  ,  Number of cyles = " & CStr(NumberOfCycleTypes()) & Environment.NewLine)
            .Append("==========================================" & Environment.NewLine)

            ' Cycles are reported in the enumeration order of FetchAllCycles. Report points are
            ' included for every cycle only when showReportPoints is True.
            For Each cycle As System.Collections.DictionaryEntry In MethodManager.Instance.FetchAllCycles()
                GetCycleTypeInfo(CStr(cycle.Key), showReportPoints, info)
                .Append(info & Environment.NewLine)
            Next
            .Append("End cycle definition" & Environment.NewLine)
        End With
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Describes one block: its scheduling properties, its run-mode verification result, its
    ''' variable mode and its field tree. The text is returned through blockInfo. The function
    ''' result is the run-mode verification outcome, so a caller can both display the block and
    ''' learn whether it is runnable.
    ''' </summary>
    Friend Shared Function GetBlockInfo(ByVal blockId As String, ByRef blockInfo As String) As Boolean
        Dim sb As New StringBuilder
        Dim blockProcedure As BlockAdapter
        Dim tableAdapter As CycleDataTableAdapter
        Dim verify As Boolean
        Dim verifyHint As StringBuilder
        Dim fieldInfo As BTree
        Dim fields As String = ""

        With sb
            ' Collects the reasons given by VerifyAllInBlock. It is printed only when verification
            ' fails.
            verifyHint = New StringBuilder

            ' Throws on the property reads below if the id does not resolve to an adapter. Callers
            ' pass only ids taken from FetchAllBlocks.
            blockProcedure = MethodManager.Instance.FetchBlockAdapter(blockId)
            tableAdapter = blockProcedure.GetCycleDataTableAdapter
            .Append("Name                 = " & blockProcedure.BlockName & Environment.NewLine)
            .Append("Id                   = " & blockProcedure.BlockId & Environment.NewLine)
            .Append("BlockType            = " & blockProcedure.BlockType & Environment.NewLine)
            .Append("Cycle ref            = " & blockProcedure.CycleReference & Environment.NewLine)
            .Append("Reocurring           = " & blockProcedure.Reocurring.ToString & Environment.NewLine)
            .Append("Times                = " & blockProcedure.Times.ToString & Environment.NewLine)
            .Append("Every                = " & blockProcedure.Every.ToString & Environment.NewLine)
            .Append("IntervalSetting      = " & blockProcedure.IntervalSettings.ToString & Environment.NewLine)
            .Append("Distribute           = " & blockProcedure.Distribute.ToString & Environment.NewLine)
            .Append("First                = " & blockProcedure.First.ToString & Environment.NewLine)
            .Append("Last                 = " & blockProcedure.Last.ToString & Environment.NewLine)
            .Append("Buffer               = " & blockProcedure.BufferChangeVAlue & Environment.NewLine)
            ' The temperature value is shown only when the block actually uses it. Otherwise the
            ' fixed text "Not used" is printed, so a stale TemperatureValue is never reported.
            If blockProcedure.useTemperature Then
                .Append("Analysis Temperature = " & blockProcedure.TemperatureValue.ToString & Environment.NewLine)
            Else
                .Append("Analysis Temperature = Not used" & Environment.NewLine)
            End If
            ' Only a recurring block refers to another block. That block's id is resolved a second
            ' time so its readable name can be printed next to the id. The referenced id must
            ' therefore exist in MethodManager.
            If blockProcedure.Reocurring Then
                .Append("ReocurredInBlock     = " & blockProcedure.reocurredInBlock.ToString & "  (" & MethodManager.Instance.FetchBlockAdapter(blockProcedure.reocurredInBlock).BlockName & ")" & Environment.NewLine)
            End If
            .Append("RunOrder             = " & blockProcedure.RunOrder.ToString & Environment.NewLine)
            ' Verification runs in run mode, which is the mode the "Verified in run mode" line
            ' reports. Its result is also what this function returns.
            verify = blockProcedure.VerifyAllInBlock(verifyHint, VerificationMode.runMode)
            .Append("Verified in run mode = " & verify.ToString & Environment.NewLine)
            If Not verify Then
                .Append("Verification fail reason = " & verifyHint.ToString & Environment.NewLine)
            End If

            tableAdapter = blockProcedure.GetCycleDataTableAdapter
            ' Fields are requested grouped into a tree. Group headers are string-valued nodes and
            ' the fields themselves are FieldData nodes, which GetFieldsData tells apart.
            fieldInfo = tableAdapter.GetFieldsAsTree(CycleDataTableAdapter.FieldDataOrder.Group)
            .AppendLine(String.Empty)
            ' GetVariableMode classifies the table by which kinds of defined fields it has. This
            ' gives Mixed, Run or Method mode.
            .AppendLine("Variable mode = " & GetVariableMode(tableAdapter))
            .AppendLine(String.Empty)
            ' A missing tree or an empty root leaves fields as "". The block then reports "Has no
            ' variable fields" instead of an empty section.
            If (Not fieldInfo Is Nothing) AndAlso (Not fieldInfo.RootNode Is Nothing) Then
                fields = GetFieldsData(fieldInfo.RootNode, 0, tableAdapter)
            End If
            ' GetFieldsData writes a line for fixed fields as well as variable ones. This section
            ' therefore appears whenever any FieldData node exists in the tree.
            If (Not String.IsNullOrEmpty(fields)) Then
                .Append("''''''''''''''''''''''''''''''''''''''''''''" & Environment.NewLine)
                .Append("Variable Fields" & Environment.NewLine)
                .Append(fields)
                .Append("''''''''''''''''''''''''''''''''''''''''''''" & Environment.NewLine)
            Else
                .AppendLine("Has no variable fields")
            End If
            .Append("--------------------------------------------------------------------------" & Environment.NewLine)
        End With
        blockInfo = sb.ToString
        Return verify
    End Function

    ''' <summary>
    ''' Describes one cycle type and each of its commands in list order. Report points are
    ''' optionally added after the commands. The result is True only if every command passes its own
    ''' Verify.
    ''' </summary>
    Friend Shared Function GetCycleTypeInfo(ByVal cycleId As String, ByVal showReportPoints As Boolean, ByRef cycleInfo As String) As Boolean
        Dim sb As New StringBuilder
        Dim cycleType As CycleAdapter
        Dim info As String = Nothing
        ' Starts True and is only ever cleared. One failing command makes the whole cycle report
        ' False, but the loop continues so that every command is still listed.
        Dim validates As Boolean = True

        With sb
            cycleType = MethodManager.Instance.FetchCycleAdapter(cycleId)
            .Append("Name               = " & cycleType.Name & Environment.NewLine)
            .Append("Id                 = " & cycleType.CycleId & Environment.NewLine)
            ' The command count comes from the same list that the loop below enumerates. It is
            ' fetched again there, so both reflect the cycle's current commands.
            .Append("Number of commands = " & cycleType.GetListOfCommandInformation.ToArray.Length.ToString & Environment.NewLine)
            .Append(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>" & Environment.NewLine)
            For Each cmd As CommandInformation In cycleType.GetListOfCommandInformation
                ' Each CommandInformation supplies only an id. The full BaseCommand is fetched
                ' from the cycle by that id before being described. A type GetCommandInfo does not
                ' recognise yields empty text and counts as a failure.
                If Not GetCommandInfo(cycleType.GetCommand(cmd.CommandId), info) Then
                    validates = False
                End If
                .Append(info)
                .Append(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>" & Environment.NewLine)
            Next
            ' Report points are appended after all commands, followed by the closing separator.
            If showReportPoints Then
                .Append(GetReportPointInfo(cycleType) & Environment.NewLine)
            End If
            .Append("==========================================" & Environment.NewLine)

        End With
        cycleInfo = sb.ToString
        Return validates

    End Function


    ''' <summary>
    ''' Reports the four generic buffer position settings as Buffer A to D, mapping BufferPos1 to A,
    ''' BufferPos2 to B and so on. A key that is absent prints "No Info". Nothing ever clears
    ''' validates, so the function always returns True.
    ''' </summary>
    Friend Shared Function GetGlobalInfo(ByRef globalInfo As String) As Boolean
        Dim sb As New StringBuilder
        Dim genericString As String
        Dim validates As Boolean = True

        With sb

            If MethodManager.Instance.GenericMethodSettings.Contains("BufferPos1") Then
                ' DirectCast requires the stored item to be a GenericSetting and throws
                ' InvalidCastException otherwise. The Contains check above guards only against a
                ' missing key.
                genericString = DirectCast(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos1"), GenericSetting).Value
            Else
                genericString = "No Info"
            End If
            .Append("Buffer A:          = " & genericString & Environment.NewLine)

            If MethodManager.Instance.GenericMethodSettings.Contains("BufferPos2") Then
                genericString = DirectCast(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos2"), GenericSetting).Value
            Else
                genericString = "No Info"
            End If
            .Append("Buffer B:          = " & genericString & Environment.NewLine)

            If MethodManager.Instance.GenericMethodSettings.Contains("BufferPos3") Then
                genericString = DirectCast(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos3"), GenericSetting).Value
            Else
                genericString = "No Info"
            End If
            .Append("Buffer C:          = " & genericString & Environment.NewLine)

            If MethodManager.Instance.GenericMethodSettings.Contains("BufferPos4") Then
                genericString = DirectCast(MethodManager.Instance.GenericMethodSettings.ItemValue("BufferPos4"), GenericSetting).Value
            Else
                genericString = "No Info"
            End If
            .Append("Buffer D:          = " & genericString & Environment.NewLine)

        End With
        globalInfo = sb.ToString
        Return validates

    End Function


    ''' <summary>
    ''' Counts every block currently held by MethodManager. It is used for the block section header.
    ''' </summary>
    Friend Shared Function NumberOfBlocks() As Integer
        ' ----------------------------------------------------------------------------------
        ' Fetch all blocks in the MethodManager
        ' ----------------------------------------------------------------------------------
        Return MethodManager.Instance.FetchAllBlocks.Count
    End Function

    ''' <summary>
    ''' Counts every cycle type currently held by MethodManager. It is used for the cycle section
    ''' header.
    ''' </summary>
    Friend Shared Function NumberOfCycleTypes() As Integer
        ' ----------------------------------------------------------------------------------
        ' Fetch all cycle(types) in the MethodManager
        ' ----------------------------------------------------------------------------------
        Return MethodManager.Instance.FetchAllCycles.Count
    End Function

    ''' <summary>
    ''' Renders a field tree as indented lines. It handles the given node, recurses into that node's
    ''' first child at indent + INDENT_APPEND, then walks the remaining siblings at the same indent.
    ''' Each sibling's child subtree is handled recursively. Example: root fields A and B with A
    ''' having child C produce A at column 0, C at column 3 and B at column 0. Recursion goes only
    ''' downward, so stack depth equals tree depth, not sibling count.
    ''' </summary>
    Private Shared Function GetFieldsData(ByVal node As IBTreeNode, ByVal indent As Integer, ByVal cycleDataTable As CycleDataTableAdapter) As String
        Dim sb As New StringBuilder
        Dim space As New StringBuilder
        ' Inserting indent copies of " " builds the prefix. An indent of 0 gives an empty prefix,
        ' and 6 gives six spaces.
        space.Insert(0, " ", indent)
        Dim fieldItem As FieldData
        Dim varValues As ArrayList
        ' String-valued nodes act as group headers and print nothing themselves. Their children
        ' are still visited by the child step below.
        If Not TypeOf node.Value Is String Then
            fieldItem = TryCast(node.Value, FieldData)
            If Not fieldItem Is Nothing Then
                If fieldItem.IsVariable Then
                    sb.Append(space.ToString & "Key = " & node.Key & ", Values: ")
                    ' A variable field lists every candidate value with its index. For example,
                    ' values x and y print "Values: 0 = x, 1 = y". An empty list leaves just
                    ' "Values: " on the line.
                    varValues = cycleDataTable.GetVariableValues(fieldItem.Id)
                    For i As Integer = 0 To varValues.Count - 1
                        If i > 0 Then
                            sb.Append(", ")
                        End If
                        sb.Append(CStr(i) & " = " & CStr(varValues(i)))
                    Next
                Else
                    ' A fixed field prints its single value. Value must be non-null here, because
                    ' ToString is called on it.
                    sb.Append(space.ToString & "Key = " & node.Key & ", Value = " & fieldItem.Value.ToString)
                End If
                sb.AppendLine()
            End If
        End If
        ' The child subtree is processed before moving on to siblings. As a result, each field's
        ' descendants appear directly beneath it in the output.
        If Not node.Child Is Nothing Then
            sb.Append(GetFieldsData(node.Child, indent + INDENT_APPEND, cycleDataTable))
        End If
        ' This sibling loop repeats the same per-node formatting as above, so any change to the
        ' line layout must be made in both places.
        While Not node.NextSibling Is Nothing
            node = node.NextSibling
            If Not TypeOf node.Value Is String Then
                fieldItem = TryCast(node.Value, FieldData)
                If Not fieldItem Is Nothing Then
                    If fieldItem.IsVariable Then
                        sb.Append(space.ToString & "Key = " & node.Key & ", Values: ")
                        varValues = cycleDataTable.GetVariableValues(fieldItem.Id)
                        For i As Integer = 0 To varValues.Count - 1
                            If i > 0 Then
                                sb.Append(", ")
                            End If
                            sb.Append(CStr(i) & " = " & CStr(varValues(i)))
                        Next
                    Else
                        sb.Append(space.ToString & "Key = " & node.Key & ", Value = " & fieldItem.Value.ToString)
                    End If

                    sb.AppendLine()
                End If
            End If
            If Not node.Child Is Nothing Then
                sb.Append(GetFieldsData(node.Child, indent + INDENT_APPEND, cycleDataTable))
            End If
        End While
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Describes a single command by trying each known command class in turn: Capture, Enhancement,
    ''' Regeneration, Sample, Other, CarryOver, then SolventCorrection. The first successful TryCast
    ''' decides which fields are printed. The result is that command's Verify outcome. When none of
    ''' the casts succeeds, commandInfo becomes an empty string and the result is False, because
    ''' verify keeps its default value.
    ''' </summary>
    Private Shared Function GetCommandInfo(ByVal commandItem As BaseCommand, ByRef commandInfo As String) As Boolean
        ' ----------------------------------------------------------------------------------
        ' Provide detail information for the different command types in a cycleType
        ' ----------------------------------------------------------------------------------
        Dim sb As New StringBuilder
        Dim commandName As String = Nothing
        Dim commandId As String = Nothing
        Dim guiName As String = Nothing

        Dim captureCommand As Capture
        Dim enhancementCommand As Enhancement
        Dim regenerationCommand As Regeneration
        Dim sampleCommand As Sample
        Dim general As Other
        Dim carryOverCommand As CarryOver
        Dim solventCorrectionCommand As SolventCorrection
        '
        Dim verify As Boolean
        ' Each command type's Verify writes its failure reasons here. The text is printed only
        ' when Verify returns False.
        Dim verifyHintUpdate As New StringBuilder
        Dim solutionName As String = Nothing
        Dim solutionName2 As String = Nothing
        Dim contactTime As String = Nothing
        Dim contactTime2 As String = Nothing
        Dim stabilizationTime As String = Nothing
        Dim flowPath As String = Nothing
        Dim flowRate As String = Nothing
        Dim dissoTime As String = Nothing
        Dim useExtraWash As Boolean
        Dim useStabilizationPeriod As Boolean
        Dim extraWash As String
        Dim predip As Boolean
        Dim predip2 As Boolean
        Dim evaluationPAurpose As String
        Dim adapativeWashSolution As Boolean
        Dim useSingleCyckeKinetics As Boolean
        Dim highViscositySolution As Boolean
        Dim useExtraWashWithBuffer As Boolean
        Dim numberOfKinjects As Integer
        Dim mixStabilizationTime As String = Nothing
        Dim mixWithFraction As String = Nothing
        Dim mixSolution As String = Nothing

        Dim Purpose As String = Nothing

        ' Capture and Enhancement can mark the solution and the contact time as variable. In that
        ' case the literal word "variable" is printed instead of a concrete value.
        captureCommand = TryCast(commandItem, Capture)
        If Not captureCommand Is Nothing Then
            commandName = captureCommand.Name
            commandId = captureCommand.Id
            guiName = captureCommand.GuiName
            If Not captureCommand.IsSolutionVariable Then
                solutionName = captureCommand.CaptureSolution
            Else
                solutionName = "variable"
            End If
            If Not captureCommand.IsContactTimeVariable Then
                contactTime = CStr(captureCommand.ContactTime)
            Else
                contactTime = "variable"
            End If
            flowPath = captureCommand.FlowPath
            flowRate = CStr(captureCommand.FlowRate)
            useStabilizationPeriod = captureCommand.useStabilizationPeriod
            ' The stabilization time is printed only when the period is in use. Otherwise the line
            ' ends with "True/False, " and nothing after the comma. The same applies to extra
            ' wash.
            If useStabilizationPeriod Then
                stabilizationTime = CStr(captureCommand.stabilizationPeriod)
            Else
                stabilizationTime = ""
            End If
            useExtraWash = captureCommand.useExtraWash
            If useExtraWash Then
                extraWash = captureCommand.extraWash
            Else
                extraWash = ""
            End If
            predip = captureCommand.Predip
            verify = captureCommand.Verify(verifyHintUpdate)
            With sb
                .Append("     Name                        = " & commandName & Environment.NewLine)
                .Append("     Id                          = " & commandId & Environment.NewLine)
                .Append("     Gui name                    = " & guiName & Environment.NewLine)
                .Append("     Solution name               = " & solutionName & Environment.NewLine)
                .Append("     Contact time                = " & contactTime & Environment.NewLine)
                .Append("     Flow path                   = " & flowPath & Environment.NewLine)
                .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                .Append("     Predip                      = " & predip.ToString() & Environment.NewLine)
                .Append("     Use stabilization period    = " & useStabilizationPeriod.ToString & ", " & stabilizationTime & Environment.NewLine)
                .Append("     Use extra wash              = " & useExtraWash.ToString & ", " & extraWash & Environment.NewLine)
                .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                If Not verify Then
                    .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                End If
            End With
        Else
            enhancementCommand = TryCast(commandItem, Enhancement)
            If Not enhancementCommand Is Nothing Then
                commandName = enhancementCommand.Name
                commandId = enhancementCommand.Id
                guiName = enhancementCommand.GuiName
                If Not enhancementCommand.IsSolutionVariable Then
                    solutionName = enhancementCommand.EnhancementSolution
                Else
                    solutionName = "variable"
                End If
                If Not enhancementCommand.IsContactTimeVariable Then
                    contactTime = CStr(enhancementCommand.contactTime)
                Else
                    contactTime = "variable"
                End If
                flowPath = enhancementCommand.FlowPath
                flowRate = CStr(enhancementCommand.flowRate)
                useStabilizationPeriod = enhancementCommand.useStabilizationPeriod
                If useStabilizationPeriod Then
                    stabilizationTime = CStr(enhancementCommand.stabilizationPeriod)
                Else
                    stabilizationTime = ""
                End If
                useExtraWash = enhancementCommand.useExtraWash
                If useExtraWash Then
                    extraWash = enhancementCommand.ExtraWash
                Else
                    extraWash = ""
                End If
                predip = enhancementCommand.Predip
                verify = enhancementCommand.Verify(verifyHintUpdate)
                With sb
                    .Append("     Name                        = " & commandName & Environment.NewLine)
                    .Append("     Id                          = " & commandId & Environment.NewLine)
                    .Append("     Gui name                    = " & guiName & Environment.NewLine)
                    .Append("     Solution name               = " & solutionName & Environment.NewLine)
                    .Append("     Contact time                = " & contactTime & Environment.NewLine)
                    .Append("     Flow path                   = " & flowPath & Environment.NewLine)
                    .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                    .Append("     Predip                      = " & predip.ToString() & Environment.NewLine)
                    .Append("     Use stabilization period    = " & useStabilizationPeriod.ToString & ", " & stabilizationTime & Environment.NewLine)
                    .Append("     Use extra wash              = " & useExtraWash.ToString & ", " & extraWash & Environment.NewLine)
                    .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                    If Not verify Then
                        .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                    End If
                End With
            Else
                ' Regeneration has no variable solution or contact time, so both are printed
                ' directly. It adds a high-viscosity line that the other types lack.
                regenerationCommand = TryCast(commandItem, Regeneration)
                If Not regenerationCommand Is Nothing Then
                    commandName = regenerationCommand.Name
                    commandId = regenerationCommand.Id
                    guiName = regenerationCommand.GuiName
                    solutionName = regenerationCommand.Solution
                    contactTime = CStr(regenerationCommand.ContactTime)
                    flowPath = regenerationCommand.FlowPath
                    flowRate = CStr(regenerationCommand.FlowRate)
                    useStabilizationPeriod = regenerationCommand.UseStabilizationPeriod
                    If useStabilizationPeriod Then
                        stabilizationTime = CStr(regenerationCommand.StabilizationPeriod)
                    Else
                        stabilizationTime = ""
                    End If
                    useExtraWash = regenerationCommand.UseExtraWash
                    If useExtraWash Then
                        extraWash = regenerationCommand.ExtraWash
                    Else
                        extraWash = ""
                    End If
                    predip = regenerationCommand.Predip
                    highViscositySolution = regenerationCommand.HighViscositySolution
                    verify = regenerationCommand.Verify(verifyHintUpdate)
                    With sb
                        .Append("     Name                        = " & commandName & Environment.NewLine)
                        .Append("     Id                          = " & commandId & Environment.NewLine)
                        .Append("     Gui name                    = " & guiName & Environment.NewLine)
                        .Append("     Solution name               = " & solutionName & Environment.NewLine)
                        .Append("     Contact time                = " & contactTime & Environment.NewLine)
                        .Append("     Flow path                   = " & flowPath & Environment.NewLine)
                        .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                        .Append("     Predip                      = " & predip.ToString() & Environment.NewLine)
                        .Append("     High viscosity              = " & highViscositySolution.ToString() & Environment.NewLine)
                        .Append("     Use stabilization period    = " & useStabilizationPeriod.ToString & ", " & stabilizationTime & Environment.NewLine)
                        .Append("     Use extra wash              = " & useExtraWash.ToString & ", " & extraWash & Environment.NewLine)
                        .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                        If Not verify Then
                            .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                        End If
                    End With
                Else
                    ' Sample prints the same core fields plus purpose, dissociation, titration
                    ' kinetics, buffer wash and adaptive wash. Its stabilization time is printed
                    ' whether or not the period is used.
                    sampleCommand = TryCast(commandItem, Sample)
                    If Not sampleCommand Is Nothing Then
                        commandName = sampleCommand.Name
                        commandId = sampleCommand.Id
                        guiName = sampleCommand.GuiName
                        solutionName = sampleCommand.SampleName
                        Purpose = sampleCommand.Purpose
                        contactTime = CStr(sampleCommand.ContactTime)
                        flowPath = sampleCommand.FlowPath
                        flowRate = CStr(sampleCommand.FlowRate)
                        dissoTime = CStr(sampleCommand.DissociationTime)
                        useExtraWash = sampleCommand.UseExtraWash
                        If useExtraWash Then
                            extraWash = sampleCommand.ExtraWashWith
                        Else
                            extraWash = ""
                        End If
                        predip = sampleCommand.Predip
                        useStabilizationPeriod = sampleCommand.UseStabilizationPeriod
                        stabilizationTime = CStr(sampleCommand.StabilizationPeriod)
                        useExtraWashWithBuffer = sampleCommand.UseExtraWashWithBuffer
                        adapativeWashSolution = sampleCommand.UseAdaptiveWash
                        evaluationPAurpose = sampleCommand.EvaluationPurpose
                        numberOfKinjects = sampleCommand.NumberOfKinjects
                        useSingleCyckeKinetics = sampleCommand.UseSingleCycleKinetics

                        verify = sampleCommand.Verify(verifyHintUpdate)
                        sb.AppendLine("     Name                        = " & commandName)
                        sb.AppendLine("     Id                          = " & commandId)
                        sb.AppendLine("     Gui name                    = " & guiName)
                        sb.AppendLine("     Purpose                     = " & Purpose)
                        sb.AppendLine("     Solution name               = " & solutionName)
                        sb.AppendLine("     Contact time                = " & contactTime)
                        sb.AppendLine("     Flow path                   = " & flowPath)
                        sb.AppendLine("     Flow rate                   = " & flowRate)
                        sb.AppendLine("     Predip                      = " & predip.ToString())

                        sb.AppendLine("     DissociationTime            = " & dissoTime)
                        sb.AppendLine("     Use stabilization period    = " & useStabilizationPeriod.ToString & ", " & stabilizationTime)
                        sb.AppendLine("     Use extra wash              = " & useExtraWash.ToString & ", " & extraWash)
                        ' Shows whether single-cycle kinetics is on, together with the configured
                        ' number of injections.
                        sb.AppendLine("     Use titration kinetics      = " & useSingleCyckeKinetics.ToString & ", " & CStr(numberOfKinjects))
                        sb.AppendLine("     Evaluation purpose          = " & evaluationPAurpose)
                        sb.AppendLine("     Use extra buffer wash       = " & useExtraWashWithBuffer.ToString)
                        sb.AppendLine("     Use adaptive wash           = " & adapativeWashSolution.ToString & ", " & sampleCommand.AdaptiveWashSolution)
                        sb.AppendLine("     Verified                    = " & verify.ToString)
                        If Not verify Then
                            sb.AppendLine("     Verification failed reason  = " & verifyHintUpdate.ToString)
                        End If

                        ' The variable field text is always gathered. It is printed only when the
                        ' command has at least one predefined variable column.
                        Dim fieldText As New StringBuilder
                        Call GetFieldData(sampleCommand, fieldText)

                        If Not sampleCommand.GetPredefinedVariableColumns() Is Nothing AndAlso sampleCommand.GetPredefinedVariableColumns().Count > 0 Then
                            sb.AppendLine("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%")
                            sb.AppendLine("     Predefined Variable Columns ")
                            sb.AppendLine(fieldText.ToString)
                            sb.AppendLine("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%")
                        End If
                    Else
                        ' Other has two solutions, two contact times and two predip flags. Mix
                        ' settings are read only when UseMix is True, and the mix lines are
                        ' printed under the same condition.
                        general = TryCast(commandItem, Other)
                        If Not general Is Nothing Then
                            commandName = general.Name
                            commandId = general.Id
                            guiName = general.GuiName
                            Purpose = general.Purpose
                            solutionName = general.SolutionName
                            solutionName2 = general.SolutionName2
                            contactTime = CStr(general.ContactTime)
                            contactTime2 = CStr(general.ContactTime2)
                            flowPath = general.FlowPath
                            flowRate = CStr(general.FlowRate)
                            dissoTime = CStr(general.DissociationTime)
                            useExtraWash = general.UseExtraWash
                            If useExtraWash Then
                                extraWash = general.ExtraWashWith
                            Else
                                extraWash = ""
                            End If
                            predip = general.Predip
                            predip2 = general.Predip2
                            useStabilizationPeriod = general.UseStabilizationPeriod
                            stabilizationTime = CStr(general.StabilizationPeriod)
                            If general.UseMix Then
                                mixStabilizationTime = CStr(general.MixStabilizationPeriod)
                                mixWithFraction = CStr(general.MixWithFraction)
                                mixSolution = general.MixWithSolution
                            End If
                            verify = general.Verify(verifyHintUpdate)
                            With sb
                                .Append("     Name                        = " & commandName & Environment.NewLine)
                                .Append("     Id                          = " & commandId & Environment.NewLine)
                                .Append("     Gui name                    = " & guiName & Environment.NewLine)
                                .Append("     Purpose                     = " & Purpose & Environment.NewLine)
                                .Append("     Solution name               = " & solutionName & Environment.NewLine)
                                .Append("     Solution name 2             = " & solutionName2 & Environment.NewLine)
                                .Append("     Contact time                = " & contactTime & Environment.NewLine)
                                .Append("     Contact time 2              = " & contactTime2 & Environment.NewLine)
                                .Append("     Flow path                   = " & flowPath & Environment.NewLine)
                                .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                                .Append("     Predip                      = " & predip.ToString() & Environment.NewLine)
                                .Append("     Predip2                     = " & predip2.ToString() & Environment.NewLine)
                                .Append("     DissociationTime            = " & dissoTime & Environment.NewLine)
                                .Append("     Use stabilization period    = " & useStabilizationPeriod.ToString & ", " & stabilizationTime & Environment.NewLine)
                                .Append("     Use extra wash              = " & useExtraWash.ToString & ", " & extraWash & Environment.NewLine)
                                .Append("     Use mix                     = " & general.UseMix.ToString & Environment.NewLine)
                                ' The three mix values were assigned only inside the matching
                                ' UseMix branch above. Keeping this check in step with that branch
                                ' stops ToString from being called on Nothing.
                                If general.UseMix Then
                                    .Append("     Use mix                     = " & mixStabilizationTime.ToString & Environment.NewLine)
                                    .Append("     Use mix                     = " & mixWithFraction.ToString & Environment.NewLine)
                                    .Append("     Use mix                     = " & mixSolution.ToString & Environment.NewLine)
                                End If
                                .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                                If Not verify Then
                                    .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                                End If
                                Dim fieldText As New StringBuilder()
                                ' The field list is walked directly through LoopOverFields. The
                                ' predefined-column section below is printed only when that
                                ' collection is non-empty.
                                LoopOverFields(general.GetFields().OrderedFieldList, fieldText)
                                If Not general.GetPredefinedVariableColumns() Is Nothing AndAlso general.GetPredefinedVariableColumns().Count > 0 Then
                                    .Append("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%" & Environment.NewLine)
                                    .Append("     Predefined Variable Columns " & Environment.NewLine)
                                    .Append(fieldText.ToString)
                                    .Append("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%" & Environment.NewLine)
                                End If
                                .Append(Environment.NewLine & "")

                                ' Only the Other branch records the runtime type name of the
                                ' command.
                                .Append("Command is of type " & commandItem.GetType().ToString() & Environment.NewLine)
                                .Append(Environment.NewLine & "")
                            End With
                        Else
                            ' CarryOver reports only identity, flow path, flow rate and
                            ' verification.
                            carryOverCommand = TryCast(commandItem, CarryOver)
                            If Not carryOverCommand Is Nothing Then
                                commandName = carryOverCommand.Name
                                commandId = carryOverCommand.Id
                                guiName = carryOverCommand.GuiName
                                flowPath = carryOverCommand.FlowPath
                                flowRate = CStr(carryOverCommand.FlowRate)
                                verify = carryOverCommand.Verify(verifyHintUpdate)
                                With sb
                                    .Append("     Name                        = " & commandName & Environment.NewLine)
                                    .Append("     Id                          = " & commandId & Environment.NewLine)
                                    .Append("     Gui name                    = " & guiName & Environment.NewLine)
                                    .Append("     Flow path                   = " & flowPath & Environment.NewLine)
                                    .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                                    .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                                    If Not verify Then
                                        .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                                    End If
                                End With
                            Else
                                ' SolventCorrection reports only identity, flow rate and
                                ' verification. Flow path is not reported.
                                solventCorrectionCommand = TryCast(commandItem, SolventCorrection)
                                If Not solventCorrectionCommand Is Nothing Then
                                    commandName = solventCorrectionCommand.Name
                                    commandId = solventCorrectionCommand.Id
                                    guiName = solventCorrectionCommand.GuiName
                                    flowRate = CStr(solventCorrectionCommand.FlowRate)
                                    verify = solventCorrectionCommand.Verify(verifyHintUpdate)
                                    With sb
                                        .Append("     Name                        = " & commandName & Environment.NewLine)
                                        .Append("     Id                          = " & commandId & Environment.NewLine)
                                        .Append("     Gui name                    = " & guiName & Environment.NewLine)
                                        .Append("     Flow rate                   = " & flowRate & Environment.NewLine)
                                        .Append("     Verified                    = " & verify.ToString & Environment.NewLine)
                                        If Not verify Then
                                            .Append("     Verification failed reason  = " & verifyHintUpdate.ToString & Environment.NewLine)
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' For an unrecognised command type sb is still empty, so the caller appends empty text
        ' followed by its separator line.
        commandInfo = sb.ToString
        Return verify
    End Function

    ''' <summary>
    ''' Lists the variable fields of a Sample command in their ordered field sequence, sharing the
    ''' formatting logic with the Other command path.
    ''' </summary>
    Private Shared Sub GetFieldData(ByVal command As Sample, ByRef filedText As StringBuilder)
        LoopOverFields(command.GetFields().OrderedFieldList, filedText)
    End Sub

    ''' <summary>
    ''' Flattens a possibly nested ArrayList of fields, recursing into any entry that is itself an
    ''' ArrayList. Output keeps the list order. Entries that are Nothing, and entries that are
    ''' neither a list nor a FieldData, are skipped.
    ''' </summary>
    Private Shared Sub LoopOverFields(ByVal baseArrayData As ArrayList, ByRef filedText As StringBuilder)

        If Not baseArrayData Is Nothing Then
            For Each entry As Object In baseArrayData

                If Not entry Is Nothing Then
                    Dim entryList As ArrayList = TryCast(entry, ArrayList)
                    If Not entryList Is Nothing Then
                        LoopOverFields(entryList, filedText)
                    Else
                        Dim fieldInfo As FieldData = TryCast(entry, FieldData)
                        ' Only variable fields are listed, and fixed ones are ignored. Value must
                        ' be non-null, because ToString is called on it.
                        If (Not fieldInfo Is Nothing) AndAlso fieldInfo.IsVariable Then
                            ' An empty value string is shown as "(no value)" so the line still
                            ' appears next to its UI text.
                            If String.IsNullOrEmpty(fieldInfo.Value.ToString) Then
                                filedText.Append("     " & fieldInfo.UiText & " " & "(no value)" & Environment.NewLine)
                            Else
                                filedText.Append("     " & fieldInfo.UiText & " " & fieldInfo.Value.ToString & Environment.NewLine)
                            End If

                        End If
                    End If

                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Wraps the cycle's report point lines between start and end markers, one output line per
    ''' string. A cycle with no report points still produces both markers.
    ''' </summary>
    Private Shared Function GetReportPointInfo(ByVal cycleType As CycleAdapter) As String
        Dim sb As New StringBuilder
        With sb
            .Append(Environment.NewLine & "")
            .Append("Report points start" & Environment.NewLine)
            For Each line As String In cycleType.GetReportPointsInformation
                .Append(line & Environment.NewLine)
            Next
            .Append("Report points end" & Environment.NewLine)
            .Append(Environment.NewLine & "")
        End With
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The private constructor prevents instances. Combined with NotInheritable and all-shared
    ''' members, the class is used only through its shared methods.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Classifies a cycle data table by which defined fields it has. User-defined plus
    ''' developer-defined fields give "Mixed mode", and user-defined only gives "Run mode". Without
    ''' user-defined fields the result is "Method mode", whatever developer-defined fields exist.
    ''' </summary>
    Private Shared Function GetVariableMode(ByVal cycleDataTable As CycleDataTableAdapter) As String
        Dim mode As String
        If cycleDataTable.HasUserDefinedFields() Then
            If cycleDataTable.HasDeveloperDefinedFields() Then
                mode = "Mixed mode"
            Else
                mode = "Run mode"
            End If
        Else
            mode = "Method mode"
        End If
        Return mode
    End Function


End Class
