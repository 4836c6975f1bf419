' A wizard page control for conditioning settings: whether conditioning runs, the solution name,
' the contact time and the number of injects. It moves these values between a wizard XmlBag, its
' own input controls and a conditioning command held by ConditioningHandler. Initialize must run
' first: it fills the inject list, creates the handler, copies bag or chip defaults into the
' controls, enables the inputs to match the check box and binds the validation text boxes to the
' handler's command. Verify then checks the inputs and SaveSettings writes them back to the bag
' and the command. The shared members forward to ConditioningHandler's shared members, so callers
' can query conditioning without an instance.
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.S200.MethodRun.CommandEnhancement
Imports Solrato.S200.MethodRunServices
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.MethodRun.CommandSample
Imports Solrato.S200.MethodRun.CommandRegeneration
Imports Solrato.MethodRun.Model
Imports System.Xml


Public Class ConditioningControl


    ''' <summary>
    ''' Assigned in Initialize and used by BagIO in both directions, so SaveSettings called before
    ''' Initialize would dereference Nothing.
    ''' </summary>
    Private _bag As XmlBag
    ''' <summary>
    ''' Created in Initialize and owns the chip and the conditioning command. Only CurrentChip
    ''' checks it for Nothing; the other instance members use it directly.
    ''' </summary>
    Private _conditioningHandler As ConditioningHandler

