#Region " Imports"
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.MethodRun
Imports Solrato.S200.MethodRunServices
Imports System.Windows.Forms
Imports System.Xml
#End Region

''' <summary>
''' Owns the conditioning block and cycle inside one MethodCreator, using the section names
''' below. The cycle holds one to five commands named commandConditioning1 to
''' commandConditioning5. The chip name and the on/off choice are kept in the "ConditioningBag"
''' property bag so the walk away screen can read them.
''' </summary>
Friend Class ConditioningHandler
    Implements IDisposable
#Region "Private Fields"
    Private ReadOnly _cycleNode As XmlNode
    Private ReadOnly _blockNode As XmlNode
    Private _wizardCreator As MethodCreator
    Private _wizardService As WizardService
    Private _disposedValue As Boolean
#End Region

#Region "FieldStorage"
    '_currentChip is used to store selected chip. This is done to
    'improve how quick data is copied to the walk away screen handler
    'if nothing has been selected
    Private _currentChip As Chip
#End Region

#Region " Constants "
    Private Const _COMMAND1_NAME As String = "commandConditioning1"
    Private Const _COMMAND2_NAME As String = "commandConditioning2"
    Private Const _COMMAND3_NAME As String = "commandConditioning3"
    Private Const _COMMAND4_NAME As String = "commandConditioning4"
    Private Const _COMMAND5_NAME As String = "commandConditioning5"
    Private Const _CYCLE_SECTION_NAME As String = "conditioningCycle"
    Private Const _BLOCK_SECTION_NAME As String = "conditioningBlock"
    Private Const _CYCLE_GUI_NAME As String = "Conditioning"
    Private Const _BLOCK_PURPOSE As String = "Conditioning"
#End Region

#Region " Constructor"
    <CLSCompliant(False)>
    Public Sub New(ByVal selectedChip As Chip, ByVal wizardService As WizardService, ByVal wizardCommand As MethodCreator, ByVal conditioningCycleNode As XmlNode, ByVal conditioningBlockNode As XmlNode, ByVal checkBoxItem As CheckBox)
        _wizardCreator = wizardCommand
        _blockNode = conditioningBlockNode
        _cycleNode = conditioningCycleNode
        _wizardService = wizardService
        ' The cycle section is loaded only once per creator, so a second handler on the same
        ' creator reuses the commands already there.
        If _wizardCreator.GetCycleAdapter(_CYCLE_SECTION_NAME) Is Nothing Then
            _wizardCreator.LoadCycleInformation(_CYCLE_SECTION_NAME, _cycleNode)
        End If
        ' This must run before the chip comparison below. It restores _currentChip and
        ' UseConditioning from the bag, and the comparison depends on that restored chip.
        BagHandler(True)
        'Creating a Capture command. If it already exists, GetBaseCommand 
        'will return the already set up command (command numbers match).
        If GetBaseCommand(1) Is Nothing Then
            ' After construction command 1 exists even when conditioning is off, so GetCommand
            ' and the Selected properties have a command to read. Each command is paired with
            ' its report points.
            _wizardCreator.AddCommand(_CYCLE_SECTION_NAME, GetCommandSectionName(1), _cycleNode)
            _wizardCreator.AddReportPoints(_CYCLE_SECTION_NAME, GetCommandSectionName(1), _cycleNode)
        End If

        'if selectedChip is nothing then no chip has been selected on the screen
        If Not selectedChip Is Nothing Then
            ' A chip different from the stored one goes through the CurrentChip setter, which
            ' resets UseConditioning to that chip's default. The same chip only replaces the
            ' instance and keeps the choice restored from the bag.
            If _currentChip Is Nothing OrElse _currentChip.Name <> selectedChip.Name Then
                CurrentChip = selectedChip
                SetupConditioningCheckBox(checkBoxItem, True)
            Else
                _currentChip = selectedChip
                SetupConditioningCheckBox(checkBoxItem, False)
            End If
        End If
    End Sub
#End Region

