''' <summary>
''' Base for the custom grid columns: it adds to DataGridViewColumn an integer index that ties the
''' column to a column of the underlying data set, and both subclasses pass their constructor
''' arguments straight to it.
''' </summary>
Public Class ColumnBase
    Inherits DataGridViewColumn

    Protected myDataSetColumnIndex As Integer

    Public Property DataSetColumnIndex() As Integer
        Get
            Return myDataSetColumnIndex
        End Get
        Set(ByVal value As Integer)
            myDataSetColumnIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Calls the parameterless base constructor, so no cell template is set here; the other
    ''' overload hands the cell to the base as the template.
    ''' </summary>
    Public Sub New(ByVal dataSetColumnIndex As Integer)
        myDataSetColumnIndex = dataSetColumnIndex
    End Sub

    Public Sub New(ByVal dataSetColumnIndex As Integer, ByVal cell As DataGridViewCell)
        MyBase.New(cell)
        myDataSetColumnIndex = dataSetColumnIndex
    End Sub
End Class
