' Four positions, A through D, with implicit values zero to three.
#Region "BufferPosition Enumeration"

Public Enum BufferPosition

#Region "Enumeration"

    A
    B
    C
    D

#End Region

End Enum

#End Region
