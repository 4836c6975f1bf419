Imports System.Xml

Public NotInheritable Class MainFormView

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when the argument file loads as XML, which selects sample import;
    ''' otherwise positions are updated and False is returned.
    ''' </summary>
    Public Shared Function OnProgramInitialize() As Boolean
        Dim xmlDocument As New XmlDocument()
        ' With no resolver, external DTDs or entities referenced by the argument file are not
        ' fetched.
        xmlDocument.XmlResolver = Nothing
        Try
            xmlDocument.Load(ProgramSettings.ArgumentFilePath)
            '// If the above does not throw an exception everything is ok since our input file seems to 
            '// be a S200 export file.
            ProgramSettings.ProgramMode = ProgramModeType.SampleInformation
        Catch ex As Exception
            '// If an exception is thrown we assume it is due to the fact that we dont have a valid file
            '// to actually do a sample information import. In this case we assume we get a argument file
            '// containing information about the position.
            ProgramSettings.ProgramMode = ProgramModeType.PositionInformaiton
        Finally
            xmlDocument = Nothing
        End Try

        If ProgramSettings.ProgramMode = ProgramModeType.PositionInformaiton Then

            PositionDataHandler.UpdatePositionInformation()

            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows a message and returns False when no mode is set or sample reading fails; position data
    ''' is loaded only after both checks pass.
    ''' </summary>
    Public Shared Function OnMainFormLoad() As Boolean

        '// Display a message if no path is available.
        If ProgramSettings.ProgramMode = ProgramModeType.Undefined Then
            MessageBox.Show(My.Resources.NO_VALID_PATH, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If Not SampleDataHandler.ReadSampleInformation Then
            MessageBox.Show(My.Resources.FAILED_TO_READ_SAMPLE_INFO, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        '// Read the necessary position information
        PositionDataHandler.LoadPositionInformation(ProgramSettings.SampleInformation)

        Return True
    End Function

End Class
