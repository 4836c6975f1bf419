''' <summary>
''' Gives shared, read-only access to localized texts from the project resources: three message and
''' caption pairs for warnings about published templates and NTA chips used without ligand capture.
''' Each getter reads the resource string at the time of access, so the text follows the resource
''' culture in effect. Nothing is cached.
''' </summary>
Public Class CommonSettings
    Public Shared ReadOnly Property MessgePublishedTemplateFromEarlyT100() As String
        Get
            Return My.Resources.Resources.MessgePublishedEarlyT100TemplatesCanNotBeUsed
        End Get
    End Property
    Public Shared ReadOnly Property CaptionPublishedTemplateFromT100() As String
        Get
            Return My.Resources.Resources.CaptionPublishedEarlyT100TemplatesCanNotBeUsed
        End Get
    End Property

    Public Shared ReadOnly Property MessagePublishedNTAChipWithoutLigandCapture() As String
        Get
            Return My.Resources.Resources.MessagePublishedNTAChipWithoutLigandCapture
        End Get
    End Property
    Public Shared ReadOnly Property CaptionPublishedNTAChipWithoutLigandCapture() As String
        Get
            Return My.Resources.Resources.CaptionPublishedNTAChipWithoutLigandCapture
        End Get
    End Property

    Public Shared ReadOnly Property MessageNTAChipWithoutLigandCapture() As String
        Get
            Return My.Resources.Resources.MessageNTAChipWithoutLigandCapture
        End Get
    End Property
    Public Shared ReadOnly Property CaptionNTAChipWithoutLigandCapture() As String
        Get
            Return My.Resources.Resources.CaptionNTAChipWithoutLigandCapture
        End Get
    End Property
End Class
