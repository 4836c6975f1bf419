''' <summary>
''' A command of the manual run queue. The queue (ManualRunControl) starts it, the command then runs
''' its sub-sequence or timer and ends by setting State to Ready (done) or Bomb (failed).
''' </summary>
Public MustInherit Class CommandBase

    Private _commandType As CommandTypes
    Private _state As CommandStates = CommandStates.Queued
    Private _freeze As Boolean
    Private _commandText As String = ""

    Protected Sub New(ByVal commandType As CommandTypes)
        _commandType = commandType
    End Sub

    Public ReadOnly Property CommandType() As CommandTypes
        Get
            Return _commandType
        End Get
    End Property

    ''' <summary>
    ''' Setting a new state calls OnStateChanged and tells the queue, which then starts the next command.
    ''' </summary>
    Public Property State() As CommandStates
        Get
            Return _state
        End Get
        Set(ByVal value As CommandStates)
            If _state <> value Then
                _state = value
                OnStateChanged()
                ManualRunControl.OnCommandStateChanged(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A frozen command is not started by the queue (it is being edited).
    ''' </summary>
    Public Overridable Property Freeze() As Boolean
        Get
            Return _freeze
        End Get
        Set(ByVal value As Boolean)
            _freeze = value
        End Set
    End Property

    Public Property CommandText() As String
        Get
            Return _commandText
        End Get
        Set(ByVal value As String)
            _commandText = value
        End Set
    End Property

    ''' <summary>
    ''' The state whose picture is drawn in front of the command.
    ''' </summary>
    Public Overridable ReadOnly Property StatePicture() As CommandStates
        Get
            Return _state
        End Get
    End Property

    Public Overridable ReadOnly Property InstrumentCommandSequence() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable Function VerifyBeforeStart() As Boolean
        Return True
    End Function

    Public MustOverride Sub Start()

    Public Overridable Sub OnStateChanged()
    End Sub

    ''' <summary>
    ''' A running command that is aborted fails.
    ''' </summary>
    Public Overridable Sub Abort()
        If State = CommandStates.Running Then
            State = CommandStates.Bomb
        End If
    End Sub

    Public MustOverride Function EditCommand(ByVal parent As Form) As Boolean

    Public MustOverride Sub UpdateCommandText()

    Public MustOverride Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean

    Public Function MeasureItem(ByVal g As Graphics) As Size
        Dim imageSize As Size = ManualRunControl.Instance._imageList.ImageSize
        Dim textSize As Size = g.MeasureString(_commandText, SystemFonts.DefaultFont).ToSize()
        Return New Size(imageSize.Width + 4 + textSize.Width, System.Math.Max(imageSize.Height, textSize.Height) + 2)
    End Function

    ''' <summary>
    ''' Draws the state picture and the command text; a queued command has no picture. Done commands
    ''' are grey, failed ones red.
    ''' </summary>
    Public Sub DrawItem(ByVal g As Graphics, ByVal foreColor As Color, ByVal bounds As Rectangle, ByVal showState As Boolean)
        Dim images As ImageList = ManualRunControl.Instance._imageList
        If showState AndAlso StatePicture >= 0 AndAlso StatePicture < images.Images.Count Then
            images.Draw(g, bounds.Left + 1, bounds.Top + 1, StatePicture)
            If _state = CommandStates.Ready OrElse _state = CommandStates.Stopped Then foreColor = SystemColors.GrayText
            If _state = CommandStates.Bomb OrElse _state = CommandStates.VerificationFailed Then foreColor = Color.Red
        End If
        Using brush As New SolidBrush(foreColor)
            g.DrawString(_commandText, SystemFonts.DefaultFont, brush, bounds.Left + images.ImageSize.Width + 4, bounds.Top + 1)
        End Using
    End Sub

    Public Overrides Function ToString() As String
        Return _commandText
    End Function

End Class
