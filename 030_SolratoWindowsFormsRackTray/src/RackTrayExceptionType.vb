''' <summary>Relevant exceptions which could happen inside the SolraTo.Windows.Forms.RackTray class. For further details see the specific Exceptions.</summary>
Public Enum RackTrayExceptionType
   InvalidPropertyValue
   InvalidRackTitleHeight
   PrintFailure
   DrawControlFailure
   RackTooSmallToBeDrawn
   RackTypeMismatch
   NoReagentStationAllowed
   NoReagentRackAllowed
   NoSampleRackAllowed
   SampleRackCannotBeSetWhenCombinedSampleAndReagentRackIsUsed
   RackR2CannotBeSetWhenCombinedSampleAndReagentRackIsUsed
   RackIsNotAvailableAndCannotBeChanged
   GarbageInRackFile
   UnknownSectionInRackFile
   MissingOrIncompleteVialTypeDefinition
   ReadRackFileFailure
   InvalidVialName
   InvalidNoParametersInRackFileVialRange
   MismatchBetweenFromAndToPositionInRackFileVialRange
   FromIsGreaterThanToInRackFileVialRange
   VialRangeParseFailureInRackFile
   InvalidNoParametersInRackFileLabelRange
   TooManyCharactersInLabelRangeLabel
   MismatchBetweenFromAndToLabelInRackFileLabelRange
   FromIsGreaterThanToInRackFileLabelRange
   LabelRangeParseFailureInRackFile
   InvalidPositionSpecificationInRackFile
   GarbageInRackFilePosSection
   GarbageInRackFileRackSection
   InvalidRackTypeInRackFile
   InvalidRackObjectId
   InvalidArcAngle
   RackRadiusSpecifiedForNonCircularRack
   CenterRadiusSpecifiedForNonCircularRack
   ArcAngleSpecifiedForNonCircularRack
   InvalidVolumeSpecificationInRackFile
   GarbageInRackFileWellsSection
   InvalidPositionSpecificationInRackFileGraphicsSection
   GarbageInRackFileGraphicsSection
   InvalidBoxOptionInRackFile
   BoxParameterErrorInRackFile
   TextParameterErrorInRackFile
   CircularTextParameterErrorInRackFile
   CircularLineParameterErrorInRackFile
   InvalidAlignmentInRackFile
   InvalidOptionInRackFile
   InvalidColorInRackFile
   ''' <summary>
   ''' Thrown by VialDisplayNameMapper only under strict syntax checking, for a line with no '='
   ''' that is neither blank, a ';' comment nor a section header.
   ''' </summary>
   GarbageInRackFileVialDisplayNameSection
   ''' <summary>
   ''' Thrown by VialDisplayNameMapper, with the line, when an INCLUDERACKID value starts with none
   ''' of Y, T, 1, N, F or 0.
   ''' </summary>
   InvalidBooleanValueInRackFile
   InvalidVialAreaType

   'SolraTo.Windows.Forms.RackTray
   NoVialMatchingCriteria
   NotSupportedForAssymetricRacks
   VialNotPresentInRackTray
   CannotSelectLockedVial
   VialMissedByNeedle
   VialIsNotSelected
   VialRequiredVolumeIsNotAvailableForMixVials

   'SolraTo.Windows.Forms.RackTray.Rack
   PropertyNotAvailable
   IncorrectConstructor
   ''' <summary>
   ''' This is only an enum value and is distinct from System.ArgumentOutOfRangeException.
   ''' </summary>
   ArgumentOutOfRangeException
   'SolraTo.Windows.Forms.RackTray.VialType
   DiameterNotAvailable
   WidthNotAvailable
   HeightNotAvailable
   ''' <summary>
   ''' Thrown by the VialType constructor, with the given ID, when it starts with neither C nor R in
   ''' any letter case.
   ''' </summary>
   InvalidVialTypeId

   'SolraTo.Windows.Forms.RackTray.RackTray 
   ExceptionInOnMouseUp
   ExceptionInOnMouseMove
   ExceptionInOnMouseDown
   RackIsNotUsedInARackTray
   RackDoesNotSupportMixVials
   VialsAreIncompatibleAndCannotBeSwapped
   'SolraTo.Windows.Forms.RackTray.VialMarker
   InvalidVialMarkerLineWidth
   RackTrayTypeIsNotSupported

   'SolraTo.Windows.Forms.RackTray.RackTrayBars
   RackTypeIsNotSupported
   'SolraTo.Windows.Forms.RackTrayFiles
   CannotChangeTypeOfNonEmptyRack
End Enum