#Region "Public static methods"

    ''' <summary>
    ''' Checks if the method contains a conditioning block.
    ''' </summary>
    ''' <returns>True if a conditioning block is found, otherwise false.</returns>
    ''' <remarks>Wrapper on GetConditioningBlock.</remarks>
    Public Shared Function ConditioningExists() As Boolean
        ' This searches every block held by MethodManager.Instance, not a particular creator,
        ' so it works without a handler instance.
        If GetConditioningBlock() Is Nothing = False Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Looks up the resulting cycle id from the conditioning block in the method, if the block exists.
    ''' </summary>
    ''' <returns>Cycle reference or <see cref="String.Empty"/> if no block found.</returns> 
    ''' <remarks>Wrapper on GetConditioningBlock.</remarks>
    Public Shared Function GetConditioningCycleId() As String
        Dim block As BlockAdapter = GetConditioningBlock()
        If block Is Nothing = False Then Return block.CycleReference
        Return String.Empty
    End Function

#End Region

#Region "Pubilc methods"
    ''' <summary>
    ''' This updates the parameters of the cycle with the chip defined
    ''' conditioning values
    ''' </summary>
    ''' <remarks>If not using  conditioning remove the cycle</remarks>
    Public Sub UpdateCommandSettings(ByVal useConditioningSetting As Boolean)
        ' With no chip selected nothing is changed and nothing is written to the bag.
        If _currentChip IsNot Nothing Then
            With _currentChip
                If useConditioningSetting = True Then
                    ' The block is created before the commands are resized, because resizing
                    ' goes through the block's cycle.
                    UseConditioning = True
                    ' The chip's inject count must be 1 to 5. Below 1 throws
                    ' ArgumentException. Above 5, GetCommandSectionName throws once the add
                    ' loop passes the fifth command.
                    UpdateCommandSettings(.ConditioningNumberOfInjects, .ConditioningSolutionName, _
                                          .ConditioningContactTime, .ConditioningStabilizationPeriod, _
                                          .ConditioningFlowRate.ToString(), .ConditioningUseExtraWash, _
                                          .ConditioningExtraWashSolution)
                Else
                    UseConditioning = False
                End If
            End With
            ' Writes the chip name and the resulting on/off state for the walk away screen.
            BagHandler(False)
        End If
    End Sub

    ''' <summary>
    ''' This updates the parameters of the cycle with the selected values
    ''' used in expert mode
    ''' </summary>
    ''' <remarks>If not using  conditioning remove the cycle</remarks>
    Public Sub UpdateCommandSettings(ByVal useConditioningSetting As Boolean, ByVal numberOfInjects As Integer, ByVal solutionName As String, _
                                     ByVal contactTime As Integer, ByVal stabilizationPeriod As Integer)
        If _currentChip IsNot Nothing Then
            With _currentChip
                If useConditioningSetting = True Then
                    UseConditioning = True
                    UpdateCommandSettings(numberOfInjects, solutionName, _
                                          contactTime, stabilizationPeriod, _
                                          .ConditioningFlowRate.ToString(), .ConditioningUseExtraWash, _
                                          .ConditioningExtraWashSolution)
                    ' Only the expert overload refreshes the flow paths for the cycle type.
                    ' The chip-default overload leaves them as they are.
                    DetectionHandler.UpdateCommandFlowPathsForCycleType(GetCycleAdapterForConditioning())
                Else
                    UseConditioning = False
                End If
            End With
            BagHandler(False)
        End If
    End Sub

    Public Sub SetupConditioningCheckBox(ByVal checkBoxItem As CheckBox, ByVal newChip As Boolean)
        ' The box is ticked only when the chip supports conditioning and the block is
        ' currently present in the method.
        Dim showConditioning As Boolean = UseConditioning
        If ChipHasConditioning = True Then
            checkBoxItem.Checked = showConditioning
        Else
            checkBoxItem.Checked = False
        End If
    End Sub
#End Region

