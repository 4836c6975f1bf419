Imports Solrato.Windows.Forms.RackTray

''' <summary>
''' The racks at the rack positions R1 and R2 of the instrument. The definition string that
''' DefaultSettings keeps holds the short names of both racks and the reagent station name,
''' separated by ";", for example "MICROPLATE96;REAGENT;ReagentStation".
''' </summary>
Public Class RackBase

    Public Enum RackPositionId
        R1
        R2
    End Enum

    Private ReadOnly _racks(1) As Rack
    Private _reagentStationName As String = ""

    ''' <summary>Sets up the racks named in a definition string; a name that is empty or not a
    ''' supported rack leaves its position empty.</summary>
    Public Sub New(ByVal definition As String)
        Dim names() As String = (definition & ";;").Split(";"c)
        SetRack(RackPositionId.R1, names(0))
        SetRack(RackPositionId.R2, names(1))
        _reagentStationName = names(2)
    End Sub

    Public Sub New(ByVal rack1 As Rack, ByVal rack2 As Rack)
        SetRack(RackPositionId.R1, rack1)
        SetRack(RackPositionId.R2, rack2)
    End Sub

    ''' <summary>The rack at the position; an empty rack when none is set.</summary>
    Default Public ReadOnly Property Rack(ByVal position As RackPositionId) As Rack
        Get
            Return _racks(position)
        End Get
    End Property

    Public Sub SetRack(ByVal position As RackPositionId, ByVal rack As Rack)
        _racks(position) = If(rack, New Rack())
    End Sub

    ''' <summary>Sets the supported rack with the short name (the rack file name without extension).</summary>
    Public Sub SetRack(ByVal position As RackPositionId, ByVal shortName As String)
        SetRack(position, InstrumentManager.Instance.InstrumentConfiguration.GetRack(shortName))
    End Sub

    Public Function GetRackBaseDefinitionString() As String
        Return _racks(RackPositionId.R1).ShortName & ";" & _racks(RackPositionId.R2).ShortName & ";" & _reagentStationName
    End Function

End Class
