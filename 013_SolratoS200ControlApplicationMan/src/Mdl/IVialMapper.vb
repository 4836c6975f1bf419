Imports Solrato.Windows.Forms.RackTray

Namespace Mdl

  ''' <summary>
  ''' Automatic VialMapping flags
  ''' </summary>
  <System.Flags()> Public Enum VialMappingFlags
    ''' <summary>
    ''' Flags are single bits, so IgnoreDefaultPositions Or IgnorePredefinedPositions gives 3. Test
    ''' each bit with And rather than comparing for equality.
    ''' </summary>
    None = 0
    ''' <summary>Do not assign Default Positions</summary>
    IgnoreDefaultPositions = 1
    ''' <summary>Do not assign Default or Predefined Positions</summary>
    IgnorePredefinedPositions = 2
  End Enum

  ''' <summary>
  ''' Automatic vial mapping interface
  ''' </summary>
  Public Interface IVialMapper

    ''' <summary>
    ''' Name identifier
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Short plain text describtion of the vial mapping process
    ''' </summary>
    ReadOnly Property Description() As String

    ''' <summary>
    ''' Map vials
    ''' </summary>
    ''' <param name="flags">Auto vial mapping flags</param>
    ''' <param name="rackTray">Currentrack tray, may be NULL</param>
    ''' <param name="regions">MDLMethodPositionRegionList conatining the regions to be mapped</param>
    ''' <param name="positionAllocator">MDLMethodPositionAllocator used in the mapping process</param>
    ''' <param name="mappedPositions">List of vial mapped MDLMethodPositions that have been mapped successfully</param>
    ''' <param name="vialMappingIssues">List of MdlVialMappingIssues in case of partial or complete failure of the vial mapping process</param>
    ''' <param name="lockPositions">Indicates whether to lock the mapped positions or not</param>
    ''' <param name="extendRestoredMapping">false in case of a complete re-mapping, true in case a previous mapping is to be repaired for partial failure</param>
    Sub MapVials(ByVal flags As VialMappingFlags, ByVal rackTray As RackTray, ByVal regions As MDLMethodPositionRegionList, ByVal positionAllocator As MDLMethodPositionAllocator, ByRef mappedPositions As MDLMethodPositionList, ByRef vialMappingIssues As VialMappingIssueList, ByVal lockPositions As Boolean, ByVal extendRestoredMapping As Boolean)

  End Interface

  ''' <summary>
  ''' No values are declared, so members count up from 0 in declaration order. Inserting or
  ''' reordering one shifts the number of every member after it.
  ''' </summary>
  Public Enum AnchorPosition
    TopLeft
    TopRight
    BottomLeft
    BottomRight
  End Enum

  Public Enum FillOrder
    Row
    Column
  End Enum

  Public Enum UseVialSize
    Small
    Medium
    Big
    ''' <summary>
    ''' AnySize comes after the three sizes, so it is 3. An unset field of this type reads as Small,
    ''' which is 0, not AnySize.
    ''' </summary>
    AnySize
  End Enum

  Public Enum RegionRackType
    Reagent
    Sample
    ''' <summary>
    ''' AnyRack is 2. An unset value is Reagent, which is 0.
    ''' </summary>
    AnyRack
  End Enum

  ''' <summary>
  ''' Defines the vial pooling behavior
  ''' </summary>
  ''' <remarks>Default - Use the default settings, PositionPooling can be defined through the MDLPositionProperties
  ''' Always - Pool all Sample Positions even if they have different custom properties
  ''' Never - Separate all different Sample Position even if they have the same custom properties</remarks>
  Public Enum PositionPooling
    ''' <summary>
    ''' Default is a VB keyword, so it needs brackets. As the first member it is 0, the value of any
    ''' unassigned PositionPooling.
    ''' </summary>
    [Default]
    Always
    Never
  End Enum

  Public Enum DefaultRegions
    Sample
    Reagent
    Wash
    Mix
    Predip
    Normalize
  End Enum

  Public Enum MDLExceptionType
    VariableSubstititionFailed
    VariableSubstititionFailedRecursion
    VariableSubstitutionFailedUnknownFunction
    VariableSubstitutionFailedWrongNumberOfArgumentsToFunction
    VariableSubstitutionCalledBeforeAutoVialMappingDone
    GenerateMethodCalledBeforeAutoVialMappingDone
    MixVolumeNotAvailable
    MixCannotBeCombinedWithFullOrPool
    MixPositionsCannotBePooled
    MixPositionVariableNameAlreadyUsed
    UsedMoreVolumeThanAvailableInMixPosition
    UndefinedVariable
    InvalidVolumeDefinition
    PositionDoesNotContainSameContent
    PositionIsNotCompatible
    RegionIsNotDefined
    VialMappingFailed
    VialMappingFailedNotEnoughPositions
    CannotFetchNumericValueOfATextPositionProperty
    FailedToCalculateVolume
  End Enum

  ''' <summary>
  ''' The members count up from 0 in declaration order, so adding one before SortIndex changes the
  ''' numbers of the members after it.
  ''' </summary>
  Public Enum MDLMethodPositionSortBy
    Position
    Volume
    Content
    Region
    CustomProperty
    SortIndex
  End Enum

End Namespace
