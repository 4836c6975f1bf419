''' <summary>
''' Friend identifiers for string resources, kept apart from the four- and five-parameter sets.
''' Members get implicit values in declaration order, regions and blank lines leave the numbering
''' unchanged, and the enum is not visible outside its assembly.
''' </summary>
Friend Enum OneParameterStringResourceId
    MixVialContentSuffix
    RackVerificationInvalidPositionName
    RackVerificationPositionAlreadyUsed
    RackVerificationMixPositionInRackWithoutMixSupport
    PrintRegionName
    SaveInIncorrectMethodDirectoryNotAllowed
    SaveInIncorrectWizardTemplateDirectoryNotAllowed
    GarbageDetectedInImportFileWarning
    ToFewColumnsDetectedInImportFileWarning
    ToManyColumnsDetectedInImportFileWarning
    MissingRowsInImportFileWarning
    UnmappedPositionsInImportFileWarning
    MissingRackInImportFileWarning

    RackDoesNotSupportMixVials
    ChipTypeMustBeInserted

#Region "Applications"

    BufferConsumptionRunEstimation
    StandbyBufferConsumptionRunEstimation
    StandbyBufferConsumptionRunEstimationPrinting
    StandbyBufferConsumptionStandbyEstimation
    StandbyBufferPlus

#End Region
    FilePathToLong

End Enum
