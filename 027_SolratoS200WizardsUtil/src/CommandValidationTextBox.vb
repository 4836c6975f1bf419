' TextBox that checks its text against the verify methods of a method-run command. The Command
' property works out which of four command kinds it holds, and ValidationField picks the value
' being checked. Together the two choose one verify call. Validate checks the current text and
' returns the messages the command wrote. OnKeyPress builds the text as it would look after the
' keystroke, checks that instead, and throws the key away if it fails. Command must be set before
' the box is validated or typed in.
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.S200.MethodRun.CommandEnhancement
Imports Solrato.S200.MethodRun.CommandSample
Imports Solrato.S200.MethodRun.CommandRegeneration
Imports Solrato.MethodRun.Model

Public Class CommandValidationTextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Not every command kind supports every field. DissociationTime is accepted only for Sample,
    ''' and Concentration only for Capture and Sample. Any other pairing throws ArgumentException.
    ''' </summary>
    Public Enum ValidationFieldType
        SolutionName
        ContactTime
        StabilizationPeriod
        DissociationTime
        ExtraWashSolution
        FlowRate
        Concentration
    End Enum

    ''' <summary>
    ''' Set only by the Command setter. Validation uses it to choose which typed command field to
    ''' call.
    ''' </summary>
    Private Enum CommandType
        Capture
        Enhancement
        Sample
        Regeneration
    End Enum
#Region "Private variables for validation"
    Private _validationField As ValidationFieldType
    ''' <summary>
    ''' Defaults to Capture, the first enum value, until a command of another kind is assigned.
    ''' </summary>
    Private _comamndType As CommandType
    Private _parentForm As System.Windows.Forms.Form
    Private _captureCommand As Capture
    Private _enhancementCommand As Enhancement
    Private _sampleCommand As Sample
    Private _regenerationCommand As Regeneration
    Private _currentCommand As BaseCommand
    ''' <summary>
    ''' The verify calls write their messages here. Validate replaces it with a new builder before
    ''' each check, while keystroke checks write into whichever builder is current.
    ''' </summary>
    Private _message As New System.Text.StringBuilder
#End Region

#Region "Public functions for Command Validation TextBox"
#Region "Constructors"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Registering with the container lets the container dispose this box along with its other
        ' components.
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _message = New Text.StringBuilder
    End Sub

#End Region

#Region "Public Properties"
    Public Property ValidationField() As ValidationFieldType
        Get
            Return _validationField
        End Get
        Set(ByVal Value As ValidationFieldType)
            _validationField = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter tries casts in a fixed order: Capture, Enhancement, Sample, Regeneration. The
    ''' first that succeeds sets the kind. A command of none of these kinds leaves the kind that was
    ''' set before in place.
    ''' </summary>
    Public Property Command() As BaseCommand
        Get
            Return _currentCommand
        End Get
        Set(ByVal Value As BaseCommand)
            _currentCommand = Value
            _captureCommand = TryCast(Value, Capture)
            If (_captureCommand IsNot Nothing) Then
                _comamndType = Solrato.S200.WizardsUtil.CommandValidationTextBox.CommandType.Capture
            Else
                _enhancementCommand = TryCast(Value, Enhancement)
                If (_enhancementCommand IsNot Nothing) Then
                    _comamndType = Solrato.S200.WizardsUtil.CommandValidationTextBox.CommandType.Enhancement
                Else
                    _sampleCommand = TryCast(Value, Sample)
                    If (_sampleCommand IsNot Nothing) Then
                        _comamndType = Solrato.S200.WizardsUtil.CommandValidationTextBox.CommandType.Sample
                    Else
                        _regenerationCommand = TryCast(Value, Regeneration)
                        If (_regenerationCommand IsNot Nothing) Then
                            _comamndType = Solrato.S200.WizardsUtil.CommandValidationTextBox.CommandType.Regeneration
                        End If
                    End If
                End If
            End If
        End Set
    End Property
#End Region

