Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' The job the facts run in a program of their own: the Immobilization wizard on the simulated
''' instrument (COM1), started as the main program starts it, sets up flow cells 1-3 with 'Aim for level',
''' runs and shows its results. A timer plays the user in the dialogs; any dialog not expected is
''' reported and closed. Findings are printed as "name=value" lines.
''' </summary>
Public Module Jobs

    Private _folder As String
    Private _data As DataManager
    Private _wizard As IWizard
    Private _runReady As Boolean
    ''' <summary>Set by the argument "reopen": see Reopen.</summary>
    Private _reopen As Boolean
    ''' <summary>Set by the argument "back": the first Prepare Run step goes Back, so the session opens a second one.</summary>
    Private _back As Boolean

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        ' As the main program: an exception in a dialog's message loop is reported and the dialog goes on.
        _back = args.Contains("back")
        _reopen = args.Contains("reopen")
        AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("threadException=" & e.Exception.Message)
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(New Form, AddressOf Answer))
        Dim manager As InstrumentManager = ConnectInstrument()
        _folder = Path.Combine(Path.GetTempPath(), "ImmobilizationTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_folder)
        Try
            manager.PrepareToDockChip()
            manager.DockChip(New ChipInformation(Path.Combine(manager.PathToSystem, "CM5.ChipType"), "1001", "L-1", "IFC104", "IFC104", 4, 1))
            Dim definition As WizardDefinition = ApplicationManager.Wizards.GetWizard("immobilizationWizard")
            If _reopen Then Reopen(definition) Else Immobilize(New WizardService(definition))
        Finally
            manager.DisconnectFromInstrument()
            Directory.Delete(_folder, True)
        End Try
        Return 0
    End Function

    Private Sub Immobilize(ByVal service As WizardService)
        _wizard = service.Wizard
        Using timer As New System.Windows.Forms.Timer With {.Interval = 300}
            Dim seen As New HashSet(Of Form)
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If form.Visible AndAlso seen.Add(form) Then form.BeginInvoke(New MethodInvoker(Sub() Play(form)))
                                       Next
                                   End Sub
            timer.Start()
            _wizard.StartWizard(WizardMode.Edit, service.WizardDefinition, service)
            Console.WriteLine("started=" & (_data IsNot Nothing))
            If _data IsNot Nothing Then WaitUntil(Function() _runReady, 150)
        End Using
        Console.WriteLine("runReady=" & _runReady)
        If _data Is Nothing Then Return
        Dim result As DataManager = ReopenResultFile(_data)
        PrintReportPoints(result.GetDataReader())
        ' The run's length: each cycle ends shortly after its last report point.
        Dim runLength As Double = 0
        For cycle As Integer = 1 To result.GetDataReader().Cycles.Count
            runLength += result.GetDataReader().GetCurves(New DataSelection(CStr(cycle))).Cast(Of CurveItem)().SelectMany(Function(curve) curve.ReportPoints.Cast(Of ReportPointItem)()).Max(Function(point) point.Time)
        Next
        Console.WriteLine("runLength=" & runLength.ToString(Globalization.CultureInfo.InvariantCulture))
        result.CloseFile()
    End Sub

    ''' <summary>
    ''' A new wizard closed at Prepare Run, its template saved there (Save), then opened again and closed at
    ''' Prepare Run: the step's window width and the place and width of controls inside it each time ("prepareRun=").
    ''' </summary>
    Private Sub Reopen(ByVal definition As WizardDefinition)
        Dim service As New WizardService(definition)
        Dim template As String = Path.Combine(_folder, "Immob." & definition.TemplateExtension)
        ' The file name the Save As dialog would give, so that Save writes in place.
        service.PropertyBags.Save(template)
        Immobilize(service)
        Immobilize(New WizardService(definition, template))
    End Sub

    ''' <summary>The user in a dialog the wizard or the prepare-run steps open.</summary>
    Private Sub Play(ByVal form As Form)
        Try
            Console.WriteLine("dialog=" & form.GetType().Name)
            Select Case form.GetType().Name
                Case "ImmobilizationWizardStep"
                    ' Flow cells 1-3 of the single-flow-cell layout aim for 500, 1500 and 50000 RU of Protein A.
                    For Each target As KeyValuePair(Of Integer, String) In New Dictionary(Of Integer, String) From {{1, "500"}, {2, "1500"}, {3, "50000"}}
                        Dim flowCell As Control = form.Controls.Find("_flowcell" & target.Key & "UserControl", True)(0)
                        CType(flowCell.Controls.Find("_flowcellCheckBox", True)(0), CheckBox).Checked = True
                        CType(flowCell.Controls.Find("_aimRadioButton", True)(0), RadioButton).Checked = True
                        flowCell.Controls.Find("_ligandTextBox", True)(0).Text = "Protein A"
                        flowCell.Controls.Find("_tagetLevelTextBox", True)(0).Text = target.Value
                    Next
                    Click(form, "_nextButton")
                Case "SystemPreparationWizardStep"
                    ' The run the setup made, before the prepare-run steps place its solutions.
                    Dim run As Type = Type.GetType("Solrato.S200.Control.Immobilization.Run, Solrato.S200.Control.Immobilization", True)
                    Dim method As Mdl.MDLMethod = CType(run.GetProperty("MDLMethod").GetValue(Nothing), Mdl.MDLMethod)
                    Console.WriteLine("mdl=" & method.GenerateMethodIgnorePositions().Replace(vbCr, "").Replace(vbLf, "\n"))
                    Click(form, "_nextButton")
                Case "PrepareRunWizardStep"
                    If _reopen Then
                        ' The window's width, the estimate value's place beside its caption and the protocol box's width.
                        Console.WriteLine("prepareRun=" & form.Width & " " & form.Controls.Find("_estimatedRuntimeLabel", True)(0).Left & " " & form.Controls.Find("_protocolRichTextBox", True)(0).Width)
                        Click(form, "_closeButton")
                        Exit Select
                    End If
                    If _back Then
                        _back = False
                        Click(form, "_backButton")
                        Exit Select
                    End If
                    ' The run's estimates, as the step shows them.
                    Console.WriteLine("estimate=" & form.Controls.Find("_estimatedRuntimeLabel", True)(0).Text & "|" & form.Controls.Find("_bufferANameLabel", True)(0).Text.Replace(vbCr, "").Replace(vbLf, " "))
                    Click(form, "_nextButton")
                Case "ResultsDialogBox"
                    For Each line As String In form.Controls.Find("_resultsRichTextBox", True)(0).Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                        Console.WriteLine("result=" & line.Trim())
                    Next
                    Click(form, "_closeButton")
                Case Else
                    If form.Controls.Find("_nextButton", True).Length > 0 Then
                        Click(form, "_nextButton")
                    ElseIf form.Controls.Find("_startButton", True).Length > 0 Then
                        Click(form, "_startButton")
                    Else
                        Console.WriteLine("unexpected=" & form.GetType().Name & ":" & form.Text)
                        form.DialogResult = DialogResult.Cancel
                    End If
            End Select
        Catch ex As Exception
            Console.WriteLine("exception=" & ex.ToString())
        End Try
    End Sub

    Private Sub Click(ByVal form As Form, ByVal buttonName As String)
        CType(form.Controls.Find(buttonName, True)(0), Button).PerformClick()
    End Sub

#Region " What the main program does for a run "

    ''' <summary>
    ''' The control software's services for the job: the racks, the result file the prepare-run steps ask
    ''' for, the run start, the docked chip, message boxes (printed; OK, or "Do not save" for the template)
    ''' and reported exceptions.
    ''' </summary>
    Private Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean
        Select Case callMessage.MethodName
            Case "SetupRackBaseForRun", "IsMethodLocationValid", "IsWizardTemplateLocationValid" : result = True
            Case "DebugStartOrViewMethodWizardStep" : result = WizardReturnValue.[Next]
            Case "GetResultFile" : result = _data
            Case "PrepareNewRunDataManager"
                _data = NewResultFile(Path.Combine(_folder, "immobilization.blr"))
                result = _data
            Case "GetInstrumentChip" : result = InstrumentManager.Instance.InstrumentState.Chip
            Case "StartMDLMethod" : result = StartMDLMethod(CStr(callMessage.Args(0)), CType(callMessage.Args(3), RunSettings))
            Case "MessageBox", "CustomMessageBox" : result = ControlSoftwareProxy.AnswerMessage(callMessage, If(_reopen, "Save", "Do not save"))
            Case "ShowExceptionMessage", "LogException" : ControlSoftwareProxy.PrintException("exception", callMessage)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>Starts the method into the result file and hands the run end to the wizard.</summary>
    Private Function StartMDLMethod(ByVal method As String, ByVal runSettings As RunSettings) As Boolean
        Console.WriteLine("method=" & method.Replace(vbCr, "").Replace(vbLf, "\n"))
        AddHandler InstrumentManager.Instance.RunReady, Sub(sender, e)
                                                            _wizard.OnRunReady(e.Aborted)
                                                            _runReady = True
                                                        End Sub
        InstrumentManager.Instance.StartMethod(method, _data, 0)
        Return True
    End Function

#End Region

End Module
