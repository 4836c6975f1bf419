''' <summary>
''' Provides one shared floating status window that serves whichever ReferenceLine last called Show.
''' Calls from any other line are ignored. The Instance property creates the form on demand with
''' mainForm_gb as its owner, and closing the form clears the instance so the next access builds a
''' new one. When the form is moved, its location is written back to the active line. The form grows
''' to fit longer status text, and RestoreOriginalSize shrinks it back.
''' </summary>
Public Class ReferenceLineForm
  Private Shared _instance_st As ReferenceLineForm
  Private Shared _activeReferenceLine As ReferenceLine
  Private _originalSize As Size

  Public Shared ReadOnly Property Instance() As ReferenceLineForm
    Get
      If _instance_st Is Nothing Then
        _instance_st = New ReferenceLineForm()
        _instance_st.Owner = mainForm_gb
      End If
      Return _instance_st
    End Get
  End Property

  Public Shared Sub ShowStatus(ByVal referenceLine As ReferenceLine, ByVal message As String)
    ' Only the line that currently owns the form, and only while it is Active, may change the
    ' text.
    If referenceLine Is _activeReferenceLine AndAlso _
        _activeReferenceLine.Active Then
      Instance.MyShowStatus(message)
    End If
  End Sub

  Public Shared Overloads Sub Show(ByVal referenceLine As ReferenceLine)

    ' The caller becomes the owner even when it is not Active; the form is then simply not shown.
    _activeReferenceLine = referenceLine
    If _activeReferenceLine.Active Then
      Instance.Show()
      UpdatePosition(referenceLine)
    End If
  End Sub

  Public Shared Sub RestoreOriginalSize()
    If _activeReferenceLine IsNot Nothing _
        AndAlso _activeReferenceLine.Active Then
      Instance.Size = Instance._originalSize
    End If
  End Sub

  Public Shared Sub UpdatePosition(ByVal referenceLine As ReferenceLine)
    If referenceLine Is _activeReferenceLine AndAlso _
        _activeReferenceLine.Active Then
      Instance.Location = referenceLine.UpperLeftWindowPosition
    End If
  End Sub

  Public Shared Overloads Sub Hide(ByVal referenceLine As ReferenceLine)
    ' A hide request from a line that does not own the form is ignored.
    If referenceLine Is _activeReferenceLine Then
      Instance.Hide()
    End If
  End Sub

  '----------------------------------------------------------------------------------
  ' MoveActiveReferenceLineToX
  '
  ' Description: 
  '    Move the active reference line to a specific x location.
  '
  '----------------------------------------------------------------------------------
  Public Shared Sub MoveActiveReferenceLineToX(ByVal x As Double)
    If Not (_activeReferenceLine Is Nothing) Then
      _activeReferenceLine.MoveToX(x)
    End If
  End Sub

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    '  Save original size
    _originalSize = Me.Size
    _statusLabel.Text = ""
  End Sub

  ''' <summary>
  ''' Grows the form by the amount the measured text exceeds the client area; it never shrinks the
  ''' form.
  ''' </summary>
  Private Sub MyShowStatus(ByVal message As String)
    _statusLabel.Text = message
    Dim g As Graphics = _statusLabel.CreateGraphics()
    Dim stringSize As SizeF = g.MeasureString(message, _statusLabel.Font)
    If stringSize.Height > Me.ClientSize.Height Then
      Me.Height = Me.Height - Me.ClientSize.Height + _
                  System.Math.Ceiling(stringSize.Height)
    End If
    If stringSize.Width > Me.ClientSize.Width Then
      Me.Width = Me.Width - Me.ClientSize.Width + _
                  System.Math.Ceiling(stringSize.Width)
    End If
    g.Dispose()
  End Sub

  Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
    MyBase.OnLocationChanged(e)
    ' Only positions of a visible form are written back, so the line keeps its last placement
    ' while the form is hidden.
    If Not (_activeReferenceLine Is Nothing) AndAlso _
        Me.Visible Then
      _activeReferenceLine.UpperLeftWindowPosition = Me.Location
    End If
  End Sub

  Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
    Try
      If _activeReferenceLine IsNot Nothing _
          AndAlso _activeReferenceLine.Active() Then
        ' Closing the form turns the line off, which deletes its cursors, and then refreshes the
        ' sensorgram's controls.
        _activeReferenceLine.Visible = False
        _activeReferenceLine.UpdateUserInterface()
      End If

      'avoid memory leak
      _instance_st = Nothing

      ' Clearing the shared instance makes Instance create a fresh form on the next access.
      MyBase.OnClosed(e)
    Catch ex As Exception
      ExceptionDialogBox.ShowDialog(ex)
    End Try
  End Sub
End Class