#Region "Shared methods"
    Public Sub SelectTextBox()
        Me.SelectAll()
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Checks the full current text, not a predicted keystroke. messageText receives the builder
    ''' that the verify call filled. An unsupported field and kind pair throws ArgumentException out
    ''' of this method, because nothing here catches it.
    ''' </summary>
    Public Function Validate(ByRef messageText As System.Text.StringBuilder) As Boolean
        Dim isValid As Boolean = False
        _message = New System.Text.StringBuilder
        Select Case _comamndType
            Case CommandType.Capture
                isValid = ValidateCaptureCommand(MyBase.Text)
            Case CommandType.Enhancement
                isValid = ValidateEnhancementCommand(MyBase.Text)
            Case CommandType.Regeneration
                isValid = ValidateRegenerationCommand(MyBase.Text)
            Case CommandType.Sample
                isValid = ValidateSampleCommand(MyBase.Text)
        End Select
        messageText = _message
        Return isValid
    End Function
#End Region

#Region "Shared private methods"
    ''' <summary>
    ''' Capture accepts six fields; DissociationTime throws.
    ''' </summary>
    Private Function ValidateCaptureCommand(ByVal text As String) As Boolean

        Select Case _validationField
            Case ValidationFieldType.ContactTime
                Return _captureCommand.VerifyContactTime(text, _message)


            Case ValidationFieldType.ExtraWashSolution
                Return _captureCommand.VerifyExtraWashSolution(text, _message)


            Case ValidationFieldType.FlowRate
                Return _captureCommand.VerifyFlowRate(text, _message)


            Case ValidationFieldType.SolutionName
                Return _captureCommand.VerifySolutionName(text, _message)


            Case ValidationFieldType.StabilizationPeriod
                Return _captureCommand.VerifyStabilizationPeriod(text, _message)
            Case ValidationFieldType.Concentration
                Return _captureCommand.VerifyConcentration(text, _message)
            Case Else
                Throw New ArgumentException("Invalid validation field")
        End Select
    End Function

    ''' <summary>
    ''' Enhancement sends both ExtraWashSolution and SolutionName to VerifySolution. Concentration
    ''' and DissociationTime throw.
    ''' </summary>
    Private Function ValidateEnhancementCommand(ByVal text As String) As Boolean
        Select Case _validationField
            Case ValidationFieldType.ContactTime
                Return _enhancementCommand.VerifyContactTime(text, _message)
            Case ValidationFieldType.ExtraWashSolution
                Return _enhancementCommand.VerifySolution(text, _message)
            Case ValidationFieldType.FlowRate
                Return _enhancementCommand.VerifyFlowRate(text, _message)
            Case ValidationFieldType.SolutionName
                Return _enhancementCommand.VerifySolution(text, _message)
            Case ValidationFieldType.StabilizationPeriod
                Return _enhancementCommand.VerifyStabilizationPeriod(text, _message)
            Case Else
                Throw New ArgumentException("Invalid validation field")
        End Select
    End Function

    ''' <summary>
    ''' Sample accepts all seven fields, and both solution fields go to VerifySolutionName.
    ''' </summary>
    Private Function ValidateSampleCommand(ByVal text As String) As Boolean
        Select Case _validationField
            Case ValidationFieldType.ContactTime
                Return _sampleCommand.VerifyContactTime(text, _message)
            Case ValidationFieldType.DissociationTime
                Return _sampleCommand.VerifyDissociationTime(text, _message)
            Case ValidationFieldType.ExtraWashSolution
                Return _sampleCommand.VerifySolutionName(text, _message)
            Case ValidationFieldType.FlowRate
                Return _sampleCommand.VerifyFlowRate(text, _message)
            Case ValidationFieldType.SolutionName
                Return _sampleCommand.VerifySolutionName(text, _message)
            Case ValidationFieldType.StabilizationPeriod
                Return _sampleCommand.VerifyStabilizationPeriod(text, _message)
            Case ValidationFieldType.Concentration
                Return _sampleCommand.VerifyConcentration(text, _message)
            Case Else
                Throw New ArgumentException("Invalid validation field")
        End Select
    End Function
    ''' <summary>
    ''' Regeneration accepts five fields; Concentration and DissociationTime throw.
    ''' </summary>
    Private Function ValidateRegenerationCommand(ByVal text As String) As Boolean
        Select Case _validationField
            Case ValidationFieldType.ContactTime
                Return _regenerationCommand.VerifyContactTime(text, _message)
            Case ValidationFieldType.ExtraWashSolution
                Return _regenerationCommand.VerifyExtraWashSolution(text, _message)
            Case ValidationFieldType.FlowRate
                Return _regenerationCommand.VerifyFlowRate(text, _message)
            Case ValidationFieldType.SolutionName
                Return _regenerationCommand.VerifySolutionName(text, _message)
            Case ValidationFieldType.StabilizationPeriod
                Return _regenerationCommand.VerifyStabilizationPeriod(text, _message)
            Case Else
                Throw New ArgumentException("Invalid validation field")
        End Select
    End Function
    ''' <summary>
    ''' Walks up the Parent chain to the first Form, which becomes the owner of error dialogs. A
    ''' form, once found, is cached. If the chain ends without a form, the result is Nothing and the
    ''' walk is repeated on the next call.
    ''' </summary>
    Private Function MyParentForm() As System.Windows.Forms.Form
        If _parentForm Is Nothing Then
            Dim p As System.Windows.Forms.Control = Me.Parent
            Do While Not (TypeOf p Is System.Windows.Forms.Form)
                If p.Parent Is Nothing Then
                    Exit Do
                End If
                p = p.Parent
            Loop
            If p Is Nothing Then
                _parentForm = Nothing
            Else
                _parentForm = TryCast(p, System.Windows.Forms.Form)
            End If
        End If
        Return _parentForm
    End Function
#End Region

#Region "Overrides"
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        Try
            ' Selecting all on entry means the first typed character replaces the whole value, and
            ' OnKeyPress predicts exactly that.
            Me.SelectAll()
            MyBase.OnEnter(e)
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(MyParentForm, ex)
        End Try
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim textAfterKeyPress As String
        Dim validateSuccess As Boolean = False
        Try
            ' Chr(Keys.Back) is the backspace character. Backspace, tab and enter skip validation
            ' and go to the base TextBox.
            If e.KeyChar = Chr(Keys.Back) Or e.KeyChar = vbTab Or e.KeyChar = vbCr Then
                'These keys can only delete characters, not input them.
                'Also, just because the delete key was pressed doesn't mean
                'that the value is invalid.
                Exit Sub
            End If

            ' Ctrl+C, Ctrl+V and Ctrl+X arrive as the control characters 3, 22 and 24. They pass
            ' unchecked, so pasted text is not validated on this path.
            If e.KeyChar = Chr(3) Or e.KeyChar = Chr(22) Or e.KeyChar = Chr(24) Then
                Exit Sub
            End If

            ' Replaces the selection with the key. For example, text "12.5" with selection start 1
            ' and length 2, typing "9", gives "1" & "9" & "5" = "195".
            If Me.SelectionLength > 0 Then
                'If text is selected then key press removes highlighted text and adds the given character
                textAfterKeyPress = MyBase.Text.Substring(0, Me.SelectionStart) & e.KeyChar & MyBase.Text.Substring(Me.SelectionStart + Me.SelectionLength, MyBase.Text.Length - (Me.SelectionStart + Me.SelectionLength))
            Else
                'Assume that text is inserted at current cursor position
                textAfterKeyPress = MyBase.Text.Insert(Me.SelectionStart, e.KeyChar)
            End If

            ' Uses the same dispatch as Validate but on the predicted text. It does not reset
            ' _message first.
            Select Case _comamndType

                Case CommandType.Capture
                    validateSuccess = ValidateCaptureCommand(textAfterKeyPress)
                Case CommandType.Enhancement
                    validateSuccess = ValidateEnhancementCommand(textAfterKeyPress)
                Case CommandType.Regeneration
                    validateSuccess = ValidateRegenerationCommand(textAfterKeyPress)
                Case CommandType.Sample
                    validateSuccess = ValidateSampleCommand(textAfterKeyPress)
            End Select

            If Not validateSuccess Then
                ' Handled = True stops the TextBox from inserting the character. Exiting before
                ' MyBase.OnKeyPress also keeps KeyPress subscribers from seeing it.
                e.Handled = True
                Exit Sub
            End If

            MyBase.OnKeyPress(e)
        Catch ex As Exception
            ' Errors go to the dialog owned by the parent form. Handled stays False in that case,
            ' so the character is still inserted.
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(MyParentForm, ex)
        End Try
    End Sub
#End Region

#End Region

#Region "IDisposable Support"
    Private _disposed As Boolean      'To detect redundant calls 

    ''' <summary>
    ''' Calls the inherited Dispose(Boolean) with True, then tells the garbage collector not to run
    ''' this object's finalizer.
    ''' </summary>
    Public Overloads Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
