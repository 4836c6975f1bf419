' DataColumn subclasses that carry a DataColumnType tag and, for field and position columns, the
' command name and the assay step indexes that the column belongs to.
Imports System.Data

Public Class FieldDataSetColumn
    Inherits TypedDataSetColumn
    Public Property CommandName As String
    Public Property AssayStepIndexes As New Collections.ObjectModel.Collection(Of Integer)
    Public Property IsSolutionField As Boolean

End Class
Public Class PositionDataSetColumn
    Inherits TypedDataSetColumn
    Public Property CommandName As String
    Public Property AssayStepIndexes As New Collections.ObjectModel.Collection(Of Integer)

End Class

Public Class TypedDataSetColumn
    Inherits DataColumn
    Public Property DataColumnType As DataColumnType

End Class
