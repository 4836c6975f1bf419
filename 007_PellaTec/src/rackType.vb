''' <summary>
''' Handles set of racks which is used for setting position in S200
''' </summary>
Public Class RackType
    ''' <summary>
    ''' Reduced columns stay an empty string here, so ValidRow checks every non-empty column letter
    ''' against rowRange.
    ''' </summary>
    Friend Sub New(id As String, displayName As String, rowRange As Integer, columnRange As String)
        _id = id
        _displayname = displayName
        _rowRange = rowRange
        _columnRange = columnRange
    End Sub
    ''' <summary>
    ''' reducedColumns is a string of column letters matched by substring, e.g. "AB" for columns A
    ''' and B. Those columns use reducedColumnsRowRange as their max row.
    ''' </summary>
    Friend Sub New(id As String, displayName As String, rowRange As Integer, columnRange As String, reducedColumns As String, reducedColumnsRowRange As Integer)
        _id = id
        _displayname = displayName
        _rowRange = rowRange
        _columnRange = columnRange
        _reducedColumns = reducedColumns
        _reducedColumnsRowRange = reducedColumnsRowRange
    End Sub

    ''' <summary>
    ''' Gets the rackid
    ''' </summary>
    ''' <value>The unique id of the rack</value>
    ''' <returns>The id</returns>
    ''' <remarks>None</remarks>
    Friend ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property
    ''' <summary>
    ''' gets the diplay name for rack which could be used in a comobobox
    ''' </summary>
    ''' <value>The display name</value>
    ''' <returns>The display name</returns>
    ''' <remarks>None</remarks>
    Friend ReadOnly Property DisplayName As String
        Get
            Return _displayname
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return _displayname
    End Function

    ''' <summary>
    ''' Kollar om en rad är ett tillåtet värde för en kolumn.
    ''' </summary>
    ''' <param name="row">Radnumret som skall undersökas.</param>
    ''' <param name="column">Bokstaven på kolumnen som skall undersökas</param>
    ''' <returns><c>True</c> om rad och kolumn tilltålten värden annars <c>False</c></returns>
    Public Function ValidRow(row As Integer, column As String) As Boolean
        ' String.Contains is ordinal and case-sensitive, so the letter must match the case used in
        ' reducedColumns. ValidColumn upper-cases its input, but this check does not.
        If (_reducedColumns.Contains(column)) Then
            ' Rows count from 1. Example: with a max of 5, rows 1 to 5 pass and rows 0 and 6 fail.
            Return ((row >= 1) And (row <= _reducedColumnsRowRange))
        Else
            Return ((row >= 1) And (row <= _rowRange))
        End If
    End Function

    ''' <summary>
    ''' Compares the character code of the first character, upper-cased, with "A" through the first
    ''' character of _columnRange. Example: "H" accepts A to H and a to h, and rejects I. An empty
    ''' string makes Asc throw.
    ''' </summary>
    Public Function ValidColumn(column As String) As Boolean
        Return ((Asc(column.ToUpper()) >= Asc("A")) And (Asc(column.ToUpper()) <= Asc(_columnRange)))
    End Function

    ''' <summary>
    ''' The unique id of the rack.
    ''' </summary>
    Private _id As String

    ''' <summary>
    ''' The display name of the rack.
    ''' </summary>
    Private _displayname As String

    ''' <summary>
    ''' The max row of the rack.
    ''' </summary>
    Private _rowRange As Integer

    ''' <summary>
    ''' The acceptable columns of the rack.
    ''' </summary>
    Private _columnRange As String
    ''' <summary>
    ''' Columns which could have more rows in rack
    ''' </summary>
    Private _reducedColumns As String = ""
    ''' <summary>
    ''' max row in reduced columns
    ''' </summary>
    Private _reducedColumnsRowRange As Integer

End Class
