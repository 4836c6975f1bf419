''' <summary>One axis of a sensorgram window: label, method scale and tick size.</summary>
Public Class AxisItemBase

    ''' <summary>Axis ids in the order the window holds its axes.</summary>
    Public Enum ChartAxisId
        ''' <summary>
        ''' GetSaveStream writes each id's numeric value as the key "Axis&lt;n&gt;", so renumbering
        ''' a member changes the text of saved windows.
        ''' </summary>
        Bottom = 0
        Left = 1
        Right = 2
        Top = 3
    End Enum

    Protected _window As WindowItemBase
    Protected _axisId As ChartAxisId
    Protected _label As String = ""
    ''' <summary>
    ''' _min and _max mean something only while _isMethodScaleDefined is True; SetScale writes all
    ''' three together, and otherwise GetSaveStream writes -1 in place of either bound.
    ''' </summary>
    Protected _min As Double
    Protected _max As Double
    Protected _tickSize As Double
    Protected _isMethodScaleDefined As Boolean
    ''' <summary>
    ''' Set by SetTickSize; while False, GetSaveStream writes -1 for the tick whatever _tickSize
    ''' holds.
    ''' </summary>
    Protected _isTickSizeDefined As Boolean

    Public Sub New(ByVal window As WindowItemBase, ByVal axisId As ChartAxisId)
        _window = window
        _axisId = axisId
    End Sub

    Public ReadOnly Property AxisId() As ChartAxisId
        Get
            Return _axisId
        End Get
    End Property

    Public ReadOnly Property Label() As String
        Get
            Return _label
        End Get
    End Property

    Public ReadOnly Property Min() As Double
        Get
            Return _min
        End Get
    End Property

    Public ReadOnly Property Max() As Double
        Get
            Return _max
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double
        Get
            Return _tickSize
        End Get
    End Property

    Public ReadOnly Property IsMethodScaleDefined() As Boolean
        Get
            Return _isMethodScaleDefined
        End Get
    End Property

    Public ReadOnly Property IsTickSizeDefined() As Boolean
        Get
            Return _isTickSizeDefined
        End Get
    End Property

    Protected Sub SetLabel(ByVal label As String)
        _label = label
    End Sub

    ''' <summary>
    ''' Neither bound is checked, so min above max is stored as given; once this is called, nothing
    ''' in this class marks the scale undefined again.
    ''' </summary>
    Protected Sub SetScale(ByVal min As Double, ByVal max As Double)
        _min = min
        _max = max
        _isMethodScaleDefined = True
    End Sub

    Protected Sub SetTickSize(ByVal tickSize As Double)
        _tickSize = tickSize
        _isTickSizeDefined = True
    End Sub

    ''' <summary>"Axis&lt;id&gt;=label TAB min TAB max TAB tick", -1 for what is not defined.</summary>
    Friend Function GetSaveStream() As String
        ' The invariant culture and the "R" format keep a dot as decimal separator and a value
        ' that reads back to the same Double on any machine; for the left axis labelled RU with
        ' scale 0 to 100 and no tick size the line is "Axis1=RU", TAB, "0", TAB, "100", TAB, "-1".
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Return String.Format(inv, "Axis{0}={1}" & vbTab & "{2}" & vbTab & "{3}" & vbTab & "{4}", CInt(_axisId), _label, _
            If(_isMethodScaleDefined, _min, -1).ToString("R", inv), If(_isMethodScaleDefined, _max, -1).ToString("R", inv), _
            If(_isTickSizeDefined, _tickSize, -1).ToString("R", inv))
    End Function
End Class

''' <summary>A sensorgram window of a cycle: its number, caption, title, curves and axes.</summary>
Public Class WindowItemBase
    Protected _cycle As Object
    Protected _windowNumber As Integer
    Protected _sensorgramCaption As String
    Protected _windowTitle As String
    ''' <summary>
    ''' This constructor sets neither _curveItems nor _axisArray, so Curves gives Nothing and
    ''' GetSaveStream fails until a subclass assigns them.
    ''' </summary>
    Protected _curveItems As ItemCollectionBase
    Protected _axisArray As AxisItemBase()

    Public Sub New(ByVal cycle As Object, ByVal windowNumber As Integer, ByVal sensorgramCaption As String, ByVal windowTitle As String)
        _cycle = cycle
        _windowNumber = windowNumber
        _sensorgramCaption = sensorgramCaption
        _windowTitle = windowTitle
    End Sub

    ''' <summary>The window number as text, the key of the window in its cycle.</summary>
    Public ReadOnly Property Name() As String
        Get
            ' Because this text is the collection key, one WindowItemCollectionBase cannot hold
            ' two windows with the same number.
            Return _windowNumber.ToString()
        End Get
    End Property

    Public ReadOnly Property WindowNumber() As Integer
        Get
            Return _windowNumber
        End Get
    End Property

    Public ReadOnly Property SensorgramCaption() As String
        Get
            Return _sensorgramCaption
        End Get
    End Property

    Public ReadOnly Property SensorgramTitle() As String
        Get
            Return _windowTitle
        End Get
    End Property

    Public ReadOnly Property Cycle() As Object
        Get
            Return _cycle
        End Get
    End Property

    Public ReadOnly Property Curves() As ItemCollectionBase
        Get
            Return _curveItems
        End Get
    End Property

    Public Sub SetSensorgramCaption(ByVal caption As String)
        _sensorgramCaption = caption
    End Sub

    ''' <summary>The text a cycle list shows for the window: its cycle's name.</summary>
    Public Overrides Function ToString() As String
        ' Convert.ToString gives an empty string when the window has no cycle.
        Return Convert.ToString(_cycle)
    End Function

    ''' <summary>The window's "Properties" stream: number, caption, title and one line per axis.</summary>
    Public Function GetSaveStream() As String
        Dim sb As New StringBuilder
        ' Lines end with a bare line feed; window 3 with caption A and title B starts
        ' "WindowNumber=3", "Caption=A", "Title=B", then the axis lines.
        sb.Append("WindowNumber=").Append(_windowNumber).Append(vbLf)
        sb.Append("Caption=").Append(_sensorgramCaption).Append(vbLf)
        sb.Append("Title=").Append(_windowTitle).Append(vbLf)
        ' Axes are written in array order; each line carries its own id, so the order does not
        ' decide the keys.
        For Each axis As AxisItemBase In _axisArray
            sb.Append(axis.GetSaveStream()).Append(vbLf)
        Next
        Return sb.ToString()
    End Function
End Class

Public Class WindowItemCollectionBase
    Inherits ItemCollectionBase

    Protected Overloads Sub Add(ByVal window As WindowItemBase)
        ' OrderedDictionary.Add throws ArgumentException for a key already present, so a duplicate
        ' window number fails here rather than replacing the first window.
        MyBase.Add(window.Name, window)
    End Sub
End Class
