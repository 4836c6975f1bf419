''' <summary>
''' Pairs a DipSettings with a row-data table. The table is created once and exposed only by
''' reference, so callers fill and change it in place.
''' </summary>
Public Class Slot
    Private _dipSettings As DipSettings
    Private _rowdataTable As New Hashtable


    Public ReadOnly Property RowdataTable() As Hashtable
        Get
            Return _rowdataTable
        End Get
    End Property

    <CLSCompliant(False)> _
    Public Property DipSettings() As DipSettings
        Get
            Return _dipSettings
        End Get
        Set(ByVal Value As DipSettings)
            _dipSettings = Value
        End Set
    End Property
End Class
