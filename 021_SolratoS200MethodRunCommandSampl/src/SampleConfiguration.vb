' Keeps the sample command's configured settings in one shared instance: purpose names and
' positions, constraint and field-setting lists for each purpose, predefined and evaluation
' columns, report points and kinject limits. Values are written through the Friend Set methods and
' read through matching read-only properties, and no other code in the class assigns its fields.
' The instance is created on first access to Instance. A property read before its Set call returns
' the field's default, which is Nothing or 0. Only the default purpose is checked, and every other
' setter stores its argument as given.
#Region "Imports"

Imports System.Configuration

Imports Solrato.MethodRun.Util


#End Region

''' <summary>
''' Reached through Instance; Sample reads PredefinedColumns from it when matching column names.
''' </summary>
Public Class SampleConfiguration

#Region "Declarations"

  ' -------- instance
  Private Shared _Instance As SampleConfiguration

  ''' <summary>
  ''' Written by SetSampleName and read through sampleName; Nothing until set.
  ''' </summary>
  Private _sampleName As String
  Private _ruleType As String

  ''' <summary>
  ''' Options for the number of kinjects, set by SetNumberOfKinjectSettings; the default count
  ''' beside it stays 0 until SetDefaultNumberOfKinjects runs.
  ''' </summary>
  Private _numberOfKinjectSettings As KeyValueList
  Private _defaultNumberOfKinjects As Integer

  ' -------- purpose
  Private _speedPurposeName As String
  ''' <summary>
  ''' Display names for each purpose, together with the speed name above; each one is Nothing until
  ''' its setter runs.
  ''' </summary>
  Private _qualityPurposeName As String
  Private _kineticsPurposeName As String
  Private _screeningPurposeName As String
  Private _bindingLevelScreenPurposeName As String
  Private _bufferInjectionPurposeName As String

  ''' <summary>
  ''' Positions for each purpose are all 0 until set, so two purposes that were never set share
  ''' position 0.
  ''' </summary>
  Private _kineticsPurposePosition As Integer
  Private _speedPurposePosition As Integer
  Private _qualityPurposePosition As Integer
  Private _screeningPurposePosition As Integer
  Private _bindingLevelScreenPurposePosition As Integer
  Private _bufferInjectionPurposePosition As Integer

  ''' <summary>
  ''' SetDefaultPurpose only allows one of the four purpose constants below.
  ''' </summary>
  Private _defaultPurpose As String

  ' ------------- Constraints
  Private _qualityConstraints As KeyValueList
  ''' <summary>
  ''' Constraint lists for each purpose; merged injection and double mix have constraints here but
  ''' no name, position or settings field.
  ''' </summary>
  Private _speedConstraints As KeyValueList
  Private _kineticsConstraints As KeyValueList
  Private _mergedInjConstraints As KeyValueList
  Private _doubleMixConstraints As KeyValueList
  Private _screeningConstraints As KeyValueList
  Private _bindingLevelscreenConstraints As KeyValueList
  Private _bufferInjectionConstraints As KeyValueList

  ' ------------- field settings
  Private _qualitySettings As KeyValueList

  ''' <summary>
  ''' Field settings for each purpose; unlike the constraint lists, there is no merged injection or
  ''' double mix entry.
  ''' </summary>
  Private _speedSettings As KeyValueList

  Private _kineticsSettings As KeyValueList

  Private _screeningSettings As KeyValueList

  Private _bindingLevelScreenSettings As KeyValueList

  Private _bufferInjectionSettings As KeyValueList

  ' ----------- columns
  Private _predefinedColumns As KeyValueList
  ''' <summary>
  ''' The evaluation purposes and their default are kept apart from the predefined list in
  ''' _evaluationPurposesPredefinedList.
  ''' </summary>
  Private _evaluationPurposes As KeyValueList
  Private _defaultEvalutionPurpose As String

  ''' <summary>
  ''' Report point lists for each purpose group, with speed, quality and kinetics sharing one list.
  ''' </summary>
  Private _reportPointsSpeedQualityKinetics As ArrayList
  Private _reportPointsCleanScreen As ArrayList
  Private _reportPointsBinidingLevelScreen As ArrayList
  Private _reportPointBufferInjection As ArrayList

  Private _evaluationPurposesPredefinedList As KeyValueList
  ''' <summary>
  ''' Read through MaxNoOfConcPerCycle; 0 until SetMaxNoOfConcPerCycle runs.
  ''' </summary>
  Private _maxNoOfConcPerCycle As Integer

  ''' <summary>
  ''' These exact spellings are the only ones SetDefaultPurpose accepts. The comparison is
  ''' case-sensitive, so speed in lower case is rejected.
  ''' </summary>
  Const _PURPOSE_SPEED As String = "Speed"
  Const _PURPOSE_QUALITY As String = "Quality"
  Const _PURPOSE_MERGEDINJ As String = "MergedInj"
  Const _PURPOSE_DOUBLEMIX As String = "DoubleMix"

#End Region

#Region "Properties"

  ''' <summary>
  ''' The first read creates the instance and later reads return that same object, so values written
  ''' through it are seen by every caller.
  ''' </summary>
  Friend Shared ReadOnly Property Instance() As SampleConfiguration
    Get
      If _Instance Is Nothing Then
        _Instance = New SampleConfiguration()
      End If
      Return _Instance
    End Get

  End Property


  Friend ReadOnly Property sampleName() As String
    Get
      Return _sampleName
    End Get
  End Property

  Friend ReadOnly Property ruleType() As String
    Get
      Return _ruleType
    End Get
  End Property

  ''' <summary>
  ''' Returns the list as stored; Nothing until SetNumberOfKinjectSettings runs.
  ''' </summary>
  Friend ReadOnly Property NumberOfKinjectSettings() As KeyValueList
    Get
      Return _numberOfKinjectSettings
    End Get
  End Property

  Friend ReadOnly Property DefaultNumberOfKinjects() As Integer
    Get
      Return _defaultNumberOfKinjects
    End Get
  End Property

  Friend ReadOnly Property MaxNoOfConcPerCycle() As Integer
    Get
      Return _maxNoOfConcPerCycle
    End Get
  End Property

  Friend ReadOnly Property SpeedPurposeName() As String
    Get
      Return _speedPurposeName
    End Get
  End Property

  Friend ReadOnly Property QualityPurposeName() As String
    Get
      Return _qualityPurposeName
    End Get
  End Property

  Friend ReadOnly Property KineticsPurposeName() As String
    Get
      Return _kineticsPurposeName
    End Get
  End Property

  Friend ReadOnly Property ScreeningPurposeName() As String
    Get
      Return _screeningPurposeName
    End Get
  End Property

  Friend ReadOnly Property BindingLevelScreenPurposeName() As String
    Get
      Return _bindingLevelScreenPurposeName
    End Get
  End Property

  Friend ReadOnly Property BufferInjectionPurposeName() As String
    Get
      Return _bufferInjectionPurposeName
    End Get
  End Property

  Friend ReadOnly Property SpeedPurposePosition() As Integer
    Get
      Return _speedPurposePosition
    End Get
  End Property

  Friend ReadOnly Property QualityPurposePosition() As Integer
    Get
      Return _qualityPurposePosition
    End Get
  End Property

  Friend ReadOnly Property KineticsPurposePosition() As Integer
    Get
      Return _kineticsPurposePosition
    End Get
  End Property

  Friend ReadOnly Property ScreeningPurposePosition() As Integer
    Get
      Return _screeningPurposePosition
    End Get
  End Property

  Friend ReadOnly Property BindingLevelScreenPurposePosition() As Integer
    Get
      Return _bindingLevelScreenPurposePosition
    End Get
  End Property

  Friend ReadOnly Property BufferInjectionPurposePosition() As Integer
    Get
      Return _bufferInjectionPurposePosition
    End Get
  End Property

  Friend ReadOnly Property DefaultPurpose() As String
    Get
      Return _defaultPurpose
    End Get
  End Property


  ''' <summary>
  ''' Constraint lists are returned as stored, so a purpose whose setter never ran gives Nothing.
  ''' </summary>
  Friend ReadOnly Property SpeedConstraints() As KeyValueList
    Get
      Return _speedConstraints
    End Get
  End Property

  Friend ReadOnly Property QualityConstraints() As KeyValueList
    Get
      Return _qualityConstraints
    End Get
  End Property

  Friend ReadOnly Property KineticsConstraints() As KeyValueList
    Get
      Return _kineticsConstraints
    End Get
  End Property

  Friend ReadOnly Property MergedInjectionConstraints() As KeyValueList
    Get
      Return _mergedInjConstraints
    End Get
  End Property

  Friend ReadOnly Property DoubleMixConstraints() As KeyValueList
    Get
      Return _doubleMixConstraints
    End Get
  End Property

  Friend ReadOnly Property ScreeningConstraints() As KeyValueList
    Get
      Return _screeningConstraints
    End Get
  End Property

  Friend ReadOnly Property BindingLevelScreenConstraints() As KeyValueList
    Get
      Return _bindingLevelscreenConstraints
    End Get
  End Property

  Friend ReadOnly Property BufferInjectionConstraints() As KeyValueList
    Get
      Return _bufferInjectionConstraints
    End Get
  End Property


  ''' <summary>
  ''' Settings lists are returned as stored, so a purpose whose setter never ran gives Nothing.
  ''' </summary>
  Friend ReadOnly Property QualitySettings() As KeyValueList
    Get

      Return _qualitySettings
    End Get
  End Property

  Friend ReadOnly Property SpeedSettings() As KeyValueList
    Get

      Return _speedSettings
    End Get
  End Property


  Friend ReadOnly Property KineticsSettings() As KeyValueList
    Get

      Return _kineticsSettings
    End Get
  End Property

  Friend ReadOnly Property ScreeningSettings() As KeyValueList
    Get

      Return _screeningSettings
    End Get
  End Property

  Friend ReadOnly Property BindingLevelScreenSettings() As KeyValueList
    Get

      Return _bindingLevelScreenSettings
    End Get
  End Property

  Friend ReadOnly Property BufferInjectionSettings() As KeyValueList
    Get

      Return _bufferInjectionSettings
    End Get
  End Property

  ''' <summary>
  ''' Sample compares the text of each entry's Value here with a column name, ignoring case.
  ''' </summary>
  Friend ReadOnly Property PredefinedColumns() As KeyValueList
    Get
      Return _predefinedColumns
    End Get
  End Property


  Friend ReadOnly Property EvaluationPurposes() As KeyValueList
    Get
      Return _evaluationPurposes
    End Get
  End Property

  Friend ReadOnly Property DefaultEvalutionPurpose() As String
    Get
      Return _defaultEvalutionPurpose
    End Get
  End Property

  ''' <summary>
  ''' Backed by _evaluationPurposesPredefinedList, which SetEvaluationPurposesPredefinedList fills.
  ''' </summary>
  Friend ReadOnly Property EvalutionPurposesPredefinedList() As KeyValueList
    Get
      Return _evaluationPurposesPredefinedList
    End Get
  End Property

  ''' <summary>
  ''' The ArrayList is returned itself, not copied, so a caller that adds or removes items changes
  ''' the configuration.
  ''' </summary>
  Friend ReadOnly Property ReportPointsSpeedQualityKinetics() As ArrayList
    Get
      Return _reportPointsSpeedQualityKinetics
    End Get
  End Property

  ''' <summary>
  ''' Backed by _reportPointsBinidingLevelScreen, which SetReportPointsForBindingLevelScreen fills.
  ''' </summary>
  Friend ReadOnly Property ReportPointsBindingLevelScreening() As ArrayList
    Get
      Return _reportPointsBinidingLevelScreen
    End Get
  End Property

  Friend ReadOnly Property ReportPointsCleanScreen() As ArrayList
    Get
      Return _reportPointsCleanScreen
    End Get
  End Property

  Friend ReadOnly Property ReportPointsBufferInjection() As ArrayList
    Get
      Return _reportPointBufferInjection
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The plain setters store their argument without checks, and calling one again overwrites the
  ''' earlier value.
  ''' </summary>
  Friend Sub SetSampleName(ByVal name As String)
    Me._sampleName = name
  End Sub

  Friend Sub SetRuleType(ByVal ruleTypeValue As String)
    Me._ruleType = ruleTypeValue
  End Sub

  Friend Sub SetSpeedPurposeName(ByVal name As String)
    Me._speedPurposeName = name
  End Sub

  Friend Sub SetQualityPurposeName(ByVal name As String)
    Me._qualityPurposeName = name
  End Sub

  Friend Sub SetKineticsPurposeName(ByVal name As String)
    Me._kineticsPurposeName = name
  End Sub

  Friend Sub SetScreeningPurposeName(ByVal name As String)
    Me._screeningPurposeName = name
  End Sub

  Friend Sub SetBindingLevelScreenPurposeName(ByVal name As String)
    Me._bindingLevelScreenPurposeName = name
  End Sub

  Friend Sub SetBufferInjectionPurposeName(ByVal name As String)
    Me._bufferInjectionPurposeName = name
  End Sub

  ''' <summary>
  ''' Positions are taken as given, with no check on range or uniqueness, so two purposes may share
  ''' a position.
  ''' </summary>
  Friend Sub SetSpeedPurposePosition(ByVal position As Integer)
    Me._speedPurposePosition = position
  End Sub

  Friend Sub SetKineticsPurposePosition(ByVal position As Integer)
    Me._kineticsPurposePosition = position
  End Sub

  Friend Sub SetQualityPurposePosition(ByVal position As Integer)
    Me._qualityPurposePosition = position
  End Sub

  Friend Sub SetScreeningPurposePosition(ByVal position As Integer)
    Me._screeningPurposePosition = position
  End Sub

  Friend Sub SetBindingLevelScreenPurposePosition(ByVal position As Integer)
    Me._bindingLevelScreenPurposePosition = position
  End Sub

  Friend Sub SetBufferInjectionPurposePosition(ByVal position As Integer)
    Me._bufferInjectionPurposePosition = position
  End Sub

  ''' <summary>
  ''' Accepts only exact, case-sensitive matches with the four purpose constants. Quality passes,
  ''' but quality throws a ConfigurationErrorsException naming the rejected value and leaves the
  ''' previous default in place. Or evaluates every Equals call, and a Nothing argument fails on the
  ''' first call before the exception here is reached.
  ''' </summary>
  Friend Sub SetDefaultPurpose(ByVal defaultPurposeValue As String)
    If defaultPurposeValue.Equals(_PURPOSE_QUALITY) Or defaultPurposeValue.Equals(_PURPOSE_SPEED) Or defaultPurposeValue.Equals(_PURPOSE_MERGEDINJ) Or defaultPurposeValue.Equals(_PURPOSE_DOUBLEMIX) Then
      Me._defaultPurpose = defaultPurposeValue
    Else
      Throw New ConfigurationErrorsException("This is not a valid default purpose: " & defaultPurposeValue)
    End If
  End Sub

  ''' <summary>
  ''' Each constraint setter replaces the whole list for one purpose and stores Nothing as given.
  ''' </summary>
  Friend Sub SetQualityContraints(ByVal ConstraintsList As KeyValueList)
    _qualityConstraints = ConstraintsList
  End Sub

  Friend Sub SetSpeedContraints(ByVal ConstraintsList As KeyValueList)
    _speedConstraints = ConstraintsList
  End Sub

  Friend Sub SetKineticsContraints(ByVal ConstraintsList As KeyValueList)
    _kineticsConstraints = ConstraintsList
  End Sub

  Friend Sub SetMergedInjectionContraints(ByVal ConstraintsList As KeyValueList)
    _mergedInjConstraints = ConstraintsList
  End Sub

  Friend Sub SetDoubleMixContraints(ByVal ConstraintsList As KeyValueList)
    _doubleMixConstraints = ConstraintsList
  End Sub

  Friend Sub SetScreeningContraints(ByVal ConstraintsList As KeyValueList)
    _screeningConstraints = ConstraintsList
  End Sub

  Friend Sub SetBindingLevelScreenContraints(ByVal ConstraintsList As KeyValueList)
    _bindingLevelscreenConstraints = ConstraintsList
  End Sub

  Friend Sub SetBufferInjectionConstraints(ByVal ConstraintsList As KeyValueList)
    _bufferInjectionConstraints = ConstraintsList
  End Sub

  ''' <summary>
  ''' Each settings setter replaces the whole list for one purpose.
  ''' </summary>
  Friend Sub SetQualitySettings(ByVal settingsList As KeyValueList)
    _qualitySettings = settingsList
  End Sub


  Friend Sub SetSpeedSettings(ByVal settingsList As KeyValueList)
    _speedSettings = settingsList
  End Sub

  Friend Sub SetKineticsSettings(ByVal settingsList As KeyValueList)
    _kineticsSettings = settingsList
  End Sub

  Friend Sub SetScreeningSettings(ByVal settingsList As KeyValueList)
    _screeningSettings = settingsList
  End Sub

  Friend Sub SetBindingLevelScreenSettings(ByVal settingsList As KeyValueList)
    _bindingLevelScreenSettings = settingsList
  End Sub

  Friend Sub SetBufferInjectionSettings(ByVal settingsList As KeyValueList)
    _bufferInjectionSettings = settingsList
  End Sub

  ''' <summary>
  ''' Replaces the list that IsIncludedInPredefinedColumns scans, so later name checks use the new
  ''' entries.
  ''' </summary>
  Friend Sub SetPredefinedColumns(ByVal columnsList As KeyValueList)
    _predefinedColumns = columnsList
  End Sub

  Friend Sub SetEvaluationPurposes(ByVal evaluationPurposesList As KeyValueList)
    _evaluationPurposes = evaluationPurposesList
  End Sub

  Friend Sub SetDefaultEvaluationPurpose(ByVal defaultEvalutionPurpose As String)
    _defaultEvalutionPurpose = defaultEvalutionPurpose
  End Sub

  Friend Sub SetEvaluationPurposesPredefinedList(ByVal list As KeyValueList)
    _evaluationPurposesPredefinedList = list
  End Sub

  ''' <summary>
  ''' Keeps the caller's ArrayList itself, so later changes to that list show through
  ''' ReportPointsSpeedQualityKinetics.
  ''' </summary>
  Friend Sub SetReportPointsForSpeedQualityKinetics(ByVal reportPointList As ArrayList)
    _reportPointsSpeedQualityKinetics = reportPointList
  End Sub

  Friend Sub SetReportPointsForCleanScreen(ByVal reportPointList As ArrayList)
    _reportPointsCleanScreen = reportPointList
  End Sub

  Friend Sub SetReportPointsForBufferInjection(ByVal reportPointList As ArrayList)
    _reportPointBufferInjection = reportPointList
  End Sub

  Friend Sub SetReportPointsForBindingLevelScreen(ByVal reportPointList As ArrayList)
    _reportPointsBinidingLevelScreen = reportPointList
  End Sub

  ''' <summary>
  ''' Stored without a range check; 0 remains if this is never called.
  ''' </summary>
  Friend Sub SetDefaultNumberOfKinjects(ByVal defaultNumberOfKinjects As Integer)
    _defaultNumberOfKinjects = defaultNumberOfKinjects
  End Sub

  Friend Sub SetMaxNoOfConcPerCycle(ByVal maxNoOfConcPerCycle As Integer)
    _maxNoOfConcPerCycle = maxNoOfConcPerCycle
  End Sub

  ''' <summary>
  ''' Replaces the options list read through NumberOfKinjectSettings.
  ''' </summary>
  Friend Sub SetNumberOfKinjectSettings(ByVal numberOfKinjects As KeyValueList)
    _numberOfKinjectSettings = numberOfKinjects
  End Sub

End Class ' SampleConfiguration
