Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ManualRun

''' <summary>
''' The job the facts run in a program of their own: a manual run on the simulated instrument (COM1),
''' started as the main program starts it (definition from the system folder, WizardService,
''' IWizard.StartWizard), with the user played in the start step and in the control panel. It prints
''' its findings as "name=value" lines.
''' </summary>
Public Module Jobs

    Private _folder As String
    Private _data As DataManager
    Private _wizard As IWizard
    Private _runReady As Boolean

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(New Form, AddressOf Answer))
        Dim manager As InstrumentManager = ConnectInstrument()
        _folder = Path.Combine(Path.GetTempPath(), "ManualRunTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_folder)
        Try
            Dim chipType As String = Path.Combine(_folder, "cm5.ini")
            File.WriteAllText(chipType, "[Config]" & vbCrLf & "DisplayName=CM5" & vbCrLf)
            manager.PrepareToDockChip()
            manager.DockChip(New ChipInformation(chipType, "1001", "L-1", "IFC104", "IFC104", 4, 1))
            ManualRun()
        Finally
            manager.DisconnectFromInstrument()
            Directory.Delete(_folder, True)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Start, an injection, a new cycle, a pause with a queued flow change, End Run; then the result
    ''' file is read back.
    ''' </summary>
    Private Sub ManualRun()
        Dim definition As WizardDefinition = ApplicationManager.Wizards.GetWizard("manualRunWizard")
        Dim service As New WizardService(definition)
        _wizard = service.Wizard
        Using timer As New System.Windows.Forms.Timer With {.Interval = 300}
            Dim played As Boolean = False
            AddHandler timer.Tick, Sub()
                                       Dim form As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "StartRunWizardStep")
                                       If form Is Nothing OrElse played Then Return
                                       played = True
                                       form.BeginInvoke(New MethodInvoker(Sub() PlayStartStep(form)))
                                   End Sub
            timer.Start()
            _wizard.StartWizard(WizardMode.Run, definition, service)
        End Using

        Dim control As ManualRunControl = ManualRunControl.Instance
        Dim message As String = Nothing
        For Each refused As String In New String() {"Wait 5", "Inject R99 30", "Inject R21 1", "Flow 0", "Jump 3"}
            If Not control.AddCommandText(refused, message) Then Console.WriteLine("refused=" & refused & ":" & message)
        Next

        ' The user injects once the first cycle's sensorgram is running; the instrument reports a
        ' start (at 11 s) while the injection's report points still wait for its start.
        Pump(2)
        RunCommand(control, "Inject R21 30", Sub() _data.GetDataModifier().AddEvent(_data.GetDataReader().Cycles(0), Solrato.S200.SharedModules.BiaEvent.EV_START, 11, ""))
        Pump(3)
        RunCommand(control, "New Cycle 30 1,2")
        control.Pause()
        control.AddCommandText("Flow 20", message)
        Pump(3)
        Console.WriteLine("paused=" & String.Join(",", control.Commands.Cast(Of CommandBase)().Skip(3).Select(Function(c) c.CommandText & ":" & c.State.ToString())))
        control.Continue()
        WaitUntil(Function() Last(control).State <> CommandStates.Queued AndAlso Last(control).State <> CommandStates.Running, 30)
        Console.WriteLine("command=" & Last(control).CommandText & ":" & Last(control).State.ToString())
        ' An indented line, as pasted from a script.
        RunCommand(control, "  Wait 10")

        control.EndRun()
        WaitUntil(Function() _runReady, 60)
        Console.WriteLine("runReady=" & _runReady)
        Console.WriteLine("panelClosed=" & control.IsDisposed)

        Dim result As DataManager = ReopenResultFile(_data)
        Dim reader As DataReader = result.GetDataReader()
        Console.WriteLine("cycles=" & reader.Cycles.Count)
        PrintReportPoints(reader)
        Dim injectStart As Double = reader.Cycles(0).CycleEvents.Cast(Of CycleEventItem)().First(Function(ev) ev.EventId = Solrato.S200.SharedModules.BiaEvent.EV_INJECT_START).Time
        Dim baseline As ReportPointItem = CType(reader.GetCurves(New DataSelection("1"))(0), CurveItem).ReportPoints.Cast(Of ReportPointItem)().First(Function(point) point.Name = "Baseline_1")
        Console.WriteLine("baselineBeforeInject=" & (injectStart - baseline.Time).ToString(Globalization.CultureInfo.InvariantCulture))
        result.CloseFile()
    End Sub

    ''' <summary>The start step: the reagent rack, detection in all flow cells without reference, Start.</summary>
    Private Sub PlayStartStep(ByVal form As Form)
        Try
            Dim racks As ComboBox = CType(form.Controls.Find("_reagentRackComboBox", True)(0), ComboBox)
            racks.SelectedIndex = racks.Items.Count - 1
            CType(form.Controls.Find("_fc1234ReferenceComboBox", True)(0), ComboBox).SelectedIndex = 0
            CType(form.Controls.Find("_nextButton", True)(0), Button).PerformClick()
            Console.WriteLine("started=" & form.DialogResult.ToString())
        Catch ex As Exception
            Console.WriteLine("exception=" & ex.ToString())
        End Try
    End Sub

    Private Function Last(ByVal control As ManualRunControl) As CommandBase
        Return CType(control.Commands(control.Commands.Count - 1), CommandBase)
    End Function

    ''' <summary>Adds a command line and waits until the command is done or failed.</summary>
    ''' <param name="whileRunning">What happens once the command runs, or Nothing.</param>
    Private Sub RunCommand(ByVal control As ManualRunControl, ByVal text As String, Optional ByVal whileRunning As Action = Nothing)
        Dim message As String = Nothing
        If Not control.AddCommandText(text, message) Then
            Console.WriteLine("exception=" & message)
            Return
        End If
        Dim command As CommandBase = Last(control)
        If whileRunning IsNot Nothing Then
            WaitUntil(Function() command.State = CommandStates.Running, 10)
            whileRunning()
        End If
        WaitUntil(Function() command.State = CommandStates.Ready OrElse command.State = CommandStates.Bomb, 60)
        Console.WriteLine("command=" & command.CommandText & ":" & command.State.ToString())
    End Sub

#Region " What the main program does for a run "

    ''' <summary>
    ''' The control software's services for the job: a new result file, the rack check, the run start,
    ''' the control panel, message boxes (printed, answered OK) and reported exceptions.
    ''' </summary>
    Private Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean
        Select Case callMessage.MethodName
            Case "SetupRackBaseForRun" : result = True
            Case "PrepareNewRunDataManager"
                _data = NewResultFile(Path.Combine(_folder, "manual.blr"))
                result = _data
            Case "GetResultFile" : result = _data
            Case "StartMDLMethod" : result = StartMDLMethod(CStr(callMessage.Args(0)), CType(callMessage.Args(3), RunSettings))
            Case "AddWizardControlPanel" : Console.WriteLine("panel=" & callMessage.Args(0).GetType().Name)
            Case "MessageBox", "CustomMessageBox" : result = ControlSoftwareProxy.AnswerMessage(callMessage)
            Case "ShowExceptionMessage", "LogException" : ControlSoftwareProxy.PrintException("exception", callMessage)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>Starts the method and hands the method server's line requests and the run end to the wizard.</summary>
    Private Function StartMDLMethod(ByVal method As String, ByVal runSettings As RunSettings) As Boolean
        AddHandler InstrumentManager.Instance.AppenLines, AddressOf AppendLines
        AddHandler InstrumentManager.Instance.RunReady, Sub(sender, e)
                                                            _wizard.OnRunReady(e.Aborted)
                                                            _runReady = True
                                                        End Sub
        InstrumentManager.Instance.StartMethod(method, runSettings.DataManager, 0)
        Return True
    End Function

    Private Sub AppendLines(ByVal sender As Object, ByRef e As AppendLinesEventArgs)
        _wizard.OnAppendLines(e.Lines)
    End Sub

#End Region

End Module
