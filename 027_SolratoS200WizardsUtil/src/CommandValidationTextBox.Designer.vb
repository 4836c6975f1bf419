Partial Class CommandValidationTextBox
    Inherits System.Windows.Forms.TextBox

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If Not _disposed Then
            If (_captureCommand IsNot Nothing) Then
                _captureCommand = Nothing
            End If
            If (_enhancementCommand IsNot Nothing) Then
                _enhancementCommand = Nothing
            End If
            If (_sampleCommand IsNot Nothing) Then
                _sampleCommand = Nothing
            End If
            If (_regenerationCommand IsNot Nothing) Then
                _regenerationCommand = Nothing
            End If
            If (_message IsNot Nothing) Then
                _message = Nothing
            End If
            If (_parentForm IsNot Nothing) Then
                _parentForm = Nothing
            End If
        End If
        _disposed = True
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
