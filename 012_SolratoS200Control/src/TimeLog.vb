#Region " CVS Information "
' File Name        $Workfile:   TimeLog.vb  $
' Version          $Revision: 6  $
'
' Description      This file contains TimeLog, which provides functions for timing 
'                  long operations.
'
' CVS Information
' Last Modified    $Modtime:   Sep 18 2007 17:43  $
#End Region

''' <summary>
''' TimeLog is a class to do a timing of any kind of jobs. TimeLog
''' saves some certain amount of previous values for a job; it allows
''' you to evaluate the current job just starting by calculating 
''' median of previous values.
''' </summary>
''' <remarks>
''' Each TimeLog instance should be identificated by an ID which could be
''' one of standard system TimeLogIDs which are defined in this class
''' or any others which are "compatible" with system ConfigSections
''' and ConfigItems. 
''' </remarks>
Public Class TimeLog
    ' Name of the Timer, also used as the key when saving
    Private _name As String
    ' Defines time if the timer has been started
    Private _startTime As Date
    Private _timerRunning As Boolean
    Private Const _SEPARATOR_CHARACTER As Char = ";"c

#Region " Class Properties "

    ''' <summary>
    ''' Returns True if the timer is currently running
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return _timerRunning
        End Get
    End Property

#End Region

#Region " Class Methods "


#Region " Construction "

    ''' <summary>
    ''' Constructs TimeLog.
    ''' </summary>
    ''' <param name="id">TimeLogId</param>
    Public Sub New(ByVal id As TimeLogIds)
        _name = id.ToString
    End Sub

    ''' <summary>
    ''' Constructs TimeLog (time measurement is stored using a string identifier)
    ''' </summary>
    Public Sub New(ByVal idString As String)
        ' The "~" prefix keeps string ids apart from enum names, which cannot start with "~",
        ' so both can share the Timing section without clashing.
        _name = "~" & idString
    End Sub


#End Region


#Region " Functions "

    ''' <summary>
    ''' Calculate the expected time from the saved times.
    ''' </summary>
    ''' <returns>int representing the expected time.</returns>
    Public Function GetEstimatedTime() As Integer
        Return GetMedianValueFromSavedTimeArray(_name)
    End Function

#End Region

#Region " Procedures "

    ''' <summary>
    ''' Start or Restart the timer
    ''' </summary>
    Public Sub StartTimer()
        ' There is no running check here, so calling this again restarts timing from now.
        _startTime = Date.Now
        _timerRunning = True
    End Sub

    ''' <summary>
    ''' Stop the timer and optionally save the time to the array.
    ''' </summary>
    ''' <param name="saveNewTime">Boolean value that determines if the new 
    ''' time should be added to the array.</param>
    Public Sub StopTimer(ByVal saveNewTime As Boolean)
        ' Stopping a timer that is not running does nothing and saves nothing.
        If _timerRunning Then
            _timerRunning = False
            Dim elapsedTime As TimeSpan = Date.Now.Subtract(_startTime)
            If saveNewTime Then
                ' CInt rounds halves to even, so 2.5 s is stored as 2 and 3.5 s as 4.
                SaveNewTimeValueInTimeArray(_name, CInt(elapsedTime.TotalSeconds))
            End If
        End If
    End Sub

#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Gets the median of the default times and the recorded times
    ''' for a particular action.
    ''' </summary>
    ''' <param name="itemName">Name of the item to get the time estimate for.</param>
    Public Shared Function GetMedianValueFromSavedTimeArray(ByVal itemName As String) As Integer
        Dim times() As Integer
        Try
            Dim defaultTimes As String = S200Settings.DefaultConfiguration.GetString(ConfigSections.Timing, itemName, "")
            Dim savedTimes As String = S200Settings.PersistantSettings.GetString(ConfigSections.Timing, itemName, "")

            ' With no defaults and no saved times, the estimate is 0.
            If defaultTimes = "" And savedTimes = "" Then Return 0

            ' the savedTimes value will either a sub-set of the defaultTimes
            ' or a super-set of the defaultTimes
            If savedTimes = "" Then
                savedTimes = defaultTimes
            ElseIf defaultTimes <> "" Then
                ' The defaults are always part of the sample. For example, defaults "10;20"
                ' and saved "30" give 10, 20, 30, with a median of 20.
                savedTimes = defaultTimes & ";" & savedTimes
            End If

            Dim timeList() As String = savedTimes.Split(";"c)
            ReDim times(timeList.GetUpperBound(0))
            Dim index As Integer = 0
            For Each Value As String In timeList
                ' An empty or non-numeric entry, such as one left by ";;", throws here and
                ' ends in the catch below.
                times(index) = CInt(Value)
                index += 1
            Next

            ' Now that we have the list of numbers, calculate the median.
            Array.Sort(times)
            If times.Length = 1 Then
                Return times(0)
            ElseIf times.Length Mod 2 = 1 Then
                Return times(times.Length \ 2)
            Else
                ' An even count averages the two middle values with integer division. For
                ' example, 10, 20, 30, 45 gives (20 + 30) \ 2 = 25.
                Return (times(times.Length \ 2 - 1) + _
                times(times.Length \ 2)) \ 2
            End If
        Catch ex As Exception
            ' Any failure is logged and gives an estimate of 0 instead of being passed to the
            ' caller.
            ExceptionDialogBox.LogException(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Adds a new time value to the times array for a particular action (item).
    ''' </summary>
    ''' <param name="itemName">Name of the item to add a time value for.</param>
    ''' <param name="timeSeconds">Time in seconds for the action.</param>
    Public Shared Sub SaveNewTimeValueInTimeArray(ByVal itemName As String, ByVal timeSeconds As Integer)
        ' Only the persistent settings are rewritten; the default configuration is never
        ' changed here.
        Dim savedTimes As String = S200Settings.PersistantSettings.GetString(ConfigSections.Timing, itemName, "")
        If savedTimes = "" Then
            savedTimes = timeSeconds.ToString()
        Else
            Dim timesList() As String = savedTimes.Split(";"c)
            ' Only the 8 newest old values are kept, so with the new one added at most 9 are
            ' stored.
            If timesList.Length > 8 Then
                ReDim Preserve timesList(7)
            End If
            savedTimes = String.Join(";", timesList)
            ' The newest time goes first, so trimming always drops the oldest ones.
            savedTimes = timeSeconds.ToString() & ";" & savedTimes
        End If
        S200Settings.PersistantSettings.SetString(ConfigSections.Timing, itemName, savedTimes)
    End Sub

#End Region

#End Region

End Class