#Region "Private variables"
    ' When Controls are being loaded inside the Initialize procedure flag is used
    ' to distinguish between user actions and control load actions
    Private _initializing As Boolean

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Normal Constructor.  Performs the type of reset that a wizard will expect.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Public methods"


    ''' <summary>
    ''' Performs all initializations.  Settings come from the wizardBag.
    ''' </summary>
    ''' <param name="selectedChip">Currently selected chip.</param>
    ''' <param name="wizardService">The wizardService instance.</param>
    ''' <param name="wizardCommand">The wizardCommand instance.</param>
    ''' <param name="conditioningCycleNode">XmlNode containing cycle information</param>
    ''' <param name="conditioningBlockNode">XmlNode containing block information</param>
    ''' <param name="wizardBag">wizardBag containing information</param>
    ''' <remarks>Make sure to call this procedure before DisplayData.</remarks>
    Public Sub Initialize(ByVal selectedChip As Chip, _
                          ByVal wizardService As WizardService, _
                          ByVal wizardCommand As MethodCreator, _
                          ByVal conditioningCycleNode As XmlNode, _
                          ByVal conditioningBlockNode As XmlNode, _
                          ByVal wizardBag As XmlBag)

        ' The order matters. The combo box must hold its items before BagIO sets SelectedIndex,
        ' and the handler must exist before BagIO, SetControlStatus and SetupValidationTextboxes
        ' read from it.
        Try
            ' Set before BagIO changes the check box. Setting Checked raises CheckedChanged, which
            ' would otherwise push defaults into the command and overwrite the text boxes with
            ' command values.
            Me._initializing = True

            ' Initialize GUI controls embedded in this control
            LoadComboBoxValues()

            ' Set CurrentChip
            _conditioningHandler = New ConditioningHandler(selectedChip, wizardService, wizardCommand, conditioningCycleNode, conditioningBlockNode, Me._runConditioningCheckBox)

            ' Set pointer to wizard bag
            Me._bag = wizardBag

            ' Transfer settings from command to GUI
            BagIO(False)

            ' Set control state
            SetControlStatus()

            ' Setup validations
            SetupValidationTextboxes()
        Finally
            ' Reset in Finally so that, even when loading throws, later user clicks on the check
            ' box are still handled.
            Me._initializing = False
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current control values into the bag and the conditioning command through
    ''' BagIO(True).
    ''' </summary>
    Public Sub SaveSettings()
        BagIO(True)
    End Sub

    ''' <summary>
    ''' Checks nothing and returns True when conditioning is unchecked. Otherwise it checks
    ''' solution, contact time, inject count and volume in that order, stops at the first failure,
    ''' leaves the reason in messageText and selects and focuses the offending control.
    ''' </summary>
    Public Function Verify(ByRef messageText As System.Text.StringBuilder) As Boolean
        If Me._runConditioningCheckBox.Checked Then
            If Not Me._solutionTextBox.Validate(messageText) Then
                Me._solutionTextBox.SelectAll()
                Me._solutionTextBox.Focus()
                Return False
            End If

            If Not Me._contactTimeTextBox.Validate(messageText) Then
                Me._contactTimeTextBox.SelectAll()
                Me._contactTimeTextBox.Focus()
                Return False
            End If

            ' Text is empty when no inject count has been chosen from the 1 to 3 list.
            If String.IsNullOrEmpty(Me._numberOfInjectsComboBox.Text) Then
                messageText.Append("Number of conditioning injects must be selected")
                Me._numberOfInjectsComboBox.SelectAll()
                Me._numberOfInjectsComboBox.Focus()
                Return False
            End If

            ' The volume check depends on the contact time, so on failure focus goes to the
            ' contact time box. It runs only after that box has passed its own validation.
            If Not ValidateVolume(messageText) Then
                Me._contactTimeTextBox.SelectAll()
                Me._contactTimeTextBox.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Check if passed block belongs to conditioning cycle
    ''' </summary>
    Public Shared Function IsConditioningBlock(ByVal blockId As String) As Boolean
        ' Shared, so callers can classify a block without creating the control.
        Return ConditioningHandler.IsConditioningBlock(blockId)
    End Function

    ''' <summary>
    ''' Returns conditioning cycle id if found, otherwise empty string
    ''' </summary>
    Public Shared Function GetConditioningCycleId() As String
        Return ConditioningHandler.GetConditioningCycleId()
    End Function

#End Region

#Region "Public properties"

    ''' <summary>
    ''' These shared names come straight from ConditioningHandler, so the control and the handler
    ''' always report the same section and GUI names.
    ''' </summary>
    Public Shared ReadOnly Property CycleSectionName() As String
        Get
            Return ConditioningHandler.CycleSectionName
        End Get
    End Property

    Public Shared ReadOnly Property BlockSectionName() As String
        Get
            Return ConditioningHandler.BlockSectionName
        End Get
    End Property

    Public Shared ReadOnly Property CycleGuiName() As String
        Get
            Return ConditioningHandler.CycleGuiName
        End Get
    End Property

    Public Shared ReadOnly Property BlockGuiName() As String
        Get
            Return ConditioningHandler.BlockGuiName
        End Get
    End Property

    ''' <summary>
    ''' Before Initialize there is no handler, so the getter returns Nothing and the setter does
    ''' nothing.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property CurrentChip() As Chip
        Get
            If Not (_conditioningHandler Is Nothing) Then
                Return _conditioningHandler.CurrentChip
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Chip)
            If Not (_conditioningHandler Is Nothing) Then
                _conditioningHandler.CurrentChip = Value
            End If
        End Set
    End Property

    Public Shared Function IsConditioningUsed(ByVal wizardCreator As MethodCreator) As Boolean
        Return ConditioningHandler.IsConditioningUsed(wizardCreator)
    End Function

    Public Shared ReadOnly Property ConditioningExists() As Boolean
        Get
            Return ConditioningHandler.ConditioningExists()
        End Get
    End Property


    ''' <summary>
    ''' These three properties read the handler without a Nothing check. Reading them before
    ''' Initialize throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property ConditioningSolutionName() As String
        Get
            Return Me._conditioningHandler.SelectedSolutionName
        End Get
    End Property

    Public ReadOnly Property ConditioningContactTime() As Integer
        Get
            Return Me._conditioningHandler.SelectedContactTime
        End Get
    End Property

    Public ReadOnly Property ConditioningNumberOfInjects() As Integer
        Get
            Return Me._conditioningHandler.SelectedNumberOfInjects
        End Get
    End Property

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Tries the command as Capture, Sample, Enhancement and then Regeneration, and calls that
    ''' type's own volume check with its flow rate and the contact time from the text box.
    ''' Regeneration's check takes the contact time first and also gets the high-viscosity flag. Any
    ''' other command type throws ArgumentException, and non-numeric contact time text makes CInt
    ''' throw.
    ''' </summary>
    Private Function ValidateVolume(ByRef messageText As System.Text.StringBuilder) As Boolean
        Dim conditioningCommand As BaseCommand = Me._conditioningHandler.GetCommand()
        Dim capture As Capture = TryCast(conditioningCommand, Capture)
        If Not (capture Is Nothing) Then
            Return capture.VerifyCaptureVolume(capture.FlowRate, CInt(Me._contactTimeTextBox.Text), messageText, True)
        Else
            Dim sampleCommand As Sample = TryCast(conditioningCommand, Sample)
            If Not (sampleCommand Is Nothing) Then
                Return sampleCommand.VerifySampleVolume(sampleCommand.FlowRate, CInt(Me._contactTimeTextBox.Text), messageText, True)
            Else
                Dim enhancementCommand As Enhancement = TryCast(conditioningCommand, Enhancement)
                If Not (enhancementCommand Is Nothing) Then
                    Return enhancementCommand.VerifyVolume(enhancementCommand.flowRate, CInt(Me._contactTimeTextBox.Text), messageText, True)
                Else
                    Dim regenerationCommand As Regeneration = TryCast(conditioningCommand, Regeneration)
                    If Not (regenerationCommand Is Nothing) Then
                        Return regenerationCommand.VerifyVolume(CInt(Me._contactTimeTextBox.Text), regenerationCommand.FlowRate, regenerationCommand.HighViscositySolution, messageText, True)
                    Else
                        'This shouldnt happen since command has to be Capture, Sample, Enhancement or Regeneration type
                        Throw New ArgumentException("Volume validation failed." & _
                            System.Environment.NewLine & _
                            "Conditioning command is of unknown type")
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Retrieves and stores conditioning values into wizard command.
    ''' BagIO(False) reads wizard settings and updates GUI controls.
    ''' BagIO(True) stores control values into wizard command.
    ''' </summary>
    ''' <param name="toBag">Direction of transfer</param>
    Private Sub BagIO(ByVal toBag As Boolean)
        Dim numberOfInjects As Integer
        Dim contactTime As Integer
        Dim stabilizationPeriod As Integer

        Dim chipName As String = ""

        ' Save direction: writes controls to the bag, then pushes the same values into the
        ' command.
        If toBag Then

            ' Save information
            Me._bag.SetString("CurrentChipName", Me._conditioningHandler.CurrentChip.Name)
            Me._bag.SetBoolean("UseConditioning", Me._runConditioningCheckBox.Checked)

            ' Empty inputs fall back to 1 inject and a contact time of 0 rather than failing the
            ' conversion.
            If String.IsNullOrEmpty(Me._numberOfInjectsComboBox.Text) Then
                numberOfInjects = 1
            Else
                numberOfInjects = CInt(Me._numberOfInjectsComboBox.Text)
            End If

            If String.IsNullOrEmpty(Me._contactTimeTextBox.Text) Then
                contactTime = 0
            Else
                contactTime = CInt(Me._contactTimeTextBox.Text)
            End If
            ' Stabilization period is eliminated in Solrato T100 - so it will be always 0
            stabilizationPeriod = 0
            ' The stabilization period is always stored and passed on as 0.
            Me._bag.SetInteger("StabilizationPeriod", stabilizationPeriod)
            Me._bag.SetInteger("NumberOfInjects", numberOfInjects)
            ' Solution and contact time go to the bag only while conditioning is checked.
            ' Otherwise the earlier bag values stay, and the read direction ignores them while
            ' unchecked.
            If Me._runConditioningCheckBox.Checked Then
                ' The key spelling must match the one read back in the load branch, or saved
                ' solutions are never found.
                Me._bag.SetString("ConditioiningSolution", Me._solutionTextBox.Text)
                Me._bag.SetInteger("ContactTime", contactTime)
            End If

            ' The command gets the values whether or not conditioning is checked; the first
            ' argument tells the handler which state applies.
            Me._conditioningHandler.UpdateCommandSettings(Me._runConditioningCheckBox.Checked, numberOfInjects, Me._solutionTextBox.Text, contactTime, stabilizationPeriod)

        Else
            ' Read Information
            With Me._conditioningHandler

                ' chipName stays empty when no chip is set, so the comparison below uses an empty
                ' name.
                If Not (.CurrentChip Is Nothing) Then
                    chipName = .CurrentChip.Name
                End If

                ' First set wizard settings
                If Me._bag.GetString("CurrentChipName", chipName) = chipName Then
                    Me._runConditioningCheckBox.Checked = Me._bag.GetBoolean("UseConditioning", .UseConditioning)
                    numberOfInjects = Me._bag.GetInteger("NumberOfInjects", .ChipNumberOfInjects)
                    If Me._runConditioningCheckBox.Checked Then
                        Me._solutionTextBox.Text = Me._bag.GetString("ConditioiningSolution", .ChipConditioningSolutionName)
                        Me._contactTimeTextBox.Text = CStr(Me._bag.GetInteger("ContactTime", .ChipContactTime))
                    Else
                        Me._solutionTextBox.Text = ""
                        Me._contactTimeTextBox.Text = ""
                    End If
                Else
                    ' Append default chip values
                    Me._runConditioningCheckBox.Checked = .ChipDefaultHasConditioning
                    numberOfInjects = .ChipNumberOfInjects
                    If Me._runConditioningCheckBox.Checked Then
                        Me._solutionTextBox.Text = .ChipConditioningSolutionName
                        Me._contactTimeTextBox.Text = CStr(.ChipContactTime)
                    Else
                        Me._solutionTextBox.Text = ""
                        Me._contactTimeTextBox.Text = ""
                    End If
                End If

                ' The list holds 1, 2 and 3 at indexes 0 to 2, so the index is the count minus
                ' one: 3 injects selects index 2. Zero or a negative count selects the first
                ' entry.
                If numberOfInjects > 0 Then
                    Me._numberOfInjectsComboBox.SelectedIndex = numberOfInjects - 1
                Else
                    Me._numberOfInjectsComboBox.SelectedIndex = 0 'just choose 1 for index
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Creates list of permitted numbers of injections.
    ''' </summary>
    Private Sub LoadComboBoxValues()

        ' Cleared first so that a repeated Initialize does not duplicate entries. The items are
        ' Integers 1 to 3 in ascending order, which the index arithmetic in BagIO relies on.
        Me._numberOfInjectsComboBox.Items.Clear()
        For numberOfInjects As Integer = 1 To 3
            Me._numberOfInjectsComboBox.Items.Add(numberOfInjects)
        Next

    End Sub

    ''' <summary>
    ''' Both text boxes validate against the handler's current command. The Validate calls in Verify
    ''' depend on this binding and on the field type set for each box.
    ''' </summary>
    Private Sub SetupValidationTextboxes()
        With Me._conditioningHandler

            Me._solutionTextBox.Command = .GetCommand
            Me._solutionTextBox.ValidationField = CommandValidationTextBox.ValidationFieldType.SolutionName

            Me._contactTimeTextBox.Command = .GetCommand
            Me._contactTimeTextBox.ValidationField = CommandValidationTextBox.ValidationFieldType.ContactTime

        End With

    End Sub

    ''' <summary>
    ''' Sets up controls content according to other selections
    ''' </summary>
    Private Sub SetControlStatus()
        ' The three inputs follow the check box, so they are editable only while conditioning is
        ' on.
        Dim enabled As Boolean = Me._runConditioningCheckBox.Checked

        Me._solutionTextBox.Enabled = enabled
        Me._contactTimeTextBox.Enabled = enabled
        Me._numberOfInjectsComboBox.Enabled = enabled
    End Sub


