' Modal dialog that waits for an external import process to finish. A timer animates an image
' sequence and polls the process, and it closes the dialog with OK once the process has exited.
' DoModal assigns the process before showing the dialog and turns OK into True. Cancel closes with
' Abort while the process is still running. The import type only chooses the caption and the info
' text.
#Region "Imports"
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms.Grid

Imports Solrato.S200.SharedModules
Imports Solrato.SharedModules.ApplicationSettings
Imports Solrato.SharedModules.DataCollection
Imports Solrato.SharedModules.IdentityConstants
Imports Solrato.SharedModules.StringMgr
Imports Solrato.S200.PublishedProceduresManagement
Imports Solrato.S200.Control.DataManagement
Imports Solrato.Data.ControlDataManagement

#End Region

Partial Public Class WaitingForImportDialogBox

    Enum ImportType
        rackPositions
        sampleData
    End Enum

    Private _waitForProcess As New Process

    Private Const RACK_POSITOINS_INFO As String = "Waiting for rack position import program..."
    Private Const RACK_POSITIONS_DIALOG_TEXT As String = "Importing Positions"

    Private Const SAMPLE_DATA_INFO As String = "Waiting for sample data import program..."
    Private Const SAMPLE_DATA_DIALOG_TEXT As String = "Importing Sample Data"

    Public Shared Function DoModal(ByVal parent As Form, ByVal waitForProcess As Process, ByVal type As ImportType) As Boolean
        Dim d As New WaitingForImportDialogBox(type)
        ' This must be set before ShowDialog because the first tick already polls it; passing
        ' Nothing makes the first tick close the dialog with OK.
        d._waitForProcess = waitForProcess
        If d.ShowDialog(parent) = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub New(ByVal type As ImportType)
        MyBase.New()
        InitializeComponent()

        Select Case type
            Case ImportType.rackPositions
                Me.Text = RACK_POSITIONS_DIALOG_TEXT
                _infoLabel.Text = RACK_POSITOINS_INFO
            Case ImportType.sampleData
                Me.Text = SAMPLE_DATA_DIALOG_TEXT
                _infoLabel.Text = SAMPLE_DATA_INFO
        End Select
    End Sub

    Private Sub _animationAndPollTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _animationAndPollTimer.Tick
        Try
            ' Static keeps the frame index between ticks; with four images it cycles 0, 1, 2, 3,
            ' then back to 0.
            Static i As Int32 = 0
            If _waitForProcess Is Nothing OrElse _waitForProcess.HasExited Then
                _animationAndPollTimer.Stop()
                ' Setting DialogResult on a modal form closes it.
                DialogResult = DialogResult.OK
            Else
                _animationPictureBox.Image = _animationImageList.Images(i)
                i += 1
                If i >= _animationImageList.Images.Count Then
                    i = 0
                End If
            End If
        Catch ex As Exception
            ' Stopping the timer while the message box is open keeps further ticks from stacking
            ' more messages; polling resumes afterwards.
            _animationAndPollTimer.Stop()
            ControlSoftware.ShowExceptionMessage(Me, ex)
            _animationAndPollTimer.Start()
        End Try
    End Sub

    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Try
            _animationAndPollTimer.Stop()
            ' A process that finished just as Cancel was pressed still counts as a completed
            ' import.
            If _waitForProcess.HasExited Then
                DialogResult = DialogResult.OK
            Else
                DialogResult = DialogResult.Abort
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        ' Stops polling so that no tick runs against a form that is closing.
        _animationAndPollTimer.Stop()
    End Sub

End Class
