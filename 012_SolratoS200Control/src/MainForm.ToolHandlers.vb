Partial Public Class MainForm
    Inherits Form


#Region "private members"


#End Region


#Region "Control Event Handlers"

    ''' <summary>
    ''' Handles the MdiChildActivate event, merging the relevant toolstrips
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainForm_MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MdiChildActivate
        ' Runs on every change of the active MDI child, so the menu merge and the panel check
        ' repeat each time.
        Try
            If Not ([Global].mergedMenuStrip_gb Is Nothing) Then
                Dim item As ToolStripItem
                For Each item In [Global].mergedMenuStrip_gb.Items
                    ' An item whose name matches a top-level item already in the main menu is
                    ' matched, not inserted. Its sub-items then go into the existing menu instead
                    ' of forming a second menu with the same name.
                    If _mainMenu.Items.ContainsKey(item.Name) Then
                        item.MergeAction = MergeAction.MatchOnly
                    Else
                        item.MergeAction = MergeAction.Insert
                    End If
                Next
                ' Call for each MenuStrip to be merged.
                ToolStripManager.Merge([Global].mergedMenuStrip_gb, _mainMenu)
            End If
            ' Count the child forms that are visible
            Dim Children As Integer = 0
            ' Only visible children count. Hidden forms still in MdiChildren leave the main panel
            ' showing.
            For Each frm As Form In Me.MdiChildren
                If frm.Visible Then Children += 1
            Next
            ' Display the main panel if there are no visible child forms
            _mainPanel.Visible = (Children = 0)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

    Private Sub ThrowExceptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _debugThrowExceptionToolStripMenuItem.Click
        Try
            ' Raises an instrument exception on purpose, so the exception dialog runs through the
            ' same catch path as real failures.
            Throw New InstrumentManagement.InstrumentException(37900)


        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub
    Private Sub _debugAutoCreateT1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _debugAutoCreateT1ToolStripMenuItem.Click


    End Sub
    Private Sub CreateT1File()


    End Sub


    Private Sub ToggleMainPanelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleMainPanelToolStripMenuItem.Click
        _mainPanel.Visible = Not _mainPanel.Visible
    End Sub

#Region "Tool Handlers"
    ''' <summary>
    ''' Invokes the Insert Chip menu item
    ''' </summary>
    Public Sub Tools_Insert_Chip_Click()
        ' PerformClick raises the menu item's Click handler, so this entry point acts exactly like
        ' choosing the menu item. A disabled or hidden item does nothing.
        _insertChipToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Eject chip menu item
    ''' </summary>
    Public Sub Tools_Eject_Chip_Click()
        _ejectChipToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Prime method
    ''' </summary>
    Public Sub Tools_Prime_Click(ByVal key As String)
        ' The key is matched as a substring of the loaded menu paths, and Hashtable order is not
        ' defined, so the key should occur in only one path.
        Dim _displayToolKey As DictionaryEntry = GetLoadedToolKey(key)
        ' The matched hashtable key is passed as sender in place of a menu item. A key that no
        ' loaded tool has starts nothing.
        If _displayToolKey.Key IsNot Nothing Then _dynamicallyLoadedToolsToolStripMenuItem_Click(_displayToolKey.Key, New EventArgs)
    End Sub
    ''' <summary>
    ''' Invokes the normalize method
    ''' </summary>
    Public Sub Tools_Normalize_Click(ByVal id As String)
        ' Normalize and the other button tools below start through StartToolDialog by id, not
        ' through a menu item.
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' Invokes the Eject rack menu item
    ''' </summary>
    Public Sub Tools_Eject_Rack_Click()
        _ejectRackToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Rack Illumination menu item
    ''' </summary>
    Public Sub Tools_Rack_Illumination_Click()
        _rackIlluminationToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Set Tempreture methode
    ''' </summary>
    Public Sub Tools_Temperature_Click()
        _setTemperatureToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Stop Super stand-by methode
    ''' </summary>
    Public Sub Tools_StopStandBy_Click()
        _stopStandbyToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Invokes the Super stand-by method
    ''' </summary>
    Public Sub Tools_StandBy_Click()
        _standbyToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>
    ''' Shutdown the Instrument Software
    ''' </summary>
    Public Sub Tools_Shutdown_Click(ByVal key As String)
        Dim _displayToolKey As DictionaryEntry = GetLoadedToolKey(key)
        If _displayToolKey.Key IsNot Nothing Then _dynamicallyLoadedToolsToolStripMenuItem_Click(_displayToolKey.Key, New EventArgs)
    End Sub

    ''' <summary>
    ''' Invokes the Descrube Button tool
    ''' </summary>
    Public Sub Tools_DesorbButton_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' Invokes the Descrube and sanitize tool
    ''' </summary>
    Public Sub Tools_DesorbAndSanitize_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' invokes the empty Buffer tubing tool
    ''' </summary>
    Public Sub Tools_EmptyBufferTubing_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' invokes the wash buffer tubing tool
    ''' </summary>
    Public Sub Tools_WashBufferTubing_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' invokes the super clean tool
    ''' </summary>
    Public Sub Tools_SuperClean_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' invokes the multi passive prime tool
    ''' </summary>
    Public Sub Tools_MultiPrime_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' invokes the system check tool
    ''' </summary>
    Public Sub Tools_SystemCheck_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' handles the call for the Software problem report fom MRD
    ''' </summary>
    Public Sub Tools_SoftwareProblemReportButton_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
    ''' <summary>
    ''' Handles the call for the Flow system wash from MRD
    ''' </summary>
    ''' <param name="id">id of the run</param>
    ''' <remarks>This method is used to route the mrd buttons call to the method runner</remarks>
    Public Sub Tools_FlowSystemWashButton_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
