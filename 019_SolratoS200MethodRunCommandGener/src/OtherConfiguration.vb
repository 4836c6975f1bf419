Imports System.Configuration
Imports Solrato.MethodRun.Util

''' <summary>
''' Holds the values read from the command's configuration section. The handler writes into the
''' shared Instance through the Friend setters. Until the section has been read, its properties
''' return Nothing or 0.
''' </summary>
Public Class OtherConfiguration
    Private Shared _Instance As OtherConfiguration


    Private _commandName As String
    Private _ruleType As String
    Private _speedPurposeName As String
    Private _qualityPurposeName As String
    Private _coInjectPurposeName As String
    Private _speedPurposePosition As Integer
    Private _qualityPurposePosition As Integer
    Private _coInjectPurposePosition As Integer
    Private _defaultPurpose As String
    Private _constraintsQuality As KeyValueList
    Private _constraintsSpeed As KeyValueList
    Private _constraintsCoInject As KeyValueList
    Private _qualitySettings As KeyValueList
    Private _speedSettings As KeyValueList
    Private _coInjectSettings As KeyValueList

    Private _generalReportPoints As ArrayList
    Private _coInjectReportPoints As ArrayList
    Private _mixInjectReportPoints As ArrayList

    Private _predefinedColumns As KeyValueList

    'Purpose Keys in configuration file
    Private Const _PURPOSE_SPEED As String = "Speed"
    ''' <summary>
    ''' OtherConfigurationHandler compares configuration attributes against the same strings, so
    ''' these keys must match its own.
    ''' </summary>
    Private Const _PURPOSE_QUALITY As String = "Quality"
    Private Const _PURPOSE_COINJECT As String = "CoInject"

#Region " Public properties "

    ''' <summary>
    ''' Shared access for the class.
    ''' </summary>
    ''' <value>The shared instance of <see cref="OtherConfiguration"/>.</value>
    Friend Shared ReadOnly Property Instance() As OtherConfiguration
        Get
            ' Created on first access, after which every access returns the same object. Objects
            ' made with New are separate from it, and the handler never fills them.
            If _Instance Is Nothing Then
                _Instance = New OtherConfiguration
            End If
            Return _Instance
        End Get
    End Property

    ''' <summary>
    ''' Command name of Other command. This name is used in configuration file to identify Other command.
    ''' </summary>
    Friend ReadOnly Property commandName() As String
        Get
            Return _commandName
        End Get
    End Property

    ''' <summary>
    ''' rule type of Other command.  This rule type is used to decide the dynamicData affected by a value change
    ''' </summary>
    Friend ReadOnly Property ruleType() As String
        Get
            Return _ruleType
        End Get
    End Property

    ''' <summary>
    ''' Display name of the speed purpose.
    ''' </summary>
    Friend ReadOnly Property SpeedPurposeName() As String
        Get
            Return _speedPurposeName
        End Get
    End Property

    ''' <summary>
    ''' Display name of the quality purpose.
    ''' </summary>
    Friend ReadOnly Property QualityPurposeName() As String
        Get
            Return _qualityPurposeName
        End Get
    End Property
    Friend ReadOnly Property CoinjectPurposeName() As String
        Get
            Return _coInjectPurposeName
        End Get
    End Property


    ''' <summary>
    ''' Position of the speed purpose.
    ''' </summary>
    Friend ReadOnly Property SpeedPurposePosition() As Integer
        Get
            Return _speedPurposePosition
        End Get
    End Property

    ''' <summary>
    ''' Position of the quality purpose.
    ''' </summary>
    Friend ReadOnly Property QualityPurposePosition() As Integer
        Get
            Return _qualityPurposePosition
        End Get
    End Property
    Friend ReadOnly Property CoInjectPurposePosition() As Integer
        Get
            Return _coInjectPurposePosition
        End Get
    End Property
    ''' <summary>
    ''' Returns the co-inject position, since there is no separate mix-inject field.
    ''' </summary>
    Friend ReadOnly Property MixInjectPurposePosition() As Integer
        Get
            Return _coInjectPurposePosition
        End Get
    End Property

    ''' <summary>
    ''' The default purpose key.
    ''' </summary>
    Friend ReadOnly Property DefaultPurpose() As String
        Get
            Return _defaultPurpose
        End Get
    End Property

    ''' <summary>
    ''' A list of constraints (key, value).
    ''' </summary>
    Friend ReadOnly Property ConstraintsQuality() As KeyValueList
        Get
            Return _constraintsQuality
        End Get
    End Property

    ''' <summary>
    ''' A list of constraints (key, value).
    ''' </summary>
    Friend ReadOnly Property ConstraintsSpeed() As KeyValueList
        Get
            Return _constraintsSpeed
        End Get
    End Property

    ''' <summary>
    ''' A list of constraints (key, value).
    ''' </summary>
    Friend ReadOnly Property ConstraintsCoInject() As KeyValueList
        Get
            Return _constraintsCoInject
        End Get
    End Property

    ''' <summary>
    ''' List of settings for the quality purpose
    ''' </summary>
    Friend ReadOnly Property QualitySettings() As KeyValueList
        Get
            Return _qualitySettings
        End Get
    End Property

    ''' <summary>
    ''' List of settings for the speed purpose
    ''' </summary>
    Friend ReadOnly Property SpeedSettings() As KeyValueList
        Get
            Return _speedSettings
        End Get
    End Property

    ''' <summary>
    ''' List of settings for the co-inject purpose
    ''' </summary>
    Friend ReadOnly Property CoInjectSettings() As KeyValueList
        Get
            Return _coInjectSettings
        End Get
    End Property

    ''' <summary>
    ''' List of xmlnodes of general report points
    ''' </summary>
    Friend ReadOnly Property GeneralReportPoints() As ArrayList
        Get
            Return _generalReportPoints
        End Get
    End Property

    ''' <summary>
    ''' List of xmlnodes of report points
    ''' </summary>
    Friend ReadOnly Property CoInjectReportPoints() As ArrayList
        Get
            Return _coInjectReportPoints
        End Get
    End Property

    Friend ReadOnly Property MixInjectReportPoints() As ArrayList
        Get
            Return _mixInjectReportPoints
        End Get
    End Property

    ''' <summary>
    ''' A list of PredefinedColumn names (key, value)
    ''' </summary>
    Friend ReadOnly Property PredefinedColumns() As KeyValueList
        Get
            Return _predefinedColumns
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Leaves every field at its default. Values arrive only through the setters.
    ''' </summary>
    Public Sub New()


    End Sub

#Region " Internal setters "

    Friend Sub SetCommandName(ByVal name As String)
        _commandName = name
    End Sub

    Friend Sub SetRuleType(ByVal ruleTypeValue As String)
        _ruleType = ruleTypeValue
    End Sub

    Friend Sub SetSpeedPurposeName(ByVal name As String)
        _speedPurposeName = name
    End Sub

    Friend Sub SetQualityPurposeName(ByVal name As String)
        _qualityPurposeName = name
    End Sub
    Friend Sub SetCoInjectPurposeName(ByVal name As String)
        _coInjectPurposeName = name
    End Sub

    Friend Sub SetSpeedPurposePosition(ByVal position As Integer)
        _speedPurposePosition = position
    End Sub

    Friend Sub SetQualityPurposePosition(ByVal position As Integer)
        _qualityPurposePosition = position
    End Sub
    Friend Sub SetCoInjectPurposePosition(ByVal position As Integer)
        _coInjectPurposePosition = position
    End Sub

    ''' <exception cref="System.Configuration.ConfigurationErrorsException">
    ''' Thrown when the value is not _PURPOSE_QUALITY, _PURPOSE_SPEED or _PURPOSE_COINJECT
    ''' </exception>
    Friend Sub SetDefaultPurpose(ByVal defaultPurposeValue As String)
        ' Matching is ordinal and case-sensitive, so "speed" is rejected. A Nothing value throws
        ' NullReferenceException from Equals rather than ConfigurationErrorsException.
        If defaultPurposeValue.Equals(_PURPOSE_QUALITY) Or defaultPurposeValue.Equals(_PURPOSE_SPEED) _
        Or defaultPurposeValue.Equals(_PURPOSE_COINJECT) Then
            _defaultPurpose = defaultPurposeValue
        Else
            Throw New ConfigurationErrorsException("This is not a valid default purpose: " + defaultPurposeValue)
        End If
    End Sub

    Friend Sub SetConstraintsQuality(ByVal ConstraintsList As KeyValueList)
        _constraintsQuality = ConstraintsList
    End Sub

    Friend Sub SetConstraintsSpeed(ByVal ConstraintsList As KeyValueList)
        _constraintsSpeed = ConstraintsList
    End Sub

    Friend Sub SetConstraintsCoInject(ByVal ConstraintsList As KeyValueList)
        _constraintsCoInject = ConstraintsList
    End Sub


    Friend Sub SetSpeedSettings(ByVal settingsList As KeyValueList)
        _speedSettings = settingsList
    End Sub

    Friend Sub SetQualitySettings(ByVal settingsList As KeyValueList)
        _qualitySettings = settingsList
    End Sub

    Friend Sub SetCoInjectSettings(ByVal settingsList As KeyValueList)
        _coInjectSettings = settingsList
    End Sub

    ''' <summary>
    ''' The ArrayList is stored as passed, not copied. It may be Nothing when the section had no
    ''' such element.
    ''' </summary>
    Friend Sub SetGeneralReportPoints(ByVal reportPointsList As ArrayList)
        _generalReportPoints = reportPointsList
    End Sub

    Friend Sub SetCoInjectReportPoints(ByVal reportPointsList As ArrayList)
        _coInjectReportPoints = reportPointsList
    End Sub

    Friend Sub SetMixInjectReportPoints(ByVal reportPointsList As ArrayList)
        _mixInjectReportPoints = reportPointsList
    End Sub


    ''' <summary>
    ''' Nothing when the section lacked predefinedColumns, in which case the lookups in Other throw.
    ''' </summary>
    Friend Sub SetPredefinedColumns(ByVal columnsList As KeyValueList)
        _predefinedColumns = columnsList
    End Sub

#End Region

End Class
