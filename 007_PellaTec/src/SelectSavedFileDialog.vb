' Dialog that lets the user pick a previously saved file name. On load it shows the argument path,
' runs SavedFileHandler.CleanUpList and then lists the names in My.Settings.FileNames; choosing
' Open with a selection stores the name in SelectedFile and closes with OK, while Cancel closes
' with Cancel. Each handler shows any exception with its stack trace in a message box instead of
' letting it escape.
Imports Solrato.Data.DataModel

Public NotInheritable Class SelectSavedFileDialog

#Region "Events"
    Public Event FileSelectionUpdated As EventHandler
#End Region

#Region "Properties"
    Public Property SelectedFile As String
        Get
            Return _selectedFile
        End Get
        Set(value As String)
            _selectedFile = value
        End Set
    End Property
    Private _selectedFile As String
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()
        ' Nothing is selected yet, so Open starts disabled.
        _openButton.Enabled = (_filesListBox.SelectedIndex > -1)
    End Sub
#End Region

#Region "On Load"
    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        Try
            _argumentTextBox.Text = ProgramSettings.ArgumentFilePath

            ' Cleanup runs before the settings list is read, so the list box shows its result.
            SavedFileHandler.CleanUpList()

            '// Read the list
            Dim enumerator As Specialized.StringEnumerator = My.Settings.FileNames.GetEnumerator()
            Do While enumerator.MoveNext()
                Dim ele As String = enumerator.Current
                _filesListBox.Items.Add(ele)
            Loop

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub _filesListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _filesListBox.SelectedIndexChanged
        Try
            ' Keeps Open enabled only while an item is selected.
            _openButton.Enabled = (_filesListBox.SelectedIndex > -1)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    Private Sub _openButton_Click(sender As Object, e As EventArgs) Handles _openButton.Click
        Try
            ' An empty Text means no item is chosen, so the dialog stays open.
            If Not String.IsNullOrEmpty(_filesListBox.Text) Then
                _selectedFile = _filesListBox.Text
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub

    Private Sub _cancelButton_Click(sender As Object, e As EventArgs) Handles _cancelButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & Environment.NewLine & ex.StackTrace, Me.Text)
        End Try
    End Sub
#End Region

End Class
