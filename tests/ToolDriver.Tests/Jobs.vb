Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' Runs one tool of the start panel as the main program does: the registry loads its definition,
''' StartTool loads the plug-in it names, the method runs on the simulated instrument on COM1 and
''' the run's end goes back to the wizard. A timer answers the dialogs: it prints what each shows
''' ("name=value" lines) and presses Next, or Close where Next is off (a result dialog: Close, or
''' Next with its parameters accepted where it offers them).
''' </summary>
Public Module Jobs

    Private _answered As Form
    Private _resultFile As DataManager
    Private _runSettings As RunSettings
    Private _wizardService As WizardService

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim mainForm As New Form
        mainForm.Show()
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(mainForm, AddressOf Answer))
        Dim manager As InstrumentManager = ConnectInstrument()
        ' The maintenance tools run with the maintenance chip docked.
        manager.PrepareToDockChip()
        manager.DockChip(New ChipInformation(Path.Combine(manager.PathToSystem, "Maintenance.ChipType"), "1", "M-1", "IFC104", "IFC104", 4, 1))

        Dim driver As New Timer With {.Interval = 200}
        AddHandler driver.Tick, AddressOf AnswerDialogs
        driver.Start()
        ' A tool of the start panel or the Tools menu by its id, or a definition file.
        Dim definition As WizardDefinition = If(File.Exists(args(0)), New WizardDefinition(args(0)), ApplicationManager.AllTools.GetWizard(args(0)))
        Dim service As WizardService = definition.StartTool()
        Console.WriteLine("plugin=" & service.Wizard.GetType().FullName)
        WaitUntil(Function() service.WizardState = WizardService.WizardStates.Closed, 120)
        Console.WriteLine("closed=" & service.WizardCloseReason.ToString())
        If service.IsResultsAvailable() Then
            ' The results are shown again from the saved result file, as its sensorgram window does.
            _resultFile = ReopenResultFile(_resultFile)
            Dim results As New WizardService(_resultFile)
            results.Wizard.ShowWizardResults(results.WizardDefinition, results)
        End If
        driver.Stop()
        manager.DisconnectFromInstrument()
        DeleteResultFile()
        Return 0
    End Function

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        If _answered IsNot Nothing AndAlso Not _answered.Visible Then _answered = Nothing
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not form.Visible OrElse form Is _answered Then Continue For
            Select Case form.Name
                Case "TimerDlg"
                    Console.WriteLine("running=" & form.Text & ":" & Find(form, "TextLbl").Text & ":" & Find(form, "TimeLbl").Text)
                    _answered = form
                Case "TextDlg"
                    Dim nextButton As Control = Find(form, "NextBtn")
                    Console.WriteLine("dialog=" & form.Text & ":" & Find(form, "TextLbl").Text.Replace(vbLf, " ") & ":" & If(nextButton.Enabled, nextButton.Text, "-"))
                    _answered = form
                    CType(Find(form, If(nextButton.Enabled, "NextBtn", "CloseBtn")), Button).PerformClick()
                Case "OptionDlg"
                    ' The user picks the last option.
                    Dim list As ListBox = CType(Find(form, "OptLst"), ListBox)
                    list.SelectedIndex = list.Items.Count - 1
                    Console.WriteLine("options=" & String.Join(",", list.Items.Cast(Of String)) & ":" & CStr(list.SelectedItem))
                    _answered = form
                    CType(Find(form, "NextBtn"), Button).PerformClick()
                Case "ComboDlg"
                    Dim list As CheckedListBox = CType(Find(form, "CBLst"), CheckedListBox)
                    Console.WriteLine("checklist=" & String.Join(",", Enumerable.Range(0, list.Items.Count).Select(Function(i) CStr(list.Items(i)) & If(list.GetItemChecked(i), "+", "-"))))
                    _answered = form
                    CType(Find(form, "NextBtn"), Button).PerformClick()
                Case "ResultDlg"
                    Console.WriteLine("result=" & form.Text & ":" & CType(Find(form, "_resultsRichTextBox"), RichTextBox).Text.Replace(vbLf, " "))
                    _answered = form
                    ' Results offered for download are accepted and the user goes on; others are closed.
                    Dim accept As CheckBox = CType(Find(form, "AcceptChk"), CheckBox)
                    If accept.Visible AndAlso accept.Enabled Then
                        Console.WriteLine("accept=" & accept.Text)
                        accept.Checked = True
                        CType(Find(form, "NextBtn"), Button).PerformClick()
                    Else
                        CType(Find(form, "CloseBtn"), Button).PerformClick()
                    End If
            End Select
        Next
    End Sub

    Private Function Find(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' The control software's services as the main program gives them to a tool: the start of the
    ''' method on the instrument into a new result file, the run's end passed to the wizard; messages
    ''' and exceptions are printed.
    ''' </summary>
    Private Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean
        Dim args() As Object = callMessage.Args
        Select Case callMessage.MethodName
            Case "IsMethodLocationValid", "IsWizardTemplateLocationValid" : result = True
            Case "DebugStartOrViewMethodWizardStep" : result = WizardReturnValue.Next
            Case "GetResultFile" : result = _resultFile
            Case "StartMDLMethod" : result = StartMDLMethod(CStr(args(0)), CType(args(3), RunSettings), CType(args(4), WizardService), CBool(args(5)))
            Case "MessageBox" : result = ControlSoftwareProxy.AnswerMessage(callMessage)
            Case "ShowExceptionMessage" : ControlSoftwareProxy.PrintException("exception", callMessage)
            Case Else : Return False
        End Select
        Return True
    End Function

    Private Function StartMDLMethod(ByVal text As String, ByVal runSettings As RunSettings, ByVal wizardService As WizardService, ByVal allowStartWithoutChip As Boolean) As Boolean
        Console.WriteLine("mdl=" & text.Replace(vbCr, "").Replace(vbLf, "|"))
        ' A further run of the tool (a download step) goes on in the result file of the run before.
        If Not runSettings.AppendRunToExistingResultFile OrElse _resultFile Is Nothing Then
            _resultFile = NewResultFile(Path.Combine(Path.GetTempPath(), "ToolDriverTests_" & Guid.NewGuid().ToString("N") & ".blr"))
        End If
        _runSettings = runSettings
        _wizardService = wizardService
        AddHandler InstrumentManager.Instance.RunReady, AddressOf RunReady
        InstrumentManager.Instance.StartMethod(text, _resultFile, 0, allowStartWithoutChip)
        wizardService.WizardState = WizardService.WizardStates.RunningMethod
        Return True
    End Function

    Private Sub RunReady(ByVal sender As Object, ByVal e As RunReadyEventArgs)
        RemoveHandler InstrumentManager.Instance.RunReady, AddressOf RunReady
        Console.WriteLine("runReady=" & If(e.Aborted, "aborted", "completed"))
        _resultFile.SaveResultFile()
        _wizardService.WizardState = WizardService.WizardStates.InOnRunReady
        _runSettings.OwnedByWizard.OnRunReady(e.Aborted)
        If _wizardService.WizardState = WizardService.WizardStates.InOnRunReady Then
            _wizardService.WizardCloseReason = If(e.Aborted, WizardCloseReason.TerminatedWithError, WizardCloseReason.Completed)
            _wizardService.WizardState = WizardService.WizardStates.Closed
        End If
    End Sub

    Private Sub DeleteResultFile()
        If _resultFile Is Nothing Then Return
        Dim fileName As String = _resultFile.FileName
        _resultFile.CloseFile()
        File.Delete(fileName)
    End Sub

End Module