#End Region

#Region "Run handler"
    Public Sub Run_MultiPrimeRun_Click(ByVal id As String)
        StartToolDialog(id)
    End Sub
#End Region

#Region "Template run"
    ''' <summary>
    ''' Template runs go to the New Method command, so both start the same flow.
    ''' </summary>
    Private Sub _runTemplateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _runTemplateToolStripMenuItem.Click
        'this is to intercept the flow for "_runtemplate" on MRD
        _fileNewMethodToolStripMenuItem.PerformClick()

    End Sub

#End Region

#Region "Dynamic tool ToolStripMenuItem lookup"
    'searches for specified key in the _loadedMenuTools hashtable
    ' returns the matching entry if found, else an empty entry
    Private Function GetLoadedToolKey(ByVal key As String) As DictionaryEntry
        ' Returns the first entry whose key contains the given text, in hashtable enumeration
        ' order, or an entry with no key when none does.
        Dim _menuKey As DictionaryEntry
        Dim iter As IDictionaryEnumerator = _loadedMenuTools.GetEnumerator()
        While iter.MoveNext
            _menuKey = CType(iter.Current, DictionaryEntry)
            If (_menuKey.Key.ToString.Contains(key)) Then
                Return _menuKey
            End If
        End While
        Return Nothing


    End Function

#End Region

#Region "method tool start "
    ''' <summary>
    ''' Looks the id up in the application's tool collection on each call. Wizards start in
    ''' button-driven mode and plain tools start directly. Any other tool type raises
    ''' InvalidToolType, which is not caught here and reaches the caller.
    ''' </summary>
    Private Sub StartToolDialog(ByVal id As String)
        _useTools = ApplicationManagement.ApplicationManager.Tools

        _startWizard = _useTools.GetWizard(id)
        If Not MayStartWithChipState(_startWizard) Then Return
        Select Case _startWizard.ToolType
            Case ApplicationManagement.ToolType.Wizard
                _startWizard.StartWizard(ApplicationManagement.WizardMode.Run)
            Case ApplicationManagement.ToolType.EXE
                _startWizard.StartTool()
            Case Else
                Throw New ApplicationManagement.ApplicationManagementException( _
                            ApplicationManagement.ApplicationManagementExceptionType.InvalidToolType)
        End Select
    End Sub

    ''' <summary>
    ''' A tool that does not allow undocked starts needs a docked chip on an online instrument, as in
    ''' the Tools dialog and the Tools menu; otherwise the user is told so and False is returned.
    ''' </summary>
    Private Function MayStartWithChipState(ByVal definition As ApplicationManagement.WizardDefinition) As Boolean
        If Not definition.AllowUndocked AndAlso _instrumentManager.InstrumentState.InstrumentOnline _
           AndAlso _instrumentManager.InstrumentState.ChipState <> InstrumentManagement.ChipState.Docked Then
            MyMessageBox.Show(MessageResourceId.ToolRequiresChip, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return False
        End If
        Return True
    End Function

#End Region

    Public Delegate Sub AddReportPointToolbarButton_ClickEventHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Delegate Sub ReferenceLineToolbarButton_ClickEventHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Private Sub _homeToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _homeToolStripButton.Click
        ' hide the main panel to see if one of the active childs can be closed
        _mainPanel.Visible = False
        ' CleanWorkSpace(True) runs while the panel is hidden. The panel returns only when it
        ' gives True; otherwise the child windows stay in view. Focus moves to the start options
        ' control in either case.
        If CleanWorkSpace(True) Then
            _mainPanel.Visible = True
        End If
        _startOptionsControl.FocusImob()
    End Sub

    Private Sub _manualRunToolstripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _manualRunToolstripButton.Click
        ' The toolbar button and the menu item share one handler, so a manual run starts the same
        ' way from both.
        _manualRunToolStripMenuItem_Click(sender, e)
    End Sub
End Class
