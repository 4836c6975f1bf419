Option Compare Text

#Region " Imports "
#Region " BiaSettings Imports "

Imports Solrato.IO
Imports S200Settings = Solrato.S200.Control.S200Settings
Imports UsageLog = Solrato.S200.Control.InstrumentManagement.UsageLog

#End Region ' BiaSettings Imports

#End Region ' Imports

Public Class ScheduleItem

#Region " Class Constants "

    Private Const _RUNINTERVAL_KEY As String    = "RunInterval"     ' NOTE: external key (depends on format of Schedule.ini)
    Private Const _INTERVALUNIT_KEY As String   = "IntervalUnit"    ' NOTE: external key (depends on format of Schedule.ini)
    Private Const _PROMPTINTERVAL_KEY As String = "PromptInterval"  ' NOTE: external key (depends on format of Schedule.ini)
    Private Const _PROMPT_KEY As String         = "Prompt"          ' NOTE: external key (depends on format of Schedule.ini)
    Private Const _USERREMINDER_KEY As String   = "UserReminder"

    Private Const _SCHEDULE_SECTION_SUFFIX As String = " Schedule"
    Private Const _SERVICESCHEDULE_SECTION_SUFFIX As String = " Service Schedule"
    Private Const _SCHEDULERUNTIMEBACKUP_SECTION As String = "Schedule Run Time Backup"

    'Possible Variables for Schedule Prompt
    Public Const RUNDATE_VARIABLE As String = "$(RunDate)"
    Public Const ELAPSEDTIME_VARIABLE As String = "$(ElapsedTime)"

#End Region ' Class Constants

#Region " Class Enumerations "

    Public Enum IntervalUnit
        'VB6 Description = "Days"   
        Days    ' = 0
        'VB6 Description = "Weeks"   
        Weeks   ' = 1
        'VB6 Description = "Months"   
        Months  ' = 2
    End Enum

#End Region ' Class Enumerations

#Region " Instance Variables "

    ' NOTE: keep instance vars formatted when writing them to file (see Save() method)
    Private _name As String = ""            ' NOTE: the name "["+_name+"]" is added when writing to file!
    Private _runInterval As Integer
    Private _intervalUnit As ScheduleItem.IntervalUnit = IntervalUnit.Days
    Private _promptIntervalInDays As Integer = 1
    Private _prompt As String = ""
    Private _userReminder As Boolean
    Private _lastRunDate As Date = Date.MaxValue 'MinValue causes an error, we have to use MaxValue for this first error tolerant implementation
    Private _nextPromptTime As Date = Date.MinValue

#End Region ' Instance Variables

#Region " Instance Properties "

    Private ReadOnly Property ReminderEventName() As String
        Get
            If _userReminder Then
                ' The prefix keeps a user reminder and a predefined one of the same name apart in
                ' the usage log and the backup section.
                Return _USERREMINDER_KEY & _name
            Else
                Return _name
            End If
        End Get
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property RunInterval() As Integer
        Get
            Return _runInterval
        End Get
        Set(ByVal value As Integer)
            _runInterval = value
        End Set
    End Property

    Public Property RunIntervalUnit() As ScheduleItem.IntervalUnit
        Get
            Return _intervalUnit
        End Get
        Set(ByVal value As ScheduleItem.IntervalUnit)
            _intervalUnit = value
        End Set
    End Property
    Public ReadOnly Property RunIntervalUnitString() As String
        Get
            Select Case _intervalUnit
                ' Every defined unit returns its localized name; the N/A text appears only for a value
                ' outside the enum.
                Case IntervalUnit.Days, _
                         IntervalUnit.Weeks, _
                         IntervalUnit.Months
                    Return GetIntervalUnitString()
                Case Else
                    Return StringTable.GetString(StringTable.StringResourceId.NA)
            End Select
        End Get
    End Property

    Public Property PromptIntervalInDays() As Integer
        Get
            Return _promptIntervalInDays
        End Get
        Set(ByVal value As Integer)
            _promptIntervalInDays = value
        End Set
    End Property

    Public Property Prompt() As String
        ' NOTE: additional code needed to handle line-feeds
        Get
            Return _prompt
        End Get
        Set(ByVal value As String)
            _prompt = value
        End Set
    End Property

    Public Property UserReminder() As Boolean
        Get
            Return _userReminder
        End Get
        Set(ByVal Value As Boolean)
            _userReminder = Value
        End Set
    End Property

    Public ReadOnly Property LastRunTime() As Date
        Get
            IsItTimeForReminder()
            Return _lastRunDate
        End Get
    End Property

    Public ReadOnly Property NextPromptTime() As Date
        Get
            IsItTimeForReminder()
            Return _nextPromptTime
        End Get
    End Property

