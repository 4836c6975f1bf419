Option Strict On
Option Explicit On

''' <summary>
''' Caches the instrument's configuration key/value pairs, read with "config -a" and written
''' with "config key=value". Every member except GetAllValues loads the cache first while it is
''' still Nothing. GetAllValues needs a prior load.
''' </summary>
Public Class Bioconf
    Implements System.Collections.IEnumerable

#Region " Constants "
    ''' <summary>Orignal key name for internal detector LED current value</summary>
    Private Const _DETCTOR_LED_CURRENT As String = "led_last_current"
    Private Const _USE_VACUUM As String = "use_vacuum"
#End Region

#Region "Fields"
    Friend WithEvents _bioconfCommunicationLink As New BCommunicationLink
    Private _bioconfValues As Dictionary(Of String, BioconfValue)
    Private _lastExitcode As Integer
#End Region

#Region "Public Member Functions"

    ''' <summary>Adds a new value (handles writing).</summary>
    ''' <param name="key">Name of value.</param>
    ''' <param name="value">Value.</param>
    Public Sub Add(ByVal key As String, ByVal value As String)
        Me.Item(key) = value
    End Sub

    ''' <summary>Gets or sets a bioconfig value (handles reading and writing).</summary>
    ''' <param name="key">Name of value.</param>
    Default Public Property Item(ByVal key As String) As String
        Get
            ' The first read loads the whole set. Later reads query only this key, so the
            ' cache follows changes made on the instrument in the meantime.
            If _bioconfValues Is Nothing Then
                LoadAllValuesFromInstrument()
            Else
                Dim valueFromInstrument As String = GetValueFromInstrument(key)
                ' Nothing from a finished command means the instrument no longer reports the
                ' key. The key is then dropped from the cache and the getter returns Nothing.
                If valueFromInstrument Is Nothing Then
                    If Not InstrumentManager.IsBusy(_bioconfCommunicationLink) Then
                        _bioconfValues.Remove(key)
                    End If
                Else
                    _bioconfValues(key) = New BioconfValue(key, valueFromInstrument)
                End If
            End If

            If _bioconfValues.ContainsKey(key) Then
                Return _bioconfValues(key).ToString()
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            If _bioconfValues Is Nothing Then
                LoadAllValuesFromInstrument()
            End If
            SetValueInInstrument(key, value)
            ' In VB the = comparison treats Nothing as "", so both Nothing and "" remove the
            ' key from the cache. The instrument is written first, so if SetValueInInstrument
            ' throws, the cache is left unchanged.
            If value = "" Then
                _bioconfValues.Remove(key)
            Else
                _bioconfValues(key) = New BioconfValue(key, value)
            End If
        End Set
    End Property

    ''' <summary>Remove a bioconfig value (handles writing).</summary>
    ''' <param name="key">Name of value.</param>
    Public Sub Remove(ByVal key As String)
        ' Removal is a write of the empty value. The command sent is "config key=".
        Me.Item(key) = ""
    End Sub

    ''' <summary>Determines whether the specified key contains key.</summary>
    ''' <param name="key">Name of value.</param>
    ''' <returns>
    ''' 	<c>true</c> if the specified key contains key; otherwise, <c>false</c>.
    ''' </returns>
    Public Function ContainsKey(ByVal key As String) As Boolean
        If _bioconfValues Is Nothing Then
            LoadAllValuesFromInstrument()
        End If

        Return _bioconfValues.ContainsKey(key)
    End Function

    ''' <summary>Gets the number of bioconfig items.</summary>
    ''' <value>The number of bioconfig items.</value>
    Public ReadOnly Property Count() As Integer
        Get
            If _bioconfValues Is Nothing Then
                LoadAllValuesFromInstrument()
            End If
            Return _bioconfValues.Count
        End Get
    End Property


    ''' <summary>Gets the keys.</summary>
    ''' <value>The keys.</value>
    Public ReadOnly Property Keys() As Dictionary(Of String, BioconfValue).KeyCollection
        Get
            If _bioconfValues Is Nothing Then
                LoadAllValuesFromInstrument()
            End If
            Return _bioconfValues.Keys
        End Get
    End Property


    ''' <summary>
    '''		Returns an enumerator that can iterate through the a collection.
    ''' </summary>
    ''' <returns>
    '''		An <see cref="System.Collections.IEnumerator" /> that can be used to iterate
    '''		through the collection.
    ''' </returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        If _bioconfValues Is Nothing Then
            LoadAllValuesFromInstrument()
        End If
        Return _bioconfValues.Values.GetEnumerator
    End Function

    ''' <summary>Reads the all bioconfig values from instrument (this is a Blocking function).</summary>
    ''' <exception cref="InstrumentManagerException">
    ''' If the bioconfig cannot be loaded from the instrument.
    ''' </exception>
    Public Sub LoadAllValuesFromInstrument()
        ' Allowed only in INIT or READY. Any other state throws InstrumentNotReady before a
        ' command is queued.
        If InstrumentManager.Instance.State.InstrumentState <> ConnectionState.INIT _
            And InstrumentManager.Instance.State.InstrumentState <> ConnectionState.READY Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        With _bioconfCommunicationLink
            .StdoutCapture = True
            ' Clearing the capture before queuing keeps the output of an earlier command out
            ' of the parse.
            .CapturedStdout = ""
            .QueueSpawn = "config -a"
        End With
        ' Waits at most 10 seconds, polling every 50 ms and pumping the message loop. When the
        ' time runs out, whatever stdout was captured so far is parsed.
        Dim tmoTime As Date = Now.Add(New TimeSpan(0, 0, 10))
        Do While (InstrumentManager.IsBusy(_bioconfCommunicationLink)) And Now < tmoTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
        _bioconfValues = ParseBioconfOutput(_bioconfCommunicationLink.CapturedStdout)

    End Sub

    ''' <summary>Reads the all bioconfig values from instrument (this is none blocking).</summary>
    ''' <exception cref="InstrumentManagerException">
    ''' If the bioconfig cannot be loaded from the instrument.
    ''' </exception>
    Public Sub BeginLoadAllValuesFromInstrument()
        If InstrumentManager.Instance.State.InstrumentState <> ConnectionState.INIT _
                                And InstrumentManager.Instance.State.InstrumentState <> ConnectionState.READY Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        With _bioconfCommunicationLink
            ' The handler is one-shot: OnBackgroundLoadBioconfExitcodeEvent removes it once
            ' the load has finished.
            AddHandler _bioconfCommunicationLink.ExitcodeEvent, AddressOf OnBackgroundLoadBioconfExitcodeEvent
            .StdoutCapture = True
            .CapturedStdout = ""
            .QueueSpawn = "config -a"
        End With
    End Sub

    ''' <summary>Gets all values.</summary>
    ''' <returns>All key,value pairs separated bei \n</returns>
    Public Function GetAllValues() As String
        ' Copied into a SortedDictionary so the text is ordered by key using the default
        ' string comparer.
        Dim orderedDictionary As New SortedDictionary(Of String, BioconfValue)
        For Each bioconfValue As BioconfValue In _bioconfValues.Values
            orderedDictionary.Add(bioconfValue.Key, bioconfValue)
        Next

        Dim sb As New System.Text.StringBuilder()

        For Each bioconfValue As BioconfValue In orderedDictionary.Values
            sb.Append(bioconfValue.Key)
            sb.Append("=")
            sb.Append(bioconfValue.Value)
            ' Each pair ends with a line feed. For example, a=1 and b=2 give "a=1", LF, "b=2",
            ' LF.
            sb.Append(Chr(10))
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "Private Member Functions"

    ''' <summary>Reads the bioconfig value from instrument.</summary>
    ''' <param name="key">The value key.</param>
    ''' <returns></returns>
    Private Function GetValueFromInstrument(ByVal key As String) As String
        If InstrumentManager.Instance.State.InstrumentState <> ConnectionState.INIT _
            And InstrumentManager.Instance.State.InstrumentState <> ConnectionState.READY Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        With _bioconfCommunicationLink
            .StdoutCapture = True
            .CapturedStdout = ""
            .QueueSpawn = "config " & key
        End With
        Dim tmoTime As Date = Now.Add(New TimeSpan(0, 0, 10))
        Do While (InstrumentManager.IsBusy(_bioconfCommunicationLink)) And Now < tmoTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
        Dim tempBioconfValues As Dictionary(Of String, BioconfValue) = ParseBioconfOutput(_bioconfCommunicationLink.CapturedStdout)

        If tempBioconfValues.ContainsKey(key) Then
            Return tempBioconfValues(key).Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>Sets the bioconfig item in instrument (Blocking).</summary>
    ''' <param name="key">The item key.</param>
    ''' <param name="value">The value.</param>
    ''' <exception cref="InstrumentManagerException">
    ''' If the communication failed.
    ''' </exception>
    Private Sub SetValueInInstrument(ByVal key As String, ByVal value As String)
        If InstrumentManager.Instance.State.InstrumentState <> ConnectionState.INIT _
                                And InstrumentManager.Instance.State.InstrumentState <> ConnectionState.READY Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If

        _lastExitcode = 0
        With _bioconfCommunicationLink
            .QueueSpawn = "config " & key & "=" & value
        End With
        Dim tmoTime As Date = Now.Add(New TimeSpan(0, 0, 10))
        Do While (InstrumentManager.IsBusy(_bioconfCommunicationLink)) And Now < tmoTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
        If InstrumentManager.IsBusy(_bioconfCommunicationLink) OrElse (_lastExitcode <> 0 AndAlso _lastExitcode <> 2) Then
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.InstrumentNotReady)
        End If
    End Sub

    ''' <summary>Parses the bioconfig output from instrument.</summary>
    ''' <param name="line">The line to parse.</param>
    ''' <returns>A dictionary with parsed and splitted data.</returns>
    Private Function ParseBioconfOutput(ByVal line As String) As Dictionary(Of String, BioconfValue)
        Dim tempBioconfValues As New Dictionary(Of String, BioconfValue)()

        Dim pos As Integer
        Dim key As String
        Dim value As String

        ' The output is split on LF only, so a CR stays at the end of the value. For example,
        ' "use_vacuum=True" followed by CR LF gives the value "True" plus CR.
        For Each lineSplitted As String In line.Split(ControlChars.Lf)
            pos = lineSplitted.IndexOf("=")
            ' pos > 0 skips lines without "=" and lines that start with "=". The value is
            ' everything after the first "=", so "a=b=c" gives key "a" and value "b=c".
            If pos > 0 Then
                key = lineSplitted.Substring(0, pos)
                value = lineSplitted.Substring(pos + 1)
                ' Add throws ArgumentException if one output lists the same key twice.
                tempBioconfValues.Add(key, New BioconfValue(key, value))
            End If
        Next

        Return tempBioconfValues
    End Function

    ''' <summary>
    ''' Read important values from config file to the instrument configuration.
    ''' </summary>
    Private Sub ReadSpecificConfigValues()
        Dim instrumentConfig As InstrumentConfiguration

        instrumentConfig = InstrumentManager.Instance.InstrumentConfiguration

        If Not _bioconfValues Is Nothing AndAlso _bioconfValues.ContainsKey(_USE_VACUUM) Then
            Dim value As String = _bioconfValues.Item(_USE_VACUUM).Value
            Dim vacuumUnitExists As Boolean

            ' Defaults to False. A missing key, or a value Boolean.TryParse rejects (anything
            ' but "true" or "false", ignoring case and surrounding whitespace), leaves the
            ' flag off.
            instrumentConfig.VacuumUnitExists = False
            If Boolean.TryParse(value, vacuumUnitExists) Then
                instrumentConfig.VacuumUnitExists = vacuumUnitExists
            End If
        Else
            instrumentConfig.VacuumUnitExists = False
        End If

        If Not _bioconfValues Is Nothing AndAlso _bioconfValues.ContainsKey(_DETCTOR_LED_CURRENT) Then
            Dim value As String = _bioconfValues.Item(_DETCTOR_LED_CURRENT).Value

            ' TryParse stores the parsed Short, or 0 on failure, in
            ' DetectionLedLastUsedCurrent. The Exists flag records success. Values outside
            ' -32768..32767 fail.
            instrumentConfig.DetectionLedLastUsedCurrentExists = Short.TryParse(value, instrumentConfig.DetectionLedLastUsedCurrent)
        Else
            instrumentConfig.DetectionLedLastUsedCurrentExists = False
        End If
    End Sub
#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Attached through Handles, so it runs for every command on the link, including background
    ''' loads.
    ''' </summary>
    Private Sub _bioconfCommunicationLink_ExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean) Handles _bioconfCommunicationLink.ExitcodeEvent
        _lastExitcode = Exitcode
        ' Exceptions from raising the event are swallowed, so this handler never throws back
        ' into the link.
        Try
            ' Exit codes 0 and 2 are not reported. Others raise the unhandled-exceptions event
            ' unless the link is shutting down.
            Select Case Exitcode
                Case 0
                Case 2
                Case Else
                    If Not Shutdown Then
                        InstrumentManager.Instance.RaiseUnhandledExceptionsEvent( _
                                                New InstrumentException(Exitcode))
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnBackgroundLoadBioconfExitcodeEvent(ByVal Exitcode As Integer, ByVal Shutdown As Boolean)
        ' This runs in addition to the Handles handler. It removes itself after the parse, so
        ' later single-key commands on the same link do not overwrite the cache.
        _bioconfValues = ParseBioconfOutput(_bioconfCommunicationLink.CapturedStdout)
        RemoveHandler _bioconfCommunicationLink.ExitcodeEvent, AddressOf OnBackgroundLoadBioconfExitcodeEvent

        ReadSpecificConfigValues()
    End Sub

#End Region
End Class
