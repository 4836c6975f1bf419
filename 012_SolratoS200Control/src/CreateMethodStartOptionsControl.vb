' A Windows Forms user control that acts as the start page of the method designer: it hosts a tab
' strip, a template selector and a panel of instrument command buttons. The load handler assigns
' each button its image, colours the tabs and fills the template selector. Nearly every click
' handler forwards straight to a MainForm routine, passing the button's Tag string where that
' routine takes one. Tab colouring is recomputed from the selected index on load and on each tab
' change, using the four colour fields shared with the button styling.
Imports Solrato.Framework.UIManagement.WizardManagement
Imports Solrato.Framework
Imports Solrato.RackTray
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.MethodRun.Designer
Imports log4net

''' <summary>
''' Provides a UserControl that represents the Startup portion of the Method Designer.
''' </summary>
Public Class CreateMethodStartOptionsControl
    ''' <summary>
    ''' Palette shared by tab and button styling; the selected background is fully opaque (alpha
    ''' 255), and the defaults follow the system Control and WindowText colours, so they track the
    ''' Windows theme.
    ''' </summary>
    Private _selectedBackgroundColor As Color = Color.FromArgb(255, 8, 165, 255)
    Private _defaultBackgroundColor As Color = Color.FromKnownColor(KnownColor.Control)
    Private _selectedTextColor As Color = Color.White
    Private _defaultTextColor As Color = Color.FromKnownColor(KnownColor.WindowText)
    ''' <summary>
    ''' Written by SetView before the new view is built, so it holds the last requested view even if
    ''' building that view throws.
    ''' </summary>
    Private _selectedView As SelectedView


#Region "Public Function"
    ''' <summary>
    ''' Focus the tree on the Solrato template folder.
    ''' </summary>
    Public Sub FocusImob()
        ' Delegates entirely to the template selector; no state in this control changes.
        _selectTemplateDialogBoxControl.focusAndRefreshSolratoTemplates()
    End Sub

    ''' <summary>
    ''' Empties and resets the template selector through ForceEmptyAndReset; nothing else here is
    ''' touched.
    ''' </summary>
    Public Sub ReloadMyTemplates()
        _selectTemplateDialogBoxControl.ForceEmptyAndReset()
    End Sub

    ''' <summary>
    ''' Returns the stored name as is; before any call to setSelectedMethodName this is the empty
    ''' string, not Nothing.
    ''' </summary>
    Public Function getSelectedMethodName() As String
        Return _selectedMethodName
    End Function

    ''' <summary>
    ''' Stores the value without checks, so Nothing or an empty string is kept unchanged.
    ''' </summary>
    Public Sub setSelectedMethodName(ByVal name As String)
        _selectedMethodName = name
    End Sub

#End Region

#Region " Private Member Variables "

    Private _selectedMethodName As String = ""
    Private LightsOn As Boolean = False
    ''' <summary>
    ''' Flipped on every eject-rack click before the command is sent, so it tracks how many clicks
    ''' have happened (odd or even), not a state read back from the instrument.
    ''' </summary>
    Private RackEjected As Boolean = False

#End Region

