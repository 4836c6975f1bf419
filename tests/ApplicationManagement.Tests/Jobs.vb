' Main initializes the application manager with a control-software proxy, prints a marker line,
' and then runs the one job named by the first argument. Registry walks the five wizard
' collections and the chip list. MdlMethod turns variable lines and a procedure into method text.
' Template saves property bags, opens them again, saves them again and rereads them, and then
' opens the file with a second definition. Answer is the callback the proxy consults for each
' control-software call. TemplateWizard is the plug-in that the written definitions point to.
Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl

''' <summary>
''' The jobs the facts run in a program of their own; each prints its findings as "name=value"
''' lines. The control software's services are answered by a proxy that reports exceptions.
''' </summary>
Public Module Jobs

    ''' <summary>
    ''' Windows Forms expects a single-threaded apartment for the form created below.
    ''' </summary>
    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        Dim mainForm As New Form
        ' Initialize must run before any job, because each job reads ApplicationManager's
        ' collections or services. Answer returns False for calls it does not handle.
        ApplicationManager.Initialize(ControlSoftwareProxy.Create(mainForm, AddressOf Answer))
        ' The template fact searches for exception lines only after this marker, so reports raised
        ' during initialization are not counted against it.
        Console.WriteLine("initialized")
        ' args(0) picks the job. An unknown name runs nothing and still returns 0, and an empty
        ' argument list throws here.
        Select Case args(0)
            Case "registry" : Registry()
            Case "mdl" : MdlMethod()
            Case "template" : Template()
            Case "offline" : Offline()
        End Select
        Return 0
    End Function

    Private Sub Registry()
        ' AllTools comes last, and the registry fact checks that its count equals Tools plus
        ' MenuTools.
        For Each collection As WizardCollection In New WizardCollection() {ApplicationManager.Wizards, ApplicationManager.Tools, ApplicationManager.MenuTools, ApplicationManager.ServiceTools, ApplicationManager.AllTools}
            Console.WriteLine("count=" & collection.Name & ":" & collection.Count)
            For Each group As WizardCollection.WizardGroup In collection.Groups
                For Each definition As WizardDefinition In group
                    ' Each line reads collection:group:id:tool type, in the order Groups yields
                    ' them. The registry fact compares line positions to check group sort order.
                    Console.WriteLine("listed=" & collection.Name & ":" & group.Name & ":" & definition.Id & ":" & definition.ToolType.ToString)
                Next
            Next
        Next
        Console.WriteLine("manualRun=" & (ApplicationManager.ManualRunWizard IsNot Nothing).ToString)
        ' An empty value keeps the line present when no method builder was loaded.
        Console.WriteLine("methodBuilder=" & If(ApplicationManager.MethodBuilder Is Nothing, "", ApplicationManager.MethodBuilder.Name))
        For Each chip As Chip In ApplicationManager.PossibleChips
            Console.WriteLine("chip=" & chip.Name & ":" & chip.DisplayName)
        Next
        ' The maintenance chip is printed apart from the loop, because the fact checks that it is
        ' not among the listed chips.
        Console.WriteLine("maintenanceChip=" & ApplicationManager.PossibleChips.MaintenanceChip.Name)
    End Sub

    Private Sub Offline()
        Dim manager As Solrato.S200.Control.InstrumentManagement.InstrumentManager = ConnectInstrument()
        manager.DisconnectFromInstrument()
        ' The state is read only after the connection reports OFFLINE, so it reflects the
        ' disconnect rather than the earlier connection.
        WaitUntil(Function() manager.InstrumentState.InstrumentConnectionState = Solrato.S200.Control.InstrumentManagement.ConnectionState.OFFLINE, 30)
        Console.WriteLine("instrumentState=" & ControlSoftware.GetCurrentState(StateToFetch.InstrumentState).ToString)
    End Sub

    Private Sub MdlMethod()
        Dim method As New MDLMethod(Nothing, New RunSettings(Nothing), Nothing)
        ' Worked values: flow=30 and contact=60 give volume = 30*60/60 = 30, and the sample's VOL
        ' becomes 30+10 = 40, as the fact expects. The main line gets 30 and 60*2 = 120, and the
        ' procedure's $(volume) becomes 30. TIME:kinetics evaluates to 180 but is kept out of the
        ' text.
        Dim subMethod As MDLSubMethod = method.CreateSubMethod("kinetics", _
            "flow=30" & vbLf & _
            "contact=60" & vbLf & _
            "volume=$[$(flow) * $(contact) / 60]" & vbLf & _
            "POS:sample=VOL=$[$(volume) + 10];CONTENT=Sample 1;REGION=Sample" & vbLf & _
            "TIME:kinetics=$[$(contact) + 120]" & vbLf & _
            "APROG kinetics $(sample) $(flow) $[$(contact) * 2]", _
            "DEFINE APROG kinetics" & vbLf & _
            "  PARAM %sample %flow %dissociation" & vbLf & _
            "  FLOW %flow" & vbLf & _
            "  * INJECT %sample $(volume) %flow %dissociation" & vbLf & _
            "END")
        subMethod.SubstituteVariables()
        ' The position is read after substitution, so its volume is the computed 40 rather than
        ' the expression.
        Dim position As MDLMethodPositionVariable = subMethod.GetPositionVariable("sample")
        Console.WriteLine("position=" & position.RegionName & ":" & position.Content & ":" & position.Volume)
        ' No positions have been mapped to vials, so GenerateMethod is expected to throw here, and
        ' the job prints the exception type instead of failing.
        Try
            method.GenerateMethod()
        Catch ex As MDLException
            Console.WriteLine("unmapped=" & ex.Type.ToString)
        End Try
        ' CR and LF become two-character escapes, which keeps the whole method on one output line;
        ' the fact matches it against literal \r\n.
        Console.WriteLine("method=" & method.GenerateMethodIgnorePositions().Replace(vbCr, "\r").Replace(vbLf, "\n"))
    End Sub

    Private Sub Template()
        ' A fresh folder per run keeps the files apart from other runs, and the Finally deletes it
        ' with its contents even when a step throws.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "AppMgmtTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim definition As WizardDefinition = WriteDefinition(folder, "testWizard")
            Dim service As New WizardService(definition)
            Dim bag As XmlBag = service.PropertyBags.GetOrCreateXmlBag("Settings")
            bag.SetString("Ligand", "anti-IgG")
            ' Flow is saved as 10 here and set to 20 in the reopened service, so the final reread
            ' shows which save reached the file.
            bag.SetInteger("Flow", 10)
            bag.SetDouble("Concentration", 2.5)
            service.PropertyBags.GetOrCreateXmlBag("Regeneration").SetBoolean("Enabled", True)
            Dim templateFile As String = Path.Combine(folder, "test.bwTest")
            service.PropertyBags.Save(templateFile)

            ' Opening with a definition and a file reads the bags saved above.
            Dim opened As New WizardService(definition, templateFile)
            opened.PropertyBags("Settings").SetInteger("Flow", 20)
            ' The reread below expects Flow=20, so this save with Nothing lands in the file the
            ' service was opened from.
            Console.WriteLine("saved=" & opened.SaveTemplate(Nothing).ToString)

            Dim reopened As New WizardService(definition, templateFile)
            For Each savedBag As XmlBag In reopened.PropertyBags
                For Each key As String In savedBag.Keys
                    ' Invariant culture keeps 2.5 from printing with another decimal separator on
                    ' machines with a different locale.
                    Console.WriteLine("bag=" & savedBag.Name & ":" & key & "=" & Convert.ToString(savedBag(key), Globalization.CultureInfo.InvariantCulture))
                Next
            Next
            ' GetTemplateAsHTML returns "template of " plus the definition id, and this checks
            ' that the text was written into the saved file.
            Console.WriteLine("preview=" & File.ReadAllText(templateFile).Contains("<HtmlPreview>template of testWizard</HtmlPreview>").ToString)
            Try
                ' The template was saved for testWizard, so opening it with the otherWizard
                ' definition is expected to throw, and its type is printed.
                Dim other As New WizardService(WriteDefinition(folder, "otherWizard"), templateFile)
            Catch ex As WizardManagementException
                Console.WriteLine("otherWizard=" & ex.Type.ToString)
            End Try
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    Private Function WriteDefinition(ByVal folder As String, ByVal id As String) As WizardDefinition
        Dim fileName As String = Path.Combine(folder, id & ".wizard")
        ' This is a minimal definition: a Header bag holding name, id, the plug-in as
        ' assembly;class (TemplateWizard below), and the template type with the extension bwTest
        ' that test.bwTest uses.
        File.WriteAllText(fileName, _
            "<xmlBagCollection fileType=""WizardDefinition""><xmlBag name=""Header"">" & _
            "<string key=""Name"" value=""" & id & """ /><string key=""Id"" value=""" & id & """ />" & _
            "<string key=""ObjectId"" value=""ApplicationManagement.Tests.dll;ApplicationManagement.Tests.TemplateWizard"" />" & _
            "<string key=""TemplateFileType"" value=""template"" /><string key=""TemplateExtension"" value=""bwTest"" />" & _
            "</xmlBag></xmlBagCollection>")
        Return New WizardDefinition(fileName)
    End Function

    ''' <summary>The control software's services for the jobs: valid template locations, reported exceptions.</summary>
    Private Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean
        ' Both location checks are answered True whatever the path. Exception messages are printed
        ' instead of shown, and returning False marks a call as not answered here.
        Select Case callMessage.MethodName
            Case "IsMethodLocationValid", "IsWizardTemplateLocationValid" : result = True
            ' The "exception" prefix produces the exception= lines that the template fact scans
            ' for.
            Case "ShowExceptionMessage" : ControlSoftwareProxy.PrintException("exception", callMessage)
            Case Else : Return False
        End Select
        Return True
    End Function

