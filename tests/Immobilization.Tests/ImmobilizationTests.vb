''' <summary>
''' Runs the job of <see cref="Jobs"/> once as a program from bin/ and checks the lines it prints.
''' </summary>
Public Class ImmobilizationFixture
    Inherits Job

    Public Sub New()
        MyBase.New("", "100", 240)
    End Sub
End Class

Public Class ImmobilizationTests
    Implements IClassFixture(Of ImmobilizationFixture)

    Private ReadOnly _job As ImmobilizationFixture

    Public Sub New(ByVal job As ImmobilizationFixture)
        _job = job
    End Sub

    <Fact>
    Public Sub AimForLevelReachesEachTargetOrSaysWhyNot()
        Dim all As String = String.Join(vbLf, _job.Lines)
        Assert.Equal({"READY"}, _job.Values("connection"))
        Dim dialogs As List(Of String) = _job.Values("dialog")
        Assert.True(dialogs.Count >= 3 AndAlso dialogs(0) = "ImmobilizationWizardStep" AndAlso dialogs(1) = "SystemPreparationWizardStep" AndAlso dialogs.Last() = "ResultsDialogBox", all)
        Assert.Empty(_job.Values("exception"))
        Assert.Equal({"True"}, _job.Values("runReady"))
        ' The results dialog: flow cells 1 and 2 bound their targets (500 and 1500 RU, less the accepted
        ' difference of 5 RU); 50000 RU lies beyond what pre-concentration shows the ligand can give.
        For Each target As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"1", 500}, {"2", 1500}, {"3", 50000}}
            Dim row As String = Assert.Single(_job.Values("result").Where(Function(line) line.StartsWith(target.Key & vbTab)))
            Dim cells() As String = row.Split(ControlChars.Tab)
            Assert.Equal({target.Key, "Target level", "Amine", "Protein A"}, cells.Take(4).ToArray())
            If target.Value = 50000 Then
                Assert.Equal("No - Preconcentration binding is too slow", cells.Last())
            Else
                Assert.Equal("Yes", cells.Last())
                Assert.True(Double.Parse(cells(5), Globalization.CultureInfo.InvariantCulture) >= target.Value - 5, row)
            End If
        Next
        ' The aim-for-level custom commands ran ligand pulses as sub-sequences before the last injection.
        Dim points As List(Of String) = _job.Values("reportPoint")
        For Each point As String In {"1:PreConc5", "1:EDC/NHS", "1:Pulse1", "1:Ligand", "1:Immobilized"}
            Assert.Contains(point, points)
        Next
    End Sub

    ''' <summary>Prepare Run estimates the run time and buffer from the method's commands (cmd.ini formulas).</summary>
    <Fact>
    Public Sub PrepareRunEstimatesTheRunTimeAndBufferNearTheSimulatedRun()
        Dim estimate As String = Assert.Single(_job.Values("estimate"))
        Dim minutes As Integer = CInt(estimate.Substring(0, estimate.IndexOf(" min")))
        Assert.Matches("\|Running buffer +[1-9][0-9]* ml for the run", estimate)
        Dim runLength As Double = Double.Parse(Assert.Single(_job.Values("runLength")), Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(minutes * 60.0, runLength * 0.8, runLength * 1.2 + 60)
    End Sub

    ''' <summary>A template saved at Prepare Run and opened again shows that step at the width it was saved with, its controls scaled as in the first.</summary>
    <Fact>
    Public Sub AReopenedTemplateShowsPrepareRunAtItsSavedSize()
        Dim widths As List(Of String) = Job.Run("reopen", Nothing, 120).Where(Function(line) line.StartsWith("prepareRun=")).ToList()
        Assert.Equal(2, widths.Count)
        Assert.Equal(widths(0), widths(1))
    End Sub

    <Fact>
    Public Sub TheCycleRunsTheChipMethodWithTheAimForLevelCommands()
        Dim mdl As String = Assert.Single(_job.Values("mdl")).Replace("\n", vbLf)
        ' The chip's default method (Amine: pre-concentration, EDC/NHS, ligand, ethanolamine) on flow cell 1.
        For Each part As String In New String() {"DEFINE APROG Amine_1", "KEYWORD TargetLevel# 500", "FLOWPATH 1", _
                "5 RPOINT PreConc1", "CUSTCMD PRECONCEVAL 1 1", "CUSTCMD PULSEINJECT 1 1 ", "-10 RPOINT Baseline -b", _
                "-10 RPOINT Ligand", "10 RPOINT Immobilized", "MAIN" & vbLf & "! System Preparation" & vbLf & vbLf & "APROG Amine_1"}
            Assert.Contains(part, mdl)
        Next
        ' Pre-concentration comes before the ligand pulses, which come before the final injection.
        Assert.True(mdl.IndexOf("PRECONCEVAL") < mdl.IndexOf("PULSEINJECT") AndAlso mdl.IndexOf("PULSEINJECT") < mdl.IndexOf("Ethanolamine"), mdl)
    End Sub

    ''' <summary>A session's second Prepare Run step (Back from the first, then Next) opens without an exception, and the run starts.</summary>
    <Fact>
    Public Sub ASecondPrepareRunStepOpensWithoutAnException()
        Dim job As New Job("back", "100", 240)
        Assert.Equal(2, job.Values("dialog").Where(Function(name) name = "PrepareRunWizardStep").Count())
        Assert.Empty(job.Values("threadException"))
        Assert.Empty(job.Values("exception"))
        Assert.Equal({"True"}, job.Values("started"))
    End Sub
End Class
