''' <summary>
''' Enumerations of connection states and of the numeric codes used with the chart control: axis
''' ids, error codes, line styles and marker styles. The three axis enums share their numbers, so
''' BChartAxisId.X equals BChartXAxisId.Bottom (0), BChartAxisId.Y equals BChartYAxisId.Left (2),
''' and VirtualAxis is 4 in all three.
''' </summary>
Public Enum ConnectState
  OffLine = 1
  Initiate = 2
  Online = 3
  Failed = 4
End Enum

Public Enum BChartXAxisId
  Bottom = 0
  Top = 1
  VirtualAxis = 4
End Enum

Public Enum BChartYAxisId
  Left = 2
  Right = 3
  VirtualAxis = 4
End Enum

''' <summary>
''' Top and Right keep the same numbers as in the two enums above, so a value can be cast between
''' the axis enums without remapping.
''' </summary>
Public Enum BChartAxisId
  X = 0
  Y = 2
  Top = 1
  Right = 3
  VirtualAxis = 4
End Enum

''' <summary>
''' Zero means success and every error is negative, so a nonzero chart return such as the one shown
''' by the form's message box can be looked up here.
''' </summary>
Public Enum ChartExceptionType
  Ok = 0
  FirstParameter = -1
  SecondParameter = -2
  ThirdParameter = -3
  FourthParameter = -4
  FifthParameter = -5
  SixthParameter = -6
  SeventhParameter = -7
  EighthParameter = -8
  NinthParameter = -9
  InvalidChartBlockHandle = -10
  IncorrectAxisId = -11
  InsertRecord = -12
  RecordMissing = -13
  MinGreaterThanMax = -14
  LogarithmOfNegativeValue = -15
  ScaleOutOfRange = -16
  InvalidParentWindowHandle = -17
  MemoryAllocationFailed = -18
  CurveIsMissing = -19
  CreateMetafile = -20
  CloseMetafile = -21
  CreateFile = -22
  WriteToFile = -23
  InvalidDataSetType = -24
  UnknownError = -25
  LabelNotFound = -26
  InvalidLabelPosition = -27
  InvalidCursorId = -28
  InternalCodeError = -29
  OutOfMemory = -30
  InvalidChartContext = -31
  TransformCoordinate = -32
  CurveNotFound = -33
  CurveIsEmpty = -34
  InvalidSelectionId = -35
  InvalidSelectionType = -36
  LastSelectionReached = -37
  ObjectNotFound = -38
  UpdateNeeded = -39
  OverwriteObject = -40
  EmptyObject = -41
  CurveIsFull = -42
  Lock = -43
  BIAlinkInitiation = -44
  CreateReferenceLink = -45
  InvalidCurvePoint = -46
  InvalidCurveType = -47
  FetchLinkInformation = -48
  OpenClipboard = -49
  FileInUse = -50
  InvalidExpressionSyntax = -51
  TooManyExpressionParameters = -52
  ExpressionTooLong = -53
  FloatingPointException = -54
  InvalidCurveId = -55
  BufferSizeTooSmall = -56
  ParsingError = -57
  InvalidParseLength = -58
  InvalidStreamVersion = -59
  ObjectNotInChart = -60
  InvalidPointItem = -61
  PointItemAlreadyInUse = -62
  LastErrorCodeUsed = -63
End Enum

Public Enum BChartLineStyles
  Solid = 0
  Dash = 1
  Dot = 2
  DashDot = 3
  DashDotDot = 4
  Null = 5
  InsideFrame = 6
End Enum

Public Enum BChartMarkerStyles
  None = 0
  Cross = 1
  x = 2
  Square = 3
  SolidSquare = 4
  Diamond = 5
  SolidDiamond = 6
  TriUp = 7
  SolidTriUp = 8
  TriDown = 9
  SolidTriDown = 10
  ''' <summary>
  ''' -32768 is the sign bit of a 16-bit value and 16384 is the next bit down, so unlike the shape
  ''' codes 0 to 10 above these two each occupy a single high bit.
  ''' </summary>
  ThreePtRPoint = -32768
  ThreePtAPoint = 16384
End Enum
