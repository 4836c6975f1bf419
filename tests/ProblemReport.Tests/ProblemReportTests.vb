' Drives the problem report wizard on the UI thread and reads back the report it saves, and
' separately tests the INI, path and line-count helpers. LoadConfiguration must run before the
' form is created, since it replaces the static configuration the helpers read. WaitFor and
' ClickNext pump the message loop so that step changes and information collection can complete
' between clicks. The report is written by calling the finish step's save routine directly in
' place of its file dialog.
Imports System.IO
Imports System.Reflection
Imports ProblemReportShared
Imports ProblemReportTool

Public Class ProblemReportTests

    ''' <summary>
    ''' The program reads ProblemReport.config beside its exe; under the test runner that folder is the
    ''' runner's, so the configuration beside the test assembly is loaded in its place.
    ''' </summary>
    Private Shared Sub LoadConfiguration()
        Dim config As New Configuration
        config.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProblemReport.config"))
        ' The private static field is set by reflection, so every Utils call in this process uses
        ' the test configuration from then on.
        GetType(Utils).GetField("_configDs", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, config)
    End Sub

    ''' <summary>
    ''' WaitFor gives up silently after 30 seconds, and the caller's following assert reports the
    ''' failure.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As DateTime = DateTime.Now.AddSeconds(30)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop Until condition() OrElse DateTime.Now > until
    End Sub

    Private Shared Sub ClickNext(ByVal wizard As WizardContext)
        Threading.Thread.Sleep(150) ' the navigator ignores steps within 100 ms of the last one
        wizard._nextFinishButton.PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub WizardCollectsDataAndSavesReport()
        LoadConfiguration()
        Dim externalFile As String = Path.GetTempFileName()
        Dim reportFile As String = Path.GetTempFileName()
        File.WriteAllText(externalFile, "instrument settings")
        ' This value is not the completed type, so the final assert can only pass if the close
        ' event actually fires.
        Dim closedWith As WizCloseEventType = CType(-1, WizCloseEventType)
        Try
            Using form As New ProblemReportForm()
                ' The wizard is the form's first control.
                Dim wizard As WizardContext = CType(form.Controls(0), WizardContext)
                AddHandler wizard.WizardCloseEvent, Sub(s, e) closedWith = e.CloseEventType
                ' The file list is set before Show so collection has a file to read; its text
                ' returns as an item named by its path.
                wizard.ExternalFiles = New String() {externalFile}
                form.Show()
                Application.DoEvents()
                Assert.True(wizard._wizStepWelcome.Visible)

                ClickNext(wizard)
                Assert.True(wizard._wizStepProblemDescr.Visible)
                ' Next stays blocked until a description is typed.
                Assert.False(wizard._wizStepProblemDescr.CanProceed)
                wizard._wizStepProblemDescr._problemDescriptionTextbox.Text = "Run stops at cycle 3"
                Assert.True(wizard._wizStepProblemDescr.CanProceed)

                ClickNext(wizard)
                ' Collecting computer and event log information may take time, so the finish step
                ' is waited for rather than assumed.
                WaitFor(Function() wizard._wizStepFinish.Visible)
                Assert.True(wizard._wizStepFinish.Visible)
                Assert.False(wizard._wizStepFinish.CanProceed)

                ' The Save button's dialog hands its file name to SaveInfo.
                GetType(WizStepBase).GetMethod("SaveInfo", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard._wizStepFinish, New Object() {reportFile})
                ' CanProceed is recomputed here; it stays False until a report has been saved.
                wizard._wizStepFinish.TestAllControlsValid()
                Assert.True(wizard._wizStepFinish.CanProceed)
                ' After the save, the wizard reports no unsaved changes.
                Assert.False(wizard.IsWizardInfoChanged)
                ClickNext(wizard)
                Assert.Equal(WizCloseEventType.WIZARD_COMPLETED, closedWith)
            End Using

            Dim report As New ProblemReportDs
            report.ReadXml(reportFile)
            ' Each information class becomes one InformationType row, and the name/value pairs are
            ' InformationItem rows.
            Dim classes As List(Of String) = (From row In report.InformationType Select row.InformationClass).ToList()
            Assert.Contains("Problem Description", classes)
            Assert.Contains("Computer information", classes)
            Assert.Contains("External files", classes)
            Assert.Contains("Solrato errors from Windows event log", classes)
            Assert.Contains(report.InformationItem, Function(item) item.Name = "Description" AndAlso item.Value = "Run stops at cycle 3")
            Assert.Contains(report.InformationItem, Function(item) item.Name = externalFile AndAlso item.Value = "instrument settings")
            Assert.Contains("Run stops at cycle 3", Utils.GetFormattedInfo(report, True))
        Finally
            File.Delete(externalFile)
            File.Delete(reportFile)
        End Try
    End Sub

    <Fact>
    Public Sub IniKeyLookupAndPathRules()
        Dim ini As String = Path.GetTempFileName()
        Try
            ' The key first appears under another section, then under Version with different case
            ' and spaces around the name, the equals sign and the value. Port2 checks that a key
            ' must match whole, not by prefix.
            File.WriteAllLines(ini, New String() {"[Other]", "Application=Wrong", "[Version]", "Port2=5", "application = Solrato S200 ", "[Next]"})
            ' Section and key match regardless of case, and the value is trimmed.
            Assert.Equal("Solrato S200", Utils.GetIniFileKey(ini, "version", "Application", "none"))
            Assert.Equal("none", Utils.GetIniFileKey(ini, "Version", "Port", "none"))
            ' A missing file yields the default, not an exception.
            Assert.Equal("none", Utils.GetIniFileKey(ini & ".missing", "Version", "Application", "none"))
        Finally
            File.Delete(ini)
        End Try
        ' A trailing separator is ignored, so the last folder name is returned.
        Assert.Equal("Logs", Utils.GetLastPartOfPathOrFileName("C:\Solrato\Logs\"))
        ' 25 characters at 10 per line take 3 lines: 10, 10 and 5.
        Assert.Equal(3, Utils.LinesInText(New String("x"c, 25), 10))
    End Sub

End Class
