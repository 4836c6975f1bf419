''' <summary>
''' SavedEventArgs class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class SavedEventArgs

    Inherits EventArgs

    ''' <summary>
    ''' The save type and the Save As flag are fixed at construction. Only Handled can change
    ''' afterwards.
    ''' </summary>
    Private _typeOfSave As TypeOfSave

    Private _saveAs As Boolean
    ''' <summary>
    ''' Indicates if the result file was saved using Save As.
    ''' </summary>
    Public ReadOnly Property IsSaveAs() As Boolean
        Get
            Return _saveAs
        End Get
    End Property

    ''' <summary>
    ''' Indicates if the result file was saved as a final save, (typically after running a method).
    ''' </summary>
    Public ReadOnly Property IsFinalSave() As Boolean
        Get
            ' This is True only for FinalSaveAfterRun, whatever IsSaveAs says.
            Return _typeOfSave = TypeOfSave.FinalSaveAfterRun
        End Get
    End Property

    ''' <summary>
    ''' Type of Save that triggered this event.
    ''' </summary>
    Public ReadOnly Property TypeOfSave() As TypeOfSave
        Get
            Return _typeOfSave
        End Get
    End Property

    Private _handled As Boolean
    ''' <summary>
    ''' Gets or sets the handled value of this property.
    ''' </summary>
    Public Property Handled() As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal Value As Boolean)
            _handled = Value
        End Set
    End Property

    Public Sub New(ByVal saveType As TypeOfSave, ByVal saveAs As Boolean)
        _typeOfSave = saveType
        _saveAs = saveAs
        ' Handled starts as False. A handler sets it to True for the raiser to read back.
        _handled = False
    End Sub

End Class
