Namespace My.Resources

    ''' <summary>
    ''' The string resources of WizardsUtil (Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Solrato.S200.WizardsUtil.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property MessgePublishedEarlyT100TemplatesCanNotBeUsed() As String
            Get
                Return ResourceManager.GetString("MessgePublishedEarlyT100TemplatesCanNotBeUsed")
            End Get
        End Property

        Friend ReadOnly Property CaptionPublishedEarlyT100TemplatesCanNotBeUsed() As String
            Get
                Return ResourceManager.GetString("CaptionPublishedEarlyT100TemplatesCanNotBeUsed")
            End Get
        End Property

        Friend ReadOnly Property MessagePublishedNTAChipWithoutLigandCapture() As String
            Get
                Return ResourceManager.GetString("MessagePublishedNTAChipWithoutLigandCapture")
            End Get
        End Property

        Friend ReadOnly Property CaptionPublishedNTAChipWithoutLigandCapture() As String
            Get
                Return ResourceManager.GetString("CaptionPublishedNTAChipWithoutLigandCapture")
            End Get
        End Property

        Friend ReadOnly Property MessageNTAChipWithoutLigandCapture() As String
            Get
                Return ResourceManager.GetString("MessageNTAChipWithoutLigandCapture")
            End Get
        End Property

        Friend ReadOnly Property CaptionNTAChipWithoutLigandCapture() As String
            Get
                Return ResourceManager.GetString("CaptionNTAChipWithoutLigandCapture")
            End Get
        End Property
    End Module
End Namespace
