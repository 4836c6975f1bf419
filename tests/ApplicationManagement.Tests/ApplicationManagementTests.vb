Imports System.IO

''' <summary>
''' Runs the jobs of <see cref="Jobs"/> as a program from bin/ and checks the lines it prints.
''' </summary>
Public Class ApplicationManagementTests

    Private Shared ReadOnly _bin As String = AppDomain.CurrentDomain.BaseDirectory

    <Fact>
    Public Sub InitializeLoadsTheWizardAndToolDefinitions()
        Dim lines As List(Of String) = Job.Run("registry", Nothing, 120)
        Dim toolDriver As Boolean = File.Exists(Path.Combine(_bin, "BWToolDriver.dll"))

        ' The problem report is a program, so it loads without any plug-in, in its own group.
        Assert.Contains("listed=Tools:Support:BProblem:EXE", lines)
        For Each id As String In New String() {"Desorb", "Sanitize", "NORM", "BufSelWash", "BufTubWa", "Super", "MultPrim", "SysChk", "Unclogg"}
            If toolDriver Then
                Assert.Contains("listed=Tools:Maintenance:" & id & ":WIZARD", lines)
                Assert.Contains("listed=AllTools:Maintenance:" & id & ":WIZARD", lines)
            Else
                ' A definition whose plug-in is missing is reported and left out.
                Assert.DoesNotContain("listed=Tools:Maintenance:" & id & ":WIZARD", lines)
            End If
        Next
        ' Groups are ordered by their sort order: Maintenance (1) before Support (2).
        If toolDriver Then Assert.True(lines.IndexOf("listed=Tools:Maintenance:Desorb:WIZARD") < lines.IndexOf("listed=Tools:Support:BProblem:EXE"))
        Assert.Equal(If(toolDriver, 10, 1), lines.FindAll(Function(line) line.StartsWith("listed=Tools:")).Count)
        ' AllTools holds the user, menu and service tools; user and menu tools (Prime, Shutdown) ship.
        Dim count As Func(Of String, Integer) = Function(name) CInt(lines.Find(Function(line) line.StartsWith("count=" & name & ":")).Substring(name.Length + 7))
        Assert.Equal(count("Tools") + count("MenuTools"), count("AllTools"))
        Assert.Equal(If(toolDriver, 2, 0), count("MenuTools"))

        ' The Manual Run and the Method Builder have no group: they are found by id but not
        ' listed among the template wizards.
        Dim manualRun As Boolean = File.Exists(Path.Combine(_bin, "Solrato.S200.Control.ManualRun.dll"))
        Assert.Contains("manualRun=" & manualRun.ToString, lines)
        Assert.DoesNotContain(lines, Function(line) line.Contains(":manualRunWizard:") OrElse line.Contains(":methodRunWizard:"))
        If File.Exists(Path.Combine(_bin, "Solrato.S200.MethodRun.MethodRunWizard.dll")) Then Assert.Contains("methodBuilder=Method Builder", lines)
        If File.Exists(Path.Combine(_bin, "Solrato.S200.Control.Immobilization.dll")) Then Assert.Contains("listed=Wizards:Methods:immobilizationWizard:WIZARD", lines)

        ' The maintenance chip stays out of the chips a user can choose.
        Assert.Contains("chip=CM5:CM5", lines)
        Assert.Contains("maintenanceChip=Maintenance", lines)
        Assert.DoesNotContain(lines, Function(line) line.StartsWith("chip=Maintenance"))
    End Sub

    <Fact>
    Public Sub MdlMethodGeneratesTheMethodText()
        Dim lines As List(Of String) = Job.Run("mdl", Nothing, 120)

        ' POS: defines a position whose volume comes from the variables and an expression.
        Assert.Contains("position=Sample:Sample 1:40", lines)
        ' Positions must be mapped to vials before the full method can be generated.
        Assert.Contains("unmapped=GenerateMethodCalledBeforeAutoVialMappingDone", lines)

        Dim method As String = lines.Find(Function(line) line.StartsWith("method=")).Substring(7)
        ' Procedures come before MAIN, the main lines between MAIN and END; every line ends in CRLF.
        Assert.StartsWith("! Generated from Application Wizard\r\n", method)
        Dim procedure As Integer = method.IndexOf("DEFINE APROG kinetics\r\nPARAM %sample %flow %dissociation\r\nFLOW %flow\r\n* INJECT %sample 30 %flow %dissociation\r\nEND\r\n")
        Dim main As Integer = method.IndexOf("\r\nMAIN\r\n")
        Dim mainLine As Integer = method.IndexOf("\r\nAPROG kinetics #$(sample)# 30 120\r\n")
        Assert.True(procedure > 0 AndAlso main > procedure AndAlso mainLine > main, method)
        Assert.EndsWith("\r\nEND\r\n\r\n", method)
        Assert.DoesNotContain("\n", method.Replace("\r\n", ""))
        ' Definitions are taken out of the method text; TIME: is kept for the run list only.
        Assert.DoesNotContain("POS:", method)
        Assert.DoesNotContain("TIME:", method)
        Assert.DoesNotContain("$[", method)
    End Sub

    <Fact>
    Public Sub SavedTemplateOpensWithTheSameBags()
        Dim lines As List(Of String) = Job.Run("template", Nothing, 120)

        Assert.Contains("saved=True", lines)
        Dim bags As New List(Of String) From {"bag=Settings:Ligand=anti-IgG", "bag=Settings:Flow=20", "bag=Settings:Concentration=2.5", "bag=Regeneration:Enabled=True"}
        Assert.Equal(bags.Count, lines.FindAll(Function(line) line.StartsWith("bag=")).Count)
        For Each bag As String In bags
            Assert.Contains(bag, lines)
        Next
        ' The wizard's own rendering is stored with the template as its preview.
        Assert.Contains("preview=True", lines)
        ' A template opens only with the wizard it was made for.
        Assert.Contains("otherWizard=InvalidWizardTemplateType", lines)
        Assert.DoesNotContain(lines.GetRange(lines.IndexOf("initialized"), lines.Count - lines.IndexOf("initialized")), Function(line) line.StartsWith("exception="))
    End Sub

    <Fact>
    Public Sub AnOfflineInstrumentReportsTheOfflineState()
        Assert.Contains("instrumentState=Offline", Job.Run("offline", Nothing, 60))
    End Sub

End Class