#End Region

#Region "Form events"

    ''' <summary>
    ''' Enable/disable the rest of the form according to the state of the check box
    ''' </summary>
    ''' <param name="sender">Source Object</param>
    ''' <param name="e">EventArgument</param>
    Private Sub _runConditioningCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _runConditioningCheckBox.CheckedChanged
        ' Reacts only to user changes. Checking applies the handler's defaults if conditioning was
        ' off, then refills both text boxes from the command. Unchecking turns conditioning off in
        ' the command if needed and clears the boxes.
        Try
            ' During Initialize, BagIO sets the control values itself and SetControlStatus runs
            ' afterwards, so nothing is done here.
            If Not (Me._initializing) Then
                If Me._runConditioningCheckBox.Checked Then
                    If Not (Me._conditioningHandler.UseConditioning) Then
                        'Set defaults
                        Me._conditioningHandler.UpdateCommandSettings(True)
                    End If
                    'Get command settings
                    Me._contactTimeTextBox.Text = CStr(Me._conditioningHandler.SelectedContactTime())
                    ' The solution is taken from the command settings, like the contact time.
                    Me._solutionTextBox.Text = Me._conditioningHandler.SelectedSolutionName

                Else
                    If Me._conditioningHandler.UseConditioning Then
                        Me._conditioningHandler.UpdateCommandSettings(False)
                    End If
                    Me._solutionTextBox.Text = ""
                    Me._contactTimeTextBox.Text = ""
                End If
                SetControlStatus()
            End If
        Catch ex As Exception
            ' Any failure is shown in a dialog owned by the form that contains this control,
            ' instead of escaping the event handler.
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.FindForm, ex)
        End Try
    End Sub


#End Region

End Class
