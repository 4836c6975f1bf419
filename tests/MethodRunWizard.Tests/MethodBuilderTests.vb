''' <summary>
''' Runs the jobs of <see cref="Jobs"/> as a program from bin/ and checks the lines it prints.
''' </summary>
Public Class MethodBuilderTests

    <Fact>
    Public Sub MethodBuilderMakesSavesReopensAndSetsUpAMethodRun()
        Dim lines As List(Of String) = Job.Run("builder", "50", 240)
        Dim all As String = String.Join(vbLf, lines)

        Assert.True(lines.Contains("saved=True"), all)
        ' Before any sample is entered the template verifies; a run needs the samples.
        Assert.True(lines.Contains("templateMode=True:False"), all)
        Assert.True(lines.Contains("runMode=False:True"), all)
        ' The opened template holds the three cycle types with their commands, in three assay steps.
        Assert.True(lines.Contains("cycle=Binding:Capture"), all)
        Assert.True(lines.Contains("cycle=Binding:Sample"), all)
        Assert.True(lines.Contains("cycle=Binding:Enhancement"), all)
        Assert.True(lines.Contains("cycle=Regenerate:Regeneration"), all)
        Assert.True(lines.Contains("cycle=Solvent:Solvent correction"), all)
        Assert.True(lines.Contains("steps=3"), all)
        ' Run: run setup, the run variables, the cycle run list with the entered samples, and the
        ' control software's prepare-run steps; every step of both sessions was played.
        Assert.True(lines.Contains("flowPath=1,2,3,4"), all)
        Assert.True(lines.Contains("runList=Assay step1|Sample 2"), all)
        Assert.True(lines.Contains("dialog=PrepareRunWizardStep"), all)
        Assert.Equal(2, lines.FindAll(Function(line) line = "stepsLeft=0").Count)
        ' The MDL text holds both cycles, the chosen detection and the report points.
        Dim mdl As String = lines.Find(Function(line) line.StartsWith("mdl="))
        Assert.True(mdl IsNot Nothing, all)
        For Each part As String In New String() {"INJECTID ""Sample_1""", "* Regen ", "* SCInject ", "DETECTION 1,2,3,4", "RPOINT ""Binding""", "RPOINT ""Regeneration"""}
            Assert.Contains(part, mdl)
        Next
        ' The run of the four cycles (two sample cycles with their capture and enhancement injections,
        ' the regeneration and the solvent correction) ends on the simulated instrument; Prepare Run
        ' estimated its time and buffer from their injections and waits (cmd.ini formulas) near the
        ' simulated length.
        Assert.True(lines.Contains("runReady=completed"), all)
        Dim simulated As Double = lines.Where(Function(line) line.StartsWith("simulated=")).Sum(Function(line) Double.Parse(line.Split(" "c)(4), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal(4, lines.FindAll(Function(line) line.StartsWith("simulated=")).Count)
        Dim estimate As String = lines.Find(Function(line) line.StartsWith("estimate="))
        Assert.Matches("^estimate=[0-9]+ min .*\|Buffer A +[1-9][0-9]* ml for the run", estimate)
        Assert.InRange(CInt(estimate.Substring(9, estimate.IndexOf(" min") - 9)) * 60.0, simulated * 0.8, simulated * 1.2 + 60)
        Dim session As List(Of String) = lines.GetRange(lines.IndexOf("initialized"), lines.Count - lines.IndexOf("initialized"))
        Assert.DoesNotContain(session, Function(line) line.StartsWith("exception=") OrElse line.StartsWith("unexpected="))
    End Sub

    <Fact>
    Public Sub SetupRunPositionImportTakesBackThePositionsTheImportProgramWrote()
        Dim lines As List(Of String) = Job.Run("positions", Nothing, 60)
        Dim all As String = String.Join(vbLf, lines)
        ' The step placed the samples itself; the import program placed them as its last sample import did.
        Assert.True(lines.Contains("before=R1 H12|Sample 1"), all)
        Assert.True(lines.Contains("message=All positions have been imported."), all)
        Assert.True(lines.Contains("after=R1 B3|Sample 1"), all)
        Assert.True(lines.Contains("after=R1 C4|Sample 2"), all)
    End Sub

    <Fact>
    Public Sub SamplesWithAConcentrationColumnFollowedByAnotherColumnArePlacedByConcentration()
        Dim lines As List(Of String) = Job.Run("concsort", Nothing, 60)
        Dim all As String = String.Join(vbLf, lines)
        ' The concentration is the sample region's second sort key, so the lower concentration of the
        ' same sample takes the region's first vial (filled from the bottom right).
        Assert.True(lines.Contains("sort=Sample|Sample 1 Conc (nM)"), all)
        Assert.True(lines.Contains("position=R1 H12|60|Analyte|Sample|1|150"), all)
        Assert.True(lines.Contains("position=R1 G12|60|Analyte|Sample|5|150"), all)
    End Sub

    <Fact>
    Public Sub ANewCycleTypeTakesTheCommandsInsertedIntoIt()
        Dim lines As List(Of String) = Job.Run("cycletypes", Nothing, 60)
        Dim all As String = String.Join(vbLf, lines)
        Assert.True(lines.Contains("cycle=Cycle_1:Capture,Sample"), all)
        Assert.True(lines.Contains("cycle=Cycle_2:Solvent correction,Regeneration"), all)
        Assert.DoesNotContain(lines, Function(line) line.StartsWith("exception=") OrElse line.StartsWith("unexpected="))
    End Sub

    <Fact>
    Public Sub RunVariablesShowTheChangedSamplesWhenInitializedAgain()
        Dim lines As List(Of String) = Job.Run("variables", Nothing, 60)
        ' As after a sample import: the three samples now in the model, not the two from before.
        Assert.Equal(New String() {"variables=Imported 1", "variables=Imported 2", "variables=Imported 3"}, lines.Where(Function(line) line Like "variables=* #").ToArray())
    End Sub

End Class
