Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Started as "DipCheck.exe /FILE=path /RUNNAME=name" (View Dips of the control software)
        ''' the program shows the dips of that file; started without /FILE= it reads dips from the
        ''' instrument, or with /DETECTOR shows the detector view (DetectorViewForm) read from the instrument.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            ' The arguments are joined again, because the caller does not quote a path or run
            ' name holding spaces.
            Dim arguments As String = String.Join(" ", CommandLineArgs.ToArray())
            Dim fileStart As Integer = arguments.IndexOf("/FILE=", StringComparison.OrdinalIgnoreCase)
            If fileStart = -1 Then
                If arguments.IndexOf("/DETECTOR", StringComparison.OrdinalIgnoreCase) <> -1 Then Me.MainForm = New Global.DipCheck.DetectorViewForm() Else Me.MainForm = New Global.DipCheck.ReadDipsFromInstrumentForm()
                Return
            End If
            Dim filePath As String = arguments.Substring(fileStart + 6)
            Dim runName As String = ""
            Dim runStart As Integer = filePath.IndexOf(" /RUNNAME=", StringComparison.OrdinalIgnoreCase)
            If runStart <> -1 Then
                runName = filePath.Substring(runStart + 10)
                filePath = filePath.Substring(0, runStart)
            End If
            Dim viewForm As New Global.DipCheck.ViewFromFileForm()
            viewForm.LoadFile(filePath, runName)
            Me.MainForm = viewForm
        End Sub

    End Class

End Namespace
