' Builds one immobilization cycle for a flow path. The constructor copies a flow cell's settings
' into the inherited fields, looks up the named method either in the custom method set or on the
' chip, and creates one FlowcellResults for each flow cell in the path. CreateMDLSubMethod later
' turns the method's commands into procedure text and puts that text into the wizard's template
' lines. It then adds the variables and keywords the template refers to, and creates a reagent
' region whose name matches the one the commands were given. The cycle number, set after
' construction, drives both the procedure name and the region colour.
Option Compare Text

Imports System
Imports System.Text
Imports System.Drawing
Imports System.Collections.Generic

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

Class Cycle
    Inherits FlowcellSettings

    ''' <summary>
    ''' One colour per cycle, indexed by cycle number minus one, so a cycle number outside 1 to 4
    ''' makes CreateMDLSubMethod throw when it creates the region.
    ''' </summary>
    Private Shared _defaultColors_st() As Color = _
        New Color() {Color.DarkOrange, Color.DarkViolet, Color.DodgerBlue, Color.IndianRed}

    Private Const _CYCLE_SECTION As String = "Cycle"
    Private Const _MAINLINES_KEY As String = "MainLines"
    Private Const _APROGLINES_KEY As String = "AProgLines"

    Private Const _APROGNAME_VARIABLE As String = "AProgName"
    Private Const _CYCLENUMBER_VARIABLE As String = "CycleNumber"
    Private Const _CHIP_VARIABLE As String = "Chip"
    Private Const _METHOD_VARIABLE As String = "Method"
    Private Const _PROCEDURE_VARIABLE As String = "Procedure"
    Private Const _FLOW_VARIABLE As String = "Flow"
    Private Const _FLOWPATH_VARIABLE As String = "Flowpath"
    Private Const _LIGAND_VARIABLE As String = "Ligand"
    Private Const _KEYWORDS_VARIABLE As String = "Keywords"
    Private Const _MODE_COLLECTION_RATE_VARIABLE As String = "ModeCollectionRate"
    ''' <summary>
    ''' Placeholder in the AProgLines template that is replaced by the generated command text.
    ''' </summary>
    Private Const _APROGCOMMANDLINES_SUBSTITUTION As String = "$(APROGCommandLines)"

    Private _flowpath As String
    Private _method As Method
    Private _cycleNumber As Integer
    Private _useChip As Chip

    ''' <summary>
    ''' Filled once in the constructor, one entry per flow cell in the path, in sorted token order;
    ''' Results hands out this same list.
    ''' </summary>
    Private _flowcellResults As List(Of FlowcellResults) = New List(Of FlowcellResults)
    Private _aimForLigandLevel As AimForTargetLevel

    Public Property CycleNumber() As Integer
        Get
            Return _cycleNumber
        End Get
        Set(ByVal value As Integer)
            _cycleNumber = value
            Dim flowcellResult As FlowcellResults
            ' Keeps each per-flowcell result in step with the cycle number.
            For Each flowcellResult In _flowcellResults
                flowcellResult.CycleNumber = value
            Next
        End Set
    End Property

    Public ReadOnly Property UseChip() As Chip
        Get
            Return _useChip
        End Get
    End Property

    Public ReadOnly Property UseMethod() As Method
        Get
            Return _method
        End Get
    End Property

    Public Property AimForLigandLevel() As AimForTargetLevel
        Get
            Return _aimForLigandLevel
        End Get
        Set(ByVal value As AimForTargetLevel)
            _aimForLigandLevel = value
        End Set
    End Property

    Public ReadOnly Property Results() As List(Of FlowcellResults)
        Get
            Return _flowcellResults
        End Get
    End Property

    Public ReadOnly Property FlowCell() As Integer
        Get
            ' Returns the first token after a string sort, e.g. "2-1" splits to {"2","1"}, sorts
            ' to {"1","2"} and gives 1; this is the lowest number only while every token is a
            ' single digit.
            Dim tokens As String() = _flowpath.Split(New Char() {","c, "-"c})
            Array.Sort(tokens)
            Return CInt(tokens(0))
        End Get
    End Property

    Public Sub New(ByVal flowpath As String, ByVal settings As FlowcellSettings, ByVal useChip As Chip, ByVal customMethods As CustomMethods)
        ' Must run before the method lookup, because _methodIsCustom and _methodName only hold
        ' their values once the settings are copied.
        settings.CopyTo(Me)
        _useChip = useChip
        _flowpath = flowpath
        If _methodIsCustom Then
            _method = customMethods.GetMethod(_methodName)
        Else
            _method = useChip.Methods(_methodName)
        End If
        ' Uses the same split and sort as FlowCell, so the first result belongs to the flow cell
        ' that FlowCell reports.
        Dim tokens As String() = _flowpath.Split(New Char() {","c, "-"c})
        Array.Sort(tokens)
        Dim token As String
        For Each token In tokens
            _flowcellResults.Add(New FlowcellResults(Me, CInt(token)))
        Next
    End Sub

    Public Function CreateMDLSubMethod(ByVal useChip As Chip) As MDLSubMethod
        ' Appending the cycle number gives two cycles that run the same method different procedure
        ' names, e.g. cycle 2 adds "_2".
        Dim aprogName As String = _method.GenerateAProgName & "_" & _cycleNumber.ToString
        Dim sections As String = WizardDefinition_gb.GetString(_CYCLE_SECTION, _MAINLINES_KEY)
        Dim subMethod As MDLSubMethod = Run.MDLMethod.CreateSubMethod(aprogName, sections)
        Dim aprogLines As String = WizardDefinition_gb.GetString(_CYCLE_SECTION, _APROGLINES_KEY)

        Dim cmdEnvironment As CommandEnvironment = New CommandEnvironment
        ' The same name is passed to CreateRegion at the end, so the command lines and the region
        ' refer to one name.
        cmdEnvironment.RegionName = "Immob Fc " & _flowpath
        Dim editSB As StringBuilder = New StringBuilder
        Dim cmd As CommandBase
        ' Each command writes its lines from this cycle's settings and the shared environment.
        ' After the loop the environment is read for the pending report point, the initial flow
        ' and the region name.
        For Each cmd In _method
            editSB.Append(cmd.CreateMDLMethodDefinition(subMethod, Me, cmdEnvironment))
            editSB.Append(ControlChars.Lf)
        Next
        editSB.Append("* WAIT 1 -b")
        editSB.Append(Environment.NewLine)
        ' A ligand report point left pending by the commands is written here, before the final
        ' Immobilized report point.
        If cmdEnvironment.IsLigandRPointPending Then
            editSB.Append("5 ")
            editSB.Append("RPOINT ")
            editSB.Append(cmdEnvironment.GetReportPointName)
            editSB.Append(ControlChars.Lf)
        End If
        editSB.Append("10 ")
        editSB.Append("RPOINT ")
        editSB.Append("Immobilized")
        editSB.Append(ControlChars.Lf)

        Dim length As Integer = 0
        ' Line endings are normalised to LF first, so the blank-line removal below sees only one
        ' separator form.
        editSB.Replace(ControlChars.CrLf, ControlChars.Lf)
        editSB.Replace(ControlChars.Cr, ControlChars.Lf)
        ' One Replace pass does not collapse every run: three LFs become two, then one. Passes
        ' therefore repeat until the length stops changing.
        While length <> editSB.Length
            length = editSB.Length
            editSB.Replace(ControlChars.Lf & ControlChars.Lf, ControlChars.Lf)
        End While
        ' Converts back to the platform line ending for the procedure text.
        editSB.Replace(ControlChars.Lf, Environment.NewLine)

        aprogLines = Replace(aprogLines, _APROGCOMMANDLINES_SUBSTITUTION, editSB.ToString)
        subMethod.CreateProcedure(aprogName, aprogLines)

        subMethod.AddVariable(_APROGNAME_VARIABLE, aprogName)
        subMethod.AddVariable(_CYCLENUMBER_VARIABLE, _cycleNumber.ToString)
        subMethod.AddVariable(_CHIP_VARIABLE, useChip.Name)
        subMethod.AddVariable(_METHOD_VARIABLE, _methodName)
        subMethod.AddVariable(_PROCEDURE_VARIABLE, _procedure.ToString)
        subMethod.AddVariable(_FLOWPATH_VARIABLE, _flowpath)
        subMethod.AddVariable(_FLOW_VARIABLE, cmdEnvironment.InitialFlow.ToString)
        ' A blank procedure records the literal ligand name Blank instead of the ligand solution.
        If _procedure = ImmobilizationProcedure.Blank Then
            subMethod.AddVariable(_LIGAND_VARIABLE, "Blank")
        Else
            subMethod.AddVariable(_LIGAND_VARIABLE, _ligandSolution)
        End If
        subMethod.AddVariable(_MODE_COLLECTION_RATE_VARIABLE, "-d0.1 -f1")

        Dim keywords As StringBuilder = New StringBuilder
        ' TimeAndFlow gives two keyword lines and TargetLevel gives one; any other procedure
        ' leaves Keywords empty.
        Select Case _procedure
            Case ImmobilizationProcedure.TimeAndFlow
                keywords.Append("KEYWORD ContactTime# ")
                keywords.Append(_contactTime.ToString)
                keywords.Append(Environment.NewLine)
                keywords.Append("KEYWORD FlowRate# ")
                keywords.Append(_flowRate.ToString)
            Case ImmobilizationProcedure.TargetLevel
                keywords.Append("KEYWORD TargetLevel# ")
                keywords.Append(_targetLevel.ToString)
        End Select
        subMethod.AddVariable(_KEYWORDS_VARIABLE, keywords.ToString)

        Dim r As Mdl.MDLMethodPositionRegion
        ' The colour comes from the cycle number, e.g. cycle 3 takes the third entry, DodgerBlue.
        r = Run.MDLMethod.CreateRegion(cmdEnvironment.RegionName, _
            RegionRackType.Reagent, UseVialSize.AnySize, FillOrder.Column, _
            _defaultColors_st(Me._cycleNumber - 1), AnchorPosition.BottomLeft)
        r.PositioningSortOrder(0).PropertyName = ""
        Return subMethod
    End Function
End Class
