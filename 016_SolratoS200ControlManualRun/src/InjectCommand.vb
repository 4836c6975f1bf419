' Defines the manual-run Inject command, which takes a sample from a vial position and injects it
' for a given contact time at the current flow. The volume limits and sample overfill are read
' once, by the shared constructor, from the wizard definition and the instrument command
' configuration. Every contact-time check and volume calculation depends on those shared values. A
' command is created from the dialog or from parsed command text, checked by VerifyBeforeStart,
' and then Start fills the wizard's method-line template and runs it as an instrument
' sub-sequence. A stopper, created on first use, reports when the injection may be stopped, and a
' change of state to Ready or Bomb disposes it.
Option Compare Text

Imports System.Globalization
Imports System.Windows.Forms
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms


Public Class InjectCommand
    Inherits CommandBase
#Region "Member constants"
    Private Const _INJECT_COMMAND As String = "Inject"
    Private Const _INJECT_BAG As String = "Inject"
    Private Const _INSTRUMENT_COMMAND_NAME_KEY As String = "InstrumentCommandName"
    Private Const _VOLUME_INDEX_KEY As String = "VolumeIndex"
    Private Const _PREDIP_VOLUME_INDEX_KEY As String = "PredipVolumeIndex"
    Private Const _METHODLINES_KEY As String = "MethodLines"

#End Region

#Region "Member variables"

    ''' <summary>
    ''' Shared volume range of the inject command, loaded once in InitializeCommandInformation; the
    ''' contact-time limits and the clamped injection volume both come from it.
    ''' </summary>
    Private Shared _minVolume_st As Integer
    Private Shared _maxVolume_st As Integer
    ''' <summary>
    ''' Total overfill added to the sample: the inject overfill plus the pre-dip overfill when the
    ''' wizard defines a pre-dip index.
    ''' </summary>
    Private Shared _sampleOverhead_st As Integer
    ''' <summary>
    ''' True only for the object built by the private constructor, whose command text is just the
    ''' command name.
    ''' </summary>
    Private _emptyPlacholder As Boolean = False
    Private _vialPosition As String
    Private _contactTime As Integer
    Private WithEvents _injectionStopper As InjectStopper
#End Region

#Region "Public properties"

    ''' <summary>
    ''' Created on first read, which happens when Start builds the instrument sequence;
    ''' OnStateChanged disposes it and clears the field, so the next run gets a new one.
    ''' </summary>
    Public ReadOnly Property InjectionStopper As InjectStopper
        Get
            If (_injectionStopper Is Nothing) Then
                _injectionStopper = New InjectStopper()
            End If
            Return _injectionStopper
        End Get
    End Property

    ''' <summary>
    ''' Gets the instrument command.
    ''' </summary>
    Public Overrides ReadOnly Property InstrumentCommandSequence() As String
        Get
            Dim commands As String = Nothing
            Try
                ' The template from the wizard definition holds $(...) placeholders, which are
                ' filled in below from this command's values and the current status.
                commands = myWizardService_gb.WizardDefinition.GetString(_INJECT_COMMAND, _METHODLINES_KEY)

                ' The volume is clamped to the configured range, so the sequence asks for a volume
                ' inside it even if the flow has changed since the contact time was checked.
                Dim currentVolume As Integer = Me.GetVolumeAtCurrentFlow()

                commands = Replace(commands, "$(Position)", _vialPosition)
                commands = Replace(commands, "$(Volume)", currentVolume.ToString())
                commands = Replace(commands, "$(Flow)", CurrentStatus.Flow.ToString())
                commands = Replace(commands, "$(ContactTime)", _contactTime.ToString())

                ' See if the inject can be stopped
                commands = Replace(commands, "$(EnableStopInjectOption)", InjectionStopper.EnableStopInjectOption)

            Catch ex As Exception
                ' On failure the error is shown, and whatever string was built so far, or Nothing,
                ' is returned; Start passes that value on to the instrument manager.
                ControlSoftware.ShowExceptionMessage(ex)
            End Try

            Return commands
        End Get
    End Property

    Public ReadOnly Property VialPosition() As String
        Get
            Return _vialPosition
        End Get
    End Property

    ''' <summary>
    ''' Gets the inject time (the time the volume is injected).
    ''' </summary>
    Public ReadOnly Property ContactTime() As Integer
        Get
            Return _contactTime
        End Get
    End Property

    Public Shared ReadOnly Property SampleOverhead() As Integer
        Get
            Return _sampleOverhead_st
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Runs once before the type is first used, so the shared range and overhead are loaded before
    ''' any instance or shared member reads them.
    ''' </summary>
    Shared Sub New()
        InjectCommand.InitializeCommandInformation()
    End Sub

    Public Sub New(ByVal vialPosition As String, ByVal contactTime As Integer)
        MyBase.New(CommandTypes.Inject)

        _vialPosition = vialPosition
        _contactTime = contactTime

        UpdateCommandText()
    End Sub
    ''' <summary>
    ''' Leaves the position and contact time unset; UpdateCommandText then writes only the command
    ''' name.
    ''' </summary>
    Private Sub New()
        MyBase.New(CommandTypes.Inject)

        _emptyPlacholder = True
        UpdateCommandText()
    End Sub

