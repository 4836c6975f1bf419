Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Threading
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' The job the facts run in a program of their own: the Immobilization wizard on the simulated
''' instrument (COM1), started as the main program starts it, sets up flow cell 2 with 'Aim for level',
''' runs and shows its results. A timer plays the user in the dialogs; any dialog not expected is
''' reported and closed. Findings are printed as "name=value" lines.
''' </summary>
Public Module Jobs

    Private _folder As String
    Private _data As DataManager
    Private _wizard As IWizard
    Private _runReady As Boolean

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        ' As the main program: an exception in a dialog's message loop is reported and the dialog goes on.
        AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("threadException=" & e.Exception.Message)
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(New Form))
        Dim manager As InstrumentManager = InstrumentManager.Instance
        manager.ConnectToInstrument(1)
        WaitUntil(Function() manager.InstrumentState.InstrumentConnectionState = ConnectionState.READY, 60)
        Console.WriteLine("connection=" & manager.InstrumentState.InstrumentConnectionState.ToString())
        _folder = Path.Combine(Path.GetTempPath(), "ImmobilizationTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_folder)
        Try
            manager.PrepareToDockChip()
            manager.DockChip(New ChipInformation(Path.Combine(manager.PathToSystem, "CM5.ChipType"), "1001", "L-1", "IFC104", "IFC104", 4, 1))
            Immobilize()
        Finally
            manager.DisconnectFromInstrument()
            Directory.Delete(_folder, True)
        End Try
        Return 0
    End Function

    Private Sub Immobilize()
        Dim definition As WizardDefinition = ApplicationManager.Wizards.GetWizard("immobilizationWizard")
        Dim service As New WizardService(definition)
        _wizard = service.Wizard
        Using timer As New System.Windows.Forms.Timer With {.Interval = 300}
            Dim seen As New HashSet(Of Form)
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If form.Visible AndAlso seen.Add(form) Then form.BeginInvoke(New MethodInvoker(Sub() Play(form)))
                                       Next
                                   End Sub
            timer.Start()
            _wizard.StartWizard(WizardMode.Edit, definition, service)
            Console.WriteLine("started=" & (_data IsNot Nothing))
            If _data IsNot Nothing Then WaitUntil(Function() _runReady, 150)
        End Using
        Console.WriteLine("runReady=" & _runReady)
        If _data Is Nothing Then Return
        Dim fileName As String = _data.FileName
        _data.CloseFile()
        Dim result As New DataManager("Immobilization.Tests", "1.0")
        result.OpenResultFile(fileName)
        For Each curve As CurveItem In result.GetDataReader().GetCurves(New DataSelection("1"))
            For Each point As ReportPointItem In curve.ReportPoints
                Console.WriteLine("reportPoint=" & curve.FlowCell & ":" & point.Name)
            Next
        Next
        result.CloseFile()
    End Sub

    ''' <summary>The user in a dialog the wizard or the prepare-run steps open.</summary>
    Private Sub Play(ByVal form As Form)
        Try
            Console.WriteLine("dialog=" & form.GetType().Name)
            Select Case form.GetType().Name
                Case "ImmobilizationWizardStep"
                    ' Flow cell 2 of the single-flow-cell layout: aim for 20 RU of Protein A.
                    Dim flowCell As Control = form.Controls.Find("_flowcell2UserControl", True)(0)
                    CType(flowCell.Controls.Find("_flowcellCheckBox", True)(0), CheckBox).Checked = True
                    CType(flowCell.Controls.Find("_aimRadioButton", True)(0), RadioButton).Checked = True
                    flowCell.Controls.Find("_ligandTextBox", True)(0).Text = "Protein A"
                    flowCell.Controls.Find("_tagetLevelTextBox", True)(0).Text = "20"
                    Click(form, "_nextButton")
                Case "SystemPreparationWizardStep"
                    ' The run the setup made, before the prepare-run steps place its solutions.
                    Dim run As Type = Type.GetType("Solrato.S200.Control.Immobilization.Run, Solrato.S200.Control.Immobilization", True)
                    Dim method As Mdl.MDLMethod = CType(run.GetProperty("MDLMethod").GetValue(Nothing), Mdl.MDLMethod)
                    Console.WriteLine("mdl=" & method.GenerateMethodIgnorePositions().Replace(vbCr, "").Replace(vbLf, "\n"))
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

    Friend ReadOnly Property ResultFile() As DataManager
        Get
            Return _data
        End Get
    End Property

    ''' <summary>The new result file the prepare-run steps ask for.</summary>
    Friend Function NewResultFile() As DataManager
        _data = New DataManager("Immobilization.Tests", "1.0")
        _data.SaveResultFileAs(Path.Combine(_folder, "immobilization.blr"))
        Return _data
    End Function

    ''' <summary>Starts the method into the result file and hands the run end to the wizard.</summary>
    Friend Function StartMDLMethod(ByVal method As String, ByVal runSettings As RunSettings) As Boolean
        Console.WriteLine("method=" & method.Replace(vbCr, "").Replace(vbLf, "\n"))
        AddHandler InstrumentManager.Instance.RunReady, Sub(sender, e)
                                                            _wizard.OnRunReady(e.Aborted)
                                                            _runReady = True
                                                        End Sub
        InstrumentManager.Instance.StartMethod(method, _data, 0)
        Return True
    End Function

#End Region

    ''' <summary>Pumps messages until the condition holds or the seconds have passed.</summary>
    Private Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer)
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

