Option Strict On
Option Explicit On 

''' <summary>
''' NewPageButtonClickEventArgs class provides the argument objects that will 
''' be passed to the NewPageButtonClick event of an RTFReportForm.
''' </summary>
Public Class NewPageButtonClickEventArgs
    Inherits EventArgs

#Region "Private members"

    Private _previousPage As Integer
    Private _newPage As Integer
    Private _cancel As Boolean

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Friend, so only this assembly creates these arguments. Handlers read the page numbers
    ''' and may set Cancel.
    ''' </summary>
    Friend Sub New(ByVal previousPage As Integer, ByVal newPage As Integer)
        _previousPage = previousPage
        _newPage = newPage
        ' Cancel starts as False, so the page change goes ahead unless a handler sets it to
        ' True.
        _cancel = False
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The current page number.
    ''' </summary>
    Public ReadOnly Property PreviousPage() As Integer
        Get
            Return _previousPage
        End Get
    End Property

    ''' <summary>
    ''' The page number we want to change to.
    ''' </summary>
    Public ReadOnly Property NewPage() As Integer
        Get
            Return _newPage
        End Get
    End Property

    ''' <summary>
    ''' True if we want to cancel the new page action. (the new page button click). 
    ''' </summary>
    ''' <value>Set this as True if you want to cancel the new page button
    ''' click.</value>
    Public Property Cancel() As Boolean
        Get
            Return _cancel
        End Get
        Set(ByVal Value As Boolean)
            _cancel = Value
        End Set
    End Property

#End Region

End Class
