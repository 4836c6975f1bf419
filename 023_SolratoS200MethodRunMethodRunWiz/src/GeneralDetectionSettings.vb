' Lets the user choose the detection setting from a combo box filled with the available
' detections, preselecting the one currently selected and passing each new choice to SetDetection.
Imports Solrato.ExceptionManagement
Imports Solrato.MethodRun.Util
Imports Solrato.S200.WizardsUtil.DetectionHandler

Public Class GeneralDetectionSettings
    Inherits System.Windows.Forms.UserControl


#Region " Constants "

    Private Const _DETECTION_TEXT As String = "Detection"

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Initialize()
    End Sub

#End Region

    ''' <summary>
    ''' If no key converts to the selected detection, the index stays 0 and the first item is
    ''' chosen. Setting SelectedIndex after the list is refilled raises SelectedIndexChanged, so
    ''' SetDetection also runs during construction.
    ''' </summary>
    Private Sub Initialize()
        Dim list As KeyValueList = GetAvailableDetections()
        Dim selectedDetectionIndex As Int32
        Dim selectedDetection As Detection = GetSelectedDetection()

        _detectionComboBox.Items.Clear()

        For i As Int32 = 0 To list.Count - 1
            _detectionComboBox.Items.Add(list(i).Key)
            'Get the index of the selected detection reading
            If (ConvertDetectionKeyToDetectionEnumValue(CStr(list(i).Key)) = selectedDetection) Then
                selectedDetectionIndex = i
            End If
        Next

        _detectionComboBox.SelectedIndex = selectedDetectionIndex

    End Sub

#Region " Event Handlers "

    Private Sub _detectionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _detectionComboBox.SelectedIndexChanged

        Try
            SetDetection(_detectionComboBox.Text)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.FindForm(), ex)
        End Try

    End Sub
#End Region

End Class
