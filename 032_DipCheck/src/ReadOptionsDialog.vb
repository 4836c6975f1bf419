' Shows a modal dialog that edits one DipSettings object through three user controls: pixel chart,
' row chart and detector rows. On load, each control is initialized from the settings given to the
' constructor. OK runs the checks in order and stops at the first failure. When all checks pass,
' or the user accepts the row-exclusion warning, each control saves into the same settings object
' and the dialog closes with OK. The parameterless constructor leaves the settings unset, so the
' controls would be handed Nothing.
Option Explicit On 
Option Strict On

Imports Solrato.ExceptionManagement
Imports System.Windows.Forms

Public Class ReadOptionsDialog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' This is the same instance the caller passed in; every control is initialized from it and
	''' saved back into it.
	''' </summary>
	Private _dipSettings As DipSettings

    <CLSCompliant(False)> _
    Public Sub New(ByVal dipSettings As DipSettings)
        ' Chains to the parameterless constructor so InitializeComponent runs before the settings
        ' are stored.
        Me.New()
        Me._dipSettings = dipSettings
    End Sub

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#Region " Event Handlers "

    Private Sub ReadOptionsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        Try
            ' If one Init throws, the error is shown in a dialog and the controls after it stay
            ' uninitialized.
            Me._pixelChartUserControl.Init(Me._dipSettings)
            Me._rowChartUserControl.Init(Me._dipSettings)
            Me._detectorRowsUserControl.Init(Me._dipSettings)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _cancelButton.Click
        Try
            ' Any error raised while closing on Cancel is ignored.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _okButton.Click
        Try
            ' Each failed check shows a message and exits, leaving the dialog open with nothing
            ' saved.
            If Not Me._pixelChartUserControl.Verify() Then
                MessageBox.Show("It is not possible to save because of invalid pixel selections on the Pixel Chart tab.", Me.Text, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If Not Me._rowChartUserControl.Verify() Then
                MessageBox.Show("It is not possible to save because of invalid row selections on the Row Chart tab.", Me.Text, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If Not Me._pixelChartUserControl.VerifyIntervals() Then
                MessageBox.Show("Average calculation in the Pixel Chart is not supported.", Me.Text, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' This check alone can be overridden: OK carries on to saving, while Cancel returns to
            ' the dialog.
            If Not Me._rowChartUserControl.VerifyIntervals(Me._detectorRowsUserControl) Then
                If MessageBox.Show("You are using a sequence of detector rows for average calculation " _
                & ControlChars.NewLine & "in the row Chart tab. Some of the rows will be excluded from the calculation " _
                & ControlChars.NewLine & "because they have not been selected in the Detector Rows tab.", Me.Text, _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            ' Saves run in this order; if one throws, the earlier saves are already applied to the
            ' settings while the dialog stays open.
            Me._detectorRowsUserControl.Save(Me._dipSettings)
            Me._rowChartUserControl.Save(Me._dipSettings)
            Me._pixelChartUserControl.Save(Me._dipSettings)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region


End Class
