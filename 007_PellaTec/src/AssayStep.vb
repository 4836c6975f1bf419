Imports System.Globalization

''' <summary>
''' Resonpense for a aynamic list of assaystep that should be used by an import
''' </summary>
Public Class AssayStep
    ''' <summary>
    ''' Canonicel constructor
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(index As Integer)
        _index = index
    End Sub
    Public Property Index As Integer
    Public Property Name As String

    Public ReadOnly Property Commands As New ObjectModel.Collection(Of Command)

    ''' <summary>
    ''' Matches names ignoring case, using invariant culture. If nothing matches, a new command is
    ''' created and appended to Commands. Repeated calls with "Mix" and "MIX" return the same
    ''' object.
    ''' </summary>
    Public Function GetOrAddCommand(commandName As String) As Command
        If (_commands IsNot Nothing) Then
            For Each command As Command In _commands
                If (String.Compare(command.Name, commandName, True, CultureInfo.InvariantCulture) = 0) Then
                    Return command
                End If
            Next
        End If
        
        Dim newCommand As New Command(commandName)
        _commands.Add(newCommand)
        Return newCommand
    End Function

End Class
