' The direction for IWizardDialog.BagIO: ToBag is zero and FromBag is one.
#Region "BagIODirection Enumeration"

Public Enum BagIODirection
    ToBag
    FromBag
End Enum

#End Region