End Module

''' <summary>
''' Answers the control software's services for the job: the main form, the racks, the run start and
''' its result file, the docked chip, message boxes (printed, answered OK) and reported exceptions;
''' every other member returns its type's default.
''' </summary>
Public Class ControlSoftwareProxy
    Inherits RealProxy

    Private ReadOnly _mainForm As Form

    Private Sub New(ByVal mainForm As Form)
        MyBase.New(GetType(IControlSoftware))
        _mainForm = mainForm
    End Sub

    Public Shared Function Create(ByVal mainForm As Form) As IControlSoftware
        Return CType(New ControlSoftwareProxy(mainForm).GetTransparentProxy(), IControlSoftware)
    End Function

    Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
        Dim callMessage As IMethodCallMessage = CType(message, IMethodCallMessage)
        Dim method As Reflection.MethodInfo = CType(callMessage.MethodBase, Reflection.MethodInfo)
        Dim result As Object = Nothing
        Select Case method.Name
            Case "get_MainForm" : result = _mainForm
            Case "SetupRackBaseForRun", "IsMethodLocationValid", "IsWizardTemplateLocationValid" : result = True
            Case "DebugStartOrViewMethodWizardStep" : result = WizardReturnValue.[Next]
            Case "GetResultFile" : result = Jobs.ResultFile
            Case "PrepareNewRunDataManager" : result = Jobs.NewResultFile()
            Case "GetInstrumentChip" : result = InstrumentManager.Instance.InstrumentState.Chip
            Case "StartMDLMethod" : result = Jobs.StartMDLMethod(CStr(callMessage.Args(0)), CType(callMessage.Args(3), RunSettings))
            Case "MessageBox", "CustomMessageBox"
                ' OK, or "Do not save" when the wizard asks to save its template.
                Dim texts() As String = callMessage.Args.OfType(Of String)().ToArray()
                Console.WriteLine("message=" & String.Join("|", texts))
                Dim buttons As List(Of String) = String.Join("|", texts).Split("|"c).Skip(1).ToList()
                result = If(method.ReturnType Is GetType(DialogResult), CObj(DialogResult.OK), CObj(System.Math.Max(0, buttons.IndexOf("Do not save"))))
            Case "ShowExceptionMessage", "LogException"
                Console.WriteLine("exception=" & CType(callMessage.Args(callMessage.ArgCount - 1), Exception).ToString())
            Case Else
                If method.ReturnType.IsValueType AndAlso method.ReturnType IsNot GetType(Void) Then result = Activator.CreateInstance(method.ReturnType)
        End Select
        Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
    End Function

End Class
