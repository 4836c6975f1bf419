''' <summary>
''' A DataGridView column that, through ColumnBase, keeps the index of its data set column and also
''' carries a collection of assay step indexes supplied by the caller.
''' </summary>
Public Class AssayStepIndexGridColumn
    Inherits ColumnBase

    ''' <summary>
    ''' Starts as Nothing, so the property returns Nothing until a caller assigns a collection, and
    ''' the setter keeps the caller's reference rather than a copy.
    ''' </summary>
    Private _existingAssayStepIndexes As Collections.ObjectModel.Collection(Of Integer)

    Public Sub New(ByVal dataSetColumnIndex As Integer)
        MyBase.New(dataSetColumnIndex)
    End Sub

    Public Sub New(ByVal dataSetColumnIndex As Integer, ByVal cell As System.Windows.Forms.DataGridViewCell)
        MyBase.New(dataSetColumnIndex, cell)
    End Sub

    Public Property ExistingAssayStepIndexes() As System.Collections.ObjectModel.Collection(Of Integer)
        Get
            Return _existingAssayStepIndexes
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Integer))
            _existingAssayStepIndexes = value
        End Set
    End Property

End Class
