' Defines the manual-run regeneration command: it holds a vial position, a contact time and a
' high-viscosity flag, and turns them into an instrument sub-sequence. The flag selects one of two
' wizard definition bags, which supply the method-line template and the instrument command name
' used to look up the allowed volume range and overfill. The contact time is converted into a
' volume at the current flow and clamped to that range. The text form "Regeneration <vial> <time>
' [HV]" is produced by UpdateCommandText and read back by TryParseCommandText. An injection
' stopper is created lazily while building the sequence, drives the stop-command enable through
' its event, and is disposed once the state reaches Bomb or Ready.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Globalization

''' --------------------------------------------------------
''' <summary>
'''   Regeneration command class
''' </summary>
''' --------------------------------------------------------
Public Class RegenerationCommand
    Inherits CommandBase

#Region "Constants"

    ''' <summary>
    ''' Command keyword: the case-insensitive prefix recognised in editor text, the first word of
    ''' the command text, and the name used for the sub-sequence and usage log.
    ''' </summary>
    Private Const _REGENERATION_COMMAND As String = "Regeneration"
    Private Const _HIGHVISCOUSITY_FLAG As String = "HV"

    ''' <summary>
    ''' Bag names in the wizard definition; which one is used depends only on the high-viscosity
    ''' flag.
    ''' </summary>
    Private Const _REGENERATION_BAG As String = "Regeneration"
    Private Const _VISCOUSREGENERATION_BAG As String = "ViscousRegeneration"

    ''' <summary>
    ''' Bag keys read by GetCommandInformation; the predip index key is optional and only adds
    ''' overfill when present.
    ''' </summary>
    Private Const _INSTRUMENT_COMMAND_NAME_KEY As String = "InstrumentCommandName"
    Private Const _VOLUME_INDEX_KEY As String = "VolumeIndex"
    Private Const _PREDIP_VOLUME_INDEX_KEY As String = "PredipVolumeIndex"

    ''' <summary>
    ''' Bag key of the method-line template whose $(...) placeholders InstrumentCommandSequence
    ''' fills in.
    ''' </summary>
    Private Const _METHODLINES_KEY As String = "MethodLines"

#End Region

    Private _minVolume As Integer
    Private _maxVolume As Integer
    Private _sampleOverhead As Integer
    ''' <summary>
    ''' Set only by the placeholder constructor; it makes UpdateCommandText emit the bare keyword,
    ''' because vial and contact time are unset.
    ''' </summary>
    Private _emptyPlacholder As Boolean = False
    Private _vialPosition As String
    Private _contactTime As Integer
    Private _highViscousity As Boolean

    ''' <summary>
    ''' Declared WithEvents so _injectionStopper_StopEnableChanged receives StopEnableChanged from
    ''' whatever instance is currently assigned.
    ''' </summary>
    Private WithEvents _injectionStopper As InjectStopper

#Region "Properties"

    ''' ------------------------- 
    ''' <summary>
    '''    Get the Regeneration command definition xml bag
    ''' </summary>
    ''' -------------------------
    Private ReadOnly Property DefinitionBag() As Control.ApplicationManagement.XmlBag
        Get
            ' The same flag-to-bag choice is repeated in the shared GetCommandInformation, so both
            ' must change together or volumes and templates would come from different bags.
            If _highViscousity = True Then
                Return [Global].myWizardService_gb.WizardDefinition.GetXmlBag(_VISCOUSREGENERATION_BAG)
            Else
                Return [Global].myWizardService_gb.WizardDefinition.GetXmlBag(_REGENERATION_BAG)
            End If
        End Get
    End Property

    ''' ------------------------- 
    ''' <summary>
    '''   Get the injection stopper instance, create it if it doesn't exist
    ''' </summary>
    ''' -------------------------
    Private ReadOnly Property InjectionStopper() As InjectStopper
        Get
            ' Lazy creation: after OnStateChanged disposes and clears the stopper, the next read
            ' builds a fresh one.
            If _injectionStopper Is Nothing Then
                _injectionStopper = New InjectStopper()
            End If
            Return _injectionStopper
        End Get
    End Property

    ''' <summary>
    ''' Loads the template and replaces each placeholder case-insensitively with values derived from
    ''' the fields and the current instrument status.
    ''' </summary>
    Public Overrides ReadOnly Property InstrumentCommandSequence() As String
        Get
            Dim methodLines As String = Nothing

            Try
                methodLines = DefinitionBag.GetString(_METHODLINES_KEY)

                ' For example, flow 20 µl/min and contact time 90 give 30 µl, clamped to the
                ' configured range.
                Dim volume As Integer = GetVolumeAtCurrentFlow()

                methodLines = Replace(methodLines, "$(Position)", _vialPosition, , , CompareMethod.Text)
                ' The wash volume is the larger of the last injection volume and the regeneration
                ' volume; with 50 and 30 it is 50.
                methodLines = Replace(methodLines, "$(WashVolume)", System.Math.Max(CurrentStatus.LastInjectionVolume, volume).ToString, , , CompareMethod.Text)
                methodLines = Replace(methodLines, "$(Volume)", volume.ToString, , , CompareMethod.Text)
                methodLines = Replace(methodLines, "$(Flow)", CurrentStatus.Flow.ToString, , , CompareMethod.Text)
                methodLines = Replace(methodLines, "$(ContactTime)", _contactTime.ToString, , , CompareMethod.Text)
                ' Reading InjectionStopper here is what creates the stopper, so building the
                ' sequence also prepares stop handling.
                methodLines = Replace(methodLines, "$(EnableStopInjectOption)", InjectionStopper.EnableStopInjectOption, , , CompareMethod.Text)

            Catch ex As Exception
                ' After an error the message is shown and methodLines is returned as it stood,
                ' which is Nothing or a partly substituted template.
                ControlSoftware.ShowExceptionMessage(ex)
            End Try

            Return methodLines
        End Get
    End Property

    ''' ------------------------- 
    ''' <summary>
    '''    VialPosition property
    ''' </summary>
    ''' -------------------------
    Public ReadOnly Property VialPosition() As String
        Get
            Return _vialPosition
        End Get
    End Property

    ''' ------------------------- 
    ''' <summary>
    '''    ContactTime property
    ''' </summary>
    ''' -------------------------
    Public ReadOnly Property ContactTime() As Integer
        Get
            Return _contactTime
        End Get
    End Property

    ''' ------------------------- 
    ''' <summary>
    '''    HighViscousSolution property
    ''' </summary>
    ''' -------------------------
    Public ReadOnly Property HighViscousSolution() As Boolean
        Get
            Return _highViscousity
        End Get
    End Property

