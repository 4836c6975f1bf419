' Each fact builds its input in memory or in a temporary file, hands it to one library class, and
' checks what that class read or kept. Temporary files get unique names from TempFile and are
' deleted in a Finally, so a failing assertion leaves no file behind. The MDL facts build a method
' with Nothing for the first and third constructor arguments and substitute variables before
' reading positions. The last fact reaches two non-public MDLMethod members by reflection, so
' renaming them breaks it at run time, not at compile time.
Imports System.IO
Imports Solrato.Collections
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

''' <summary>
''' Chip files, template bags, imported sample data and MDL positions as a run reads and keeps them.
''' </summary>
Public Class TemplateDataTests

    Private Shared Function TempFile(ByVal extension As String) As String
        ' A GUID in the name keeps repeated or parallel runs from sharing a file.
        Return Path.Combine(Path.GetTempPath(), "TemplateDataTests_" & Guid.NewGuid().ToString("N") & extension)
    End Function

    <Fact>
    Public Sub ChipFileWithAnEmptyOrMissingWashSolutionWashesWithBuffer()
        ' The chip type that ships, with the regeneration's extra wash.
        Dim cm5 As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System", "CM5.ChipType"))
        Dim fileName As String = TempFile(".ChipType")
        Try
            ' An empty value is followed by another key of the section.
            File.WriteAllText(fileName, cm5.Replace("[CONFIG]" & vbCrLf, "[CONFIG]" & vbCrLf & _
                "RegenerationUseExtraWash=True" & vbCrLf & "RegenerationExtraWashSolution=" & vbCrLf & _
                "CaptureUseExtraWash=False" & vbCrLf))
            ' The empty RegenerationExtraWashSolution= sits directly before another key of the
            ' section; the expected empty string shows that the next line is not taken as its
            ' value.
            Dim chip As New Chip(fileName)
            Assert.Equal("", chip.RegenerationExtraWashSolution)
            ' With the extra wash turned on and no solution named, the wash uses buffer.
            Assert.True(chip.RegenerationUseExtraWashWithBuffer)

            ' The solution key left out.
            File.WriteAllText(fileName, cm5.Replace("[CONFIG]" & vbCrLf, "[CONFIG]" & vbCrLf & _
                "RegenerationUseExtraWash=True" & vbCrLf))
            ' With the solution key absent, the result must match the empty-value case.
            chip = New Chip(fileName)
            Assert.Equal("", chip.RegenerationExtraWashSolution)
            Assert.True(chip.RegenerationUseExtraWashWithBuffer)
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub BagReadWithoutDefaultIsSaved()
        Dim bag As New XmlBag("Settings")
        bag.SetString("Ligand", "anti-IgG")
        ' A read with Nothing as the default returns Nothing for an absent key. The fact then
        ' checks that the bag is still written and that Dirty is cleared by the save.
        Assert.Null(bag.GetString("Analyte", Nothing))
        Dim fileName As String = TempFile(".xml")
        Try
            bag.Save(fileName)
            Assert.False(bag.Dirty)
            Assert.Contains("anti-IgG", File.ReadAllText(fileName))
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub RepeatedAssayStepKeepsItsOwnSamples()
        ' Assay step 3 repeats step 1 with the Regeneration step between them.
        Dim xml As String = "<sampleData>"
        ' Steps 1 and 3 share the name Kinetics, so their commands go under one name.
        For Each assayStep As String() In New String()() {New String() {"1", "Kinetics"}, New String() {"2", "Regeneration"}, New String() {"3", "Kinetics"}}
            xml &= "<AssayStep><AssayStepIndex>" & assayStep(0) & "</AssayStepIndex><AssayStepName>" & assayStep(1) & "</AssayStepName></AssayStep>"
        Next
        For Each command As String() In New String()() {New String() {"1", "Sample", "R1A1", "1"}, New String() {"2", "Regen", "R2A1", "1"}, New String() {"3", "Sample", "R1A2", "2"}}
            xml &= "<Command><AssayStepIndex>" & command(0) & "</AssayStepIndex><CommandName>" & command(1) & "</CommandName><Position>" & command(2) & "</Position><RowNumber>" & command(3) & "</RowNumber></Command>"
        Next
        xml &= "</sampleData>"
        Dim fileName As String = TempFile(".sampledata")
        Try
            File.WriteAllText(fileName, xml)
            Dim imported As New ImportedSampleData(fileName)
            ' Tracing the commands: step 1's Sample R1A1 becomes Sample0 and step 3's R1A2 becomes
            ' Sample1, so the repeat adds a key instead of overwriting the first one.
            Assert.Equal("R1A1", imported.SampleData("Kinetics")("Sample0"))
            Assert.Equal("R1A2", imported.SampleData("Kinetics")("Sample1"))
            ' Step 2's single Regen command becomes Regen0, the only key under Regeneration.
            Assert.Equal(New String() {"Regen0"}, imported.SampleData("Regeneration").Keys.ToArray())
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub ClonedListChangesLeaveTheOriginal()
        Dim variables As New MDLMethodVariableList
        variables.Add("FLOW", "30")
        Dim copy As MDLMethodVariableList = CType(variables.Clone(), MDLMethodVariableList)
        copy.Add("CONTACT", "60")
        ' Removing "flow" in lower case drops FLOW from the copy, so keys compare without case.
        ' The copy then holds only CONTACT, while the original still has FLOW.
        copy.Remove("flow")
        Assert.Equal(1, variables.Count)
        Assert.True(variables.ContainsKey("FLOW"))
        Assert.Equal(1, copy.Count)
    End Sub

    <Fact>
    Public Sub RepeatedPositionAddsItsVolume()
        Dim method As New MDLMethod(Nothing, New RunSettings(Nothing), Nothing)
        Dim subMethod As MDLSubMethod = method.CreateSubMethod("kinetics", _
            "POS:sample=VOL=40;CONTENT=Sample 1;REGION=Sample" & vbLf & _
            "POS:sample=VOL=30;CONTENT=Sample 1;REGION=Sample" & vbLf & _
            "INJECT $(sample) 30 30")
        subMethod.SubstituteVariables()
        ' Both POS: lines name "sample", so the volumes add: 40 + 30 = 70.
        Assert.Equal(70, subMethod.GetPositionVariable("sample").Volume)
    End Sub

    <Fact>
    Public Sub PositionsMappedToRegionsAreSavedAndReadBack()
        Dim method As New MDLMethod(Nothing, New RunSettings(Nothing), Nothing)
        ' buffer is added directly and sample comes from the POS: line, which gives the two
        ' positions counted below.
        method.AddPosition("buffer", "Reagent", "Buffer", 100)
        method.CreateSubMethod("kinetics", "POS:sample=VOL=40;CONTENT=Sample 1;REGION=Sample" & vbLf & "INJECT $(sample) 30 30").SubstituteVariables()
        ' The rack positions step maps the positions to their regions, then saves them with the template.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(MDLMethod).GetMethod("MapPositionsToRegions", flags).Invoke(method, Nothing)
        Dim bagIOPositions As Reflection.MethodInfo = GetType(MDLMethod).GetMethod("BagIOPositions", flags)
        Dim template As New XmlBagCollection()
        ' ToBag writes the positions into a "_Positions" bag of the collection.
        bagIOPositions.Invoke(method, New Object() {template, BagIODirection.ToBag, False, False})
        Assert.Equal(2, template("_Positions").GetInteger("_Count", 0))
        ' Reading the same collection back with FromBag must report PositionsReadCorrectly.
        Assert.Equal(MDLMethod.ReadBagIOPositionsResult.PositionsReadCorrectly, bagIOPositions.Invoke(method, New Object() {template, BagIODirection.FromBag, False, False}))
    End Sub

End Class
