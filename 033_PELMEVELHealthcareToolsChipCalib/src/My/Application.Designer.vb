Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PELMEVEL.Healthcare.Tools.ChipCalibration.CalibChFrm
        End Sub

    End Class

End Namespace