#End Region

#Region "Non-public functions"

    Private Shared Sub InitializeCommandInformation()
        Dim commandName As String = myWizardService_gb.WizardDefinition.GetString(_INJECT_COMMAND, _INSTRUMENT_COMMAND_NAME_KEY)
        Dim index As Integer = myWizardService_gb.WizardDefinition.GetInteger(_INJECT_COMMAND, _VOLUME_INDEX_KEY)


        ' Load static data
        InstrumentManager.Instance.CommandConfiguration.GetVolumeRange(commandName, _minVolume_st, _maxVolume_st, index)
        ' Example: an overfill of 20 at the volume index and 5 at the pre-dip index give a sample
        ' overhead of 25.
        _sampleOverhead_st = InstrumentManager.Instance.CommandConfiguration.GetOverfill(commandName, index)
        ' Add pre dip overfill, if needed
        If myWizardService_gb.WizardDefinition.ContainsKey(_INJECT_COMMAND, _PREDIP_VOLUME_INDEX_KEY) Then
            index = myWizardService_gb.WizardDefinition.GetInteger(_INJECT_COMMAND, _PREDIP_VOLUME_INDEX_KEY)
            _sampleOverhead_st += InstrumentManager.Instance.CommandConfiguration.GetOverfill(commandName, index)
        End If
    End Sub
#End Region

