' Collects per-command consumption rows in one shared instance and renders them as a tab-separated
' table. Each Command holds its code text, an optional prefix and a list of commodity/amount
' pairs. AddCommand stores the command and gives each commodity name seen for the first time the
' next column index. GetDebugInfo writes a header of commodity names and one row per command, and
' Clear empties both collections for a new run.
Option Strict On
Option Explicit On 

Imports System.Text

Namespace MethodParsing
    ''' <summary>
    ''' Singelton class used to debug consumption info.
    ''' Contains a list of commands for the instrument and the related consumption.
    ''' </summary>
    Public Class ConsumptionDebugger

#Region "Inner class Command"
        '***************************************************************************************
        ' Command
        '***************************************************************************************

        ''' <summary>
        ''' Represents consumption from a single command in the instrument.
        ''' </summary>
        Public Class Command

            Private _code As String
            Private _prefix As String
            ''' <summary>
            ''' Pairs kept in the order added; the same commodity may appear more than once.
            ''' </summary>
            Private _consumption As List(Of KeyValuePair(Of String, Integer))

            Public Sub New(ByVal code As String, Optional ByVal prefix As String = Nothing)
                _code = code
                _prefix = prefix
                _consumption = New List(Of KeyValuePair(Of String, Integer))
            End Sub

            Public Sub AddConsumption(ByVal commodity As String, ByVal consumption As Integer)
                _consumption.Add(New KeyValuePair(Of String, Integer)(commodity, consumption))
            End Sub

            Public Function GetConsumptions() As List(Of KeyValuePair(Of String, Integer))
                Return _consumption
            End Function

            Public ReadOnly Property Code() As String
                Get
                    Return _code
                End Get
            End Property

            Public ReadOnly Property Prefix() As String
                Get
                    Return _prefix
                End Get
            End Property

        End Class
#End Region

#Region "Private variables"

        Private _commands As List(Of Command)
        ''' <summary>
        ''' Maps a commodity name to its column index, assigned 0, 1, 2 and so on in first-seen
        ''' order.
        ''' </summary>
        Private _commodities As Dictionary(Of String, Integer)
#End Region

#Region "Public methods"

        Private Shared _instance As ConsumptionDebugger = Nothing

        ''' <summary>
        ''' Created lazily on first access; the private constructor keeps other code from creating
        ''' further instances.
        ''' </summary>
        Public Shared ReadOnly Property Instance() As ConsumptionDebugger
            Get
                If _instance Is Nothing Then
                    _instance = New ConsumptionDebugger()
                End If
                Return _instance
            End Get
        End Property

        Public Sub AddCommand(ByVal cmd As Command)
            _commands.Add(cmd)

            ' Example: a first command with Time and Buffer A gives Time column 0 and Buffer A
            ' column 1; a later command with only Time adds no column.
            For Each kvp As KeyValuePair(Of String, Integer) In cmd.GetConsumptions()
                If Not _commodities.ContainsKey(kvp.Key) Then
                    _commodities.Add(kvp.Key, _commodities.Count)
                End If
            Next
        End Sub

        Public Function GetDebugInfo() As String
            Dim sb As New StringBuilder
            Dim commandsConsumptions As List(Of KeyValuePair(Of String, Integer))
            Dim noOfCommodities As Integer = _commodities.Count

            ' Write header line
            sb.Append(vbTab)
            For Each kvp As KeyValuePair(Of String, Integer) In _commodities
                sb.Append(kvp.Key)
                sb.Append(vbTab)
            Next
            sb.Append(vbCrLf)

            ' For each command, write a line
            For Each cmd As Command In _commands
                ' Find correct consumption position for all columns
                Dim consumptions(noOfCommodities - 1) As Integer
                commandsConsumptions = cmd.GetConsumptions()
                For Each kvp As KeyValuePair(Of String, Integer) In commandsConsumptions
                    consumptions(_commodities(kvp.Key)) = kvp.Value
                Next

                ' Write a row per command      
                sb.Append(cmd.Prefix)
                sb.Append(vbTab)

                For Each value As Integer In consumptions
                    If value <> 0 Then
                        sb.Append(value)
                    End If
                    sb.Append(vbTab)
                Next

                sb.AppendLine(cmd.Code)
            Next

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Empties the shared state; without this call, rows from earlier calculations keep
        ''' accumulating in the singleton.
        ''' </summary>
        Public Sub Clear()
            _commands.Clear()
            _commodities.Clear()
        End Sub

#End Region

#Region "Private methods"

        Private Sub New()
            _commands = New List(Of Command)
            _commodities = New Dictionary(Of String, Integer)
        End Sub

#End Region

    End Class

End Namespace
