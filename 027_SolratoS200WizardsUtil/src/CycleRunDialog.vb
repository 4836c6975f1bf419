' Shows a modal dialog that hosts a cycle run list inside a panel, sizes the form around that
' list, and lets the user print the list or open help. DoModal builds the dialog with a wizard
' service, which the constructor stores before Initialize generates the method and creates the
' list view. Printing passes DefinePrintRackPositionsSectionData to the report printer as a
' callback, and that callback reads the grid from the list view and uses the stored service. The
' parameterless constructor skips Initialize, so both fields stay unset.
Imports Solrato.Framework
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms.ReportControl
Imports ExceptionManager = Solrato.ExceptionManagement.ExceptionManager
Imports System.Windows.Forms
Imports System.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.S200.SharedModules.Grid
Imports Solrato.S200.SharedModules.Grid.GridWrapper

Public Class CycleRunDialog

#Region "Variable declarations"
    Private _cycleRunListView As CycleRunListView
    Private _wizardService As WizardService

#End Region

#Region "Constructor"
    Public Sub New(ByVal wizardServiceItem As WizardService)
        _wizardService = wizardServiceItem

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Initialize()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Private methods"
    Private Sub Initialize()
        ' xDiff is the form's border width plus a 20-pixel margin. For example, a 500-wide form
        ' with a 484-wide client area gives 36, so a 600-wide list produces a 636-wide form.
        Dim xDiff As Int32 = Me.Width - Me.ClientRectangle.Width + 20
        ' yDiff is all the form height outside the panel, so the form ends up just tall enough for
        ' the list plus everything around the panel.
        Dim yDiff As Int32 = Me.Height - Me._panel.Height
        Try
            ' Dispose cycle run list if already exists
            ' This is required if the dialog is shown and closed two times consecutively without disposing
            ' Otherwise failing to remove cycle run list control from panel's control collection,
            ' which results in errors due to multiple parents
            If Not (_cycleRunListView Is Nothing) Then
                _cycleRunListView.Dispose()
                _cycleRunListView = Nothing
            End If

            ' Show cycle run list in a dialog
            Solrato.MethodRun.Model.MethodManager.Instance.GenerateMethod()
            _cycleRunListView = New CycleRunListView()
            Me._panel.Controls.Add(_cycleRunListView)
            ' The list must be fitted before the form is resized, because the two lines below read
            ' its width and height. Docking it to Fill afterwards keeps it filling the panel.
            _cycleRunListView.FitControlSize()
            Me.Width = _cycleRunListView.Width + xDiff
            Me.Height = _cycleRunListView.Height + yDiff

            _cycleRunListView.Dock = DockStyle.Fill
        Catch exp As Exception
            ' Only the message is shown here, and the dialog still opens with whatever was already
            ' added.
            MessageBox.Show(exp.Message)
        End Try
    End Sub

#End Region

#Region " Implementation "
    Public Sub DefinePrintRackPositionsSectionData(ByVal e As PrepareReportSectionEventArgs)
        Try
            ' Print cycle run list
            Dim gridControl As Syncfusion.Windows.Forms.Grid.GridControl = _cycleRunListView.GetGridControl()
            Dim frozenColumns As Integer = gridControl.Cols.FrozenCount
            _wizardService.DefineTemplateAssociatedPrintVariables(e)
            Dim printableGridWrapper As New GridWrapper(gridControl, Nothing)
            ' Frozen columns are cleared before the grid is turned into metafiles. The metafiles
            ' are sized to the width and height of the report's Table.MetaFile variable.
            gridControl.Cols.FrozenCount = 0
            Dim listMetafiles As ArrayList = CreateMetafiles(gridControl, e.GetVariableProperty("Table.MetaFile", VariableProperties.VariableWidth), e.GetVariableProperty("Table.MetaFile", VariableProperties.VariableHeight))
            Dim metaFile As Imaging.Metafile
            ' Each metafile becomes its own table row in the report section.
            For Each metaFile In listMetafiles
                e.TableRows.AddTableRow().SetColumnVariable("Table.MetaFile", metaFile)
            Next
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Overloads Shared Sub DoModal(ByVal ownerForm As System.Windows.Forms.Form, ByVal wizardService As WizardService)
        ' Using disposes the dialog, including the list view it hosts, once ShowDialog returns.
        Using cycleRunDialogObject As New CycleRunDialog(wizardService)
            'Set the owner window icon onto the local form's icon 
            cycleRunDialogObject.Icon = ControlSoftware.MainForm.Icon
            wizardService.SetWizardPosition(cycleRunDialogObject)
            wizardService.SetWizardCaption(cycleRunDialogObject)
            cycleRunDialogObject.ShowDialog(ownerForm)
        End Using
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            Solrato.Help.HelpManager.Instance.ShowHelp(Me, HelpNavigator.Topic, "ApplicationManagement_CycleRunList")
        Catch ex As Exception
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _printButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _printButton.Click
        Try
            Dim config As New Solrato.Windows.Forms.ReportControl.ReportConfiguration
            config.AddReportSection("CycleRunList", "Cycle Run List", Nothing, True)
            ' DefinePrintRackPositionsSectionData is the callback that fills the CycleRunList
            ' section added on the line above.
            ControlSoftware.PrintReport(config, AddressOf DefinePrintRackPositionsSectionData, False, True)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

End Class
