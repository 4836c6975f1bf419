' Holds shared, process-wide settings that the startup code reads and writes: OnProgramInitialize
' loads ArgumentFilePath as XML to choose ProgramMode, OnMainFormLoad stops when the mode is still
' Undefined, and SampleInformation is passed on to load position data. Because every member is
' Shared and the constructor is private, all callers see one copy of this state.
Imports Solrato.Data.DataModel

Public NotInheritable Class ProgramSettings

    Private Shared _argumentFilePath As String
    Public Shared Property ArgumentFilePath() As String
        Get
            Return _argumentFilePath
        End Get
        Set(value As String)
            _argumentFilePath = value
        End Set
    End Property

    Private Shared _sampleInformation As sampleData
    Public Shared Property SampleInformation() As sampleData
        Get
            Return _sampleInformation
        End Get
        Set(value As sampleData)
            _sampleInformation = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Undefined, since that is the enum's zero member.
    ''' </summary>
    Private Shared _programMode As ProgramModeType
    Public Shared Property ProgramMode() As ProgramModeType
        Get
            Return _programMode
        End Get
        Set(value As ProgramModeType)
            _programMode = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection; the setter replaces the instance, so references taken earlier
    ''' keep the old one.
    ''' </summary>
    Private Shared _assaySteps As New Collections.ObjectModel.Collection(Of AssayStep)
    Public Shared Property AssaySteps() As Collections.ObjectModel.Collection(Of AssayStep)
        Get
            Return _assaySteps
        End Get
        Set(value As Collections.ObjectModel.Collection(Of AssayStep))
            _assaySteps = value
        End Set
    End Property

    Private Shared _sampleRackType As RackType
    Public Shared Property SampleRackType() As RackType
        Get
            Return _sampleRackType
        End Get
        Set(value As RackType)
            _sampleRackType = value
        End Set
    End Property

    Private Shared _reagentRackType As RackType
    Public Shared Property ReagentRackType() As RackType
        Get
            Return _reagentRackType
        End Get
        Set(value As RackType)
            _reagentRackType = value
        End Set
    End Property

    Private Sub New()
    End Sub

End Class
