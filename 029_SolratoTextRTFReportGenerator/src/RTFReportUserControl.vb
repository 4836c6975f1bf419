' Hosts a read-only report view made of a rich text box, a page browser and a main toolbar with
' Save and Print buttons. Assigning RTFReport attaches the report to the page browser, which fills
' the rich text box, and enables the controls; until then the constructor keeps them disabled.
' Save and Print clicks first raise a cancellable event and then either save to a chosen .rtf file
' or print through the report.
Imports Solrato.ExceptionManagement
Imports System.ComponentModel

Partial Public Class RTFReportUserControl

#Region "Member variables"
    Private _rtfReport As RTFReport = Nothing
    Private _flatStyle As Boolean = True
#End Region

#Region "Event Declarations"
    ''' <summary>
    ''' Both events receive a CancelEventArgs that starts at False; a handler that sets Cancel stops
    ''' the built-in save or print.
    ''' </summary>
    Public Event SaveButtonClick(ByVal sender As Object, ByVal cancelEventArgs As System.ComponentModel.CancelEventArgs)
    Public Event PrintButtonClick(ByVal sender As Object, ByVal cancelEventArgs As System.ComponentModel.CancelEventArgs)
#End Region

#Region "Properties"
    Public Property RTFReport() As RTFReport
        Get
            Return _rtfReport
        End Get
        Set(ByVal Value As RTFReport)
            _rtfReport = Value
            ' Nothing only disables the buttons and the browser; the text and the page buttons
            ' from an earlier report stay in place.
            If Value Is Nothing Then
                _printToolBarButton.Enabled = False
                _saveToolBarButton.Enabled = False
                _pageBrowserUserControl.Enabled = False
            Else
                _pageBrowserUserControl.AttachToRTFReportAndRichTextBox(Value, _richTextBox)
                _printToolBarButton.Enabled = True
                _saveToolBarButton.Enabled = True
                _pageBrowserUserControl.Enabled = True
            End If
        End Set
    End Property

    Public Property PrintButtonVisible() As Boolean
        Get
            Return _printToolBarButton.Visible
        End Get
        Set(ByVal Value As Boolean)
            _printToolBarButton.Visible = Value
        End Set
    End Property

    Public Property SaveButtonVisible() As Boolean
        Get
            Return _saveToolBarButton.Visible
        End Get
        Set(ByVal Value As Boolean)
            _saveToolBarButton.Visible = Value
        End Set
    End Property

    Public Property Appearance() As RTFReportAppearance
        Get
            ' Read back from the page browser, which the setter keeps in step with the main
            ' toolbar and the text box border.
            Return _pageBrowserUserControl.Appearance
        End Get
        Set(ByVal Value As RTFReportAppearance)
            _pageBrowserUserControl.Appearance = Value
            If Value = RTFReportAppearance.Flat Then
                _mainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
                _richTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Else
                _mainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Normal
                _richTextBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            End If
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _saveToolBarButton.Enabled = False
        ' Nothing can be saved, printed or browsed until a report is assigned through the
        ' RTFReport property.
        _printToolBarButton.Enabled = False
        _pageBrowserUserControl.Enabled = False
    End Sub

#Region "Save"
    Private Sub SaveReport()
        Dim saveFileDialog As New SaveFileDialog()

        Try
            With saveFileDialog
                ' AddExtension with DefaultExt appends .rtf when the user leaves it out, and
                ' OverwritePrompt asks before an existing file is replaced.
                .CheckPathExists = True
                .AddExtension = True
                .DefaultExt = "rtf"
                .Filter = "RTF-format (*.rtf)|*.rtf"
                .OverwritePrompt = True
                .Title = "Save Report"
                If .ShowDialog(Me) = DialogResult.OK Then
                    ' Writing is left to the report; a cancelled dialog writes nothing.
                    _rtfReport.SaveFile(.FileName)
                End If
            End With

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        Finally
            ' Disposed in Finally so the dialog is released on success, on cancel and on error
            ' alike.
            saveFileDialog.Dispose()
        End Try
    End Sub

#End Region

#Region "Toolbar button handling"
    Private Sub _mainToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles _mainToolBar.ButtonClick
        Dim cancelEventArgs As CancelEventArgs

        Try
            cancelEventArgs = New CancelEventArgs(False)
            ' Buttons are told apart by ImageIndex, so the Save and Print buttons need different
            ' image indexes; if both matched, the Save case would win.
            Select Case e.Button.ImageIndex
                Case _saveToolBarButton.ImageIndex
                    RaiseEvent SaveButtonClick(Me, cancelEventArgs)
                    ' Saving runs only if no handler cancelled and a report is assigned.
                    If Not cancelEventArgs.Cancel AndAlso Not _rtfReport Is Nothing Then
                        SaveReport()
                    End If
                Case _printToolBarButton.ImageIndex
                    RaiseEvent PrintButtonClick(Me, cancelEventArgs)
                    If Not cancelEventArgs.Cancel AndAlso Not _rtfReport Is Nothing Then
                        ' Printing is left to the report, which is given the parent form and this
                        ' control's PrintDialog.
                        _rtfReport.ShowPrintDialogAndPrint(Me.ParentForm, _printDialog)
                    End If
                ' Any other button shows an error box instead of being silently ignored.
                Case Else
                    System.Windows.Forms.MessageBox.Show(Me.ParentForm, "Unhandled toolbar button", Me.Text, _
                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End Select

        Catch ex As Exception
            ' Exceptions from handlers, saving or printing are shown in a dialog owned by the
            ' parent form.
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

End Class
