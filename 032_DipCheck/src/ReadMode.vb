''' <summary>
''' Six row-selection modes for reads, numbered zero through five in order.
''' </summary>
Public Enum ReadMode
    AllRows = 0
    IfcRows = 1
    RowsDuringRun = 2
    SelectedRows1 = 3
    SelectedRows2 = 4
    SelectedRows3 = 5
End Enum
