Imports System.Windows.Forms
Imports Solrato.Windows.Forms

''' -----------------------------------------------------------------------------
''' Project	 : Solrato.S200.Control
''' Class	 : SensorgramTitleDialogBox
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Summary of SensorgramTitleDialogBox.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Friend Class SensorgramTitleDialogBox
    Inherits CloseableBaseForm

    Private _title As String

#Region "Constructors"
    ' ------------------------------------------------------------------------
    ' Method    : DoModal
    ' Class	    : SensorgramTitleDialogBox
    ' ------------------------------------------------------------------------
    ''' <summary>
    ''' Create new class and then invoke as a modal dialog
    ''' </summary>
    ''' <param name="title"></param>
    ''' <remarks> 
    ''' </remarks>
    ''' <returns>True if data changed in form</returns>
    ''' 
    Public Shared Function DoModal( _
                ByVal parentForm As Form, ByRef title As String) As Boolean

        Dim dlgBox As New SensorgramTitleDialogBox
        Try

        dlgBox._title = title
        dlgBox._titleTextBox.Text = title
        dlgBox._titleTextBox.MaxLength = 80
        dlgBox._titleTextBox.SelectAll()

        ' show dialog box
        If dlgBox.ShowDialog(parentForm) = DialogResult.OK Then
            ' check if data has changed
            If title = dlgBox._title Then
                Return False
            Else
                title = dlgBox._title
                Return True
            End If
        Else
            dlgBox.Dispose()
            dlgBox = Nothing
            Return False
        End If
        Finally
            If dlgBox IsNot Nothing Then dlgBox.Dispose()
        End Try
    End Function

    ' ------------------------------------------------------------------------
    ' Method    : New
    ' Class	    : SensorgramTitleDialogBox
    ' ------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes a new instance of SensorgramTitleDialogBox.
    ''' </summary>
    ''' <remarks> 
    ''' </remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Private Methods"


    ' ------------------------------------------------------------------------
    ' Method    : _okButton_Click
    ' Class	    : SensorgramTitleDialogBox
    ' ------------------------------------------------------------------------
    ''' <summary>
    ''' Handles click event on the ok push button.
    ''' </summary>
    ''' <param name="sender"> 
    ''' </param>
    ''' <param name="e"> 
    ''' </param>
    ''' <remarks> 
    ''' </remarks>
    Private Sub _okButton_Click( _
            ByVal sender As Object, _
            ByVal e As EventArgs _
        ) Handles _okButton.Click
        Try
            _title = _titleTextBox.Text
            ' user clicked ok button; close form
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' display error message
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ' ------------------------------------------------------------------------
    ' Method    : _helpButton_Click
    ' Class	    : SensorgramTitleDialogBox
    ' ------------------------------------------------------------------------
    ''' <summary>
    ''' Handles click event on the help push button.
    ''' </summary>
    ''' <param name="sender"> 
    ''' </param>
    ''' <param name="e"> 
    ''' </param>
    ''' <remarks> 
    ''' </remarks>
    Private Sub _helpButton_Click( _
            ByVal sender As Object, _
            ByVal e As EventArgs _
        ) Handles _helpButton.Click
        Try
            ' show help
            MyShowHelpTopic(Me, HelpTopics.SensorgramTitle)
        Catch ex As Exception
            ' display error message
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub
#End Region

End Class