#End Region

    ''' ------------------------- 
    ''' <summary>
    '''   Parse and verify contact time.
    ''' </summary>
    ''' <param name="contactTimeString">string containing contact time to prase</param>
    ''' <param name="highViscousity">If high-viscosity solution selected</param>
    ''' <param name="flow">Mounting flow to verify the volume</param>
    ''' <param name="returnedContactTime">If success caller will get the contact time volume here</param>
    ''' <param name="returnedErrorMessage">If fail error message will be passed back to caller here</param>
    ''' <returns>True if success, False otherwise</returns>
    ''' -------------------------------------------------------------------
    Public Shared Function ParseAndVerifyContactTime( _
        ByVal contactTimeString As String, _
        ByVal highViscousity As Boolean, _
        ByVal flow As Integer, _
        ByRef returnedContactTime As Integer, _
        ByRef returnedErrorMessage As String) As Boolean

        Dim minVolume As Integer, maxVolume As Integer, sampleOverhead As Integer

        ' The allowed contact-time range comes from the volume range, which depends on the bag
        ' chosen by the flag.
        GetCommandInformation(highViscousity, minVolume, maxVolume, sampleOverhead)
        ' Time in seconds is volume divided by flow in µl/min times 60; for example, minVolume 10
        ' at flow 20 gives 30 and maxVolume 100 gives 300. A flow of zero makes the quotient
        ' non-finite, which cannot convert to Integer and throws.
        Dim minContactTime As Integer = minVolume / flow * 60
        Dim maxContactTime As Integer = maxVolume / flow * 60

        Dim contactTime As Double
        ' NumberStyles.Integer allows surrounding whitespace and a leading sign but no decimal
        ' point, so "90.5" fails to parse.
        If Not Double.TryParse(contactTimeString, NumberStyles.Integer, NumberFormatInfo.CurrentInfo, contactTime) _
        Then
            ' A huge negative sentinel makes unparseable text fall into the range check below, so
            ' one message covers both bad input and out-of-range values.
            contactTime = -9.0E+99
        End If

        ' Both bounds are inclusive.
        If contactTime < minContactTime OrElse contactTime > maxContactTime Then
            returnedErrorMessage = "Invalid contact time. Valid range at flow rate " + flow.ToString + " (µl/min) is " _
                + minContactTime.ToString + " - " _
                + maxContactTime.ToString + " (integer values only)"
            Return False
        End If

        returnedErrorMessage = ""
        ' The Double is whole because only integer syntax parsed, so the conversion loses nothing.
        returnedContactTime = contactTime
        Return True

    End Function

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Get detailed information about this command
    ''' </summary>
    ''' <param name="highViscousity"></param>
    ''' <param name="minVolume"></param>
    ''' <param name="maxVolume"></param>
    ''' <param name="sampleOverhead"></param>
    ''' ------------------------------------------------------
    Public Shared Sub GetCommandInformation( _
           ByVal highViscousity As Boolean, _
           ByRef minVolume As Integer, _
           ByRef maxVolume As Integer, _
           ByRef sampleOverhead As Integer)
        ' Repeats the DefinitionBag choice because a shared method cannot use the instance
        ' property.
        Dim definitionBag As XmlBag

        If highViscousity = True Then
            definitionBag = [Global].myWizardService_gb.WizardDefinition.GetXmlBag(_VISCOUSREGENERATION_BAG)
        Else
            definitionBag = [Global].myWizardService_gb.WizardDefinition.GetXmlBag(_REGENERATION_BAG)
        End If

        ' The instrument command name and volume index together address the entry in the
        ' instrument command configuration.
        Dim instrumentCommandName As String = definitionBag.GetString(_INSTRUMENT_COMMAND_NAME_KEY)
        Dim volumeIndex As Integer = definitionBag.GetInteger(_VOLUME_INDEX_KEY)

        '-- Inside and outside volumes are the same
        InstrumentManager.Instance.CommandConfiguration.GetVolumeRange(instrumentCommandName, minVolume, maxVolume, volumeIndex)

        ' Overhead starts as the overfill of the main volume index; when a predip index exists,
        ' its overfill is added, so 5 plus 3 gives 8.
        sampleOverhead = InstrumentManager.Instance.CommandConfiguration.GetOverfill(instrumentCommandName, volumeIndex)
        If definitionBag.ContainsKey(_PREDIP_VOLUME_INDEX_KEY) Then
            volumeIndex = definitionBag.GetInteger(_PREDIP_VOLUME_INDEX_KEY)
            sampleOverhead += InstrumentManager.Instance.CommandConfiguration.GetOverfill( _
                                                    instrumentCommandName, volumeIndex)
        End If

    End Sub


    ''' ---------------------------------------------------------
    ''' <summary>
    ''' Create an "empty" regeneration command for placeholder
    ''' </summary>
    ''' <returns>Regeneration command object instance</returns>
    ''' ---------------------------------------------------------
    Public Shared Function CreatePlaceholderObject() As RegenerationCommand
        ' Uses the private constructor, leaving vial position and contact time unset.
        Return New RegenerationCommand()
    End Function

    ''' ---------------------------------------------------------
    ''' <summary>
    ''' Constructor, create a new regeneration command
    ''' </summary>
    ''' <param name="vialPosition">Regeneration vial position</param>
    ''' <param name="contactTime">Required contact time</param>
    ''' <param name="highViscousity">True for high-viscosity solution</param>
    ''' ---------------------------------------------------------
    Public Sub New(ByVal vialPosition As String, ByVal contactTime As Integer, ByVal highViscousity As Boolean)
        MyBase.New(CommandTypes.Regeneration)

        _vialPosition = vialPosition
        _contactTime = contactTime
        _highViscousity = highViscousity

        ' Runs after the fields are assigned because the text is built from them.
        UpdateCommandText()
    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Place holder constructor
    ''' </summary>
    ''' ------------------------------------------------------
    Private Sub New()
        MyBase.New(CommandTypes.Regeneration)
        ' Set before UpdateCommandText so the text is just the keyword.
        _emptyPlacholder = True
        UpdateCommandText()
    End Sub

    ''' ---------------------------------------------------------------------
    ''' <summary>
    ''' Get volume to inject for regeneration
    ''' </summary>
    ''' <returns>Volume to inject in µl</returns>
    ''' ---------------------------------------------------------------------
    Private Function GetVolumeAtCurrentFlow() As Integer
        ' Flow in µl/min times seconds divided by 60 gives µl; converting to Double first keeps
        ' the product out of Integer arithmetic, and the result is rounded back to Integer.
        Dim volume As Integer = CDbl(CurrentStatus.Flow) * _contactTime / 60
        Dim minVolume As Integer, maxVolume As Integer, sampleOverhead As Integer
        GetCommandInformation(_highViscousity, minVolume, maxVolume, sampleOverhead)
        ' Clamps into [minVolume, maxVolume]: with range 10 to 100, 30 stays 30, 150 becomes 100
        ' and 5 becomes 10.
        Return System.Math.Max(System.Math.Min(volume, maxVolume), minVolume)
    End Function

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Verify before start
    ''' </summary>
    ''' <returns>True to continue, False to abort</returns>
    ''' ------------------------------------------------------
    Public Overrides Function VerifyBeforeStart() As Boolean
        ' Re-checks the stored contact time against the current flow, since the valid range shifts
        ' with flow and a time accepted earlier can fail now.
        Try
            Dim errorMessage As String = Nothing
            Dim contactTime As Integer

            If ParseAndVerifyContactTime(_contactTime.ToString, _
                                         _highViscousity, CurrentStatus.Flow, _
                                         contactTime, errorMessage) Then
                Return True
            End If
            ' Reaching the end after an exception returns the default False, so errors also abort.
            Return False
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Start a regeneration command
    ''' </summary>
    ''' ------------------------------------------------------
    Public Overrides Sub Start()
        Try

            ' Marked Running first so that a failure below can move it to Bomb.
            State = CommandStates.Running

            ' add report points for this command
            ReportPointHandler.Instance.AddReportPointsForCommand(DefinitionBag.Name)

            ' The stop command stays disabled until the stopper raises StopEnableChanged.
            ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopRegeneration, False)

            ' Reading the property both creates the injection stopper and builds the substituted
            ' method lines.
            Dim methodLines As String = Me.InstrumentCommandSequence

            ' -- Start the sub sequence for this manual run command
            If Not InstrumentManager.Instance.RunSubSequence(_REGENERATION_COMMAND, methodLines, SubSequenceType.APROG) _
            Then
                ' Carries the method lines for the error report; the Catch below shows it and sets
                ' the state to Bomb.
                Throw New ManualRunException(ManualRunExceptionType.FailedToStartSubSequence, methodLines)
            End If
            ' Usage is counted only after the sub-sequence has started.
            UsageLog.LogUsage(_REGENERATION_COMMAND, LogClass.WIZARD, LogType.COUNT)


        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            State = CommandStates.Bomb
        End Try
    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Take action when command state changed unexpectedly
    '''   (e.g. command interrupted or ended)
    ''' </summary>
    ''' ------------------------------------------------------
    Public Overrides Sub OnStateChanged()
        ' --- Command is finished ---
        If State = CommandStates.Bomb OrElse State = CommandStates.Ready Then
            ' --- Dispose of the injection stopper ---
            If _injectionStopper IsNot Nothing Then
                ' Disposing ends the stopper and the stop command is disabled again; clearing the
                ' field lets a later sequence build create a new stopper.
                _injectionStopper.Dispose()
                ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopRegeneration, False)
            End If
            _injectionStopper = Nothing
        End If

        ' --- Make sure we clear any report point subscriptions that haven't been done ---
        If State = CommandStates.Bomb Then
            ' Only a failed run clears pending report points; a normal finish leaves them.
            ReportPointHandler.Instance.ClearPendingReportPoints()
        End If
    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Handle command stop
    ''' </summary>
    ''' ------------------------------------------------------
    Public Sub StopCommand()

        ' Make sure the injection stopper exist and enable then send stop command to instrument
        If (_injectionStopper IsNot Nothing) AndAlso (_injectionStopper.StopEnabled) Then
            ' Does nothing when no stopper exists or stopping is not currently enabled.
            _injectionStopper.StopInject()
        End If

    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Edit (update) command
    ''' </summary>
    ''' <param name="parent"></param>
    ''' ------------------------------------------------------
    Public Overrides Function EditCommand(ByVal parent As System.Windows.Forms.Form) As Boolean
        Try
            ' Freeze is held while the dialog is open and released in Finally, even on cancel or
            ' an exception.
            Freeze = True
            ' When the dialog returns True, a command that had failed verification is requeued and
            ' its text rebuilt from the fields.
            If RegenerationDialogBox.EditCommand(parent, Me, _vialPosition, _contactTime, _highViscousity) Then

                If State = CommandStates.VerificationFailed Then
                    State = CommandStates.Queued
                End If

                UpdateCommandText()

                Return True
            End If
            Return False
        Finally
            Freeze = False
        End Try
    End Function

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Update/sync command text based on properties
    ''' </summary>
    ''' ------------------------------------------------------
    Public Overrides Sub UpdateCommandText()
        If _emptyPlacholder Then
            CommandText = _REGENERATION_COMMAND
        Else
            ' Produces "Regeneration A1 90 HV", or "Regeneration A1 90 " with a trailing space
            ' when the flag is off; TryParseCommandText trims before splitting, so both forms
            ' parse back.
            CommandText = _REGENERATION_COMMAND + " " + _vialPosition + " " + _contactTime.ToString + " " + CType(IIf(_highViscousity, _HIGHVISCOUSITY_FLAG, ""), String)
        End If
    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''   Try parse command string from text editor
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="command"></param>
    ''' <param name="errorMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' ------------------------------------------------------
    Public Overrides Function TryParseCommandText( _
        ByVal text As String, _
        ByRef command As CommandBase, _
        ByRef errorMessage As String) As Boolean

        ' The prefix test is case-insensitive and runs before trimming, so leading spaces stop
        ' recognition. True means the text belongs to this command even when it is invalid; False
        ' lets other command types try it.
        If text.ToUpper.StartsWith(_REGENERATION_COMMAND.ToUpper) Then
            text = text.Trim()
            command = Nothing

            ' Splits on single spaces, so consecutive spaces create empty entries that change the
            ' argument count.
            Dim args() As String = text.Split(" "c)

            ' two types of commands - with/without high viscousity flag
            If args.Length < 3 OrElse args.Length > 4 Then
                ' Claims the text but leaves command as Nothing, so the caller sees an error for a
                ' regeneration line.
                errorMessage = "Invalid number of Regeneration parameters, expects two or three parameters"
                Return True
            End If

            Dim highViscousity As Boolean = False

            ' A fourth word must be the HV flag, compared case-insensitively.
            If args.Length = 4 Then
                ' have the high viscousity setting
                If String.Compare(args(3), _HIGHVISCOUSITY_FLAG, True) = 0 Then
                    highViscousity = True
                Else
                    errorMessage = "Invalid Regeneration argument or option, the only supported option is: HV"
                    Return True
                End If
            End If

            ' args(0) is the keyword already matched by the prefix test, so the vial comes from
            ' args(1).
            Dim vialPosition As String = args(1)
            If Not RackPopupForm.IsVialNameValid(vialPosition) Then
                errorMessage = "The Regeneration vial position " + vialPosition + " is invalid"
                Return True
            End If

            Dim contactTime As Integer

            ' Validation uses the flow reported by ManualRunControl, not the status flow that
            ' VerifyBeforeStart later uses.
            Dim flow As Integer = ManualRunControl.Instance.GetFlowForCommand(-1)
            If Not ParseAndVerifyContactTime(args(2), highViscousity, flow, contactTime, errorMessage) Then
                Return True
            End If

            ' -- lets create it
            command = New RegenerationCommand(vialPosition, contactTime, highViscousity)

            ' Success: command holds the newly built instance.
            Return True
        End If
        ' Not a regeneration line.
        Return False
    End Function


    ''' ------------------------------------------------------
    ''' <summary>
    '''   Handle injection stop enable has changed
    ''' </summary>
    ''' <param name="enabled"></param>
    ''' ------------------------------------------------------
    Private Sub _injectionStopper_StopEnableChanged(ByVal enabled As Boolean) Handles _injectionStopper.StopEnableChanged
        Try
            ' Mirrors the stopper's enabled state onto the regeneration stop command; errors are
            ' shown instead of propagating back into the stopper.
            ManualRunControl.Instance.EnableStopCommand(StopCommandTypes.StopRegeneration, enabled)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub
End Class
