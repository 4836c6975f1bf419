''' <summary>
''' A DataGridView column for field data that holds a data set column index, a collection of
''' matching assay step indexes and a command name, which callers read and replace through its
''' properties.
''' </summary>
Public Class FieldDataGridColumn
    Inherits ColumnBase

    ''' <summary>
    ''' Created empty, unlike the list in AssayStepIndexGridColumn, so the getter returns Nothing
    ''' only if a caller has set it to Nothing.
    ''' </summary>
    Private _assayStepIndexes As New Collections.ObjectModel.Collection(Of Integer)

    Public Sub New(ByVal dataSetColumnIndex As Integer)
        MyBase.New(dataSetColumnIndex)
    End Sub

    Public Sub New(ByVal dataSetColumnIndex As Integer, ByVal cell As System.Windows.Forms.DataGridViewCell)
        MyBase.New(dataSetColumnIndex, cell)
    End Sub

    Public Property MatchinAssayStepIndexes() As Collections.ObjectModel.Collection(Of Integer)
        Get
            Return _assayStepIndexes
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of Integer))
            _assayStepIndexes = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until a caller assigns it, and the column itself never reads it.
    ''' </summary>
    Private _commandName As String
    Public Property CommandName() As String
        Get
            Return _commandName
        End Get
        Set(ByVal value As String)
            _commandName = value
        End Set
    End Property

End Class