#End Region ' Instance Properties

#Region "Instance Mehods"

#Region "Constructors"

    Public Sub New(ByVal fromFile As String, ByVal name As String, ByVal predefined As Boolean)
        Load(fromFile, name, predefined)
        If Not IsValid() Then
            ' Thrown when the loaded item has a non-positive RunInterval or an empty name or
            ' prompt.
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.InvalidScheduleItemInFile, New String() {fromFile, name, "Predefined=" & predefined.ToString})
        End If

    End Sub 'new

    Public Sub New()
    End Sub

#End Region

#Region "Public Methods"

    Public Sub Load(ByVal fromFile As String, ByVal name As String, ByVal predefined As Boolean)
        ' NOTE: IniFile uses sections to identify blocks of data to read (section names contain no double quotes)

        Dim iniSectionName As String = name

        ' Modify name if this is a predefined schedule
        If predefined Then
            ' Predefined items live in "[<name> Schedule]" and others in "[<name> Service
            ' Schedule]"; Save must build the same section name.
            iniSectionName &= _SCHEDULE_SECTION_SUFFIX
        Else
            iniSectionName &= _SERVICESCHEDULE_SECTION_SUFFIX
        End If

        Try
            Dim iniFileObject As New Solrato.IO.IniFile(fromFile, False)
            Dim intervalUnitString As String

            'Load schedule item
            _runInterval = iniFileObject.GetInteger(iniSectionName, _RUNINTERVAL_KEY, _runInterval)
            intervalUnitString = iniFileObject.GetString(iniSectionName, _INTERVALUNIT_KEY, _intervalUnit.ToString).Trim()
            ' Parsing ignores case. An unknown unit name throws, and the catch below turns that
            ' into FailedToLoadScheduleItem.
            _intervalUnit = CType([Enum].Parse(GetType(ScheduleItem.IntervalUnit), intervalUnitString, True), IntervalUnit)
            _promptIntervalInDays = iniFileObject.GetInteger(iniSectionName, _PROMPTINTERVAL_KEY, _promptIntervalInDays)
            _prompt = iniFileObject.GetString(iniSectionName, _PROMPT_KEY, _prompt).Trim()
            _name = name
            _userReminder = iniFileObject.GetBoolean(iniSectionName, _USERREMINDER_KEY, _userReminder)
        Catch ex As Exception
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.FailedToLoadScheduleItem, New String() {fromFile, "[" & iniSectionName & "]"}, ex)
        End Try

    End Sub 'Load

    Public Sub Save(ByVal toFile As String, ByVal name As String, ByVal predefined As Boolean)

        Try
            'Save schedule item
            Dim iniFileObject As New Solrato.IO.IniFile(toFile, _
                           True)               ' Start fresh with a blank file

            Dim iniSectionName As String = name

            ' Modify sectionname if this is a predefined schedule
            If predefined Then
                iniSectionName &= _SCHEDULE_SECTION_SUFFIX
            Else
                iniSectionName &= _SERVICESCHEDULE_SECTION_SUFFIX
            End If

            With iniFileObject
                .SetInteger(iniSectionName, _RUNINTERVAL_KEY, _runInterval)
                .SetString(iniSectionName, _INTERVALUNIT_KEY, _intervalUnit.ToString)
                .SetInteger(iniSectionName, _PROMPTINTERVAL_KEY, _promptIntervalInDays)
                ' Keep line-feeds in file
                Dim promptString As String
                ' The capacity leaves a quarter extra for the longer "\n" escapes, e.g. a
                ' 40-character prompt gets 50.
                With New System.Text.StringBuilder(_prompt, (_prompt.Length * 5) \ 4)
                    ' CRLF must be replaced before the lone CR and LF, or one line break would be
                    ' written as two "\n".
                    .Replace(vbCrLf, "\n")
                    .Replace(vbCr, "\n")
                    .Replace(vbLf, "\n")
                    promptString = .ToString
                End With
                .SetString(iniSectionName, _PROMPT_KEY, promptString)
                .SetBoolean(iniSectionName, _USERREMINDER_KEY, _userReminder)
            End With
        Catch ex As Exception
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.FailedToSaveScheduleItem, New String() {toFile, name}, ex)
        End Try

    End Sub 'Save

    ''' <summary>
    ''' Reading LastRunTime or NextPromptTime also runs this, so a property read refreshes from the
    ''' usage log and rewrites the backup setting.
    ''' </summary>
    Public Function IsItTimeForReminder() As Boolean
        Dim nextTime As DateTime

        'Get last reminder/run date
        _lastRunDate = UsageLog.GetLoggedTimestamp(ReminderEventName)

        ' Date.MaxValue from the usage log means no entry for this reminder. The backup holds an
        ' OLE Automation date double, and when it is also absent, now becomes the last run date.
        If _lastRunDate = Date.MaxValue Then
            'No information in the Usage log; recover the previous time from the standalone backup of this information
            _lastRunDate = Date.FromOADate(S200Settings.PersistantSettings.GetDouble(_SCHEDULERUNTIMEBACKUP_SECTION, ReminderEventName, Date.Now.ToOADate))
        End If

        ' The backup is written on every call, so the first call with no history stamps now as the
        ' last run and later calls keep that date.
        S200Settings.PersistantSettings.SetDouble(_SCHEDULERUNTIMEBACKUP_SECTION, ReminderEventName, _lastRunDate.ToOADate)

        nextTime = _lastRunDate

        Select Case _intervalUnit
            Case IntervalUnit.Days
                nextTime = nextTime.AddDays(_runInterval)
            Case IntervalUnit.Weeks
                nextTime = nextTime.AddDays(_runInterval * 7)
            Case IntervalUnit.Months
                ' AddMonths clamps to the month's end, e.g. a last run on 31 Jan with interval 1
                ' gives 28 or 29 Feb.
                nextTime = nextTime.AddMonths(_runInterval)
        End Select

        'Accept nextTime only if its later than _nextPromptTime
        'This will ensure that the user intentions behind a Snooze command is 
        'not accidentally undone by instrument componentes interpreting time 
        'elapsed since the previous syncronisation of this reminder.
        If nextTime > _nextPromptTime Then
            _nextPromptTime = nextTime
        End If

        If _nextPromptTime <= Date.Now Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub ResetReminder()
        ' Logs a run under ReminderEventName, the same name IsItTimeForReminder reads the last run
        ' date from.
        UsageLog.LogUsage(ReminderEventName, InstrumentManagement.LogClass.TOOL, InstrumentManagement.LogType.TIME)
    End Sub

    Public Function IsValid() As Boolean

        ' NOTE: _name can't be null or empty when creating Collection key

        If (_runInterval > 0) AndAlso _
           (Not (String.IsNullOrEmpty(_name))) AndAlso _
           (Not (String.IsNullOrEmpty(_prompt))) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function GetFormattedPromptText() As String
        Dim formattedPromptText As String = _prompt
        formattedPromptText = formattedPromptText.Replace("\n", Environment.NewLine)
        ' String.Replace is case-sensitive regardless of Option Compare Text, so the upper-case
        ' escape needs its own pass.
        formattedPromptText = formattedPromptText.Replace("\N", Environment.NewLine)
        ' The VB Replace function follows Option Compare Text, so the variable name matches in any
        ' case.
        formattedPromptText = Replace(formattedPromptText, ELAPSEDTIME_VARIABLE, GetElapsedTimeString)
        'Replace may return Nothing if no more text
        If formattedPromptText Is Nothing Then
            formattedPromptText = ""
        End If
        'Replace may return Nothing if no more text
        formattedPromptText = Replace(formattedPromptText, RUNDATE_VARIABLE, _lastRunDate.ToShortDateString)
        If formattedPromptText Is Nothing Then
            formattedPromptText = ""
        End If
        Return formattedPromptText
    End Function

    Public Sub UpdatePromptTime()
        'Make now the basis for next reminder so that the snooze period is 
        'measured from time of issue
        _nextPromptTime = Date.Now.AddDays(_promptIntervalInDays)
    End Sub

    Public Function GetIntervalUnitString() As String
        Select Case _intervalUnit
            Case IntervalUnit.Days
                Return StringTable.GetString(StringTable.StringResourceId.DaysUnit)
            Case IntervalUnit.Weeks
                Return StringTable.GetString(StringTable.StringResourceId.WeeksUnit)
            Case IntervalUnit.Months
                Return StringTable.GetString(StringTable.StringResourceId.MonthsUnit)
            Case Else
                Return "Invalid Unit: " & _intervalUnit.ToString
        End Select
    End Function

    Public Sub CopySettingsFrom(ByVal source As ScheduleItem)
        ' Helper method used to create new schedule objects
        With source
            ' NOTE: use nice formatting when copying
            _name = ._name
            _runInterval = ._runInterval
            _intervalUnit = ._intervalUnit
            _promptIntervalInDays = ._promptIntervalInDays
            _prompt = ._prompt
            _userReminder = ._userReminder
            ' The cached dates are copied too, so a copy keeps any snooze already applied to the
            ' source.
            _lastRunDate = ._lastRunDate
            _nextPromptTime = ._nextPromptTime
        End With

    End Sub

