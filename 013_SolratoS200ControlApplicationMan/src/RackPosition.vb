' Two positions with range aliases: MinPositionIndex equals R1 and MaxPositionIndex equals R2.
#Region "RackPosition Enumeration"

Public Enum RackPosition

#Region "Enumeration"

    R1
    R2

    MinPositionIndex = R1
    MaxPositionIndex = R2

#End Region

End Enum

#End Region
