Imports System.Globalization
Imports System.Text
Imports Solrato.Data.DataManagementBase

''' <summary>
''' One cycle of a run: its sensorgram windows and its event log. Stored in the result file as
''' the storage "_Cycle &lt;number&gt;" holding a "_Window &lt;number&gt;" storage per window, the
''' "EventLog" stream and the "Keyword Index" stream naming the curves' system keywords.
''' </summary>
Public Class CycleItem
    Implements IDisposable

    Private _dataManager As DataManager
    Private _cycleNumber As Integer
    Private _windows As New WindowItemCollection
    Private _cycleEvents As New CycleEventItemCollection
    Private _dirty As Boolean

    Public Sub New(ByVal dataManager As DataManager, ByVal cycleNumber As Integer)
        _dataManager = dataManager
        _cycleNumber = cycleNumber
    End Sub

    ''' <summary>The cycle number as text, the key of the cycle in the result file.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return _cycleNumber.ToString()
        End Get
    End Property

    Public ReadOnly Property CycleNumber() As Integer
        Get
            Return _cycleNumber
        End Get
    End Property

    Public ReadOnly Property DataManager() As DataManager
        Get
            Return _dataManager
        End Get
    End Property

    Public ReadOnly Property Windows() As WindowItemCollection
        Get
            Return _windows
        End Get
    End Property

    Public ReadOnly Property CycleEvents() As CycleEventItemCollection
        Get
            Return _cycleEvents
        End Get
    End Property

    ''' <summary>Set when the cycle changed since it was last saved.</summary>
    Public Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
        Set(ByVal value As Boolean)
            _dirty = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Reads the cycle's event log and adds the names of its system keywords to keywordIndex.
    ''' The windows are read by the caller. Returns 0 or the engine's error code.
    ''' </summary>
    Friend Function OpenResultFile(ByVal resultBlockHandle As Integer, ByVal cycleNumber As Integer, ByVal runIndex As Integer, ByVal keywordIndex As Hashtable) As Integer
        Dim storage As Integer = Bdata2.dStgOpen(resultBlockHandle, FileHandlingConstants.STORAGE_CYCLE & Name, 0)
        If storage = 0 Then Return Bdata2.dGetLastErr()
        Try
            ' "2" header line, then "F<time ms>;<event id>;<parameters>" per event.
            For Each line As String In LoadStream(storage, FileHandlingConstants.STREAM_EVENTLOG).Split(ControlChars.Lf)
                Dim parts() As String = line.Split(New Char() {";"c}, 3)
                If parts.Length = 3 AndAlso parts(0).StartsWith("F") Then
                    _cycleEvents.Add(New CycleEventItem(Integer.Parse(parts(1), CultureInfo.InvariantCulture), _
                        Long.Parse(parts(0).Substring(1), CultureInfo.InvariantCulture) / 1000.0, parts(2)))
                End If
            Next
            For Each key As String In LoadStream(storage, FileHandlingConstants.STREAM_KEYWORDINDEX).Split(ControlChars.Lf)
                If key.Length > 0 AndAlso Not keywordIndex.ContainsKey(key) Then keywordIndex.Add(key, New KeywordItem(Nothing, key, "", True))
            Next
        Finally
            Bdata2.dStgClose(storage)
        End Try
        Return 0
    End Function

    Private Shared Function LoadStream(ByVal storage As Integer, ByVal streamName As String) As String
        Dim size As Integer
        If Bdata2.dStmGetSize(storage, streamName, size) <> 0 Then Return ""
        Dim buffer As String = Space(size)
        If Bdata2.dStmLoad(storage, streamName, buffer, size, size) <> 0 Then Return ""
        Return buffer.Substring(0, size)
    End Function

    ''' <summary>Writes the event log, the keyword index and every window. Returns 0 or the first error.</summary>
    Friend Function SaveResultFile(ByVal storageHandle As Integer) As Integer
        Dim result As Integer
        Dim log As New StringBuilder("2" & ControlChars.Lf)
        For Each cycleEvent As CycleEventItem In _cycleEvents
            log.Append("F").Append(Math.Round(cycleEvent.Time * 1000).ToString(CultureInfo.InvariantCulture))
            log.Append(";").Append(cycleEvent.EventId.ToString(CultureInfo.InvariantCulture)).Append(";").Append(cycleEvent.Parameters).Append(ControlChars.Lf)
        Next
        result = Bdata2.dStmSave(storageHandle, FileHandlingConstants.STREAM_EVENTLOG, log.ToString(), log.Length)
        If result <> 0 Then Return result

        Dim index As New StringBuilder
        Dim keys As New Hashtable
        For Each window As WindowItem In _windows
            For Each curve As CurveItem In window.Curves
                For Each keyword As KeywordItem In curve.KeyWords
                    If keyword.IsSystemKeyword AndAlso Not keys.ContainsKey(keyword.Key) Then
                        keys.Add(keyword.Key, Nothing)
                        index.Append(keyword.Key).Append(ControlChars.Lf)
                    End If
                Next
            Next
        Next
        result = Bdata2.dStmSave(storageHandle, FileHandlingConstants.STREAM_KEYWORDINDEX, index.ToString(), index.Length)
        If result <> 0 Then Return result

        For Each window As WindowItem In _windows
            Dim windowStorage As Integer = Bdata2.dStgOpen(storageHandle, FileHandlingConstants.STORAGE_WINDOW & window.WindowNumber.ToString(), 3)
            If windowStorage = 0 Then Return Bdata2.dGetLastErr()
            result = window.SaveResultFile(windowStorage)
            Bdata2.dStgClose(windowStorage)
            If result <> 0 Then Return result
        Next
        Return 0
    End Function

    ''' <summary>Releases the engine's curve data of all windows.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each window As WindowItem In _windows
            For Each curve As CurveItem In window.Curves
                If curve.BDataCurve IsNot Nothing Then curve.BDataCurve.Dispose()
            Next
        Next
    End Sub

End Class

''' <summary>The cycles of a result file, keyed by cycle name.</summary>
Public Class CycleItemCollection
    Inherits ItemCollectionBase

    Friend Overloads Sub Add(ByVal cycle As CycleItem)
        MyBase.Add(cycle.Name, cycle)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal cycleName As String) As CycleItem
        Get
            Return CType(MyBase.Item(cycleName), CycleItem)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As CycleItem
        Get
            Return CType(MyBase.Item(index), CycleItem)
        End Get
    End Property
