Imports System.IO

''' <summary>
''' Runs the job of <see cref="Jobs"/> once as a program from bin/ and checks the lines it prints.
''' </summary>
Public Class ImmobilizationFixture
    Public ReadOnly Lines As New List(Of String)

    Public Sub New()
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(bin, "Immobilization.Tests.dll") & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.WorkingDirectory = bin
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("S200_INSTRUMENT_SPEED") = "20"
        Using job As Process = Process.Start(start)
            Dim output As Threading.Tasks.Task(Of String) = job.StandardOutput.ReadToEndAsync()
            If Not job.WaitForExit(240000) Then job.Kill()
            Lines.AddRange(output.Result.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Sub

    Public Function Values(ByVal name As String) As List(Of String)
        Return Lines.Where(Function(line) line.StartsWith(name & "=")).Select(Function(line) line.Substring(name.Length + 1)).ToList()
    End Function
End Class

Public Class ImmobilizationTests
    Implements IClassFixture(Of ImmobilizationFixture)

    Private ReadOnly _job As ImmobilizationFixture

    Public Sub New(ByVal job As ImmobilizationFixture)
        _job = job
    End Sub

    <Fact>
    Public Sub AimForLevelOnOneFlowCellIsSetUpAndReachesThePrepareRunSteps()
        Dim all As String = String.Join(vbLf, _job.Lines)
        Assert.Equal({"READY"}, _job.Values("connection"))
        Dim dialogs As List(Of String) = _job.Values("dialog")
        Assert.True(dialogs.Count >= 2 AndAlso dialogs(0) = "ImmobilizationWizardStep" AndAlso dialogs(1) = "SystemPreparationWizardStep", all)
        Assert.Empty(_job.Values("exception"))
    End Sub

    <Fact>
    Public Sub TheCycleRunsTheChipMethodWithTheAimForLevelCommands()
        Dim mdl As String = Assert.Single(_job.Values("mdl")).Replace("\n", vbLf)
        ' The chip's default method (Amine: pre-concentration, EDC/NHS, ligand, ethanolamine) on flow cell 2.
        For Each part As String In New String() {"DEFINE APROG Amine_1", "KEYWORD TargetLevel# 30", "FLOWPATH 2", _
                "5 RPOINT PreConc1", "CUSTCMD PRECONCEVAL 1 2", "CUSTCMD PULSEINJECT 1 2 ", "-10 RPOINT Baseline -b", _
                "-10 RPOINT Ligand", "10 RPOINT Immobilized", "MAIN" & vbLf & "! System Preparation" & vbLf & vbLf & "APROG Amine_1"}
            Assert.Contains(part, mdl)
        Next
        ' Pre-concentration comes before the ligand pulses, which come before the final injection.
        Assert.True(mdl.IndexOf("PRECONCEVAL") < mdl.IndexOf("PULSEINJECT") AndAlso mdl.IndexOf("PULSEINJECT") < mdl.IndexOf("Ethanolamine"), mdl)
    End Sub
End Class
