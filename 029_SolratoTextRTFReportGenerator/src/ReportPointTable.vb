Option Strict On

Imports System.Text
Imports System.Text.RegularExpressions

Public Class ReportPointTable
    Private Class ColumnData
        Private Shared _neverIndexedColumns_st As Hashtable
        Private _columnName As String
        Private _indexLookupHashtable As Hashtable
        Private _data As New ArrayList

        ' Variables for LookColumn() and NextMatchingRow()
        Private _lookupValue As String
        Private _currentIndexArray As ArrayList
        Private _currentLookupIndex As Integer

        ''' <summary>
        ''' Names are matched ignoring case. A column with one of these names gets no index, so
        ''' its lookups scan every row.
        ''' </summary>
        Shared Sub New()
            ' These are some column names we never want to index, as
            ' it would only be a waste of memory.
            _neverIndexedColumns_st = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
            _neverIndexedColumns_st.Add("AbsResp", True)
            _neverIndexedColumns_st.Add("RelResp", True)
            _neverIndexedColumns_st.Add("SD", True)
            _neverIndexedColumns_st.Add("Slope", True)
            _neverIndexedColumns_st.Add("LRSD", True)
            _neverIndexedColumns_st.Add("Min", True)
            _neverIndexedColumns_st.Add("Max", True)
            _neverIndexedColumns_st.Add("Median", True)
            _neverIndexedColumns_st.Add("BadData", True)
            _neverIndexedColumns_st.Add("Time", True)
            _neverIndexedColumns_st.Add("Window", True)
            _neverIndexedColumns_st.Add("Baseline", True)
        End Sub

        Public Sub New(ByVal columnName As String)
            _columnName = columnName

            If _neverIndexedColumns_st.ContainsKey(columnName) Then
                Return
            End If

            ' The lookup hashtable prepared at lookup startup for speed
            _indexLookupHashtable = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _columnName
            End Get
        End Property

        Public Function IsIndexed() As Boolean
            Return Not (_indexLookupHashtable Is Nothing)
        End Function

        Default Public ReadOnly Property Row(ByVal index As Integer) As String
            Get
                Return DirectCast(_data(index), String)
            End Get
        End Property

        Public ReadOnly Property RowCount() As Integer
            Get
                Return _data.Count
            End Get
        End Property

        Public Sub Add(ByVal value As String)
            _data.Add(value)
            If _indexLookupHashtable Is Nothing Then Return
            Dim indexArray As ArrayList
            ' The index compares keys ignoring case, so "abc" and "ABC" share one list of
            ' rows.
            If _indexLookupHashtable.ContainsKey(value) Then
                indexArray = DirectCast(_indexLookupHashtable(value), ArrayList)
            Else
                indexArray = New ArrayList
                _indexLookupHashtable.Add(value, indexArray)
            End If
            ' Rows are only ever appended, so each value's list of row positions stays in
            ' ascending order.
            indexArray.Add(_data.Count - 1)
        End Sub

        ''' <summary>Prepares for a lookup. The LookupMatchesCount property is set to the
        ''' number of rows that contains the specifed value. The LookupNextMatchingRow
        ''' method can then be used to find all matching rows.</summary>
        ''' <param name="lookupValue">Search value.</param>
        ''' <returns>Precise count of matches if column is indexed.
        ''' Otherwise the returned value is an upper limit.</returns>
        Public Function PrepareLookup(ByVal lookupValue As String) As Integer
            ' Each column holds one lookup at a time. Preparing again replaces the value and
            ' restarts the iteration.
            _lookupValue = lookupValue
            ' Starts at -1 because LookupNextMatchingRow increments before reading, so the
            ' first call reads position 0.
            _currentLookupIndex = -1
            _currentIndexArray = Nothing
            If Not _indexLookupHashtable Is Nothing Then
                If _indexLookupHashtable.ContainsKey(lookupValue) Then
                    _currentIndexArray = DirectCast(_indexLookupHashtable(lookupValue), ArrayList)
                    Return _currentIndexArray.Count
                Else
                    Return 0
                End If
            Else
                ' Unindexed columns report the row count as an upper bound, since counting
                ' real matches would need a full scan.
                Return _data.Count
            End If
        End Function

        Public Function LookupNextMatchingRow() As Integer
            _currentLookupIndex += 1
            If _currentIndexArray Is Nothing Then
                Const caseInsensitive As Boolean = True
                Dim lastRowIndex As Integer = _data.Count - 1
                For rowIndex As Integer = _currentLookupIndex To lastRowIndex
                    If 0 = String.Compare(DirectCast(_data(rowIndex), String), _lookupValue, caseInsensitive) Then
                        ' Stores the found row so that the next call resumes scanning just
                        ' after it.
                        _currentLookupIndex = rowIndex
                        Return rowIndex
                    End If
                Next
                ' Parks the position past the end, so later calls skip the loop and return -1.
                _currentLookupIndex = lastRowIndex + 1
                Return -1
            Else
                If _currentIndexArray.Count > _currentLookupIndex Then
                    Return DirectCast(_currentIndexArray(_currentLookupIndex), Integer)
                Else
                    Return -1
                End If
            End If
        End Function

        ''' <summary>
        ''' Compares against the value given to the last PrepareLookup. rowIndex must be below
        ''' RowCount.
        ''' </summary>
        Public Function IsLookupMatch(ByVal rowIndex As Integer) As Boolean
            Const caseInsensitive As Boolean = True
            If 0 = String.Compare(_lookupValue, DirectCast(_data(rowIndex), String), caseInsensitive) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function GetValues() As String()
            Dim result() As String
            If _indexLookupHashtable Is Nothing Then
                ReDim result(_data.Count - 1)
                _data.CopyTo(result)
            Else
                ' An indexed column returns each distinct value once, spelled as first added.
                ' An unindexed column returns every row, duplicates included. Either way an
                ' empty column gives an empty array.
                ReDim result(_indexLookupHashtable.Keys.Count - 1)
                _indexLookupHashtable.Keys.CopyTo(result, 0)
            End If
            Array.Sort(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Column names are looked up ignoring case with invariant culture rules.
    ''' </summary>
    Private _columnNameToIndexHashtable As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
    Private _columnNames As New ArrayList
    Private _columnData() As ColumnData
    Private _dirty As Boolean

    Public Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
        Set(ByVal Value As Boolean)
            _dirty = Value
        End Set
    End Property

    Default Public ReadOnly Property Cell(ByVal rowIndex As Integer, ByVal columnName As String) As String
        Get
            ' columnName must be a known column and rowIndex below the row count.
            Dim colIndex As Integer = CInt(_columnNameToIndexHashtable(columnName))
            Return _columnData(colIndex).Row(rowIndex)
        End Get
    End Property

    ''' <summary>
    ''' Clears the name map and replaces the column array below, so any rows loaded earlier are
    ''' discarded. An empty header string still produces one column, whose name is "".
    ''' </summary>
    Public Sub InitializeTable(ByVal columnHeaderRow As String)
        _columnNameToIndexHashtable.Clear()
        _columnNames.Clear()

        Dim columnNames() As String = columnHeaderRow.Split(New Char() {ControlChars.Tab})

        For Each name As String In columnNames
            ' Assigning rather than calling Add means a repeated header name does not throw.
            ' The later column wins the name, and the earlier one is still exported but can't
            ' be reached by name.
            _columnNameToIndexHashtable(name) = _columnNames.Count
            _columnNames.Add(name)
        Next

        ReDim _columnData(_columnNames.Count - 1)

        Dim columnIndex As Integer = 0
        For Each columnName As String In columnNames
            _columnData(columnIndex) = New ColumnData(columnName)
            columnIndex += 1
        Next

    End Sub

    Public Sub AddTableRow(ByVal row As String)
        Dim parts() As String = row.Split(New Char() {ControlChars.Tab})
        ' Fields beyond the header count are dropped. For example, with 5 columns a 7-field
        ' row keeps its first 5 fields.
        If parts.Length > _columnData.Length Then
            ReDim Preserve parts(_columnData.GetUpperBound(0))
        End If

        Dim columnIndex As Integer = 0
        For Each part As String In parts
            _columnData(columnIndex).Add(part)
            columnIndex += 1
        Next part

        ' Short rows are padded with "" so every column keeps the same RowCount. The export
        ' relies on this when it takes the row count from column 0.
        While columnIndex <= _columnData.GetUpperBound(0)
            _columnData(columnIndex).Add("")
            columnIndex += 1
        End While
    End Sub

    Public Function ContainsColumnName(ByVal name As String) As Boolean
        Return _columnNameToIndexHashtable.ContainsKey(name)
    End Function

    Public Function GetItem(ByVal caller As Math.ExpressionEvaluator.ExpressionEvaluator, _
        ByVal parameterArray As Math.ExpressionEvaluator.TokenArray) As Math.ExpressionEvaluator.Token

        ' Parameters are the column to read, the match number, then (column, value) pairs, so
        ' the count must be even. For example, 6 parameters give 2 pairs.
        If parameterArray.Count Mod 2 = 1 Then
            Throw New Math.ExpressionEvaluator.FunctionException(Math.ExpressionEvaluator.FunctionExceptionType.WrongNumberOfParameters, parameterArray(parameterArray.Count - 1))
        End If

        ' Column to read from
        Dim readFromColumnName As String = parameterArray(0).GetString(caller.NumberFormat)

        If Not ContainsColumnName(readFromColumnName) Then
            Throw New Math.ExpressionEvaluator.FunctionException(Math.ExpressionEvaluator.FunctionExceptionType.MissingIdentifier, _
            parameterArray(0))
        End If

        ' Row offset to select: set to 1 for first match, set to 2 for 2. match etc.
        Dim readFromMatch As Integer = CInt(parameterArray(1).GetNumber(caller.NumberFormat))

        ' Number of lookup pairs / lookup columns
        Dim numberOfLookupPairs As Integer = (parameterArray.Count \ 2) - 1

        ' Used when reading multiple columns
        Dim columnData As ColumnData
        Dim lookupColumns As New ArrayList

        ' Will select which column to lookup first (lowest count)
        Dim matchColumn As ColumnData = Nothing
        ' Any real count is below this, so the first lookup column always sets matchColumn. On
        ' a tie the earlier column is kept.
        Dim matchCount As Integer = Integer.MaxValue

        ' Every column that is searched
        ' matchColumn = the first column to be processed
        ' lookupColumns = all other columns
        For lookupPairIndex As Integer = 0 To numberOfLookupPairs - 1

            ' Lookup column
            Dim lookupColumnName As String = parameterArray(2 + (lookupPairIndex * 2)).GetString(caller.NumberFormat)

            If Not ContainsColumnName(lookupColumnName) Then
                Throw New Math.ExpressionEvaluator.FunctionException(Math.ExpressionEvaluator.FunctionExceptionType.MissingIdentifier, _
                parameterArray(2 + (lookupPairIndex * 2)))
            End If

            Dim colIndex As Integer = CInt(_columnNameToIndexHashtable(lookupColumnName))
            columnData = _columnData(colIndex)

            ' If column is indexed, the match count is the precise number of
            ' matches. If column is not indexed, then the match count is an
            ' upper limit of the match count.
            Dim maximumMatchCount As Integer = columnData.PrepareLookup(parameterArray(3 + (lookupPairIndex * 2)).GetString(caller.NumberFormat))

            ' Add column to list, so every candidate row can be checked
            ' against it.
            lookupColumns.Add(columnData)

            ' If the count is less than the least count we have seen so far,
            ' this column becomes the initial match column.
            If maximumMatchCount < matchCount Then
                matchCount = maximumMatchCount
                matchColumn = columnData
            End If

        Next lookupPairIndex

        ' With no lookup columns there is nothing to match against.
        If lookupColumns.Count = 0 Then
            Return Math.ExpressionEvaluator.Token.CreateNA("#NA")
        End If

        ' If no match column were found yet (because data is not
        ' indexed in any of the columns), then we must choose the
        ' fist column anyway.
        If matchColumn Is Nothing Then
            matchColumn = DirectCast(lookupColumns(0), ColumnData)
        End If

        ' The driving column's rows already match its own value, so only the remaining columns
        ' are checked per row.
        lookupColumns.Remove(matchColumn)

        ' Loop over every match in the initial column, skip rows that do
        ' not match in all other columns, and return the value of the
        ' requested matching row.
        Dim readFromRowIndex As Integer = matchColumn.LookupNextMatchingRow()
        ' Candidate rows arrive in ascending table order, so "nth match" means the nth in
        ' table order.
        While readFromRowIndex <> -1

            For Each lookupColumn As ColumnData In lookupColumns
                If Not lookupColumn.IsLookupMatch(readFromRowIndex) Then
                    GoTo CheckForNextMatch
                End If
            Next lookupColumn

            ' We have found a match in all columns; get value
            If readFromMatch <= 1 Then
                Dim value As String = Me(readFromRowIndex, readFromColumnName)
                Dim d As Double
                ' If value to return is a number, don't throw away the decimals
                If Double.TryParse(value, _
                    Globalization.NumberStyles.Float, _
                    caller.NumberFormat, d) Then
                    Return New Math.ExpressionEvaluator.Token(d)
                Else
                    Return New Math.ExpressionEvaluator.Token(value)
                End If
            End If
            readFromMatch -= 1

CheckForNextMatch:

            readFromRowIndex = matchColumn.LookupNextMatchingRow()

        End While

        ' A missing match yields an NA token instead of an exception, unlike the string
        ' overload.
        Return Math.ExpressionEvaluator.Token.CreateNA("#NA")

    End Function

    ''' <summary>
    ''' matchColumn and matchValue must each hold at least numberOfLookupPairs elements.
    ''' </summary>
    Public Function GetItem(ByVal readFromColumnName As String, ByVal readIndex As Integer, _
        ByVal numberOfLookupPairs As Integer, _
        ByVal matchColumn() As String, _
        ByVal matchValue() As String) As String

        ' Column to read from
        If Not ContainsColumnName(readFromColumnName) Then
            Throw New Math.ExpressionEvaluator.FunctionException(Math.ExpressionEvaluator.FunctionExceptionType.MissingIdentifier, _
            New Math.ExpressionEvaluator.Token(readFromColumnName))
        End If

        ' Used when reading multiple columns
        Dim columnData As ColumnData
        Dim lookupColumns As New ArrayList

        ' Will select which column to lookup first (lowest count)
        Dim initialLookupColumn As ColumnData = Nothing
        Dim initialLookupColumnMatchCount As Integer = Integer.MaxValue

        ' Every column that is searched
        ' initialLookupColumn = the first column to be processed
        ' lookupColumns = all other columns
        For lookupPairIndex As Integer = 0 To numberOfLookupPairs - 1

            ' Lookup column
            Dim lookupColumnName As String = matchColumn(lookupPairIndex)

            If Not ContainsColumnName(lookupColumnName) Then
                Throw New Math.ExpressionEvaluator.FunctionException(Math.ExpressionEvaluator.FunctionExceptionType.MissingIdentifier, _
                New Math.ExpressionEvaluator.Token(matchColumn(lookupPairIndex)))
            End If

            Dim colIndex As Integer = CInt(_columnNameToIndexHashtable(lookupColumnName))
            columnData = _columnData(colIndex)

            ' If column is indexed, the match count is the precise number of
            ' matches. If column is not indexed, then the match count is an
            ' upper limit of the match count.
            Dim maximumMatchCount As Integer = columnData.PrepareLookup(matchValue(lookupPairIndex))

            ' Add column to list, so every candidate row can be checked
            ' against it.
            lookupColumns.Add(columnData)

            ' If the count is less than the least count we have seen so far,
            ' this column becomes the initial lookup column.
            If maximumMatchCount < initialLookupColumnMatchCount Then
                initialLookupColumnMatchCount = maximumMatchCount
                initialLookupColumn = columnData
            End If

        Next lookupPairIndex

        ' With no lookup columns there is nothing to match against.
        If lookupColumns.Count = 0 Then
            Throw New RTFReportException(RTFReportExceptionType.CannotFindAMatch)
        End If

        ' If no match column were found yet (because data is not
        ' indexed in any of the columns), then we must choose the
        ' fist column anyway.
        If initialLookupColumn Is Nothing Then
            initialLookupColumn = DirectCast(lookupColumns(0), ColumnData)
        End If

        lookupColumns.Remove(initialLookupColumn)

        ' Loop over every match in the initial column, skip rows that do
        ' not match in all other columns, and return the value of the
        ' requested matching row.
        Dim readFromRowIndex As Integer = initialLookupColumn.LookupNextMatchingRow()
        While readFromRowIndex <> -1

            For Each lookupColumn As ColumnData In lookupColumns
                If Not lookupColumn.IsLookupMatch(readFromRowIndex) Then
                    GoTo CheckForNextMatch
                End If
            Next lookupColumn

            ' We have found a match in all columns; get value
            If readIndex <= 1 Then
                ' Returns the raw cell text; no numeric conversion is done here.
                Return Me(readFromRowIndex, readFromColumnName)
            End If
            readIndex -= 1

CheckForNextMatch:

            readFromRowIndex = initialLookupColumn.LookupNextMatchingRow()

        End While

        ' Also reached when readIndex asks for more matches than exist.
        Throw New RTFReportException(RTFReportExceptionType.CannotFindAMatch)

    End Function


    Public Function GetTableAsTabLFSeparatedText() As String
        Dim result As New StringBuilder(10 * 1024)

        ' Returning early also avoids reading _columnData(0) when there are no columns.
        If _columnNames.Count = 0 Then
            Return ""
        End If

        Dim rowParts(_columnNames.Count - 1) As String
        _columnNames.CopyTo(rowParts)
        result.Append(String.Join(vbTab, rowParts))
        ' Every line, the last included, ends with a line feed.
        result.Append(ControlChars.Lf)

        For rowIndex As Integer = 0 To _columnData(0).RowCount - 1
            For colIndex As Integer = 0 To _columnNames.Count - 1
                rowParts(colIndex) = _columnData(colIndex).Row(rowIndex)
            Next
            result.Append(String.Join(vbTab, rowParts))
            result.Append(ControlChars.Lf)
        Next

        Return result.ToString
    End Function

    Public Sub InitializeTableFromTabLFSeparatedText(ByVal text As String)
        ' Remove all chr(13)
        text = text.Replace(ControlChars.CrLf, ControlChars.Lf)

        Dim index As Integer = text.IndexOf(ControlChars.Lf)

        ' Zero means the first line is empty. -1 means there is no line feed at all, so a
        ' header with no rows and no newline is also rejected.
        If index <= 0 Then
            Throw New RTFReportException(RTFReportExceptionType.NoColumnHeadersInTable)
        End If

        Me.InitializeTable(text.Substring(0, index))
        text = text.Substring(index + 1)
        ' A trailing line feed ends the last row rather than starting a new one.
        If text.Length = 0 Then Return
        If text(text.Length - 1) = ControlChars.Lf Then
            text = text.Substring(0, text.Length - 1)
        End If
        For Each rowText As String In text.Split(ControlChars.Lf)
            Me.AddTableRow(rowText)
        Next
    End Sub

    Public Function GetColumnNames(ByVal onlyIndexed As Boolean) As String()
        ' Sized for all columns, then trimmed to the indexed ones. If none are indexed, the
        ' ReDim to -1 yields an empty array.
        Dim names(_columnData.GetUpperBound(0)) As String
        Dim index As Integer = 0
        For Each col As ColumnData In _columnData
            If Not onlyIndexed OrElse col.IsIndexed Then
                names(index) = col.Name
                index += 1
            End If
        Next
        If onlyIndexed Then
            ReDim Preserve names(index - 1)
        End If
        Return names
    End Function

    Public Function GetColumnValues(ByVal name As String) As String()
        If Not _columnNameToIndexHashtable.ContainsKey(name) Then
            ' An unknown name gives Nothing rather than an exception.
            Return Nothing
        End If
        Dim indexedData As ColumnData = _columnData(DirectCast(_columnNameToIndexHashtable(name), Integer))
        Return indexedData.GetValues()
    End Function
End Class