End Class

''' <summary>The curves of a window, keyed by curve name.</summary>
Public Class CurveItemCollection
    Inherits ItemCollectionBase

    Friend Overloads Sub Add(ByVal curve As CurveItem)
        MyBase.Add(curve.Name, curve)
    End Sub

    Friend Overloads Sub Remove(ByVal curveName As String)
        MyBase.Remove(curveName)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal curveName As String) As CurveItem
        Get
            Return CType(MyBase.Item(curveName), CurveItem)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As CurveItem
        Get
            Return CType(MyBase.Item(index), CurveItem)
        End Get
    End Property
End Class

''' <summary>An event of a cycle: id, time in seconds and parameter text.</summary>
Public Class CycleEventItem
    Private _eventId As Integer
    Private _time As Double
    Private _parameters As String

    Public Sub New(ByVal eventId As Integer, ByVal time As Double, ByVal parameters As String)
        _eventId = eventId
        _time = time
        _parameters = parameters
    End Sub

    Public ReadOnly Property EventId() As Integer
        Get
            Return _eventId
        End Get
    End Property

    Public ReadOnly Property Time() As Double
        Get
            Return _time
        End Get
    End Property

    Public ReadOnly Property Parameters() As String
        Get
            Return _parameters
        End Get
    End Property

    ''' <summary>The value of the parameter with the tag letter (any case) in a ';'-separated
    ''' parameter text such as "iSample_1;t25"; "" when the text has none.</summary>
    Public Shared Function GetParameter(ByVal parameters As String, ByVal tag As String) As String
        For Each item As String In parameters.Split(";"c)
            If item.Length > 0 AndAlso String.Compare(item.Substring(0, 1), tag, True) = 0 Then Return item.Substring(1)
        Next
        Return ""
    End Function
End Class

''' <summary>The events of a cycle in the order they happened.</summary>
Public Class CycleEventItemCollection
    Implements IEnumerable

    Private _events As New ArrayList

    Friend Sub Add(ByVal cycleEvent As CycleEventItem)
        _events.Add(cycleEvent)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return _events.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As CycleEventItem
        Get
            Return CType(_events(index), CycleEventItem)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _events.GetEnumerator()
    End Function
End Class
