''' <summary>
''' Holds one row's number, flow cell, spot and spot text, plus a selection flag, and can be copied
''' and shown as text.
''' </summary>
Public Class RowData
    Implements ICloneable

    Private _row As Integer
    Private _spotData As String = ""
    Private _spot As Integer
    Private _flowCell As Integer
    Private _selected As Boolean


    Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

    Public Property FlowCell() As Integer
        Get
            Return _flowCell
        End Get
        Set(ByVal value As Integer)
            _flowCell = value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public Property SpotData() As String
        Get
            Return _spotData
        End Get
        Set(ByVal Value As String)
            _spotData = Value
        End Set
    End Property

    Public Property Spot() As Integer
        Get
            Return _spot
        End Get
        Set(ByVal Value As Integer)
            _spot = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Zero counts as unset: FlowCell 2 with Spot 0 gives "Row:7, FlowCell:2", and FlowCell 0
        ' gives only "Row:7" even when Spot is set.
        If FlowCell > 0 AndAlso Spot > 0 Then
            Return "Row:" & Row.ToString() & ", FlowCell:" & FlowCell.ToString() & ", Spot:" & Spot.ToString()
        ElseIf FlowCell > 0 AndAlso Spot = 0 Then
            Return "Row:" & Row.ToString() & ", FlowCell:" & FlowCell.ToString()
        Else
            Return "Row:" & Row.ToString()
        End If
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' A shallow copy is enough here, because the fields are value types and an immutable
        ' string.
        Return Me.MemberwiseClone()
    End Function

End Class
