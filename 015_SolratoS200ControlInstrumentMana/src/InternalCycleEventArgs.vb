Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement.RunData

''' <summary>
''' Keywords starts as an empty list per instance and is returned as that same list, so items
''' added through it or through AddKeyword end up in one place. ChartTitle is Nothing until set.
''' </summary>
Friend Class InternalCycleEventArgs
    Inherits EventArgs

    Private _cycle As CycleItem
    Private _keywords As ArrayList
    Private _chartTitle As String

    Public ReadOnly Property Cycle() As CycleItem
        Get
            Cycle = _cycle
        End Get
    End Property

    Public Property ChartTitle() As String
        Get
            ChartTitle = _chartTitle
        End Get
        Set(ByVal value As String)
            _chartTitle = value
        End Set
    End Property

    Public ReadOnly Property Keywords() As ArrayList
        Get
            Keywords = _keywords
        End Get
    End Property

    Public Sub New(ByVal cycle As CycleItem)
        MyBase.New()
        _cycle = cycle
        _keywords = New ArrayList
    End Sub

    Public Sub AddKeyword(ByVal myKeyword As PendingKeyword)
        _keywords.Add(myKeyword)
    End Sub

End Class