End Module

''' <summary>A wizard plug-in for the template job: it renders its template as a short text.</summary>
Public Class TemplateWizard
    Implements IWizard

    Public ReadOnly Property DisallowedChips() As List(Of String) Implements IWizard.DisallowedChips
        Get
            ' No chip is excluded for this wizard.
            Return New List(Of String)
        End Get
    End Property

    Public Function GetTemplateAsHTML(ByVal wizardService As WizardService) As String Implements IWizard.GetTemplateAsHTML
        Return "template of " & wizardService.WizardDefinition.Id
    End Function

    ''' <summary>
    ''' The remaining members do nothing; the template job needs only the preview text from this
    ''' plug-in.
    ''' </summary>
    Public Sub Abort() Implements IWizard.Abort
    End Sub
    Public Sub DefineTemplatePrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration) Implements IWizard.DefineTemplatePrintSections
    End Sub
    Public Sub DefineResultsPrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration, ByVal wizardService As WizardService) Implements IWizard.DefineResultsPrintSections
    End Sub
    Public Sub DefinePrintSectionData(ByVal e As Solrato.Windows.Forms.ReportControl.PrepareReportSectionEventArgs, ByVal wizardService As WizardService) Implements IWizard.DefinePrintSectionData
    End Sub
    Public Sub StartWizard(ByVal wizardMode As WizardMode, ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.StartWizard
    End Sub
    Public Sub ShowWizardResults(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowWizardResults
    End Sub
    Public Sub OnAppendLines(ByRef lines As String) Implements IWizard.OnAppendLines
    End Sub
    Public Sub OnRunReady(ByVal err As Boolean) Implements IWizard.OnRunReady
    End Sub
    Public Function GetMdlCode() As String Implements IWizard.GetMdlCode
        Return ""
    End Function
    Public Sub ShowTemporaryWizardResult(ByVal definition As WizardDefinition, ByVal wizardService As WizardService) Implements IWizard.ShowTemporaryWizardResult
    End Sub
    Public ReadOnly Property RequiresHighDataSamplingRate() As Boolean Implements IWizard.RequiresHighDataSamplingRate
        Get
            Return False
        End Get
    End Property

End Class
