Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' The jobs the facts run in a program of their own. A job starts the Method Builder as the main
''' program does (definition from the system folder, WizardService, IWizard.StartWizard) and plays
''' the user in its dialogs from a timer; it prints its findings as "name=value" lines.
''' </summary>
Public Module Jobs

    ''' <summary>What the user does in a dialog; True when the step is done.</summary>
    Private Delegate Function UserStep(ByVal form As Form) As Boolean

    Private _steps As Queue(Of KeyValuePair(Of String, UserStep))
    Private _folder As String
    Private _data As Solrato.Data.ControlDataManagement.DataManager
    Private _runReady As String
    Private _importProgram As String

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(New Form, AddressOf Answer))
        Console.WriteLine("initialized")
        Select Case args(0)
            Case "builder" : Builder()
            Case "positions" : Positions()
            Case "concsort" : RunWizardToPositions(AddressOf RunConcentrationMethod, AddressOf ShowRegionSortKeys)
            Case "cycletypes" : RunWizard(New WizardService(ApplicationManager.Wizards.GetWizard("methodRunWizard")), New KeyValuePair(Of String, UserStep)("MainForm", AddressOf NewCycleType))
            Case "variables"
                RunWizard(New WizardService(ApplicationManager.Wizards.GetWizard("methodRunWizard")), _
                          New KeyValuePair(Of String, UserStep)("MainForm", AddressOf RunSampleMethod), _
                          New KeyValuePair(Of String, UserStep)("RunSetUp", AddressOf ChooseFlowPath), _
                          New KeyValuePair(Of String, UserStep)("EnterRunVariablesForm", AddressOf ChangeVariables))
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' A new method with a sample cycle (capture, sample and enhancement), a regeneration cycle and
    ''' a solvent correction cycle is saved as a template, opened again, taken through run setup, the
    ''' cycle run list and the prepare-run steps, and run on the simulated instrument (COM1) to its end.
    ''' </summary>
    Private Sub Builder()
        Dim definition As WizardDefinition = ApplicationManager.Wizards.GetWizard("methodRunWizard")
        Dim folder As String = Path.Combine(Path.GetTempPath(), "MethodRunWizardTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim templateFile As String = Path.Combine(folder, "Binding." & definition.TemplateExtension)
            Dim service As New WizardService(definition)
            ' The file name the Save As dialog would give, so that Save writes in place.
            service.PropertyBags.Save(templateFile)
            RunWizard(service, New KeyValuePair(Of String, UserStep)("MainForm", AddressOf BuildMethod))
            Console.WriteLine("saved=" & File.ReadAllText(templateFile).Contains("MethodRunFile"))

            ' The run goes to the simulated instrument with a chip docked.
            Dim instrument As Solrato.S200.Control.InstrumentManagement.InstrumentManager = ConnectInstrument()
            instrument.PrepareToDockChip()
            instrument.DockChip(New Solrato.Data.ControlDataManagement.ChipInformation(Path.Combine(instrument.PathToSystem, "CM5.ChipType"), "1001", "L-1", "IFC104", "IFC104", 4, 1))
            _folder = folder
            Dim reopened As New WizardService(definition, templateFile)
            RunWizard(reopened, _
                      New KeyValuePair(Of String, UserStep)("MainForm", AddressOf RunOpenedMethod), _
                      New KeyValuePair(Of String, UserStep)("RunSetUp", AddressOf ChooseFlowPath), _
                      New KeyValuePair(Of String, UserStep)("EnterRunVariablesForm", AddressOf PressNext), _
                      New KeyValuePair(Of String, UserStep)("CycleRunList", AddressOf ShowRunList), _
                      New KeyValuePair(Of String, UserStep)("SystemPreparationWizardStep", AddressOf PressNext), _
                      New KeyValuePair(Of String, UserStep)("RackPositionsWizardStep", AddressOf PressNext), _
                      New KeyValuePair(Of String, UserStep)("PrepareRunWizardStep", AddressOf StartRun))
            WaitUntil(Function() _runReady IsNot Nothing, 150)
            Console.WriteLine("runReady=" & _runReady)
            For Each line As String In File.ReadAllLines(Path.Combine(instrument.PathToApplicationData, "Dump1.dmp"))
                If line.Contains(" ended at ") Then Console.WriteLine("simulated=" & line)
            Next
            instrument.DisconnectFromInstrument()
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Setup Run's position import: a new method with two samples is taken to the rack positions step,
    ''' whose Custom Position Import starts the import program (007) as installed on the step's positions.
    ''' The program places the samples where its last sample import placed them (test data: the file the
    ''' user's Send saved, named in its settings, under the job's folder as the user's data folder), and
    ''' the step takes back what it wrote.
    ''' </summary>
    Private Sub Positions()
        _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PositionImport_" & Guid.NewGuid().ToString("N"))).FullName
        _importProgram = Path.Combine(Application.StartupPath, "Sample And Position Import", "Solrato S200 Sample and Position Import.exe")
        Dim saved As String = Path.Combine(_folder, "run.sampledata")
        Dim samples As New System.Text.StringBuilder("<sampleData><AssayStep><AssayStepIndex>1</AssayStepIndex><AssayStepName>Assay step1</AssayStepName></AssayStep>")
        For Each placed As String() In {New String() {"1", "R1 B3"}, New String() {"2", "R1 C4"}}
            samples.Append("<Command><AssayStepIndex>1</AssayStepIndex><CommandName>Sample 1</CommandName><Position>" & placed(1) & "</Position><RowNumber>" & placed(0) & "</RowNumber></Command>")
            samples.Append("<FieldValue><AssayStepIndex>1</AssayStepIndex><RowNumber>" & placed(0) & "</RowNumber><CommandName>Sample 1</CommandName><FieldName>Sample solution</FieldName><Value>Sample " & placed(0) & "</Value></FieldValue>")
        Next
        File.WriteAllText(saved, samples.ToString() & "<GeneralSettings><Setting>Rack1</Setting><Value>96 Well Microplate</Value></GeneralSettings><GeneralSettings><Setting>Rack2</Setting><Value>Reagent Rack 2</Value></GeneralSettings></sampleData>")
        ' Its settings as Mono keeps them per user and program location (the hash of the program's URI).
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _folder)
        Dim hash As String = String.Concat(Security.Cryptography.SHA1.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(New Uri(_importProgram).AbsoluteUri)).Select(Function(b) b.ToString("x2")))
        Dim settings As String = Directory.CreateDirectory(Path.Combine(_folder, "PellaTec", Path.GetFileName(_importProgram) & "_Url_" & hash)).FullName
        Const section As String = "System.Configuration.{0}, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"
        File.WriteAllText(Path.Combine(settings, "user.config"), "<configuration><configSections><sectionGroup name=""userSettings"" type=""" & String.Format(section, "UserSettingsGroup") & """><section name=""PellaTec.My.MySettings"" type=""" & String.Format(section, "ClientSettingsSection") & """ /></sectionGroup></configSections>" & _
                          "<userSettings><PellaTec.My.MySettings><setting name=""FileNames"" serializeAs=""Xml""><value><ArrayOfString><string>" & saved & "</string></ArrayOfString></value></setting></PellaTec.My.MySettings></userSettings></configuration>")
        Try
            RunWizardToPositions(AddressOf RunSampleMethod, AddressOf ImportPositions, New KeyValuePair(Of String, UserStep)("WaitingForImportDialogBox", Function(form) True))
        Finally
            Directory.Delete(_folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Cycle Types of a new method: Capture and Sample inserted into Cycle_1, then New, and Solvent
    ''' correction and Regeneration inserted into the new cycle type; then each cycle type selected in turn.
    ''' </summary>
    Private Function NewCycleType(ByVal form As Form) As Boolean
        Click(form, "_defineCyclesButton")
        Dim commands As ComboBox = CType(form.Controls.Find("_availableCommandsComboBox", True)(0), ComboBox)
        For Each command As String In {"Capture", "Sample", "New", "Solvent correction", "Regeneration"}
            If command = "New" Then Click(form, "_newCycleButton") : Continue For
            commands.SelectedIndex = commands.FindStringExact(command)
            Click(form, "_insertCommandButton")
        Next
        Dim grid As Syncfusion.Windows.Forms.Grid.GridControl = CType(form.Controls.Find("_cyclesInMethodGrid", True)(0), Syncfusion.Windows.Forms.Grid.GridControl)
        For Each row As Integer In {1, 2, 1, 2}
            grid.CurrentCell.MoveTo(row, 1, Syncfusion.Windows.Forms.Grid.GridSetCurrentCellOptions.SendMouseEvent)
            Application.DoEvents()
        Next
        For Each cycle As DictionaryEntry In MethodManager.Instance.FetchAllCycles()
            Console.WriteLine("cycle=" & CStr(cycle.Value) & ":" & String.Join(",", From command As CommandInformation In MethodManager.Instance.FetchCycleAdapter(CStr(cycle.Key)).GetListOfCommandInformation() Select command.CommandName))
        Next
        Click(form, "_closeButton")
        Return True
    End Function

    ''' <summary>
    ''' A new method's variables are entered in the method (the configured default mode); the editor's
    ''' run mode makes them run setup variables, as the samples here are.
    ''' </summary>
    Private Sub EnterVariablesAtRunSetup(ByVal table As CycleDataTableAdapter)
        For Each field As DictionaryEntry In table.CreateFields()
            If TypeOf field.Value Is FieldData AndAlso CType(field.Value, FieldData).IsVariable Then table.SetFieldAsUserDefined(CStr(field.Key))
        Next
    End Sub

    ''' <summary>
    ''' The new method's first cycle type gets a Sample command with the given predefined columns, and its
    ''' first assay step becomes a sample step of that cycle type; the step's table, its variables entered at run setup.
    ''' </summary>
    Private Function NewSampleStepTable(ByVal ParamArray columns() As String) As CycleDataTableAdapter
        Dim manager As MethodManager = MethodManager.Instance
        Dim cycle As CycleAdapter = manager.FetchCycleAdapter(CStr(manager.FetchAllCycles().Item(0).Key))
        Dim sample As Object = cycle.GetCommand(cycle.InsertCommand(MethodManager.GetAvailableCommands().Cast(Of AvailableCommandInformation)().First(Function(command) command.CommandName = "Sample").CommandClassName))
        For Each column As String In columns
            sample.AddPredefinedColumns(column)
        Next
        Dim sampleStep As String = CStr(manager.FetchAllBlocks().Item(0).Key)
        manager.FetchBlockAdapter(sampleStep).BlockType = "Sample"
        manager.ConnectBlockToCycle(sampleStep, cycle.CycleId, New System.Text.StringBuilder)
        Dim table As CycleDataTableAdapter = manager.FetchBlockAdapter(sampleStep).GetCycleDataTableAdapter()
        EnterVariablesAtRunSetup(table)
        Return table
    End Function

    ''' <summary>The new method's editor: a sample cycle with two samples, then Run.</summary>
    Private Function RunSampleMethod(ByVal form As Form) As Boolean
        Dim table As CycleDataTableAdapter = NewSampleStepTable()
        For row As Integer = 0 To 1
            table.AddRow()
            table.UpdateVariableValue(row, CStr(table.CreateFields().Cast(Of DictionaryEntry)().First(Function(field) table.IsUserDefined(CStr(field.Key))).Key), "Sample " & (row + 1))
        Next
        Click(form, "_runButton")
        Return True
    End Function

    ''' <summary>
    ''' The new method's editor: a sample cycle whose Sample command has the Conc and MW columns, two
    ''' cycles of the same sample at two concentrations, then Run.
    ''' </summary>
    Private Function RunConcentrationMethod(ByVal form As Form) As Boolean
        Dim table As CycleDataTableAdapter = NewSampleStepTable("concentration", "molecularWeight")
        For row As Integer = 0 To 1
            table.AddRow()
            For Each field As DictionaryEntry In table.CreateFields()
                If table.IsUserDefined(CStr(field.Key)) Then
                    table.UpdateVariableValue(row, CStr(field.Key), If(CStr(field.Key).Contains("conc"), CStr(5 - 4 * row), If(CStr(field.Key).Contains("mw"), "150", "Analyte")))
                End If
            Next
        Next
        Click(form, "_runButton")
        Return True
    End Function

    ''' <summary>The rack positions step: the second sort key of each region and the positions, then Close.</summary>
    Private Function ShowRegionSortKeys(ByVal form As Form) As Boolean
        Dim method As Solrato.S200.Control.ApplicationManagement.Mdl.MDLMethod = CType(form.GetType().GetField("_mdlMethod", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), Solrato.S200.Control.ApplicationManagement.Mdl.MDLMethod)
        For Each region As Solrato.S200.Control.ApplicationManagement.Mdl.MDLMethodPositionRegion In method.Regions
            Console.WriteLine("sort=" & region.Name & "|" & region(1).PropertyName)
        Next
        PrintRows("position", FindControl(Of Syncfusion.Windows.Forms.Grid.GridControl)(form))
        Click(form, "_closeButton")
        Return True
    End Function

    ''' <summary>
    ''' The run variables step: the samples are changed in the model, as an import changes them, and the
    ''' view is initialized again, as the import then does; the variables grid's values, then Close.
    ''' </summary>
    Private Function ChangeVariables(ByVal form As Form) As Boolean
        Dim table As CycleDataTableAdapter = MethodManager.Instance.FetchBlockAdapter(CStr(MethodManager.Instance.FetchAllBlocks().Item(0).Key)).GetCycleDataTableAdapter()
        Dim field As String = CStr(table.CreateFields().Cast(Of DictionaryEntry)().First(Function(entry) table.IsUserDefined(CStr(entry.Key))).Key)
        table.AddRow()
        For row As Integer = 0 To 2
            table.UpdateVariableValue(row, field, "Imported " & (row + 1))
        Next
        FindControl(Of Solrato.MethodRun.Designer.MethodVariablesView)(form).Initialize(Solrato.MethodRun.Designer.EnterVariablesViewPurpose.RunSetup, True)
        PrintRows("variables", CType(form.Controls.Find("_variablesGridControl", True)(0), Syncfusion.Windows.Forms.Grid.GridControl))
        Click(form, "_closeButton")
        Return True
    End Function

    ''' <summary>Prints each row of the grid as the given name, "=" and the row's cells separated by "|".</summary>
    Private Sub PrintRows(ByVal name As String, ByVal grid As Syncfusion.Windows.Forms.Grid.GridControl)
        For row As Integer = 1 To grid.RowCount
            Console.WriteLine(name & "=" & String.Join("|", From col As Integer In Enumerable.Range(1, grid.ColCount) Select grid(row, col).Text))
        Next
    End Sub

    ''' <summary>The rack positions step: its positions, Menu > Custom Position Import, its positions again, then Close.</summary>
    Private Function ImportPositions(ByVal form As Form) As Boolean
        Dim grid As Syncfusion.Windows.Forms.Grid.GridControl = FindControl(Of Syncfusion.Windows.Forms.Grid.GridControl)(form)
        For Each stage As String In {"before", "after"}
            For row As Integer = 1 To grid.RowCount
                Console.WriteLine(stage & "=" & grid(row, 1).Text & "|" & grid(row, 3).Text)
            Next
            If stage = "before" Then CType(form.GetType().GetProperty("_automaticPositionImportMenuItem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), MenuItem).PerformClick()
        Next
        Click(form, "_closeButton")
        Return True
    End Function

    ''' <summary>The new method's editor: three cycle types, each in an assay step of its own, then Save and Close.</summary>
    Private Function BuildMethod(ByVal form As Form) As Boolean
        Dim manager As MethodManager = MethodManager.Instance
        Dim classes As New Dictionary(Of String, String)
        For Each command As AvailableCommandInformation In MethodManager.GetAvailableCommands()
            classes(command.CommandName) = command.CommandClassName
        Next
        ' The wizard made one assay step and one cycle type for the new method.
        Dim sampleCycle As CycleAdapter = manager.FetchCycleAdapter(CStr(manager.FetchAllCycles().Item(0).Key))
        sampleCycle.Name = "Binding"
        sampleCycle.InsertCommand(classes.Values.First(Function(name) name.Contains("Capture")))
        sampleCycle.InsertCommand(classes("Sample"))
        sampleCycle.InsertCommand(classes.Values.First(Function(name) name.Contains("Enhancement")))
        Dim message As New System.Text.StringBuilder
        Dim sampleStep As String = CStr(manager.FetchAllBlocks().Item(0).Key)
        manager.FetchBlockAdapter(sampleStep).BlockType = "Sample"
        manager.ConnectBlockToCycle(sampleStep, sampleCycle.CycleId, message)
        EnterVariablesAtRunSetup(manager.FetchBlockAdapter(sampleStep).GetCycleDataTableAdapter())

        Dim regenerationCycle As CycleAdapter = manager.FetchCycleAdapter(manager.InsertCycle())
        regenerationCycle.Name = "Regenerate"
        regenerationCycle.InsertCommand(classes("Regeneration"))
        Dim regenerationStep As String = manager.InsertBlock()
        manager.FetchBlockAdapter(regenerationStep).BlockType = "Startup"
        manager.ConnectBlockToCycle(regenerationStep, regenerationCycle.CycleId, message)
        ' A solvent correction cycle in a step of its own.
        Dim solventCycle As CycleAdapter = manager.FetchCycleAdapter(manager.InsertCycle())
        solventCycle.Name = "Solvent"
        solventCycle.InsertCommand(classes.Values.First(Function(name) name.Contains("SolventCorrection")))
        Dim solventStep As String = manager.InsertBlock()
        manager.FetchBlockAdapter(solventStep).BlockType = "Solvent correction"
        manager.ConnectBlockToCycle(solventStep, solventCycle.CycleId, message)
        Console.WriteLine("connected=" & message.ToString())
        ' No sample entered yet: the method verifies as a template (the samples come at run setup), not as a run.
        For Each mode As VerificationMode In New VerificationMode() {VerificationMode.templateMode, VerificationMode.runMode}
            Dim verification As New System.Text.StringBuilder
            Console.WriteLine(mode.ToString() & "=" & manager.VerifyMethod(verification, mode) & ":" & verification.ToString().Contains("No values are entered for the variables of the cycle type"))
        Next
        ' The sample solution is entered per cycle in the assay step's table: two cycles.
        Dim table As CycleDataTableAdapter = manager.FetchBlockAdapter(sampleStep).GetCycleDataTableAdapter()
        For row As Integer = 0 To 1
            table.AddRow()
            For Each field As DictionaryEntry In table.CreateFields()
                If table.IsUserDefined(CStr(field.Key)) Then table.UpdateVariableValue(row, CStr(field.Key), "Sample " & (row + 1))
            Next
        Next

        ' The views show what was built.
        For Each view As String In New String() {"_overviewButton", "_methodSettingsButton", "_defineCyclesButton", "_defineBlocksButton", "_verificationButton"}
            Click(form, view)
        Next
        Click(form, "_saveButton")
        Click(form, "_closeButton")
        Return True
    End Function

    ''' <summary>The opened method's editor: what it holds, then Run.</summary>
    Private Function RunOpenedMethod(ByVal form As Form) As Boolean
        Dim manager As MethodManager = MethodManager.Instance
        For Each cycle As DictionaryEntry In manager.FetchAllCycles()
            For Each command As CommandInformation In manager.FetchCycleAdapter(CStr(cycle.Key)).GetListOfCommandInformation()
                Console.WriteLine("cycle=" & CStr(cycle.Value) & ":" & command.CommandName)
            Next
        Next
        Console.WriteLine("steps=" & manager.FetchAllBlocks().Count)
        Click(form, "_runButton")
        Return True
    End Function

    ''' <summary>Run setup: the flow path of all four flow cells, then Next.</summary>
    Private Function ChooseFlowPath(ByVal form As Form) As Boolean
        Dim flowPath As ComboBox = CType(form.Controls.Find("_flowPathComboBox", True)(0), ComboBox)
        For Each item As DictionaryEntry In flowPath.Items
            If CStr(item.Value) = "1,2,3,4" Then flowPath.SelectedItem = item
        Next
        Console.WriteLine("flowPath=" & flowPath.Text)
        Return PressNext(form)
    End Function

    Private Function PressNext(ByVal form As Form) As Boolean
        Click(form, "_nextButton")
        Return True
    End Function

    ''' <summary>The cycle run list of the generated method and the MDL text the run sends; then Next.</summary>
    Private Function ShowRunList(ByVal form As Form) As Boolean
        Dim grid As Syncfusion.Windows.Forms.Grid.GridControl = FindControl(Of Syncfusion.Windows.Forms.Grid.GridControl)(form)
        For row As Integer = 1 To grid.RowCount
            Dim cells As New List(Of String)
            For col As Integer = 1 To grid.ColCount
                cells.Add(grid(row, col).Text)
            Next
            Console.WriteLine("runList=" & String.Join("|", cells))
        Next
        Dim mdl As String = MethodRunEngine.Instance.RunMethod().ToString()
        Console.WriteLine("mdl=" & mdl.Replace(vbCr, "").Replace(vbLf, "\n"))
        Click(form, "_nextButton")
        Return True
    End Function

    ''' <summary>The last prepare-run step: its estimates, then the run starts.</summary>
    Private Function StartRun(ByVal form As Form) As Boolean
        ' The run's estimates, as the step shows them.
        Console.WriteLine("estimate=" & form.Controls.Find("_estimatedRuntimeLabel", True)(0).Text & "|" & form.Controls.Find("_bufferANameLabel", True)(0).Text.Replace(vbCr, "").Replace(vbLf, " "))
        Click(form, "_nextButton")
        Return True
    End Function

    ''' <summary>
    ''' The method run wizard: the given step in the new method's editor, run setup, the run variables, the
    ''' cycle run list and the prepare-run step, then the given step in the rack positions step and any further steps.
    ''' </summary>
    Private Sub RunWizardToPositions(ByVal method As UserStep, ByVal positions As UserStep, ByVal ParamArray furtherSteps() As KeyValuePair(Of String, UserStep))
        RunWizard(New WizardService(ApplicationManager.Wizards.GetWizard("methodRunWizard")), New KeyValuePair(Of String, UserStep)() { _
                  New KeyValuePair(Of String, UserStep)("MainForm", method), _
                  New KeyValuePair(Of String, UserStep)("RunSetUp", AddressOf ChooseFlowPath), _
                  New KeyValuePair(Of String, UserStep)("EnterRunVariablesForm", AddressOf PressNext), _
                  New KeyValuePair(Of String, UserStep)("CycleRunList", AddressOf PressNext), _
                  New KeyValuePair(Of String, UserStep)("SystemPreparationWizardStep", AddressOf PressNext), _
                  New KeyValuePair(Of String, UserStep)("RackPositionsWizardStep", positions)}.Concat(furtherSteps).ToArray())
    End Sub

    ''' <summary>
    ''' Starts the wizard; a timer plays the steps in the dialogs it opens, in order. Any other
    ''' dialog is reported and closed, so that nothing waits for a user.
    ''' </summary>
    Private Sub RunWizard(ByVal service As WizardService, ByVal ParamArray steps() As KeyValuePair(Of String, UserStep))
        _steps = New Queue(Of KeyValuePair(Of String, UserStep))(steps)
        Dim seen As New HashSet(Of Form)
        Using timer As New Timer
            timer.Interval = 300
            AddHandler timer.Tick, Sub()
                                       If Application.OpenForms.Count = 0 Then Return
                                       Dim form As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                       If Not form.Visible OrElse Not seen.Add(form) Then Return
                                       Try
                                           If _steps.Count > 0 AndAlso form.GetType().Name = _steps.Peek().Key Then
                                               Console.WriteLine("dialog=" & form.GetType().Name)
                                               ' Played from the message loop, not from the timer, which
                                               ' does not tick again while its handler runs.
                                               Dim userStep As UserStep = _steps.Dequeue().Value
                                               form.BeginInvoke(New MethodInvoker(Sub() Play(userStep, form)))
                                           Else
                                               Console.WriteLine("unexpected=" & form.GetType().Name & ":" & form.Text & ":" & String.Join("|", From c As Control In AllControls(form) Where TypeOf c Is Label OrElse TypeOf c Is TextBox Select c.Text))
                                               form.DialogResult = DialogResult.Cancel
                                           End If
                                       Catch ex As Exception
                                           Console.WriteLine("exception=" & ex.ToString())
                                       End Try
                                   End Sub
            timer.Start()
            service.Wizard.StartWizard(WizardMode.Edit, service.WizardDefinition, service)
        End Using
        Console.WriteLine("stepsLeft=" & _steps.Count)
    End Sub

    Private Sub Play(ByVal userStep As UserStep, ByVal form As Form)
        Try
            userStep.Invoke(form)
        Catch ex As Exception
            Console.WriteLine("exception=" & ex.ToString())
        End Try
    End Sub

    Private Sub Click(ByVal form As Form, ByVal buttonName As String)
        CType(form.Controls.Find(buttonName, True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Dim result As New List(Of Control)
        For Each child As Control In parent.Controls
            result.Add(child)
            result.AddRange(AllControls(child))
        Next
        Return result
    End Function

    Private Function FindControl(Of T As Control)(ByVal parent As Control) As T
        Return AllControls(parent).OfType(Of T)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' The control software's services for the jobs: valid method locations, reported exceptions
    ''' (those only logged, e.g. the definitions of wizards whose plug-ins are not built, as "logged=").
    ''' </summary>
    Private Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean
        Select Case callMessage.MethodName
            Case "IsMethodLocationValid", "IsWizardTemplateLocationValid", "SetupRackBaseForRun" : result = True
            Case "DebugStartOrViewMethodWizardStep" : result = WizardReturnValue.[Next]
            Case "GetResultFile" : result = _data
            Case "PrepareNewRunDataManager"
                _data = NewResultFile(Path.Combine(_folder, "builder.blr"))
                result = _data
            Case "get_ImportRackPositionsEnabled" : result = _importProgram IsNot Nothing
            Case "get_ImportRackPositionsProgram" : result = _importProgram
            Case "GetInstrumentChip" : result = Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance.InstrumentState.Chip
            Case "MessageBox", "CustomMessageBox" : result = ControlSoftwareProxy.AnswerMessage(callMessage, "Do not save")
            Case "StartMDLMethod"
                Dim instrument As Solrato.S200.Control.InstrumentManagement.InstrumentManager = Solrato.S200.Control.InstrumentManagement.InstrumentManager.Instance
                ' As the main program: the method server's line requests (the cycles) and the run end go to the wizard.
                Dim wizard As IWizard = CType(callMessage.Args(3), Solrato.S200.Control.ApplicationManagement.RunSettings).OwnedByWizard
                AddHandler instrument.AppenLines, Sub(sender As Object, ByRef e As Solrato.S200.Control.InstrumentManagement.AppendLinesEventArgs) wizard.OnAppendLines(e.Lines)
                AddHandler instrument.RunReady, Sub(sender, e)
                                                    wizard.OnRunReady(e.Aborted)
                                                    _runReady = If(e.Aborted, "aborted", "completed")
                                                End Sub
                instrument.StartMethod(CStr(callMessage.Args(0)), _data, 0)
                result = True
            Case "ShowExceptionMessage", "LogException" : ControlSoftwareProxy.PrintException(If(callMessage.MethodName = "LogException", "logged", "exception"), callMessage)
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
