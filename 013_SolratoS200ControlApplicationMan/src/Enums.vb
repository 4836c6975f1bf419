''' <summary>
''' Declares the enumerations shared across the application: sets of string identifiers grouped into
''' separate enums by the number of parameters named in the enum, template file kinds, tool icons
''' and launch types, window display states, wizard modes, navigation results and close reasons, and
''' the categories for vial mapping issues and exceptions. Members without explicit values are
''' numbered from zero in declaration order, so inserting or reordering members shifts the number of
''' every member after them.
''' </summary>
Friend Enum StringResourceId
  FullVial
  EmptyVial
  DropRejectLockedVial
  DropRejectVialAlreadyInUse
  DropRejectVialCapacityTooSmall
  DropRejectMixVialCapacityTooSmall
  DropRejectMixVialDeadVolumeTooBig
  DropRejectMixNotSupportedInThisRack
  NoneRackName
  NoneSortOrder
  AscendingSuffix
  DescendingSuffix
  ContentPropertyName
  RackVerificationUndefinedPosition
  SaveChangesInWizardTemplatePrompt
  SaveChangesInMethodPrompt
  SaveChangesInTemplateOrMethodButtons
  SaveMethodAsTitle
  MethodFileType
  TemplateFileType
  SaveInIncorrectMethodDirectoryWarning
  SaveInIncorrectWizardTemplateDirectoryWarning
  NextButtonText
  UseVialSize_AnySize
  UseVialSize_Small
  UseVialSize_Medium
  UseVialSize_Big
  AutoPosColumnRegion
  AutoPosColumnOrientation
  AutoPosColumnAnchor
  AutoPosColumnRack
  AutoPosColumnVialSize
  AutoPosColumnPooling
  AutoPosColumnFirstSortBy
  AutoPosColumnThenSortBy
  AutoPosColumnColor
  AnchorPosition_TopLeft
  AnchorPosition_TopRight
  AnchorPosition_BottomLeft
  AnchorPosition_BottomRight
  RegionRackType_Reagent
  RegionRackType_Sample
  RegionRackType_AnyRack
  PositionPooling_Default
  PositionPooling_Always
  PositionPooling_Never
  FillOrder_Row
  FillOrder_Column
  CannotStartRunNoChipInserted
  NoChipInsertedWarningForWizards
  NoChipInsertedWarningForMethods
  DefaultPositionsConfirmation
  DebugOfflineWizardRunWarning
  PrintPrimeBeforeRun
  PrintNormalize
  PrintAnalysisTemperature
  PrintSampleCompartmentTemperature
  PrintSystemPreparationsHeadline
  PrintSystemPreparationsNoSettings
  PrintAutomaticPositioningHeadline
  PrintRegionNamePrefix
  PrintMethodHeaderSuffix
  PrintWizardTemplateHeaderSuffix
  UnauthorizedFileAccess
  Unsaved
  ImportPositionsTitle
  ImportPositionsFileFilter
  ExportPositionsTitle
  ExportPositionsFileTypesFilter
  AllPositionsHaveBeenSuccessfullyImported
  ChangechipCancelButtons
  DockchipCancelButtons
  ChangechipCancelButtonsPublished
End Enum

''' <summary>
''' None comes first and so equals zero, which is also the value of any unassigned variable of this
''' type.
''' </summary>
Public Enum TemplateFileTypes
  None
  WizardTemplate
  Method
End Enum

''' <summary>
''' This is a separate type from the other string identifier enums, so with Option Strict On an
''' identifier from one group cannot be passed where another group is expected without an explicit
''' conversion.
''' </summary>
Friend Enum ThreeParameterStringResourceId
  EmptyVialToolTip
End Enum

Public Enum ToolPicture
  CLOSED_FOLDER
  OPENED_FOLDER
  WIZARD
  GREEN_CHK
  RED_CHK
  GREEN_SENS
  RED_SENS
  TOOLS
  SERVICE
  USER
  BIAREP
  REPORT
  WRITE
  TEMP
  TIME
  TERMINAL
  BUFFER
  BOMB
  DIP
  DETECTOR
End Enum

Public Enum ToolType
  UNDEFINED
  WIZARD
  EXE
End Enum

Friend Enum TwoParameterStringResourceId
  RackVerificationMixCapacityTooSmall
  RackVerificationMixDeadVolumeTooBig
  RackVerificationVialCapacityIsTooLow
  InvalidRackTemperature
  InvalidAnalysisTemperature
End Enum

Public Enum VialMappingIssueType
  OutOfVolumeInFixedVial
  FixedVialAlreadyUsed
  FixedVialMaxVolumeTooLowForMix
  FixedVialDeadVolumeTooBigForMix
  FixedVialRackDoesNotSupportMix
  CannotFindFixedVial
  NoBigEnoughVialLeft
  NoVialsLeft
  NoVialsAvailable
  NoFittingMixVialLeft
End Enum

''' <summary>
''' These values are set explicitly and do not follow declaration order: NORMAL is 0, HIDDEN is 1,
''' MINIMIZED is 2 and MAXIMIZED is 3. Reordering these lines leaves the values unchanged.
''' </summary>
Public Enum WindowStyle
  NORMAL = 0
  MAXIMIZED = 3
  MINIMIZED = 2
  HIDDEN = 1
End Enum

''' <summary>
''' The first member, ClosedEarly, is zero, so an unassigned variable of this type reads as
''' ClosedEarly rather than StillRunning.
''' </summary>
Public Enum WizardCloseReason
  ClosedEarly
  Completed
  TerminatedWithError
  StillRunning
End Enum

Public Enum WizardManagementExceptionType
  MethodRunning
  RunAlreadyStarted
  DirectoriesNotDefined
  InstrumentException
  InstrumentNotReady
  DatabaseException
  InstrumentOffLine
  InvalidWizardTemplate
  InvalidWizardTemplateType
End Enum

Public Enum WizardMode
  Edit
  Run
  RunPublished
End Enum

''' <summary>
''' The sign gives the direction: Back is -1, Next is 1, and Close is 0, which is also the default
''' of an unassigned value.
''' </summary>
Public Enum WizardReturnValue
  Close = 0
  Back = -1
  [Next] = 1
End Enum

Public Enum XmlBagCollectionExceptionType
  BagDoesNotExist
  InvalidXmlFileType
  NoFileNameIsAvailable
End Enum

Public Enum XmlBagExceptionType
  BagMustBeEmptyToChangeHashtable
  BagMustBeEmptyToChangeCaseSensitivness
  UnsupportedDataTypeInXMLNode
  UnsupportedDataTypeInHashtable
  KeyDoesNotExist
  NameIsReadOnly
End Enum
