' Represents a pre-concentration step in an immobilization run and turns it into method text. The
' add and edit dialogs, the save keyword and the loader let the step be created, stored and
' restored. CreateMDLMethodDefinition does the main work: it registers the positions the step
' needs on the sub-method and fills the PreConc template from the wizard definition. When the
' ligand is diluted, the mixing lines and source volumes come from MixSupport and are placed
' before the template lines. The method also leaves the flow rate and injection volume on the
' command environment.
Option Strict On
Option Explicit On 

Imports System.Text
Imports System.Windows.Forms

Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.S200.Control.ApplicationManagement.WizardManagerBase

Friend Class PreConcCommand
    Inherits CommandBase

    Private Const _COMMAND_NAME As String = "PRE-CONC"
    Private Const _PRECONC_SECTION As String = "PreConc"
    Private Const _METHODLINES_KEY As String = "MethodLines"
    Private Const _POSITION_VARIABLE As String = "Pos"
    Private Const _WASHPOSITION_VARIABLE As String = "WashPos"
    Private Const _TARGETLEVEL_VARIABLE As String = "TargetLevel"
    Private Const _CYCLE_VARIABLE As String = "Cycle"

    ''' <summary>
    ''' Opens the dialog in add mode and returns True only when the dialog closes with OK.
    ''' </summary>
    Public Overrides Function ShowAddCommandDialogBox(ByVal parent As Form) As Boolean
        Dim preConcDialog As New PreConcDialogBox
        preConcDialog.InitializeDialog(Me, False)

        If preConcDialog.ShowDialog(parent) = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works like adding, except the dialog shows the OK button instead of Add.
    ''' </summary>
    Public Overrides Function ShowEditCommandDialogBox(ByVal parent As Form) As Boolean
        Dim preConcDialog As New PreConcDialogBox
        preConcDialog.InitializeDialog(Me, True)

        If preConcDialog.ShowDialog(parent) = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property CommandType() As CommandTypes
        Get
            Return CommandTypes.PreConcentration
        End Get
    End Property

    Public Overrides Function GetSaveDefinition() As String
        Return _COMMAND_NAME
    End Function

    ''' <summary>
    ''' Accepts the saved keyword or its unhyphenated spelling, trimmed and compared
    ''' case-insensitively, so both forms load a new command. Any other text returns Nothing.
    ''' </summary>
    Public Overrides Function TryLoadFromDefinition(ByVal definition As String) As CommandBase
        If String.Compare(definition.Trim, _COMMAND_NAME, True) = 0 OrElse _
                String.Compare(definition.Trim, "PRECONC", True) = 0 Then
            Return New PreConcCommand
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function CreateMDLMethodDefinition( _
                ByVal subMethod As MDLSubMethod, _
                ByVal settings As Cycle, _
                ByVal commandEnvironment As CommandEnvironment) As String

        Dim _regeneratePositionID As String
        Dim samplePositionID As String
        Dim positionid1 As String
        Dim positionid2 As String
        Dim requiredVolume1 As Integer
        Dim requiredVolume2 As Integer
        Dim extraMixVolume As Integer
        Dim mixedVolume As Integer

        ' No lines are produced unless the cycle uses the target-level procedure and its chip
        ' allows pre-concentration. The empty string adds nothing to the method.
        If settings.Procedure <> ImmobilizationProcedure.TargetLevel OrElse _
           Not settings.UseChip.AllowPreConc Then
            Return ""
        End If

        Dim _mdlSection As New MDLSection(WizardDefinition_gb.GetString(_PRECONC_SECTION, _METHODLINES_KEY))

        ' Replaces the caller's AimForLigandLevel with one built from these settings; its FlowRate
        ' is read at the end of this method.
        settings.AimForLigandLevel = New AimForTargetLevel(settings)
        Dim positionVariable As MDLSectionPositionVariable = _
            _mdlSection.GetPositionVariable(_POSITION_VARIABLE)
        ' Both sizes come from the template's Pos variable. Volume later feeds the injection
        ' volume, and UsedVolume is passed on as the sample volume.
        Dim preConcSampleVolume As Integer = positionVariable.Volume
        Dim ConcSampleUsedVolume As Integer = positionVariable.UsedVolume

        Dim _methodBuilder As New StringBuilder
        _methodBuilder.Append("! -- PreConcentration: ")
        _methodBuilder.Append(settings.LigandSolution)
        _methodBuilder.Append(ControlChars.Lf)

        ' For dilution, the ligand and the diluent each get a position and are mixed into a third
        ' sample position requested with no solution name. DiluteWithPercent becomes MixSupport's
        ' ratio, so a value of 20 gives 80 % ligand and 20 % diluent.
        If settings.DiluteLigand Then
            positionid1 = commandEnvironment.GetPositionId(settings.LigandSolution)
            positionid2 = commandEnvironment.GetPositionId(settings.DiluteWithSolution)
            samplePositionID = commandEnvironment.GetPositionId(Nothing)

            _methodBuilder.Append(MixSupport.GetMethodLines("$(" & positionid1 & ")", _
                                                            "$(" & positionid2 & ")", _
                                                            "$(" & samplePositionID & ")", _
                                                            ConcSampleUsedVolume, _
                                                            settings.DiluteWithPercent, _
                                                            mixedVolume, _
                                                            requiredVolume1, _
                                                            requiredVolume2, _
                                                            extraMixVolume))
            _methodBuilder.Append(ControlChars.Lf)

            subMethod.AddPositionVariable(positionid1, _
                                            commandEnvironment.RegionName, _
                                            settings.LigandSolution, _
                                            requiredVolume1, _
                                            False, False, False, False, "", Nothing)
            subMethod.AddPositionVariable(positionid2, _
                                            commandEnvironment.RegionName, _
                                            settings.DiluteWithSolution, _
                                            requiredVolume2, _
                                            False, False, False, False, "", Nothing)
            ' The mixed sample is registered with the mixed volume plus the mix position's
            ' overfill, and its used volume is raised by the same extra amount.
            subMethod.AddPositionVariable(samplePositionID, _
                                            commandEnvironment.RegionName, _
                                            settings.LigandSolution & "/" & settings.DiluteWithSolution, _
                                            mixedVolume + extraMixVolume, _
                                            ConcSampleUsedVolume + extraMixVolume, _
                                            True, _
                                            False, "", Nothing)
        Else
            ' Without dilution, the ligand solution's own position serves as the sample position.
            samplePositionID = commandEnvironment.GetPositionId(settings.LigandSolution)
            subMethod.AddPositionVariable(samplePositionID, _
                                            commandEnvironment.RegionName, _
                                            settings.LigandSolution, _
                                            ConcSampleUsedVolume, _
                                            True, False, False, False, "", Nothing)
        End If

        'Prep wash positions
        positionVariable = _mdlSection.GetPositionVariable(_WASHPOSITION_VARIABLE)
        ' positionVariable now refers to WashPos, and the injection-volume calculation at the end
        ' relies on that.
        _regeneratePositionID = commandEnvironment.GetPositionId(settings.RegenerationSolution)
        subMethod.AddPositionVariable(_regeneratePositionID, _
                                        commandEnvironment.RegionName, _
                                        settings.RegenerationSolution, _
                                        positionVariable.UsedVolume, _
                                        True, False, False, False, "", Nothing)

        ' Variables are substituted first. The Pos and WashPos placeholders are then rewritten to
        ' the ids registered above, keeping the $(...) form so the lines refer to those position
        ' variables.
        _mdlSection.AddVariable(_TARGETLEVEL_VARIABLE, settings.TargetLevel.ToString)
        _mdlSection.AddVariable(_CYCLE_VARIABLE, settings.CycleNumber.ToString)
        _mdlSection.SubstituteVariables(True)
        _mdlSection.ReplaceInLines("$(" & _POSITION_VARIABLE & ")", _
                                    "$(" & samplePositionID & ")", True)
        _mdlSection.ReplaceInLines("$(" & _WASHPOSITION_VARIABLE & ")", _
                                    "$(" & _regeneratePositionID & ")", True)

        _methodBuilder.Append(_mdlSection.MethodLines())

        ' Injection volume is the larger of the Pos and WashPos template volumes, because
        ' positionVariable was reassigned to WashPos.
        commandEnvironment.LastFlow = settings.AimForLigandLevel.FlowRate
        commandEnvironment.LastInjectionVolume = System.Math.Max(preConcSampleVolume, _
                                                          positionVariable.Volume)

        Return _methodBuilder.ToString
    End Function

    ''' <summary>
    ''' Supplies fixed table text: the solution is set in the immobilization setup, and contact time
    ''' and flow stay blank.
    ''' </summary>
    Public Overrides Sub GetUserInterfaceDisplayFields( _
                ByRef command As String, _
                ByRef solution As String, _
                ByRef contactTime As String, _
                ByRef flow As String)

        command = _COMMAND_NAME
        solution = "Specified in Immobilization Setup"
        contactTime = ""
        flow = ""
    End Sub

    Public Overrides Function Verify(ByRef returnedErrorMessage As String) As Boolean
        Return True
    End Function

End Class
