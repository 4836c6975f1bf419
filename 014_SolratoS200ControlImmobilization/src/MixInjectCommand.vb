' Defines a mix-and-inject step that holds two solution names, a mix percent, a contact time and a
' flow rate. The step's text form is written by GetSaveDefinition and read back by
' TryLoadFromDefinition through a shared regex, so the two must keep the same field order and
' quoting. Verify checks the names, the ratio and the flow, and then the contact time against a
' range derived from the checked flow. CreateMDLMethodDefinition turns the fields into mix lines
' and then inject lines, registers three position variables and updates the command environment
' for the commands that follow.
Option Explicit On
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.Data.ControlDataManagement
Imports System.Windows.Forms

Friend Class MixInjectCommand
    Inherits CommandBase

    Private _solutionName As String = ""
    Public Property SolutionName() As String
        Get
            Return Me._solutionName
        End Get
        Set(ByVal Value As String)
            Me._solutionName = Value
        End Set
    End Property

    Private _mixPercent As Integer = MixSupport.DEFAULT_MIXPERCENT
    Public Property MixPercent() As Integer
        Get
            Return Me._mixPercent
        End Get
        Set(ByVal Value As Integer)
            Me._mixPercent = Value
        End Set
    End Property

    Private _mixWithSolution As String = ""
    Public Property MixWithSolution() As String
        Get
            Return Me._mixWithSolution
        End Get
        Set(ByVal Value As String)
            Me._mixWithSolution = Value
        End Set
    End Property

    Private _contactTime As Integer = InjectSupport.DEFAULT_CONTACTTIME
    Public Property ContactTime() As Integer
        Get
            Return Me._contactTime
        End Get
        Set(ByVal Value As Integer)
            Me._contactTime = Value
        End Set
    End Property

    Private _flowRate As Integer = FlowSupport.DEFAULT_FLOW
    Public Property FlowRate() As Integer
        Get
            Return Me._flowRate
        End Get
        Set(ByVal Value As Integer)
            Me._flowRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Matches a saved definition such as MIXINJECT "A" 30 "B" 120 25, case-insensitively. The
    ''' number groups accept digits only, with no sign. The greedy quoted groups backtrack, so a
    ''' solution name may itself contain quotes or spaces.
    ''' </summary>
    Private Shared _parseDefinitionRegex_st As New Regex( _
        "\A\s*" & Regex.Escape(_COMMAND_NAME) & _
        "\s+\x22(?<solutionName>.+)\x22" & _
        "\s+(?<mixPercent>\d+)" & _
        "\s+\x22(?<mixWith>.+)\x22" & _
        "\s+(?<contactTime>\d+)" & _
        "\s+(?<flow>\d+)" & _
        "\s*\Z", _
        (RegexOptions.Singleline Or RegexOptions.IgnoreCase))
    ''' <summary>
    ''' The allowed contact time is the time needed at the given flow to move between the minimum
    ''' and maximum usable volume. For example, with volumes of 10 and 200 µl at 30 µl/min, the
    ''' valid range is 20 to 400 seconds.
    ''' </summary>
    Public Shared Function ParseAndVerifyContactTime(ByVal contactTimeString As String, ByVal flow As Integer, ByVal ratio As Integer, _
                                  ByRef returnedContactTime As Integer, ByRef returnedErrorMessage As String) As Boolean
        ' The usable maximum is the mix vial volume less its dead volume, floored at zero, and
        ' then capped by the injection maximum.
        Dim maxVolume As Integer = System.Math.Max(MixSupport.MaxVolume - MixSupport.MaxVialDeadVolume, 0)
        Dim minVolume As Integer = InjectSupport.MinVolume
        maxVolume = System.Math.Min(maxVolume, InjectSupport.MaxVolume)
        ' Rejecting zero or a negative flow here keeps the divisions below from producing an
        ' infinite or negative time, which CInt would then reject or misuse.
        If flow <= 0 Then
            returnedErrorMessage = "Invalid flow rate. Flow rate must not be lower than 1 µl/min."
            Return False
        End If
        Dim minTime As Integer = CInt(60.0 * minVolume / flow)
        Dim maxTime As Integer = CInt(60.0 * maxVolume / flow)
        Dim contactTime As Integer
        ' Text that does not parse becomes Integer.MinValue, so it fails the range check and
        ' reports the same range message as an out-of-range value.
        If Not [Global].TryParseInteger(contactTimeString, contactTime) Then
            contactTime = Integer.MinValue
        End If
        If contactTime < minTime OrElse contactTime > maxTime Then
            returnedErrorMessage = "Invalid contact time. Valid range " & minTime.ToString() & " - " & maxTime.ToString() _
                & " at flow rate " & flow.ToString() & " µl/min (integer values only)"
            Return False
        End If
        returnedContactTime = contactTime
        Return True
    End Function

    ''' <summary>
    ''' Passes this instance to the dialog in add mode (False) and returns True only when the user
    ''' confirms with OK.
    ''' </summary>
    Public Overrides Function ShowAddCommandDialogBox(ByVal parent As Form) As Boolean
        Dim dialogBox As New MixInjectDialogBox()
        dialogBox.InitializeDialog(Me, False)
        If dialogBox.ShowDialog(parent) = DialogResult.OK Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same as the add dialog but opened in edit mode (True).
    ''' </summary>
    Public Overrides Function ShowEditCommandDialogBox(ByVal parent As Form) As Boolean
        Dim dialogBox As New MixInjectDialogBox()
        dialogBox.InitializeDialog(Me, True)
        If dialogBox.ShowDialog(parent) = DialogResult.OK Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Used both as the keyword written by GetSaveDefinition and as the literal matched by the
    ''' parse regex.
    ''' </summary>
    Private Const _COMMAND_NAME As String = "MIXINJECT"

    Public Overrides ReadOnly Property CommandType() As CommandTypes
        Get
            Return CommandTypes.MixAndInject
        End Get
    End Property

    ''' <summary>
    ''' Builds MIXINJECT "solution" percent "mix with" contactTime flow, separated by single spaces.
    ''' Names are written between quotes without any escaping.
    ''' </summary>
    Public Overrides Function GetSaveDefinition() As String
        Dim builder As New StringBuilder(_COMMAND_NAME)
        builder.Append(" ")
        builder.Append(""""c)
        builder.Append(Me._solutionName)
        builder.Append(""""c)
        builder.Append(" ")
        builder.Append(Me._mixPercent.ToString())
        builder.Append(" ")
        builder.Append(""""c)
        builder.Append(Me._mixWithSolution)
        builder.Append(""""c)
        builder.Append(" ")
        builder.Append(Me._contactTime.ToString())
        builder.Append(" ")
        builder.Append(Me._flowRate.ToString())
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Returns Nothing when the text is not in this command's format. A digit run too large for
    ''' Integer makes CInt throw instead.
    ''' </summary>
    Public Overrides Function TryLoadFromDefinition(ByVal definition As String) As CommandBase
        Dim m As Match
        m = _parseDefinitionRegex_st.Match(definition)
        If Not m.Success Then
            Return Nothing
        End If
        Dim result As New MixInjectCommand()
        result._solutionName = m.Groups("solutionName").Value
        result._mixPercent = CInt(m.Groups("mixPercent").Value)
        result._mixWithSolution = m.Groups("mixWith").Value
        result._contactTime = CInt(m.Groups("contactTime").Value)
        result._flowRate = CInt(m.Groups("flow").Value)
        Return result
    End Function

    ''' <summary>
    ''' The injected volume is contact time times flow per minute, so 120 s at 30 µl/min gives 60
    ''' µl. The mix also prepares the overfill volume on top of that.
    ''' </summary>
    Public Overrides Function CreateMDLMethodDefinition(ByVal subMethod As MDLSubMethod, ByVal settings As Cycle, ByVal commandEnvironment As CommandEnvironment) As String
        Dim flowPathA As String = commandEnvironment.GetPositionId(Me._solutionName)
        Dim flowPathB As String = commandEnvironment.GetPositionId(Me._mixWithSolution)
        ' Passing Nothing asks for a position for the mixture itself rather than for a named
        ' solution.
        Dim flowPathC As String = commandEnvironment.GetPositionId(Nothing)
        Dim mixVolume As Integer = CInt(Me._contactTime * Me._flowRate / 60.0)
        Dim totalVolume As Integer = mixVolume + InjectSupport.OverfillVolume

        Dim result As New StringBuilder
        ' The header shows the ratio as (100 − percent):percent, so a mix percent of 30 prints as
        ' 70:30.
        result.Append("! -- MixInject " & Me._solutionName & " + " & Me._mixWithSolution & ", mix " & (100 - Me._mixPercent).ToString() & ":" & _mixPercent.ToString() & Chr(10))
        Dim volumeA As Integer
        Dim volumeLoadVial As Integer
        Dim volumeMix As Integer
        Dim volumeB As Integer
        ' The mix lines draw from positions A and B into C. The four volume variables are passed
        ' in here and then used for the position variables below.
        result.Append(MixSupport.GetMethodLines("$(" & flowPathA & ")", "$(" & flowPathB & ")", "$(" & flowPathC & ")", totalVolume, Me._mixPercent, volumeA, volumeMix, volumeB, volumeLoadVial))
        result.Append(Chr(10))
        ' Injects only mixVolume from the mixed position, at the command's flow, so the overfill
        ' part of the mixture is not injected.
        result.Append(InjectSupport.GetMethodLines( _
                "$(" & flowPathC & ")", _
                mixVolume, _
                Me._flowRate, _
                commandEnvironment.GetReportPointName()))
        subMethod.AddPositionVariable(flowPathA, commandEnvironment.RegionName, Me._solutionName, volumeMix, False, False, False, False, "", Nothing)
        subMethod.AddPositionVariable(flowPathB, commandEnvironment.RegionName, Me._mixWithSolution, volumeB, False, False, False, False, "", Nothing)
        ' The mixture position is labelled "solution/mix with", and its volumes include the load
        ' vial volume.
        subMethod.AddPositionVariable(flowPathC, commandEnvironment.RegionName, Me._solutionName & "/" & Me._mixWithSolution, (volumeA + volumeLoadVial), (totalVolume + volumeLoadVial), True, False, "", Nothing)
        ' Records the flow and injected volume in the shared environment and names the next report
        ' point after the mixture, for the commands that follow.
        commandEnvironment.LastFlow = Me._flowRate
        commandEnvironment.LastInjectionVolume = mixVolume
        commandEnvironment.SetNextReportPointName(Me._solutionName & "/" & Me._mixWithSolution, False)
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Fills the list columns. The solution column shows both names and the ratio, for example "A +
    ''' B (70:30)".
    ''' </summary>
    Public Overrides Sub GetUserInterfaceDisplayFields(ByRef command As String, ByRef solution As String, ByRef contactTime As String, ByRef flow As String)
        Dim solDisplay As New StringBuilder()
        command = _COMMAND_NAME
        solDisplay.Append(Me._solutionName)
        solDisplay.Append(" + ")
        solDisplay.Append(Me._mixWithSolution)
        solDisplay.Append(" (")
        solDisplay.Append((100 - Me._mixPercent).ToString())
        solDisplay.Append(":")
        solDisplay.Append(Me._mixPercent.ToString())
        solDisplay.Append(")")
        solution = solDisplay.ToString()
        contactTime = Me._contactTime.ToString()
        flow = Me._flowRate.ToString()
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure. The ratio and contact time checks
    ''' write their parsed values back into the fields.
    ''' </summary>
    Public Overloads Overrides Function Verify(ByRef returnedErrorMessage As String) As Boolean
        Dim tmpFlow As Integer
        If Not [Global].VerifySolutionName( _
                Me._solutionName, _
                "Solution", _
                Me._solutionName, _
                returnedErrorMessage) Then
            Return False
        End If
        If Not [Global].VerifySolutionName( _
                Me._mixWithSolution, _
                "Mix with solution", _
                Me._mixWithSolution, _
                returnedErrorMessage) Then
            Return False
        End If
        If Not MixSupport.ParseAndVerifyRatio( _
                Me._mixPercent.ToString(), _
                "Mix percent", _
                Me._mixPercent, _
                returnedErrorMessage) Then
            Return False
        End If
        If Not FlowSupport.ParseAndVerifyFlow(Me._flowRate.ToString(), tmpFlow, returnedErrorMessage) Then
            Return False
        End If
        ' The contact time is checked last because its allowed range depends on the flow that was
        ' just validated in tmpFlow.
        If Not ParseAndVerifyContactTime(Me._contactTime.ToString(), tmpFlow, Me._mixPercent, Me._contactTime, returnedErrorMessage) Then
            Return False
        End If
        Return True
    End Function

End Class
