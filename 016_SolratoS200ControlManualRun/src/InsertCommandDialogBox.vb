' Shows a modal dialog where the user picks one command type to insert from an owner-drawn combo
' box of placeholder command objects. DoModal creates the dialog, fills the list through
' InitializeDialog, and returns the chosen CommandTypes only when the dialog closes with OK,
' otherwise None. Each list row draws itself through CommandBase.DrawItem. The OK handler saves
' the selected index in a shared field so the next dialog opens on the same entry.
Imports Solrato.S200.Control.ApplicationManagement

Public Class InsertCommandDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region "Private variables/constants"
    Private _selectedCommandType As CommandTypes = CommandTypes.None

    ''' <summary>
    ''' Shared, so it lasts across dialog instances; the start value 2 selects the third item added,
    ''' the InjectCommand placeholder.
    ''' </summary>
    Private Shared _lastSelectedIndex As Integer = 2
#End Region

#Region "Public events, properties and methods"
    Public Shared Function [DoModal](ByVal parent As Form) As CommandTypes
        Using dialog As New InsertCommandDialogBox

            dialog.InitializeDialog()
            If dialog.ShowDialog(parent) = DialogResult.OK Then
                ' The private field can still be read here because the Using block has not yet
                ' disposed the dialog.
                Return dialog._selectedCommandType
            Else
                Return CommandTypes.None
            End If
        End Using
    End Function

#End Region

#Region "Private methods"

    Private Sub InitializeDialog()
        Dim c As FlowCommand = FlowCommand.CreatePlaceholderObject
        Using g As Graphics = _insertCommandComboBox.CreateGraphics
            ' Only the first placeholder is measured, so every row gets its height.
            _insertCommandComboBox.ItemHeight = c.MeasureItem(g).Height
        End Using
        With _insertCommandComboBox.Items
            .Clear()
            .Add(c)
            .Add(FlowpathCommand.CreatePlaceholderObject)
            .Add(InjectCommand.CreatePlaceholderObject)
            .Add(RegenerationCommand.CreatePlaceholderObject)
            .Add(NewCycleCommand.CreatePlaceholderObject)
            .Add(WaitCommand.CreatePlaceholderObject)
        End With
        ' Set after the list is filled so the saved index refers to the new items.
        _insertCommandComboBox.SelectedIndex = _lastSelectedIndex
    End Sub

#End Region

#Region "Event handlers"

    Private Sub _insertCommandComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _insertCommandComboBox.DrawItem
        Try
            e.DrawBackground()
            Dim rect As Rectangle = e.Bounds
            ' Example: with 16-pixel images the left strip is 18 pixels wide and is repainted with
            ' the window brush, so the image area is not highlighted.
            rect.Width = 2 + ManualRunControl.Instance._imageList.ImageSize.Width
            e.Graphics.FillRectangle(SystemBrushes.Window, rect)
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()
            ' An index of -1 means there is no item to draw, so only the background and focus are
            ' painted.
            If e.Index < 0 Then Return
            CType(_insertCommandComboBox.Items(e.Index), CommandBase).DrawItem(e.Graphics, e.ForeColor, e.Bounds, False)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            If _insertCommandComboBox.SelectedItem Is Nothing Then
                ControlSoftware.MessageBox(Me, "Select the command type to insert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                _insertCommandComboBox.Focus()
                Return
            End If

            _lastSelectedIndex = _insertCommandComboBox.SelectedIndex
            _selectedCommandType = CType(_insertCommandComboBox.SelectedItem, CommandBase).CommandType
            ' Setting DialogResult closes the modal dialog, and DoModal then reads the stored
            ' type.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.InsertCommandDialogBox)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try
    End Sub

#End Region

End Class
