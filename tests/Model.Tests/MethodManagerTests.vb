' Builds methods through the shared MethodManager singleton, verifies them and compares the MDL
' that MethodRunEngine produces. Every test starts from NewMethod, which resets the singleton,
' sets instrument limits and fixed detection values, and returns command class names by command
' name. AddCycleInAssayStep adds a named cycle joined to a new Sample block, and commands are then
' inserted by class name. GenerateMdl has to follow the edits, because it first generates the
' method and then runs the engine. The helpers are shared with the other partial parts of this
' class.
Imports System.Text
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.S200.MethodRun.CommandCarryOver

''' <summary>
''' The model as the method-run wizard drives it: commands loaded from bin/ by the configuration,
''' a method built from cycles and assay steps, verified, and turned into MDL by the S200 generator.
''' </summary>
Public Class MethodManagerTests

    ''' <summary>
    ''' Empty method with the instrument limits and a single-channel detection, as the wizard sets
    ''' them up before a method is edited. Returns command class names by command name.
    ''' </summary>
    Private Shared Function NewMethod() As Dictionary(Of String, String)
        ' MethodManager.Instance is shared by all tests of the class, including its partial parts.
        ' The limits are therefore set and Reset is called before anything else, which drops what
        ' an earlier test built.
        Dim manager As MethodManager = MethodManager.Instance
        manager.CmdIfcIniAdapterReference = New InstrumentLimits
        manager.Reset()
        Dim detection As DetectionAdapter = manager.GetDetectionAdapter()
        ' Each inner array pairs a detection value name with its single allowed value. That value
        ' is the key and the text of a one-entry KeyValueList and also the static set value, so
        ' Detection is fixed to Single and each channel list to its channels.
        For Each entry In New String()() {New String() {"Detection", "Single"}, New String() {"DetectionSingle", "1"}, New String() {"DetectionDual", "1,2"}, New String() {"DetectionMulti", "1,2,3,4"}}
            Dim descriptor As New DynamicDataDescriptor("", DynamicDataOwnerType.Method, entry(0), DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing)
            Dim values As New KeyValueList
            values.Add(entry(1), entry(1))
            detection.AddDetectionValue(entry(0), New FieldData(descriptor, New StaticSetValue(entry(1), values), "", entry(0)))
        Next
        ' The indexer assignment overwrites, so a command name returned twice keeps the last class
        ' name.
        Dim classes As New Dictionary(Of String, String)
        For Each command As AvailableCommandInformation In MethodManager.GetAvailableCommands()
            classes(command.CommandName) = command.CommandClassName
        Next
        Return classes
    End Function

    Private Shared Function AddCycleInAssayStep(ByVal name As String) As CycleAdapter
        Dim manager As MethodManager = MethodManager.Instance
        ' The cycle and the block are created separately and only joined by ConnectBlockToCycle,
        ' whose message builder is discarded. The assertion fails the test if the connection is
        ' refused.
        Dim cycleId As String = manager.InsertCycle()
        Dim cycle As CycleAdapter = manager.FetchCycleAdapter(cycleId)
        cycle.Name = name
        Dim blockId As String = manager.InsertBlock()
        manager.FetchBlockAdapter(blockId).BlockType = "Sample"
        Assert.True(manager.ConnectBlockToCycle(blockId, cycleId, New StringBuilder))
        Return cycle
    End Function

    <Fact>
    Public Sub TheEightCommandsAreAvailable()
        Dim classes = NewMethod()
        ' The keys are sorted before comparing, so the check does not depend on the order
        ' GetAvailableCommands returns them in.
        Assert.Equal(New String() {"Capture", "Carry over", "Condition", "Enhancement", "General", "Regeneration", "Sample", "Solvent correction"}, classes.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal("Solrato.S200.MethodRun.CommandSample.Sample", classes("Sample"))
    End Sub

    Private Shared Function NewBindingMethod() As CycleAdapter
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Binding")
        ' Each insertion is checked on its own: every one of the four must return a non-empty id.
        For Each name In New String() {"Capture", "Sample", "Regeneration", "Condition"}
            Assert.False(String.IsNullOrEmpty(cycle.InsertCommand(classes(name))))
        Next
        Return cycle
    End Function

    Private Shared Function GenerateMdl() As String
        ' GenerateMethod is called before the engine's RunMethod, and the engine's result is
        ' returned as text.
        MethodManager.Instance.GenerateMethod()
        Return MethodRunEngine.Instance.RunMethod().ToString()
    End Function

    <Fact>
    Public Sub MethodWithSampleCaptureRegenerationAndConditionGeneratesMdl()
        Dim cycle As CycleAdapter = NewBindingMethod()

        Dim mdl As String = GenerateMdl()

        ' The APROG definition is named by the cycle's own id.
        Assert.Contains("DEFINE APROG " & cycle.CycleId, mdl)
        Assert.Contains("INJECTID ""Capture_1""", mdl)
        Assert.Contains("INJECTID ""Sample_1""", mdl)
        Assert.Contains("* Regen ", mdl)
        Assert.Contains("CUSTCMD CONDITION", mdl)
        ' The main section comes from the S200 generator.
        Assert.Contains("DETECTION 1", mdl)
        Assert.Contains("FILETAG ""ConcUnit=nM""", mdl)
    End Sub

    <Fact>
    Public Sub SavedMethodLoadsBackWithItsCommands()
        NewBindingMethod()
        Dim mdl As String = GenerateMdl()
        Dim saved As System.Xml.XmlDocument = MethodManager.Instance.SaveMethod()
        ' The four commands inserted by NewBindingMethod all sit in the one cycle, so the saved
        ' XML holds four command nodes under its command sequence.
        Assert.Equal(4, saved.SelectNodes("//cycle/commandSequence/command").Count)

        ' Resetting before the load means the second MDL comes from the loaded XML alone. An equal
        ' string shows the save and load keep everything the generator writes.
        NewMethod()
        MethodManager.Instance.LoadMethod(saved)

        Assert.Equal(mdl, GenerateMdl())
    End Sub

    <Fact>
    Public Sub VerificationFlagsAFlowRateOutOfRange()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Carry")
        Dim carryOver = CType(cycle.GetCommand(cycle.InsertCommand(classes("Carry over"))), CarryOver)
        Dim message As New StringBuilder

        ' The same command object is changed in place: 500 must fail the template check and 30
        ' must pass it.
        carryOver.FlowRate = 500
        Assert.False(MethodManager.Instance.VerifyMethod(message, VerificationMode.templateMode))
        Assert.Contains("the flow rate is not valid", message.ToString())

        carryOver.FlowRate = 30
        ' A fresh builder keeps the first failure's message out of the second check, whose text is
        ' shown if it fails.
        message = New StringBuilder
        Assert.True(MethodManager.Instance.VerifyMethod(message, VerificationMode.templateMode), message.ToString())
        Assert.True(carryOver.Verify(message))
    End Sub

    ''' <summary>
    ''' The Regeneration command, loaded from bin/ (late bound), checked as a cycle checks it when
    ''' its assay step has no variable columns (no user-defined list), reports a wrong flow rate
    ''' once.
    ''' </summary>
    <Fact>
    Public Sub VerificationReportsARegenerationFlowRateOnce()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Regenerate")
        ' Declared As Object, so FlowRate and Verify are bound late, at run time.
        Dim regeneration As Object = cycle.GetCommand(cycle.InsertCommand(classes("Regeneration")))
        Dim message As New StringBuilder

        regeneration.FlowRate = 500
        Assert.False(regeneration.Verify(Nothing, New KeyValueList, Nothing, message, BaseCommand.verificationMode.templateMode))
        ' Splitting on the message gives one more piece than there are occurrences, so a length of
        ' 2 means the text appears exactly once.
        Assert.Equal(2, message.ToString().Split(New String() {"the flow rate is not valid"}, StringSplitOptions.None).Length)
    End Sub

    <Fact>
    Public Sub VerificationFlagsAReportPointWithoutAName()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Unnamed")
        Dim commandId As String = cycle.InsertCommand(classes("Sample"))
        ' A name of Nothing is the case under test, and the result of AddReportPoint is not
        ' checked.
        cycle.AddReportPoint(Nothing, 10, CycleAdapter.TypeBeforeAfter.afterInject, CycleAdapter.TypeStartEnd.injectEnd, commandId, "Sample", "", 5, CycleAdapter.TypeBaseLine.no, "")
        Dim message As New StringBuilder

        Assert.False(MethodManager.Instance.VerifyMethod(message, VerificationMode.templateMode))
        Assert.Contains("A report point has a name that is missing or not valid.", message.ToString())
    End Sub

    ''' <summary>The Condition command's panel (late bound) shows a false stabilization period that the model sets.</summary>
    <Fact>
    Public Sub ConditionPanelShowsAFalsePeriodSetInTheModel()
        Dim classes = NewMethod()
        Dim cycle As CycleAdapter = AddCycleInAssayStep("Conditioned")
        Dim condition As Object = cycle.GetCommand(cycle.InsertCommand(classes("Condition")))
        ' Using disposes the panel, together with the controls that ShowCommand placed in it.
        Using parent As New System.Windows.Forms.Panel
            condition.ShowCommand(parent)
            ' The period is set after the panel is shown, so the text box passes only if the panel
            ' follows changes made in the model afterwards.
            condition.falseStabilizationPeriod = 45

            ' Find with True also searches nested controls and returns an array, of which the
            ' first match is taken. The true period is never set here and is expected to read 30.
            Assert.Equal("45", parent.Controls.Find("_falseStabilizationPeriodTextBox", True)(0).Text)
            Assert.Equal("30", parent.Controls.Find("_trueStabilizationPeriodTextBox", True)(0).Text)
        End Using
    End Sub
End Class