#Region "Public static functions"
    Public Shared Function CreatePlaceholderObject() As InjectCommand
        Return New InjectCommand()
    End Function

    ''' <summary>
    ''' Contact time is in seconds and flow in µl/min, so each limit is volume / flow * 60. For
    ''' example, a range of 10-250 µl at flow 30 gives 20-500 s. A flow of zero makes the division
    ''' infinite, and CInt then throws an OverflowException.
    ''' </summary>
    Public Shared Shadows Function ParseAndVerifyContactTime(ByVal contactTimeString As String, ByVal flow As Integer, ByRef returnedContactTime As Integer, ByRef returnedErrorMessage As String) As Boolean
        Dim minContactTime As Integer = CInt(_minVolume_st / flow * 60)
        Dim maxContactTime As Integer = CInt(_maxVolume_st / flow * 60)
        Dim contactTimeAsDouble As Double

        ' NumberStyles.Integer rejects a decimal point, so "12.5" fails to parse; the huge
        ' negative value set here then falls below any minimum and produces the range message.
        If Not Double.TryParse(contactTimeString, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, contactTimeAsDouble) Then
            contactTimeAsDouble = -9.0E+99
        End If
        If contactTimeAsDouble < minContactTime OrElse contactTimeAsDouble > maxContactTime Then
            returnedErrorMessage = "Invalid contact time. Valid range at flow rate " + flow.ToString() + " (µl/min) is " + minContactTime.ToString() + " - " + maxContactTime.ToString() + " (integer values only)"
            Return False
        End If
        ' returnedContactTime is written only on success; on failure the caller's value is left
        ' unchanged.
        returnedErrorMessage = ""
        returnedContactTime = CInt(contactTimeAsDouble)
        Return True
    End Function

#End Region

#Region "Command functions"
    Private Function GetVolumeAtCurrentFlow() As Integer
        ' Example: flow 30 µl/min and a contact time of 120 s give 60 µl, which is then raised to
        ' the minimum or lowered to the maximum if it lies outside the range.
        Return System.Math.Max(System.Math.Min(CInt(CDbl(CurrentStatus.Flow) * _contactTime / 60), _maxVolume_st), _minVolume_st)
    End Function

    ''' <summary>
    ''' Checks the stored contact time again against the flow in effect at run time. If an exception
    ''' is shown, the function ends with Boolean's default of False.
    ''' </summary>
    Public Overrides Function VerifyBeforeStart() As Boolean
        Try
            Dim returnedContactTime As Integer

            Dim returnedErrorMessage As String = Nothing

            If ParseAndVerifyContactTime(_contactTime.ToString(), CurrentStatus.Flow,
             returnedContactTime, returnedErrorMessage) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    ''' <summary>
    ''' Starts the sequence sub.
    ''' </summary>
    Public Overrides Sub Start()
        Try
            State = CommandStates.Running

            ' Add injection report points for this command
            ReportPointHandler.Instance.AddReportPointsForCommand(_INJECT_COMMAND)

            ' Disable the Stop Inject command before the injection starts
            ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopInject, False)

            ' Reading the sequence creates the stopper, whose StopEnableChanged events later
            ' enable the Stop Inject command that was just disabled.
            Dim subSequenceAsString As String = Me.InstrumentCommandSequence()

            ' Run the inject sub sequence.
            If Not (InstrumentManager.Instance.RunSubSequence(_INJECT_COMMAND, subSequenceAsString, SubSequenceType.APROG)) Then
                ' Caught below, where the error is shown and the command moves to Bomb.
                Throw New ManualRunException(ManualRunExceptionType.FailedToStartSubSequence, subSequenceAsString)
            End If


            ' Recorded only after the sub-sequence has started, using the same clamped volume that
            ' was written into the sequence.
            CurrentStatus.LastInjectionVolume = Me.GetVolumeAtCurrentFlow()
            UsageLog.LogUsage(_INJECT_COMMAND, LogClass.WIZARD, LogType.COUNT)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            State = CommandStates.Bomb
        End Try
    End Sub

    ''' <summary>
    ''' Ready and Bomb end the injection, so the stopper is disposed and Stop Inject is disabled; a
    ''' Bomb also clears the pending report points that Start added.
    ''' </summary>
    Public Overrides Sub OnStateChanged()
        If (State = CommandStates.Ready) OrElse (State = CommandStates.Bomb) Then
            If Not _injectionStopper Is Nothing Then
                _injectionStopper.Dispose()
                ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopInject, False)
            End If
            _injectionStopper = Nothing
        End If
        If (State = CommandStates.Bomb) Then
            ReportPointHandler.Instance.ClearPendingReportPoints()
        End If
    End Sub

    Public Sub StopCommand()
        ' Forwards the call only while a stopper exists and reports that stopping is enabled;
        ' otherwise nothing happens.
        If ((Not (_injectionStopper Is Nothing)) AndAlso _injectionStopper.StopEnabled) Then
            _injectionStopper.StopInject()
        End If
    End Sub

    Public Overrides Function EditCommand(ByVal parent As System.Windows.Forms.Form) As Boolean
        Try
            ' Freeze stays set for the whole dialog and is cleared in Finally, even if the dialog
            ' throws.
            Me.Freeze = True
            ' The fields are passed ByRef, so on OK the dialog writes the new position and contact
            ' time straight into this command.
            If (InjectDialogBox.EditCommand(parent, Me, _vialPosition, _contactTime)) Then
                ' A command that failed verification goes back to Queued once it has been edited.
                If (Me.State = CommandStates.VerificationFailed) Then
                    Me.State = CommandStates.Queued
                End If
                UpdateCommandText()
                Return True
            End If
            Return False
        Finally
            Me.Freeze = False
        End Try
    End Function

    Public Overrides Sub UpdateCommandText()
        If (_emptyPlacholder) Then
            CommandText = _INJECT_COMMAND
        Else
            CommandText = _INJECT_COMMAND + " " + _vialPosition + " " + _contactTime.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever the text starts with the command name, even on error, so the caller
    ''' knows the line belongs to this command; command is then Nothing and errorMessage gives the
    ''' reason. False means the text is for another command. No instance state is used, so a
    ''' placeholder object can also parse.
    ''' </summary>
    Public Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase,
     ByRef errorMessage As String) As Boolean
        ' The prefix is tested before trimming, so leading spaces stop the text from matching.
        If text.ToUpper().StartsWith(_INJECT_COMMAND.ToUpper()) Then
            text = text.Trim()
            command = Nothing
            ' Splitting on single spaces means a doubled space produces an empty item, and the
            ' count of three then fails: "Inject <position> <time>" is accepted, but the same text
            ' with two spaces after Inject is not.
            Dim items As String() = text.Split(" "c)
            If items.Length <> 3 Then
                errorMessage = "Invalid number of Inject parameters, expects two parameters"
                Return True
            End If

            Dim vialPosition As String = items(1)
            If Not (RackPopupForm.IsVialNameValid(vialPosition)) Then
                errorMessage = "The Inject vial position " + vialPosition + " is invalid"
                Return True
            End If
            Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(-1)
            Dim contactTimeAsInteger As Integer
            ' The valid contact-time range depends on flow, so it is checked against the flow that
            ' ManualRunControl returns here.
            If Not ParseAndVerifyContactTime(items(2), flow, contactTimeAsInteger, errorMessage) Then
                Return True
            End If
            command = New InjectCommand(vialPosition, contactTimeAsInteger)
            Return True
        End If

        Return False
    End Function

#End Region

#Region "Private instrument event subscription functions"
    ''' <summary>
    ''' Copies the stopper's enabled state to the Stop Inject command; errors are shown here and not
    ''' passed back to the code that raised the event.
    ''' </summary>
    Private Sub _injectionStopper_StopEnableChanged(ByVal enabled As Boolean) Handles _injectionStopper.StopEnableChanged
        Try
            ' Enable the Stop Inject command
            ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopInject, enabled)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub
#End Region

End Class
