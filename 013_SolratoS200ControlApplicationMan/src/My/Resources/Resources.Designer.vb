Namespace My.Resources

    ''' <summary>
    ''' Strings of Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("Solrato.S200.Control.ApplicationManagement.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend ReadOnly Property FailedToUseSavedPositions() As String
            Get
                Return ResourceManager.GetString("FailedToUseSavedPositions")
            End Get
        End Property

        Friend ReadOnly Property FailedToUseSavedPositionsRackDoesNotMeetRequirements() As String
            Get
                Return ResourceManager.GetString("FailedToUseSavedPositionsRackDoesNotMeetRequirements")
            End Get
        End Property

    End Module

End Namespace
