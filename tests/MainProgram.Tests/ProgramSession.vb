Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

''' <summary>
''' Starts the control software through its own MyApplication, as its generated Main does, and
''' plays the user on a timer: accepts the licence agreement, docks no chip when the program first
''' asks for one, starts the Tools tab's Desorb and Prime without a chip, then docks one through the
''' tab's Insert Chip, reads the status bar once the instrument is ready, sets preferences in
''' Tools > Preferences and opens it again, tries the service login (Ctrl+Alt+S) with a wrong
''' password, and leaves through File > Exit.
''' Started with a result file that holds dips it views them and imports samples; with
''' "rundips file" it runs a method that reads the dips into that result file; with "dips" it
''' reads the dips in DipCheck. Prints one line per finding ("name=value").
''' </summary>
Public Module ProgramSession

    Private _step As String = "licence"
    ''' <summary>The tools started with no chip docked: ahead, undocked, tools, done.</summary>
    Private _noChip As String = "ahead"
    Private ReadOnly _started As Date = Date.Now
    Private _templates As String
    ''' <summary>The result file with dips that the session opens, or Nothing.</summary>
    Private _resultFile As String

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        If args(0) = "dips" Then Return ReadDips()
        If args(0) = "reconnect" Then Return Reconnect()
        If args(0) = "rundips" Then Return RunReadingDips(args(1))
        If args(0).EndsWith(".blr") Then _resultFile = args(0)
        Dim driver As New Timer With {.Interval = 500}
        AddHandler driver.Tick, AddressOf PlayUser
        driver.Start()
        Dim applicationType As Type = Type.GetType("Solrato.S200.Control.My.MyApplication, Solrato.S200.Control", True)
        Dim application As WindowsFormsApplicationBase = CType(Activator.CreateInstance(applicationType), WindowsFormsApplicationBase)
        ' The preferences the session sets are put back afterwards.
        Dim preferences As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "AppData", "State.ini")
        Dim kept As String = If(IO.File.Exists(preferences), IO.File.ReadAllText(preferences), Nothing)
        application.Run(args)
        If kept IsNot Nothing Then IO.File.WriteAllText(preferences, kept)
        Console.WriteLine("exited=" & _step)
        Return 0
    End Function

    Private Sub PlayUser(ByVal sender As Object, ByVal e As EventArgs)
        If (Date.Now - _started).TotalSeconds > 150 Then
            Console.WriteLine("timeout=" & _step)
            Environment.Exit(1)
        End If
        ' The latest form first: a message box stands above the dialog that opened it.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
            Select Case form.GetType().Name
                Case "ExceptionDialogBox"
                    Console.WriteLine("exception=" & String.Join(" ", Find(Of TextBoxBase)(form).Select(Function(box) box.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault())))
                    form.Close()
                    Return
                Case "LicenseAgreementDialog"
                    Console.WriteLine("licence=" & form.Text)
                    Find(Of CheckBox)(form).First(Function(box) box.Text.StartsWith("I accept")).CheckState = CheckState.Checked
                    Click(Find(Of Button)(form).First(Function(button) button.Text = "Accept"))
                    _step = "mainForm"
                    Return
                Case "InsertChipDialogBox"
                    If _noChip = "ahead" Then
                        _noChip = "undocked"
                        Click(Find(Of Button)(form).First(Function(button) button.Text.Replace("&", "") = "Cancel"))
                        Return
                    End If
                    Console.WriteLine("insertChip=shown")
                    ' A chip id of its own, since the proposed one repeats within the minute.
                    Find(Of TextBox)(form).First(Function(box) box.Name = "_chipIdTextBox").Text = "MainProgram.Tests " & Date.Now.Ticks
                    Click(Find(Of Button)(form).First(Function(button) button.Text.Replace("&", "") = "Dock Chip"))
                    Return
                Case "ServiceModeLoginDialogBox"
                    ' Typed once; the dialog closes after the message that refuses the password.
                    If _step <> "service" Then Return
                    Console.WriteLine("serviceLogin=" & form.Text)
                    Find(Of TextBox)(form).First(Function(box) box.Name = "_passwordTextBox").Text = "not the password"
                    Click(Find(Of Button)(form).First(Function(button) button.Name = "_okButton"))
                    _step = "serviceRefused"
                    Return
                Case "MessageDialogBox"
                    If _step = "serviceRefused" OrElse _noChip = "tools" Then
                        ' A message the user only acknowledges: the refused password or a tool that needs a chip.
                        Console.WriteLine(If(_step = "serviceRefused", "serviceMessage=", "refused=") & CStr(form.GetType().GetField("_messageText", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))
                        Click(Find(Of Button)(form).First(Function(button) button.Text = "OK"))
                        Return
                    End If
                    If _step = "folder" Then
                        ' Preferences asks about the missing templates folder: No keeps the dialog open.
                        Console.WriteLine("folderQuestion=" & String.Join(",", Find(Of Button)(form).Select(Function(button) button.Text.Replace("&", ""))))
                        Click(Find(Of Button)(form).First(Function(button) button.Text.Replace("&", "") = "No"))
                        _step = "folderAnswered"
                        Return
                    End If
                    Console.WriteLine("question=" & String.Join(",", Find(Of Button)(form).Select(Function(button) button.Text.Replace("&", ""))))
                    Click(Find(Of Button)(form).First(Function(button) button.Text.Replace("&", "") = "Yes" OrElse button.Text = "OK"))
                    If _step = "exit" Then _step = "closing"
                    Return
                Case "PreferencesDialogBox"
                    SetPreferences(form)
                    Return
            End Select
        Next
        Dim mainForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.GetType().Name = "MainForm")
        If _resultFile IsNot Nothing AndAlso mainForm IsNot Nothing Then
            ViewDipsThenImport(mainForm)
            Return
        End If
        If mainForm Is Nothing OrElse Not mainForm.Visible Then Return
        If _step = "reopen" Then
            _step = "reopened"
            ClickMenu(mainForm, "_toolsPopupToolStripMenuItem", "_preferencesToolStripMenuItem")
        ElseIf _step = "leave" Then
            ' OnClosed saves the settings: the templates folder goes back to what it was.
            Solrato.S200.Control.S200Settings.TemplateDirectory = _templates
            ' Ctrl+Alt+S, as the main window's key handler receives it.
            Console.WriteLine("serviceLevel=" & StateManagerLevel())
            _step = "service"
            mainForm.BeginInvoke(New MethodInvoker(Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mainForm, {New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.S)})))
        ElseIf _step = "serviceRefused" Then
            ' The login dialog has closed: the level after the refused password, then File > Exit.
            Console.WriteLine("serviceLevel=" & StateManagerLevel())
            _step = "exit"
            ClickMenu(mainForm, "_filePopupToolStripMenuItem", "_exitToolStripMenuItem")
        End If
        If _step <> "mainForm" Then Return
        Dim state As InstrumentState = InstrumentManager.Instance.InstrumentState
        If _noChip = "undocked" AndAlso state.InstrumentOnline AndAlso Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.Count = 0 Then
            ' What the Tools tab's buttons call with their tags.
            _noChip = "tools"
            Dim tab As Object = mainForm
            mainForm.BeginInvoke(New MethodInvoker(Sub()
                                                       tab.Tools_DesorbButton_Click("Desorb")
                                                       tab.Tools_Prime_Click("&Prime...")
                                                       ' A key that no loaded tool has starts nothing.
                                                       Console.WriteLine("unknownTool=No such tool")
                                                       tab.Tools_Shutdown_Click("No such tool")
                                                       _noChip = "done"
                                                       tab.Tools_Insert_Chip_Click()
                                                   End Sub))
        End If
        If Not state.InstrumentOnline OrElse state.ChipState <> ChipState.DOCKED Then Return
        ' The docking countdown is still open until its worker returns.
        If Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.Count > 0 Then Return
        ' Ready: report what the window shows, then leave through File > Exit.
        Console.WriteLine("mainForm=" & mainForm.Text)
        Console.WriteLine("menus=" & String.Join(",", mainForm.MainMenuStrip.Items.Cast(Of ToolStripItem)().Where(Function(item) item.Visible).Select(Function(item) item.Text.Replace("&", ""))))
        Console.WriteLine("toolbarButtons=" & Find(Of ToolStrip)(mainForm).First(Function(strip) strip.Name = "_mainToolStrip").Items.OfType(Of ToolStripButton)().Count(Function(button) button.Available))
        Console.WriteLine("startPanel=" & Find(Of UserControl)(mainForm).Any(Function(control) control.GetType().Name = "CreateMethodStartOptionsControl" AndAlso control.Visible))
        ' What a tool's InsertChip command asks with the chip already docked.
        Console.WriteLine("insertDocked=" & Solrato.S200.Control.ApplicationManagement.ControlSoftware.InsertChip(mainForm))
        For Each label As ToolStripItem In Find(Of StatusStrip)(mainForm).SelectMany(Function(strip) strip.Items.Cast(Of ToolStripItem)())
            If label.Visible AndAlso label.Text <> "" Then Console.WriteLine("status=" & label.Name & ":" & label.Text)
        Next
        _step = "preferences"
        ClickMenu(mainForm, "_toolsPopupToolStripMenuItem", "_preferencesToolStripMenuItem")
    End Sub

    ''' <summary>
    ''' Tools > Preferences: the first time, a missing templates folder, an import program and the next
    ''' auto-close time, then the templates folder as it was; the second time, prints what it shows.
    ''' </summary>
    Private Sub SetPreferences(ByVal dialog As Form)
        Dim templates As TextBox = Find(Of TextBox)(dialog).First(Function(box) box.Name = "_templatesFolderTextBox")
        Dim enableImport As CheckBox = Find(Of CheckBox)(dialog).First(Function(box) box.Name = "_enableImportCheckBox")
        Dim program As TextBox = Find(Of TextBox)(dialog).First(Function(box) box.Name = "_importProgramTextBox")
        Dim autoClose As ComboBox = Find(Of ComboBox)(dialog).First(Function(box) box.Name = "_rackCompartmentAutoCloseTimeComboBox")
        Select Case _step
            Case "preferences"
                _templates = templates.Text
                templates.Text = IO.Path.Combine(_templates, "no such folder")
                enableImport.Checked = True
                program.Text = IO.Path.Combine(Application.StartupPath, "PellaTec.exe")
                autoClose.SelectedIndex = (autoClose.SelectedIndex + 1) Mod autoClose.Items.Count
                Console.WriteLine("preferencesSet=" & enableImport.Checked & ":" & program.Text & ":" & CInt(autoClose.SelectedValue))
                _step = "folder"
            Case "folderAnswered"
                Console.WriteLine("preferencesPage=" & Find(Of TabControl)(dialog).Single().SelectedTab.Name)
                templates.Text = _templates
                _step = "reopen"
            Case "reopened"
                Console.WriteLine("preferencesShown=" & enableImport.Checked & ":" & program.Text & ":" & CInt(autoClose.SelectedValue))
                _step = "leave"
            Case Else
                Return
        End Select
        Click(Find(Of Button)(dialog).First(Function(button) button.Name = "_okButton"))
    End Sub

    Private Function StateManagerLevel() As String
        Return Solrato.S200.Control.StateManager.Instance.ServiceModeLevel.ToString()
    End Function

    Private Sub ClickMenu(ByVal mainForm As Form, ByVal popupName As String, ByVal itemName As String)
        Dim popup As ToolStripMenuItem = mainForm.MainMenuStrip.Items.Cast(Of ToolStripMenuItem)().First(Function(item) item.Name = popupName)
        popup.ShowDropDown()
        Dim menuItem As ToolStripItem = popup.DropDownItems.Cast(Of ToolStripItem)().First(Function(item) item.Name = itemName)
        mainForm.BeginInvoke(New MethodInvoker(AddressOf menuItem.PerformClick))
    End Sub

    ''' <summary>
    ''' On the result file's window: View Dips (behind the service login, at the window's own handler),
    ''' then the sample import of a run setup, with the import enabled as Preferences enables it.
    ''' </summary>
    Private Sub ViewDipsThenImport(ByVal mainForm As Form)
        Select Case _step
            Case "mainForm"
                Dim sensorgram As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.GetType().Name = "SensorgramForm")
                If sensorgram Is Nothing Then Return
                _step = "viewDips"
                sensorgram.GetType().GetMethod("_viewResultFileDipsMenuItem_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sensorgram, {Nothing, EventArgs.Empty})
            Case "viewDips"
                ' DipCheck deletes the dip file once it has read it, and shows the dips until closed.
                If Not CloseStartedProgram("DipCheck.exe", Directory.GetFiles(Path.GetTempPath(), "dip*.tmp").Length = 0) Then Return
                _step = "import"
                Solrato.S200.Control.S200Settings.ImportEnabled = True
                ' A folder name with a space, as user temp folders often have.
                Dim sampleFile As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Sample Import")).FullName, "SampleImport.xml")
                File.Copy(Path.Combine(Application.StartupPath, "Samples", "PellaTec", "SampleImport.xml"), sampleFile)
                mainForm.BeginInvoke(New MethodInvoker(Sub()
                                                           Console.WriteLine("import=" & Solrato.S200.Control.ApplicationManagement.ControlSoftware.ImportSamleInformation(sampleFile, mainForm))
                                                           Environment.Exit(0)
                                                       End Sub))
            Case "import"
                CloseStartedProgram("Solrato S200 Sample and Position Import.exe", True)
        End Select
    End Sub

    ''' <summary>
    ''' Closes the program this session started whose command line names it, once it has run for 3
    ''' seconds and the condition holds, and prints "started=command line, 1" when its working folder
    ''' holds it ("0" otherwise), then "startedLastArgument=" its last argument as the program got it.
    ''' </summary>
    Private Function CloseStartedProgram(ByVal program As String, ByVal condition As Boolean) As Boolean
        For Each folder As String In Directory.GetDirectories("/proc")
            Dim status As String = "", commandLine As String = ""
            Try
                status = File.ReadAllText(Path.Combine(folder, "status"))
                commandLine = File.ReadAllText(Path.Combine(folder, "cmdline")).Replace(vbNullChar, " ").Trim()
            Catch ex As Exception
            End Try
            If Not status.Contains("PPid:" & vbTab & Process.GetCurrentProcess().Id & vbLf) OrElse Not commandLine.Contains(program) Then Continue For
            Dim started As Process = Process.GetProcessById(CInt(Path.GetFileName(folder)))
            If (Date.Now - started.StartTime).TotalSeconds < 3 OrElse Not condition Then Return False
            Console.WriteLine("started=" & commandLine & ", " & New DirectoryInfo(Path.Combine(folder, "cwd")).GetFiles(program).Length)
            Console.WriteLine("startedLastArgument=" & File.ReadAllText(Path.Combine(folder, "cmdline")).TrimEnd(vbNullChar).Split(vbNullChar).Last())
            started.Kill()
            Return True
        Next
        Return False
    End Function

    ''' <summary>Docks a chip on COM1 and runs a method that reads the dips (READDIP) into the result file.</summary>
    Private Function RunReadingDips(ByVal fileName As String) As Integer
        Dim manager As InstrumentManager = ConnectInstrument()
        Dim runReady As RunReadyEventArgs = Nothing
        AddHandler manager.RunReady, Sub(sender, e) runReady = e
        manager.PrepareToDockChip()
        manager.DockChip(New ChipInformation(Path.Combine(manager.PathToSystem, "CM5.ChipType"), "1001", "L-1", "IFC104", "IFC104", 4, 1))
        Dim data As DataManager = NewResultFile(fileName)
        manager.StartMethod("DEFINE APROG dips" & vbLf & "  CUSTCMD READDIP" & vbLf & "END" & vbLf & vbLf & "MAIN" & vbLf & "  APROG dips 20" & vbLf & "END" & vbLf, data, 0)
        WaitUntil(Function() runReady IsNot Nothing, 120)
        Console.WriteLine("dips=" & data.AppDataStreams.ContainsKey(AppDataStreams.Dip))
        data.CloseFile()
        manager.DisconnectFromInstrument()
        Return 0
    End Function

    ''' <summary>Connects again to the instrument on COM1 and prints its chip state ("reconnectedChip=").</summary>
    Private Function Reconnect() As Integer
        Dim manager As InstrumentManager = ConnectInstrument()
        Console.WriteLine("reconnectedChip=" & manager.InstrumentState.ChipState.ToString())
        manager.DisconnectFromInstrument()
        Return 0
    End Function

    ''' <summary>Reads the dips in DipCheck from the instrument on COM1 and prints their minima ("dipMin=").</summary>
    Private Function ReadDips() As Integer
        DipCheck.Global.ComPort = 1
        Using form As New DipCheck.ReadDipsFromInstrumentForm()
            form.Show()
            WaitUntil(Function() form._readFromInstrumentButton.Enabled AndAlso Not form._spotMapLink.Busy, 60)
            form._readFromInstrumentButton.PerformClick()
            WaitUntil(Function() form._dipComboBox.Items.Count = 4 AndAlso Not form._dipLink.Busy, 60)
            For Each curve As DipCheck.XYCurve In form._dipComboBox.Items
                Console.WriteLine("dipMin=" & CStr(curve.Tag))
            Next
        End Using
        Return 0
    End Function

    ''' <summary>Clicks after the timer tick returns, so a dialog the click opens does not stop the timer.</summary>
    Private Sub Click(ByVal button As Button)
        button.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Private Function Find(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(Find(Of T)(child))
        Next
        Return found
    End Function

End Module