#Region "Enumerations"
    ''' <summary>
    ''' Values are pinned explicitly so they stay stable if they are stored or compared as integers.
    ''' </summary>
    Public Enum TopLevelButtons
        Start = 0
        OpenTemplate = 1
        ExperimentSetup = 2
        Samples = 3
        PrepareRunProtocol = 4
    End Enum

    ''' <summary>
    ''' Each member is matched by a case in SetView.
    ''' </summary>
    Public Enum SelectedView
        MethodSettingsView = 0
        BlocksView = 1
        CyclesView = 2
        VerificationView = 3
    End Enum

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gives a button the same selected or default colours the tabs use, so a selected button
    ''' matches the selected tab.
    ''' </summary>
    Private Sub SetStandardButtonStyle(ByVal button As Button, ByVal isSelected As Boolean)
        If isSelected Then
            button.ForeColor = _selectedTextColor
            button.BackColor = _selectedBackgroundColor
        Else
            button.ForeColor = _defaultTextColor
            button.BackColor = _defaultBackgroundColor
        End If
    End Sub

    ''' <summary>
    ''' Recolours every tab each time the selection changes, so exactly one tab shows the selected
    ''' palette.
    ''' </summary>
    Private Sub _mainTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mainTabControl.SelectedIndexChanged
        UpdateTabColors(_mainTabControl)
    End Sub

    Private Sub StartOptionsControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Colours the tabs once on load, because SelectedIndexChanged does not fire for the
        ' initial selection.
        UpdateTabColors(_mainTabControl)

        'Create method buttons: Selected pictures are created only here and not at the toolbar as well
        _ejectChipButton.Image = My.Resources.ImageResource.ejectChip_32x32
        _insertChipButton.Image = My.Resources.ImageResource.insertChip_32x32
        _primeButton.Image = My.Resources.ImageResource.prime_32x32
        _multiPrimeButton.Image = My.Resources.ImageResource.multiPrime_32x32
        _normalizeButton.Image = My.Resources.ImageResource.normalize_32x32
        _ejectRackButton.Image = My.Resources.ImageResource.rackEject_32x32
        _rackIlluminationOnButton.Image = My.Resources.ImageResource.rackIlluminationOn_32x32
        _rackIlluminationOffButton.Image = My.Resources.ImageResource.rackIlluminationOff_32x32
        _setTemperatureButton.Image = My.Resources.ImageResource.setTemp_32x32
        _standbyButton.Image = My.Resources.ImageResource.standby_32x32
        _stopStandbyButton.Image = My.Resources.ImageResource.stopStandby_32x32
        _shutdownButton.Image = My.Resources.ImageResource.shutdown_32x32
        _desorbButton.Image = My.Resources.ImageResource.desorb_32x32
        _desorbAndSanitizeButton.Image = My.Resources.ImageResource.desorbAndSanitize_32x32
        _emptyBufferTubingButton.Image = My.Resources.ImageResource.emptyBufferTubing_32x32
        _washBufferTubingButton.Image = My.Resources.ImageResource.washBufferTubing_32x32
        _superCleanButton.Image = My.Resources.ImageResource.superclean_32x32
        _systemCheckButton.Image = My.Resources.ImageResource.systemCheck_32x32
        _softwareProblemReportButton.Image = My.Resources.ImageResource.softwareProblemReport_32x32
        _flowSystemWashButton.Image = My.Resources.ImageResource.flowSystemWash_32x32

        ' DesignMode is true while the control is hosted in the Visual Studio designer, so the
        ' file menu is filled only at run time.
        If Not Me.DesignMode Then
            _selectTemplateDialogBoxControl.showAndPopulateFileMenu(selectTemplateDialogBoxControl.SelectTemplateDialogStyle.EditMethod)
        End If
    End Sub

    ''' <summary>
    ''' Walks every tab page and compares its index with SelectedIndex; with three tabs and
    ''' SelectedIndex 1, tab 1 gets the selected colours and tabs 0 and 2 the defaults. When
    ''' SelectedIndex is -1, every tab keeps the default colours.
    ''' </summary>
    Private Sub UpdateTabColors(ByVal tabControl As Syncfusion.Windows.Forms.Tools.TabControlAdv)
        For i As Integer = 0 To tabControl.TabPages.Count - 1
            Dim tabPage As Syncfusion.Windows.Forms.Tools.TabPageAdv = tabControl.TabPages(i)
            If i = tabControl.SelectedIndex Then
                tabPage.TabBackColor = _selectedBackgroundColor
                tabPage.TabForeColor = _selectedTextColor
            Else
                tabPage.TabBackColor = _defaultBackgroundColor
                tabPage.TabForeColor = _defaultTextColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records the requested view, then creates the control for the cycles, blocks or verification
    ''' view and docks it to fill its container. Any exception raised along the way is shown in a
    ''' dialog owned by the parent form rather than passed up.
    ''' </summary>
    Private Sub SetView(ByVal view As SelectedView)
        Try
            Dim newView As System.Windows.Forms.Control = Nothing

            _selectedView = view
            Select Case _selectedView
                Case SelectedView.MethodSettingsView
                    Dim ui As New MainForm
                Case SelectedView.CyclesView
                    newView = New CycleDefinitionView
                Case SelectedView.BlocksView
                    newView = New BlockDefinitionView
                Case SelectedView.VerificationView
                    newView = New ValidatingView
            End Select

            newView.Dock = DockStyle.Fill
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub


    Private Sub _insertChipButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _insertChipButton.Click
        MainForm.Tools_Insert_Chip_Click()
    End Sub

    Private Sub _ejectChipButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ejectChipButton.Click
        MainForm.Tools_Eject_Chip_Click()
    End Sub

    Private Sub _setTemperatureButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _setTemperatureButton.Click
        MainForm.Tools_Temperature_Click()
    End Sub

    Private Sub _primeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _primeButton.Click
        ' The CType cast succeeds because this handler is wired only to a Button. The Tag set in
        ' the designer carries the argument passed to MainForm and must not be Nothing, or
        ' ToString throws.
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_Prime_Click(button.Tag.ToString())
    End Sub

    Private Sub _ejectRackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ejectRackButton.Click
        ' Toggles the local flag first, then forwards to MainForm, which takes no argument
        ' describing the new state.
        If RackEjected = True Then
            RackEjected = False
        Else
            RackEjected = True
        End If
        MainForm.Tools_Eject_Rack_Click()
    End Sub

    Private Sub _stopStandbyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _stopStandbyButton.Click
        MainForm.Tools_StopStandBy_Click()
    End Sub

    Private Sub _standbyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _standbyButton.Click
        MainForm.Tools_StandBy_Click()
    End Sub

    Private Sub _shutdownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _shutdownButton.Click
        ' Same pattern as the prime button: the Tag string is the argument passed to MainForm.
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_Shutdown_Click(button.Tag.ToString())
    End Sub

    Private Sub _desorbButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _desorbButton.Click

        ' Tag must be set on the button, because its string form is what MainForm receives.
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_DesorbButton_Click(button.Tag.ToString())

    End Sub

    Private Sub _desorbAndSanitizeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _desorbAndSanitizeButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_DesorbAndSanitize_Click(button.Tag.ToString())
    End Sub

    Private Sub _normalizeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _normalizeButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_Normalize_Click(button.Tag.ToString())
    End Sub

    Private Sub _emptyBufferTubingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _emptyBufferTubingButton.Click
        ' The Tag string of the empty-tubing button is what MainForm receives.
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_EmptyBufferTubing_Click(button.Tag.ToString())
    End Sub

    ''' <summary>
    ''' Handles _washBufferTubingButton even though the method name says Tuning; the Handles clause,
    ''' not the name, ties it to the button.
    ''' </summary>
    Private Sub _washBufferTuningButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _washBufferTubingButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_WashBufferTubing_Click(button.Tag.ToString())
    End Sub

    Private Sub _superCleanButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _superCleanButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_SuperClean_Click(button.Tag.ToString())
    End Sub

    Private Sub _systemCheckButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _systemCheckButton.Click
        ' The system-check routine receives the button's Tag string, so changing the Tag in the
        ' designer changes what MainForm receives.
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_SystemCheck_Click(button.Tag.ToString())
    End Sub

    Private Sub _softwareProblemReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _softwareProblemReportButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_SoftwareProblemReportButton_Click(button.Tag.ToString())
    End Sub

    Private Sub _flowSystemWashButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _flowSystemWashButton.Click
        Dim button As Button = CType(sender, Button)
        MainForm.Tools_FlowSystemWashButton_Click(button.Tag.ToString())
    End Sub

    Private Sub _multiPrimeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _multiPrimeButton.Click
        ' Unlike its neighbours this calls a Run_ routine, not a Tools_ one, still passing the Tag
        ' string.
        Dim button As Button = CType(sender, Button)
        MainForm.Run_MultiPrimeRun_Click(button.Tag.ToString())
    End Sub

    Private Sub _rackIlluminationOffButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _rackIlluminationOffButton.Click
        ' Calls the same MainForm routine as the illumination-on button, so both buttons run
        ' identical code and neither passes which state is wanted.
        MainForm.Tools_Rack_Illumination_Click()
    End Sub

    Private Sub _rackIlluminationOnButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _rackIlluminationOnButton.Click
        ' Identical to the off handler; whichever button is clicked, MainForm alone decides the
        ' resulting light state.
        MainForm.Tools_Rack_Illumination_Click()
    End Sub

End Class