#End Region

#Region "Private methods"

    Private Function GetElapsedTimeString() As String
        Dim elapsedTimeString As String
        Dim elapsedTime As TimeSpan
        Dim elapsedTimeNumber As Integer

        ' Measured from the cached _lastRunDate, so IsItTimeForReminder should have run first.
        elapsedTime = Date.Now.Subtract(_lastRunDate)

        Select Case _intervalUnit
            Case IntervalUnit.Weeks
                ' CInt rounds to nearest (halves to even), e.g. 10 days gives 1.43, which becomes
                ' 1 week.
                elapsedTimeNumber = CInt(elapsedTime.TotalDays / 7)
                ' Zero and one both take the singular text.
                If elapsedTimeNumber <= 1 Then
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderWeek, elapsedTimeNumber)
                Else
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderWeeks, elapsedTimeNumber)
                End If
            Case IntervalUnit.Months
                ' A month counts as 30 days here, e.g. 45 days gives 1.5, which becomes 2 months.
                elapsedTimeNumber = CInt(elapsedTime.TotalDays / 30)
                If elapsedTimeNumber <= 1 Then
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderMonth, elapsedTimeNumber)
                Else
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderMonths, elapsedTimeNumber)
                End If
            Case Else
                elapsedTimeNumber = CInt(elapsedTime.TotalDays)
                If elapsedTimeNumber <= 1 Then
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderDay, elapsedTimeNumber)
                Else
                    elapsedTimeString = StringTable.GetString(StringTable.OneParameterStringResourceId.ReminderDays, elapsedTimeNumber)
                End If
        End Select

        Return elapsedTimeString
    End Function

#End Region

#End Region

End Class
