''' <summary>
''' Knows the program's main form and the dialogs open above it.
''' </summary>
Public NotInheritable Class DialogBoxManager

    Private Shared ReadOnly _instance As New DialogBoxManager()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As DialogBoxManager
        Get
            Return _instance
        End Get
    End Property

    Public Property MainForm() As Form

    ''' <summary>
    ''' The open dialogs, the latest last.
    ''' </summary>
    Public ReadOnly Property FormsCollection() As New FormsCollection()

    ''' <summary>
    ''' The latest open dialog, or the main form when no dialog is open: the owner for a new
    ''' dialog.
    ''' </summary>
    Public Function GetTopForm() As Form
        If FormsCollection.Count > 0 Then Return FormsCollection.GetTopForm()
        Return MainForm
    End Function

End Class

''' <summary>
''' The open dialogs in the order they were opened.
''' </summary>
Public Class FormsCollection
    Inherits System.Collections.ObjectModel.Collection(Of CloseableBaseForm)

    ''' <summary>
    ''' The latest open dialog.
    ''' </summary>
    Public Function GetTopForm() As CloseableBaseForm
        Return Me(Count - 1)
    End Function

End Class