#Region "Public static methods"
    ''' <summary>
    ''' This checks a blockID matches the blockID of the conditioning block
    ''' in the create method
    ''' </summary>
    ''' <remarks>Used for running methods in the walk away screen</remarks>
    Public Shared Function IsConditioningBlock(ByVal blockId As String) As Boolean
        Dim block As BlockAdapter = GetConditioningBlock()
        If block Is Nothing = False Then
            If block.BlockId = blockId Then Return True
        End If
        Return False
    End Function

    Public Function GetCommand() As BaseCommand
        Return GetBaseCommand(1)
    End Function
#End Region

#Region " Getters/setters "
    Public Shared ReadOnly Property CycleSectionName() As String
        Get
            Return _CYCLE_SECTION_NAME
        End Get
    End Property

    Public Shared ReadOnly Property BlockSectionName() As String
        Get
            Return _BLOCK_SECTION_NAME
        End Get
    End Property

    Public Shared ReadOnly Property CycleGuiName() As String
        Get
            Return _CYCLE_GUI_NAME
        End Get
    End Property

    Public Shared ReadOnly Property BlockGuiName() As String
        Get
            Return _BLOCK_PURPOSE
        End Get
    End Property

    '''<summary>
    ''' This proeprty gets or sets the selected chip
    ''' </summary>
    ''' <value>The chip</value>
    ''' <returns>The chip</returns>
    <CLSCompliant(False)>
    Public Property CurrentChip() As Chip
        Get
            Return _currentChip
        End Get
        Set(ByVal value As Chip)
            ' A chip with the same name leaves UseConditioning untouched. A different chip
            ' resets it to that chip's default. value.Name is read whenever a chip is already
            ' set, so value must not be Nothing then.
            If _currentChip Is Nothing OrElse _currentChip.Name <> value.Name Then
                _currentChip = value
                If Not _currentChip Is Nothing Then
                    UseConditioning = ChipDefaultHasConditioning
                Else
                    UseConditioning = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks if the method contains a block adapter
    ''' Adding a block adapter  causes the conditioning functionality to be
    ''' used in the create and run method capillary
    ''' Note: Used by the method creator
    ''' </summary>
    ''' <value>Gets or sets the boolean to determine if the useConditioning </value>
    Public Property UseConditioning() As Boolean
        Get
            ' There is no separate flag: conditioning is on exactly when the block section
            ' exists in the creator.
            Return GetBlockAdapter(_wizardCreator) Is Nothing = False
        End Get
        Private Set(ByVal value As Boolean)
            Dim blk As BlockAdapter = GetBlockAdapter(_wizardCreator)
            ' This acts only on a change. True loads the block from _blockNode, and False
            ' removes it from the creator.
            If UseConditioning <> value Then
                If value = True Then
                    If blk Is Nothing = True Then
                        CreateBlockAdapter()
                    End If
                Else
                    RemoveBlockAdapter(_wizardCreator)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks if the method contains a block adapter
    ''' Adding a block adapter  causes the conditioning functionality to be
    ''' used in the create and run method capillary
    ''' Note: Used by the method runner
    ''' </summary>
    ''' <returns>Returns true if a block with a conditioning block exists in the method otherwise false </returns>
    Public Shared Function IsConditioningUsed(ByVal wizardCreator As MethodCreator) As Boolean
        Return GetBlockAdapter(wizardCreator) Is Nothing = False
    End Function

    ''' <summary>
    ''' Checks if a chip has been chosen and if this chip has conditioning
    ''' </summary>
    ''' <returns>Returns true if a chip is present and it has condtioning otherwise false </returns>
    Public ReadOnly Property ChipHasConditioning() As Boolean
        Get
            ' With no chip, or a chip without conditioning, this falls through to the Boolean
            ' default, False.
            If _currentChip IsNot Nothing AndAlso _
              _currentChip.HasConditioning = True Then
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' returns the default value for usig conditioning.
    ''' </summary>
    ''' <returns>True only if a chip is selected, the chip has conditioning and the chips default value for using conditioning is on</returns>
    Public ReadOnly Property ChipDefaultHasConditioning() As Boolean
        Get
            ' This falls through to False unless all three conditions hold.
            If _currentChip IsNot Nothing AndAlso _
               _currentChip.HasConditioning = True AndAlso _
               _currentChip.ConditioningDefaultHasConditioning = True Then
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' This gets the cycle type name from the conditioning cycle in the 
    ''' create method
    ''' </summary>
    ''' <returns>Returns the cycle name e.g 'Multicycle'</returns>
    Public ReadOnly Property CycleTypeName() As String
        Get
            ' Returns an empty string while the conditioning cycle section is not loaded.
            Dim cycleName As String = ""
            Dim cycleItem As CycleAdapter = _wizardCreator.GetCycleAdapter(_CYCLE_SECTION_NAME)
            If cycleItem Is Nothing = False Then
                cycleName = cycleItem.Name
            End If
            Return cycleName
        End Get
    End Property

    Public ReadOnly Property ChipStablisationPeriod() As Integer
        Get
            ' Without a chip this returns the Integer default, 0. The same holds for the next
            ' two properties.
            If _currentChip IsNot Nothing Then
                Return _currentChip.ConditioningStabilizationPeriod
            End If
        End Get
    End Property

    Public ReadOnly Property ChipNumberOfInjects() As Integer
        Get
            If _currentChip IsNot Nothing Then
                Return _currentChip.ConditioningNumberOfInjects
            End If
        End Get
    End Property

    Public ReadOnly Property ChipContactTime() As Integer
        Get
            If _currentChip IsNot Nothing Then
                Return _currentChip.ConditioningContactTime
            End If
        End Get
    End Property

    ''' <summary>
    ''' This returns the default solution name from the conditioning view
    ''' </summary>
    ''' <returns>Solution name as String</returns>
    Public ReadOnly Property ChipConditioningSolutionName() As String
        Get
            If _currentChip IsNot Nothing Then
                Return _currentChip.ConditioningSolutionName
            End If
            ' Returns an empty string here, whereas SelectedSolutionName returns Nothing.
            Return ""
        End Get
    End Property

    Public ReadOnly Property SelectedSolutionName() As String
        Get
            ' Stays Nothing when conditioning is off, command 1 is missing, or its type is
            ' none of the four handled below.
            Dim solutionName As String = Nothing
            If UseConditioning = True Then
                Dim cycleCommand As BaseCommand = GetCommand()
                If cycleCommand Is Nothing = False Then
                    ' Only command 1 is read. UpdateCommandSettings gives every inject the
                    ' same solution and contact time, so the first command stands for all of
                    ' them.
                    Dim captureItem As CommandCapture.Capture = TryCast(cycleCommand, CommandCapture.Capture)
                    If captureItem Is Nothing = False Then
                        solutionName = captureItem.CaptureSolution
                    Else
                        Dim sampleItem As CommandSample.Sample = TryCast(cycleCommand, CommandSample.Sample)
                        If sampleItem Is Nothing = False Then
                            solutionName = sampleItem.SampleName
                        Else
                            Dim enhancementItem As CommandEnhancement.Enhancement = TryCast(cycleCommand, CommandEnhancement.Enhancement)
                            If enhancementItem Is Nothing = False Then
                                solutionName = enhancementItem.EnhancementSolution
                            Else
                                Dim regenerationItem As CommandRegeneration.Regeneration = TryCast(cycleCommand, CommandRegeneration.Regeneration)
                                If regenerationItem Is Nothing = False Then
                                    solutionName = regenerationItem.Solution
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return solutionName
        End Get
    End Property

    Public ReadOnly Property SelectedContactTime() As Integer
        Get
            ' Returns 0 when conditioning is off or command 1 is not one of the four known
            ' types.
            If UseConditioning = True Then
                Dim cycleCommand As BaseCommand = GetCommand()
                If cycleCommand Is Nothing = False Then
                    Dim captureItem As CommandCapture.Capture = TryCast(cycleCommand, CommandCapture.Capture)
                    If captureItem Is Nothing = False Then
                        Return captureItem.ContactTime
                    Else
                        Dim sampleItem As CommandSample.Sample = TryCast(cycleCommand, CommandSample.Sample)
                        If sampleItem Is Nothing = False Then
                            Return sampleItem.ContactTime
                        Else
                            Dim enhancementItem As CommandEnhancement.Enhancement = TryCast(cycleCommand, CommandEnhancement.Enhancement)
                            If enhancementItem Is Nothing = False Then
                                Return enhancementItem.contactTime
                            Else
                                Dim regenerationItem As CommandRegeneration.Regeneration = TryCast(cycleCommand, CommandRegeneration.Regeneration)
                                If regenerationItem Is Nothing = False Then
                                    Return regenerationItem.ContactTime
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property SelectedNumberOfInjects() As Integer
        Get
            If UseConditioning = True Then
                ' The block is found by its type through MethodManager, not through
                ' _wizardCreator. The count is the number of commands in that block's cycle.
                Dim cycleItem As CycleAdapter = GetCycleAdapterFromBlock(GetConditioningBlock)
                If cycleItem Is Nothing = False Then
                    Return cycleItem.GetListOfCommandInformation().Count
                End If
            End If
        End Get
    End Property

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' This Updates the existing commands with the conditioning info
    ''' </summary>
    ''' <remarks>
    ''' If the number of injects are mode than the exist number of commands 
    ''' commands are added dynamically. If it is less the exist commands 
    ''' are removed
    ''' </remarks>
    Private Sub UpdateCommandSettings(ByVal numberOfInjects As Integer, ByVal solutionName As String, _
                                      ByVal contatctTime As Integer, ByVal stabilizationPeriod As Integer, _
                                      ByVal flowRate As String, ByVal useExtraWash As Boolean, _
                                      ByVal extraWashSolution As String)
        '******** setup the correct number of commands *********
        If numberOfInjects < 1 Then
            ' The count is used as a loop bound and as command numbers, so it must be at least
            ' 1.
            Throw New ArgumentException("The number of injects may not be zero or negative", "numberOfInjects")
        End If
        Dim command As BaseCommand
        ' This call creates the block if it is missing, so the count always refers to a live
        ' cycle.
        Dim numberExistingCommands As Integer = GetCycleAdapterForConditioning.GetListOfCommandInformation().Count
        If numberOfInjects <> numberExistingCommands Then
            If (numberOfInjects - numberExistingCommands) > 0 Then
                'Not yet optimal since we generate warnings/errors until it is 
                'filled correctly
                For i As Integer = (numberExistingCommands + 1) To numberOfInjects
                    If GetBaseCommand(i) Is Nothing Then
                        _wizardCreator.AddCommand(_CYCLE_SECTION_NAME, GetCommandSectionName(i), _cycleNode)
                        _wizardCreator.AddReportPoints(_CYCLE_SECTION_NAME, GetCommandSectionName(i), _cycleNode)
                    End If
                    command = GetBaseCommand(i)
                Next
            Else
                ' Removes from the highest number down. For example, 5 existing and 3
                ' requested removes 5, then 4. This assumes the existing commands are numbered
                ' 1 to N with no gaps.
                For i As Integer = numberExistingCommands To numberOfInjects + 1 Step -1
                    _wizardCreator.RemoveCommand(GetCommandSectionName(i))
                Next
            End If
        End If

        '*************** Update the commands ************************
        Dim currentStabilizationPeriod As Integer
        Dim currentExtraWash As Boolean
        Dim currentExtraWashSolution As String
        ' Stabilization and extra wash apply only to the last inject, so they happen once at
        ' the end. For example, with 3 injects and a stabilization of 60, commands 1 and 2 get
        ' 0 and command 3 gets 60.
        For i As Integer = 1 To numberOfInjects
            currentStabilizationPeriod = 0
            currentExtraWash = False
            currentExtraWashSolution = ""
            If i = numberOfInjects Then
                currentStabilizationPeriod = stabilizationPeriod
                currentExtraWash = useExtraWash
                currentExtraWashSolution = extraWashSolution
            End If
            command = GetBaseCommand(i)
            ' Commands of any other type are left unchanged.
            If TypeOf (command) Is CommandCapture.Capture Then
                UpdateCatureCommand(command, solutionName, contatctTime, currentStabilizationPeriod, flowRate, currentExtraWash, currentExtraWashSolution)
            ElseIf TypeOf command Is CommandEnhancement.Enhancement Then
                UpdateEnhancementCommand(command, solutionName, contatctTime, currentStabilizationPeriod, flowRate, currentExtraWash, currentExtraWashSolution)
            ElseIf TypeOf command Is CommandRegeneration.Regeneration Then
                UpdateRegenerationCommand(command, solutionName, contatctTime, currentStabilizationPeriod, flowRate, currentExtraWash, currentExtraWashSolution)
            ElseIf TypeOf command Is CommandSample.Sample Then
                ' Sample takes no extra wash solution, only the buffer flag.
                UpdateSampleCommand(command, solutionName, contatctTime, currentStabilizationPeriod, flowRate, currentExtraWash)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets the corrent base command located in the cycle
    ''' </summary>
    Private Function GetBaseCommand(ByVal commandNumber As Integer) As BaseCommand
        Return _wizardCreator.GetCommand(GetCommandSectionName(commandNumber))
    End Function

    ''' <summary>
    ''' Returns the  correct  command section name 
    ''' </summary>
    ''' <returns>String containing the section name of the command</returns>
    ''' <remarks>Uses command number due to some limits in the adapter 
    ''' design</remarks>
    Private Shared Function GetCommandSectionName(ByVal commandNumber As Integer) As String
        ' Only five command names exist, which caps the inject count at 5.
        Select Case commandNumber
            Case 1 : Return _COMMAND1_NAME
            Case 2 : Return _COMMAND2_NAME
            Case 3 : Return _COMMAND3_NAME
            Case 4 : Return _COMMAND4_NAME
            Case 5 : Return _COMMAND5_NAME
            Case Else
                Throw New ArgumentException("commandNumber must be in range 1-5")
        End Select
    End Function

    ''' <summary>
    ''' False writes the chip name and on/off state to the bag. True reads them back and applies
    ''' them.
    ''' </summary>
    Private Sub BagHandler(ByVal readFromBag As Boolean)
        Dim chipName As String = ""
        Dim currentBag As XmlBag = GetOrCreateBag("ConditioningBag")
        'This skips the read the bag information if a new chip is set.
        If readFromBag = False Then
            If _currentChip IsNot Nothing Then
                chipName = _currentChip.Name
            Else
                chipName = ""
            End If
            currentBag.SetString("ChipName", chipName)
            currentBag.SetBoolean("UseConditioning", Me.UseConditioning)
        Else
            chipName = currentBag.GetString("ChipName", chipName)
            ' Cleared first so that an empty or unknown chip name leaves no chip selected.
            _currentChip = Nothing
            If chipName IsNot Nothing AndAlso chipName.Length > 0 Then
                ' The stored name is matched against the chips the application offers. A chip
                ' no longer offered is treated as no chip.
                For Each aChip As Chip In ApplicationManager.PossibleChips
                    If aChip.Name = chipName Then
                        _currentChip = aChip
                        Exit For
                    End If
                Next
            End If
            If _currentChip IsNot Nothing Then
                Me.UseConditioning = currentBag.GetBoolean("UseConditioning", False)
            Else
                ' Without a chip the conditioning block is removed from the method.
                Me.UseConditioning = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' This returns a property bag was the walk away screen
    ''' </summary>
    ''' <param name="sectionName">key to the bag</param>
    ''' <returns>Returns the property bag or creates it if not present</returns>
    ''' <remarks>The walk away screens creator is used to store data
    ''' which is why the MEthodcreator and WizardService both need to be 
    ''' provided here.
    ''' </remarks>
    Private Function GetOrCreateBag(ByVal sectionName As String) As XmlBag
        ' The bag belongs to the wizard service rather than this handler, so its contents
        ' outlive the handler and are shared with the walk away screen.
        Return _wizardService.PropertyBags.GetOrCreateXmlBag(sectionName)
    End Function

    Private Function GetCycleAdapterForConditioning() As CycleAdapter
        Dim blk As BlockAdapter = GetBlockAdapter(_wizardCreator)
        If blk Is Nothing Then
            ' Side effect: asking for the cycle turns conditioning on if the block is missing.
            Me.UseConditioning = True
            blk = GetBlockAdapter(_wizardCreator)
        End If
        If blk IsNot Nothing Then
            Return GetCycleAdapterFromBlock(blk)
        End If
        Return Nothing
    End Function

    Private Shared Function GetBlockAdapter(ByVal wizardCreator As MethodCreator) As BlockAdapter
        Return wizardCreator.GetBlockAdapter(_BLOCK_SECTION_NAME)
    End Function

    Private Function CreateBlockAdapter() As Boolean
        If _wizardCreator.LoadBlock(_BLOCK_SECTION_NAME, _blockNode, True) = False Then
            Return False
        End If
        ' Fields are marked developer defined only after the block loads successfully.
        _wizardCreator.SetAllFieldDeveloperDefined(_BLOCK_SECTION_NAME)
        Return True
    End Function

    Private Shared Function RemoveBlockAdapter(ByVal wizardCreator As MethodCreator) As Boolean
        ' The removal error text is collected but not used.
        Dim r As New Text.StringBuilder()
        Return wizardCreator.RemoveBlock(_BLOCK_SECTION_NAME, r)
    End Function

    Private Shared Function GetCycleAdapterFromBlock(ByVal blockItem As BlockAdapter) As CycleAdapter
        ' The cycle is resolved through the MethodManager singleton by the block's cycle
        ' reference, not through the method creator.
        Return MethodManager.Instance.FetchCycleAdapter(blockItem.CycleReference)
    End Function

    Private Shared Sub UpdateCatureCommand(ByVal captureCommand As CommandCapture.Capture, ByVal solutionName As String, _
                                           ByVal contatctTime As Integer, ByVal stabilizationPeriod As Integer, _
                                           ByVal flowRate As String, ByVal useExtraWash As Boolean, _
                                           ByVal extraWashSolution As String)
        Dim errors As New Text.StringBuilder
        With captureCommand
            'For each value, check there is a value selected and that it verifies OK. Set the new value.
            If solutionName.Length > 0 AndAlso .VerifySolutionName(solutionName, errors) Then
                .CaptureSolution = solutionName
            End If
            ' Contact time and stabilization are converted to strings only so they can be
            ' verified. They are then stored as Integer.
            If .VerifyContactTime(CStr(contatctTime), errors) Then
                .ContactTime = contatctTime
            End If
            If .VerifyStabilizationPeriod(CStr(stabilizationPeriod), errors) Then
                .stabilizationPeriod = stabilizationPeriod
            End If
            If flowRate.Length > 0 AndAlso .VerifyFlowRate(flowRate, errors) Then
                ' The flow rate arrives as a string because verification takes text. CInt is
                ' applied only after verification passes.
                .FlowRate = CInt(flowRate)
            End If
            ' Extra wash is copied both ways here, so earlier injects have it cleared.
            .useExtraWash = useExtraWash
            If useExtraWash = True Then
                .extraWash = extraWashSolution
            End If
        End With
    End Sub

    Private Shared Sub UpdateEnhancementCommand(ByVal enhancementCommand As CommandEnhancement.Enhancement, ByVal solutionName As String, _
                                                ByVal contatctTime As Integer, ByVal stabilizationPeriod As Integer, _
                                                ByVal flowRate As String, ByVal useExtraWash As Boolean, _
                                                ByVal extraWashSolution As String)
        Dim errors As New Text.StringBuilder
        With enhancementCommand
            'For each value, check there is a value selected and that it verifies OK. Set the new value.
            If solutionName.Length > 0 AndAlso .VerifySolution(solutionName, errors) Then
                .EnhancementSolution = solutionName
            End If
            If .VerifyContactTime(CStr(contatctTime), errors) Then
                .contactTime = contatctTime
            End If
            If .VerifyStabilizationPeriod(CStr(stabilizationPeriod), errors) Then
                .stabilizationPeriod = stabilizationPeriod
            End If
            If flowRate.Length > 0 AndAlso .VerifyFlowRate(flowRate, errors) Then
                .flowRate = CInt(flowRate)
            End If
            .useExtraWash = useExtraWash
            If useExtraWash = True Then
                .ExtraWash = extraWashSolution
            End If
        End With
    End Sub

    Private Shared Sub UpdateRegenerationCommand(ByVal regenerationCommand As CommandRegeneration.Regeneration, ByVal solutionName As String, _
                                                 ByVal contatctTime As Integer, ByVal stabilizationPeriod As Integer, _
                                                 ByVal flowRate As String, ByVal useExtraWash As Boolean, _
                                                 ByVal extraWashSolution As String)
        Dim errors As New Text.StringBuilder
        With regenerationCommand
            'For each value, check there is a value selected and that it verifies OK. Set the new value.
            If solutionName.Length > 0 AndAlso .VerifySolutionName(solutionName, errors) Then
                .Solution = solutionName
            End If
            If .VerifyContactTime(CStr(contatctTime), errors) Then
                .ContactTime = contatctTime
            End If
            If .VerifyStabilizationPeriod(CStr(stabilizationPeriod), errors) Then
                .StabilizationPeriod = stabilizationPeriod
            End If
            If flowRate.Length > 0 AndAlso .VerifyFlowRate(flowRate, errors) Then
                .FlowRate = CInt(flowRate)
            End If
            ' useExtraWash is copied both ways, so earlier injects have it cleared.
            .UseExtraWash = useExtraWash
            If .UseExtraWash = True Then
                .ExtraWash = extraWashSolution
            End If
        End With

    End Sub

    Private Shared Sub UpdateSampleCommand(ByVal sampleCommand As CommandSample.Sample, ByVal solutionName As String, _
                                           ByVal contatctTime As Integer, ByVal stabilizationPeriod As Integer, _
                                           ByVal flowRate As String, ByVal useExtraWash As Boolean)
        Dim errors As New Text.StringBuilder
        With sampleCommand
            'For each value, check there is a value selected and that it verifies OK. Set the new value.
            If solutionName.Length > 0 AndAlso .VerifySolutionName(solutionName, errors) Then
                .SampleName = solutionName
            End If
            If .VerifyContactTime(CStr(contatctTime), errors) Then
                .ContactTime = contatctTime
            End If
            If .VerifyStabilizationPeriod(CStr(stabilizationPeriod), errors) Then
                .StabilizationPeriod = stabilizationPeriod
            End If
            If flowRate.Length > 0 AndAlso .VerifyFlowRate(flowRate, errors) Then
                .FlowRate = CInt(flowRate)
            End If
            ' The buffer wash is copied both ways, so earlier injects have it cleared.
            .UseExtraWashWithBuffer = useExtraWash
        End With

    End Sub

    Private Shared Function GetConditioningBlock() As BlockAdapter
        Dim manager As MethodManager = MethodManager.Instance
        For Each currentBlockItem As System.Collections.DictionaryEntry In manager.FetchAllBlocks
            Dim currentBlock As BlockAdapter = manager.FetchBlockAdapter(currentBlockItem.Key.ToString)
            ' Returns the first block whose type is "Conditioning". The method is expected to
            ' hold at most one.
            If currentBlock.BlockType = _BLOCK_PURPOSE Then
                Return currentBlock
            End If
        Next
        manager = Nothing
        Return Nothing
    End Function
#End Region

#Region " IDisposable Members"
    ''' <summary>
    ''' This only drops references. It neither removes the block nor writes the bag, and members
    ''' that use the method creator must not be called afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _disposedValue = False Then
            If _currentChip Is Nothing = False Then
                _currentChip = Nothing
            End If
            If _wizardService Is Nothing = False Then
                _wizardService = Nothing
            End If
            If _wizardCreator Is Nothing = False Then
                _wizardCreator = Nothing
            End If
        End If
        _disposedValue = True
    End Sub

    ''' <summary>
    ''' Cleans up objects
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
