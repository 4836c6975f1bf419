' Base form that, once shown, imports sample information automatically when the control software
' enables it and the derived form reports no samples yet; subclasses supply the count and the
' import.
Imports Solrato.S200.Control.ApplicationManagement

Public MustInherit Class AutoSampleImportHandler
    Inherits Windows.Forms.CloseableBaseForm


    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        Try
            MyBase.OnShown(e)
            If ControlSoftware.AutomaticSampleInformationImportEnabled Then
                Refresh()
                ' The import runs only when the count is zero, so reopening a form that already
                ' holds samples leaves them alone.
                If GetNumberOfSamples() = 0 Then
                    ImportSampleValues()
                End If
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Protected MustOverride Function GetNumberOfSamples() As Integer
    Protected MustOverride Sub ImportSampleValues()
End Class
