Namespace My.Resources

    ''' <summary>
    ''' The designer's string resources (Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Solrato.MethodRun.Designer.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property MoveUpTooltipText() As String
            Get
                Return ResourceManager.GetString("MoveUpTooltipText")
            End Get
        End Property

        Friend ReadOnly Property MoveDownTooltipText() As String
            Get
                Return ResourceManager.GetString("MoveDownTooltipText")
            End Get
        End Property
    End Module
End Namespace
