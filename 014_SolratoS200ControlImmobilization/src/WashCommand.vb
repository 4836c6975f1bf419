Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports System.Text
Imports System.Text.RegularExpressions

Friend Class WashCommand
    Inherits CommandBase

    Private Const _COMMAND_NAME As String = "WASH" 'NOTRANS
    Private Const _WASH_SECTION As String = "Wash" 'NOTRANS
    Private Const _METHODLINES_KEY As String = "MethodLines" 'NOTRANS
    Private Const _POSITION_VARIABLE As String = "Pos" 'NOTRANS
    Private Const _VOLUME_VARIABLE As String = "Vol" 'NOTRANS


    ' Regular expression for parsing a definition including descriptions of ControlSoftware commands [command, options] 
    ' and values [reg.ex].
    Private Shared _parseDefinitionRegex_st As Regex = _
                    New Regex("\A\s*" _
                    & Regex.Escape(_COMMAND_NAME) _
                    & "\s+\x22(?<solutionName>.+)\x22\s*\Z" _
                     , RegexOptions.Singleline Or RegexOptions.IgnoreCase)

    ' Parse definition fields
    Private _solutionName As String = ""


#Region "Property members"

    Public Property SolutionName() As String
        Get
            Return _solutionName
        End Get
        Set(ByVal Value As String)
            _solutionName = Value
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function ShowAddCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean
        Using dialog As New WashDialogBox
            dialog.InitializeDialog(Me, False)
            ' True only when the dialog closes with OK. The flag passed to InitializeDialog is
            ' False when adding and True when editing.
            If dialog.ShowDialog(parent) = DialogResult.OK Then
                Return True
            End If
        End Using
        Return False
    End Function

    Public Overrides Function ShowEditCommandDialogBox(ByVal parent As System.Windows.Forms.Form) As Boolean
        Using dialog As New WashDialogBox
            dialog.InitializeDialog(Me, True)
            If dialog.ShowDialog(parent) = DialogResult.OK Then
                Return True
            End If
        End Using
        Return False
    End Function


    Public Overrides ReadOnly Property CommandType() As CommandTypes
        Get
            Return CommandTypes.Wash
        End Get
    End Property


    ''' <summary>
    ''' Get the save definition of this command.
    ''' </summary>
    ''' <returns>The save definition</returns>
    ''' <remarks>Internally the command is saved to a Runfile using this definition.</remarks>
    Public Overrides Function GetSaveDefinition() As String
        ' Written as WASH "name" with no escaping, the form TryLoadFromDefinition reads back.
        Dim sb As New StringBuilder(_COMMAND_NAME)

        sb.Append(" ")
        sb.Append(""""c)
        sb.Append(_solutionName)
        sb.Append(""""c)

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Try to load a command from a Runfile definition.
    ''' </summary>
    ''' <param name="definition">The load definition</param>
    ''' <returns>A reference to a CommandBase object if command successfully loaded 
    ''' or Nothing if not.</returns>
    ''' <remarks>The definition parameter passed to this object is read from a Runfile.</remarks>
    Public Overrides Function TryLoadFromDefinition(ByVal definition As String) As CommandBase
        ' The definition must be the whole string: optional blanks, WASH in any letter case,
        ' blanks, then a quoted name. Example: wash "Buffer A" gives the name Buffer A. The
        ' name match is greedy and spans quotes and newlines. An empty name, "", does not
        ' match, so Nothing is returned.
        Dim match As Match = _parseDefinitionRegex_st.Match(definition)
        If Not match.Success Then
            Return Nothing
        End If

        ' A new command is returned and this instance is left unchanged.
        Dim loadedCommand As New WashCommand()
        loadedCommand._solutionName = match.Groups("solutionName").Value

        Return loadedCommand
    End Function

    ''' <summary>
    ''' Creates an Mdl definition of this command.
    ''' </summary>
    ''' <param name="subMethod">The Mdl sub method to which this command will be added.</param>
    ''' <param name="settings">The Cycle settings for this command.</param>
    ''' <param name="commandEnvironment">The commandEnvironment settings for this command.</param>
    Public Overrides Function CreateMDLMethodDefinition(ByVal subMethod As MDLSubMethod, ByVal settings As Cycle, _
                                                 ByVal commandEnvironment As CommandEnvironment) As String
        Dim washSection As New MDLSection(WizardDefinition_gb.GetString(_WASH_SECTION, _METHODLINES_KEY))
        Dim positionId As String = commandEnvironment.GetPositionId(_solutionName)
        Dim volume As Integer = commandEnvironment.LastInjectionVolume

        ' Check that last used volume is in range for the current command, adjust if not.
        ' Use the original pre-calculated volume and update with a possible new one
        Dim mdlVariable As MDLSectionPositionVariable
        mdlVariable = washSection.GetPositionVariable(_POSITION_VARIABLE)
        ' Clamps the last injection volume to the limits of the section's Pos variable.
        ' Example: limits 10 to 100 turn 150 into 100 and 5 into 10.
        volume = System.Math.Max(mdlVariable.MinVolume, System.Math.Min(mdlVariable.MaxVolume, volume))
        washSection.AddVariable(_VOLUME_VARIABLE, volume.ToString)

        ' Change first position into a parameter. 
        ' For further info of this call see MDLSection.SetPositions
        washSection.ReplaceInLines("$(Pos)", "$(" & positionId & ")", True) 'NOTRANS

        ' Called after Vol is added and $(Pos) is renamed to the position id, so substitution
        ' works on lines that already contain both changes.
        washSection.SubstituteVariables(True)

        Dim sb As New StringBuilder
        ' The first line names the washed solution ahead of the section lines.
        sb.Append("! -- Wash ") 'NOTRANS
        sb.Append(_solutionName)
        sb.Append(ControlChars.Lf)
        sb.Append(washSection.MethodLines())

        ' The overfill registered with the position comes from the wash section's Pos
        ' variable, the same variable that bounds the volume.
        Dim overfill As Integer = mdlVariable.Overfill

        subMethod.AddPositionVariable(positionId, commandEnvironment.RegionName, _
            _solutionName, overfill, True, False, False, False, "", Nothing)

        Return sb.ToString
    End Function

    Public Overrides Sub GetUserInterfaceDisplayFields(ByRef command As String, ByRef solution As String, _
                    ByRef contactTime As String, ByRef flow As String)
        command = _COMMAND_NAME
        solution = _solutionName
        ' A wash has no contact time or flow to display, so these stay empty.
        contactTime = ""
        flow = ""
    End Sub


    ''' <summary>
    ''' Verify the Command.
    ''' </summary>
    ''' <param name="returnedErrorMessage">Error message in case of failure.</param>
    ''' <returns>True if verification succeeded, false otherwise.</returns>
    ''' <remarks>Does not change state of Command (if correct values are returned) in 
    ''' case of verification failure. Returns with False and and filled returnedErrorMessage.
    ''' </remarks>
    Public Overrides Function Verify(ByRef returnedErrorMessage As String) As Boolean
        ' Verification rests only on the solution name. On failure the message comes from
        ' VerifySolutionName.
        If Not VerifySolutionName(_solutionName, "Solution", _solutionName, returnedErrorMessage) Then
            Return False
        End If

        Return True
    End Function


End Class
