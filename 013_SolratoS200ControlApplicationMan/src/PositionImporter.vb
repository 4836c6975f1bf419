' Reads a tab-separated table file that can also hold Key=Value property lines such as Rack1 and
' Rack2. It fills a grid's position column by matching each grid row's other cells against rows of
' that file, and it can write a grid back out in the same layout. The nested TableFile parses the
' file into one string list per column and builds a case-insensitive hash index from the key
' columns. It marks each file row as used once it supplies a value, so a row serves at most one
' grid row. LoadImportFile must run before MapPositionsToGrid, and problems found along the way
' are collected as warning strings rather than thrown.
Imports System.IO
Imports System.Text
Imports Syncfusion.Windows.Forms.Grid
Imports Solrato.S200.SharedModules

Friend Class PositionImporter

    Private _importFile As TableFile
    ''' <summary>
    ''' Warnings from loading and mapping. This class never clears them, so they accumulate across
    ''' repeated calls.
    ''' </summary>
    Private _warningMessages As New Specialized.StringCollection

    Public ReadOnly Property WarningMessages() As Specialized.StringCollection
        Get
            Return _warningMessages
        End Get
    End Property

    ' Load the content of a file containing position defintions
    Public Sub LoadImportFile(ByVal fileName As String, ByRef rack1Name As String, ByRef rack2Name As String)
        ' The TableFile constructor parses the whole file at once. Any failure there comes out as
        ' an ApplicationManagementException that wraps the cause.
        _importFile = New TableFile(fileName)
        ' Moves the parse warnings (garbage lines, column count mismatches) into this list and
        ' empties the table's list, so the later copy in MapPositionsToGrid does not repeat them.
        _importFile.TransferWarningMessages(_warningMessages)

        ' Scan file for rack names
        Dim missingProperties As New Specialized.StringCollection
        ' A rack name left unset keeps whatever value the caller passed in. Keys match
        ' case-insensitively and both sides are trimmed, so a line "rack1 = A" yields "A".
        If Not _importFile.LookupPropertyValue("Rack1", rack1Name) Then missingProperties.Add("Rack1")
        If Not _importFile.LookupPropertyValue("Rack2", rack2Name) Then missingProperties.Add("Rack2")

        ' If both racks are missing, a single warning names them together as "Rack1,Rack2".
        If missingProperties.Count > 0 Then
            Dim missingProps(missingProperties.Count - 1) As String
            missingProperties.CopyTo(missingProps, 0)
            _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.MissingRackInImportFileWarning, String.Join(",", missingProps)))
        End If
    End Sub

    ' Copy the positions on rows with matching values to grid column
    Public Sub MapPositionsToGrid(ByVal grid As GridControl, ByVal posColumn As Integer, ByVal volColumn As Integer)
        If _importFile Is Nothing Then
            Throw New ApplicationManagementException(ApplicationManagementExceptionType.ImportFileNotLoaded)
        End If

        Dim lookupKeys As New Specialized.StringCollection
        Dim i As Integer
        Dim headerText As String
        Dim noPositionRows As New Specialized.StringCollection

        ' Collect the headers of all columns except the position and volume columns (to maintain relative column order)
        For i = 1 To grid.ColCount
            If (i <> posColumn) AndAlso (i <> volColumn) Then
                headerText = grid(0, i).Text.Replace(vbCrLf, " ")
                headerText = headerText.Replace(vbLf, " ")
                lookupKeys.Add(headerText)
            End If
        Next
        ' Fetch the header text of the position column (the position value to be found and replaced in the grid)
        headerText = grid(0, posColumn).Text.Replace(vbCrLf, " ").Replace(vbLf, " ")

        ' Setup the lookup index in the table to be searched
        _importFile.InitiateLookupIndex(lookupKeys, headerText)

        Dim j As Integer
        Dim returnedValue As String

        For j = 1 To grid.RowCount
            ' Collect keys from the rows
            lookupKeys.Clear()
            ' Cells are collected in the same order and count as the headers above, so index i
            ' here lines up with the valid-key flags built by InitiateLookupIndex.
            For i = 1 To grid.ColCount
                If (i <> posColumn) AndAlso (i <> volColumn) Then
                    lookupKeys.Add(grid(j, i).Text)
                End If
            Next
            ' Use keys to look for value to replace in grid
            If _importFile.LookupValue(lookupKeys, returnedValue) Then
                grid(j, posColumn).Text = returnedValue
            Else
                ' A grid row with no match keeps its current position text and is recorded by its
                ' 1-based row number.
                noPositionRows.Add(j.ToString)
            End If
        Next

        ' Transfer warnings from import file
        Dim message As String
        ' Copies without clearing. After the transfer in LoadImportFile, this list holds only
        ' warnings added to the table since then.
        For Each message In _importFile.WarningMessages
            _warningMessages.Add(message)
        Next

        ' Produce warning if row without position was found
        If noPositionRows.Count > 0 Then
            Dim arrErr(noPositionRows.Count - 1) As String
            noPositionRows.CopyTo(arrErr, 0)
            ' For example, 15 missing rows give an 11-element array holding the first 10 row
            ' numbers and "..." at index 10.
            If noPositionRows.Count > 10 Then
                ' Enough is enough
                ReDim Preserve arrErr(10)
                arrErr(10) = "..."
            End If
            _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.MissingRowsInImportFileWarning, String.Join(",", arrErr)))
        End If

        ' Produce warning if row with position was found but not used for mapping
        Dim unusedPositions As String = _importFile.UnusedLookupValues
        ' Nothing is returned when every file row was consumed by some grid row.
        If Not unusedPositions Is Nothing Then
            _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.UnmappedPositionsInImportFileWarning, unusedPositions))
        End If
    End Sub

    ' Save the content of a grid as a table
    Public Shared Sub ExportPositionsToFile(ByVal fileName As String, ByVal grid As GridControl, ByVal rack1Name As String, ByVal rack2Name As String, ByVal unicodeText As Boolean)
        ' Create the file
        Dim textEncoding As Encoding
        ' Encoding.Unicode is UTF-16 and StreamWriter writes its byte order mark. Load detects
        ' that mark, so Unicode exports read back correctly; otherwise code page 1252 is used on
        ' both sides.
        If unicodeText Then
            textEncoding = Encoding.Unicode
        Else
            textEncoding = Encoding.GetEncoding(1252)
        End If

        ' False overwrites any existing file instead of appending.
        Dim file As New StreamWriter(fileName, False, textEncoding)
        Try
            ' Allocate storage for rows
            Dim row(grid.ColCount - 1) As String

            ' Write header with rack info
            file.Write("Rack1=")
            ' Rack lines come before the header. On load they are recorded as properties while
            ' MyReadLine scans for the first line containing a tab.
            file.WriteLine(rack1Name)
            file.Write("Rack2=")
            file.WriteLine(rack2Name)

            ' Fetch and write the colum header text from grid
            Dim i As Integer
            Dim j As Integer
            Dim headerText As String
            For i = 1 To grid.ColCount
                headerText = grid(0, i).Text.Replace(vbCrLf, " ")
                headerText = headerText.Replace(vbLf, " ")
                row(i - 1) = headerText
            Next
            ' Load recognises this header only because it contains a tab, which requires at least
            ' two grid columns.
            file.WriteLine(String.Join(vbTab, row))

            ' Fetch and write the table content from grid
            For i = 1 To grid.RowCount
                For j = 1 To grid.ColCount
                    row(j - 1) = grid(i, j).Text
                Next
                file.WriteLine(String.Join(vbTab, row))
            Next
        Finally
            file.Close()
        End Try
    End Sub

    Private Class TableFile

        ''' <summary>
        ''' Headers are stored upper-case, and lookups upper-case the requested name, so header
        ''' matching ignores case. If a name is duplicated, IndexOf finds the first one.
        ''' </summary>
        Private _columnHeaders As New Specialized.StringCollection
        ''' <summary>
        ''' One list per header column, all the same length as the number of data rows. Short rows
        ''' are padded with empty strings.
        ''' </summary>
        Private _columnArrayOfCollections() As Specialized.StringCollection
        ''' <summary>
        ''' One flag per data row. InitiateLookupIndex resets them and LookupValue sets them.
        ''' </summary>
        Private _rowUsed() As Boolean
        Private _validLookupKeys() As Boolean
        Private _lookupValueColumn As Integer
        ''' <summary>
        ''' Maps a composite key string to a row index. The comparer makes cell value matching
        ''' case-insensitive.
        ''' </summary>
        Private _lookupHashtable As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
        Private _properties As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

        ''' <summary>
        ''' These flags limit each kind of parse warning to one message per load.
        ''' </summary>
        Private _garbageDetectedInFile As Boolean = False
        Private _toFewColumnsDetected As Boolean = False
        Private _toManyColumnsDetected As Boolean = False
        Private _warningMessages As New Specialized.StringCollection
        Public ReadOnly Property WarningMessages() As Specialized.StringCollection
            Get
                Return _warningMessages
            End Get
        End Property

        Public ReadOnly Property PropertyCount() As Integer
            Get
                Return _properties.Count
            End Get
        End Property

        ''' <summary>
        ''' Lists the position values of rows never consumed. After 10 values it adds "...", so at
        ''' most 11 entries are joined.
        ''' </summary>
        Public ReadOnly Property UnusedLookupValues() As String
            Get
                Dim positions As New Specialized.StringCollection
                Dim i As Integer

                For i = 0 To _rowUsed.GetUpperBound(0)
                    If Not _rowUsed(i) Then
                        positions.Add(_columnArrayOfCollections(_lookupValueColumn)(i))
                        If positions.Count >= 10 Then
                            positions.Add("...")
                            Exit For
                        End If
                    End If
                Next

                If positions.Count > 0 Then
                    Dim arr(positions.Count - 1) As String
                    positions.CopyTo(arr, 0)
                    Return String.Join(",", arr)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ' Initiate the content from a file
        Public Sub New(ByVal fileName As String)
            Load(fileName)
        End Sub

        ' Setup a opimized index for the given keys (version optimized for reuse)
        Public Sub InitiateLookupIndex(ByVal keys As Specialized.StringCollection, ByVal valueKey As String)
            Dim i As Integer
            ' Column index into the per-column lists. The value column may also appear among the
            ' keys.
            _lookupValueColumn = _columnHeaders.IndexOf(valueKey.ToUpper)
            If _lookupValueColumn = -1 Then
                Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.LookupValueColumnNotFoundInPositionImport, valueKey)
            End If
            _lookupHashtable.Clear()

            Dim currentKey As String
            Dim c As Integer
            Dim lookupColumns(keys.Count - 1) As Integer
            ReDim _validLookupKeys(keys.Count - 1)

            ' Locate the columns for the lookups
            i = 0
            For Each currentKey In keys
                c = _columnHeaders.IndexOf(currentKey.ToUpper)
                ' A key whose header is absent still keeps its slot. Its cell is never appended
                ' but its separator is, so index keys and lookup keys keep the same shape.
                _validLookupKeys(i) = c >= 0
                lookupColumns(i) = c
                i += 1
            Next

            Dim keyBuilder As StringBuilder
            For i = 0 To _rowUsed.GetUpperBound(0)
                _rowUsed(i) = False

                ' Fill key
                keyBuilder = New StringBuilder
                For c = 0 To keys.Count - 1
                    ' Each key cell is followed by an LF, so "AB"+"C" and "A"+"BC" give different
                    ' keys. ReadLine never leaves an LF inside a file cell. For cells "X" and "Y",
                    ' the key is "X\nY\n".
                    If _validLookupKeys(c) Then keyBuilder.Append(_columnArrayOfCollections(lookupColumns(c))(i))
                    keyBuilder.Append(ChrW(10))
                Next
                currentKey = keyBuilder.ToString
                ' Avoid to identical keyes
                c = 0
                Do While _lookupHashtable.ContainsKey(currentKey)
                    c += 1
                    currentKey = keyBuilder.ToString & c.ToString
                Loop
                _lookupHashtable.Add(currentKey, i)
            Next
        End Sub

        ' Find the value that correspond to the keys, keys are expected in import file colum order
        Public Function LookupValue(ByVal keys As Specialized.StringCollection, ByRef returnedValue As String) As Boolean
            ' Concatenate keys
            Dim keyBuilder As New StringBuilder
            Dim index As Integer
            For index = 0 To keys.Count - 1
                ' The keys must be built exactly as in InitiateLookupIndex and have the same
                ' count. More keys than were indexed would run past the flag array.
                If _validLookupKeys(index) Then keyBuilder.Append(keys(index))
                keyBuilder.Append(ChrW(10))
            Next
            Dim currentKey As String = keyBuilder.ToString

            ' Use key for lookup
            index = 0
            Dim valueIndex As Integer
            ' Walks K, K1, K2 and so on, returning the first row not yet used. The suffixes were
            ' assigned contiguously, so stopping at the first missing one covers every duplicate.
            Do While _lookupHashtable.ContainsKey(currentKey)
                valueIndex = CInt(_lookupHashtable(currentKey))
                If Not _rowUsed(valueIndex) Then
                    _rowUsed(valueIndex) = True
                    returnedValue = _columnArrayOfCollections(_lookupValueColumn)(valueIndex)
                    Return True
                End If
                index += 1
                currentKey = keyBuilder.ToString & index.ToString
            Loop

            Return False
        End Function

        ' Empty all storage
        Public Sub Clear()
            ' Load calls this first, so reloading a file discards all earlier content, flags and
            ' warnings.
            _columnHeaders.Clear()
            If Not _columnArrayOfCollections Is Nothing Then
                Dim i As Integer
                For i = 0 To _columnArrayOfCollections.GetUpperBound(0)
                    _columnArrayOfCollections(i).Clear()
                    _columnArrayOfCollections(i) = Nothing
                Next
            End If
            _rowUsed = Nothing
            _lookupHashtable.Clear()
            _validLookupKeys = Nothing
            _properties.Clear()

            _toFewColumnsDetected = False
            _toManyColumnsDetected = False
            _garbageDetectedInFile = False
            _warningMessages.Clear()
        End Sub

        ' If property key exist, copy the value to given string and return true, else return false
        Public Function LookupPropertyValue(ByVal key As String, ByRef value As String) As Boolean
            ' The key is compared case-insensitively. It was stored as the trimmed text before the
            ' first "=" on its line.
            If _properties.ContainsKey(key) Then
                value = CStr(_properties(key))
                Return True
            Else
                Return False
            End If
        End Function

        ' Load the content of the given file
        Public Sub Load(ByVal fileName As String)
            Clear()
            Dim rowCount As Integer = 0
            Dim i As Integer
            ' Code page 1252 is the default. The final True lets a UTF-8 or UTF-16 byte order mark
            ' override it.
            Dim file As New StreamReader(fileName, Encoding.GetEncoding(1252), True)

            Try
                ' The header is the first line containing a tab. Property and garbage lines before
                ' it are consumed here, and trimming trailing tabs keeps empty trailing header
                ' columns from being created.
                Dim currentRow As String = MyReadLine(file, True)
                If currentRow Is Nothing Then
                    Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.NoHeaderRowFoundInPositionImport)
                End If

                currentRow = currentRow.ToUpper()
                _columnHeaders.AddRange(currentRow.Split(ControlChars.Tab))
                ReDim _columnArrayOfCollections(_columnHeaders.Count - 1)
                ' Create a "array" of collections
                For i = 0 To _columnArrayOfCollections.GetUpperBound(0)
                    _columnArrayOfCollections(i) = New Specialized.StringCollection
                Next

                Dim cells() As String
                Dim highestColumn As Integer
                ' Read table content
                Do
                    ' Data lines are not trimmed, so trailing tabs count as extra cells. Lines
                    ' without a tab after the header are treated as properties or garbage, never
                    ' as data.
                    currentRow = MyReadLine(file, False)
                    If currentRow Is Nothing Then Exit Do
                    cells = currentRow.Split(ControlChars.Tab)
                    highestColumn = cells.GetUpperBound(0)
                    ' Warn for wrong number of columns
                    If highestColumn <> _columnArrayOfCollections.GetUpperBound(0) Then
                        If highestColumn < _columnArrayOfCollections.GetUpperBound(0) Then
                            If Not _toFewColumnsDetected Then
                                _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.ToFewColumnsDetectedInImportFileWarning, currentRow))
                            End If
                            _toFewColumnsDetected = True
                        Else
                            If Not _toManyColumnsDetected Then
                                _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.ToManyColumnsDetectedInImportFileWarning, currentRow))
                            End If
                            _toManyColumnsDetected = True
                        End If
                    End If

                    ' Parse all rows
                    For i = 0 To _columnArrayOfCollections.GetUpperBound(0)
                        If i <= highestColumn Then
                            _columnArrayOfCollections(i).Add(cells(i))
                        Else
                            _columnArrayOfCollections(i).Add("")
                        End If
                    Next
                    rowCount += 1
                Loop

                ' A file with a header but no data rows is rejected.
                If rowCount < 1 Then
                    Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.NoDataRowsFoundInPositionImport)
                End If

                ' Sized to the row count, with every flag starting False.
                ReDim _rowUsed(rowCount - 1)
            Catch e As Exception
                ' Every error raised while reading, including the reportable ones thrown above and
                ' in MyReadLine, is wrapped with the file name as the inner exception.
                Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadImportFile, New String() {fileName}, e)
            Finally
                ' The reader is closed whether parsing succeeds or fails.
                file.Close()
            End Try
        End Sub

        ' Fetch the warning messages and clear present warnings
        Public Sub TransferWarningMessages(ByVal toStringCollection As Specialized.StringCollection)
            Dim message As String
            ' The caller's collection receives the messages, then this list is emptied so a second
            ' transfer adds nothing.
            For Each message In _warningMessages
                toStringCollection.Add(message)
            Next

            _warningMessages.Clear()
        End Sub

        ' MyReadLine will skip garbage and check for property definitions, returning the first line that contains a tab, or nothing at end of file
        Private Function MyReadLine(ByVal reader As StreamReader, ByVal scanningForHeader As Boolean) As String
            Dim retString As String
            Dim propDivider As Integer

            ' Reads until no characters remain and returns Nothing at end of file.
            Do While reader.Peek >= 0
                retString = reader.ReadLine
                ' Only header scanning trims. Trailing tabs are removed, so a header line must
                ' still have an inner tab to be returned.
                If scanningForHeader Then retString = retString.TrimStart(" "c).TrimEnd(ControlChars.Tab, " "c)

                ' Any line with a tab is returned as table content, whether header or data.
                If retString.IndexOf(ControlChars.Tab) >= 0 Then
                    Return retString
                Else
                    ' If property definition present, add or update reporting value
                    propDivider = retString.IndexOf("="c)
                    If propDivider >= 0 Then
                        Dim propKey As String = retString.Substring(0, propDivider).Trim
                        If _properties.ContainsKey(propKey) Then
                            Throw New ReportableApplicationManagementException(ReportableApplicationManagementExceptionType.PropertyAlreadyDefinedInPositionImport, retString)
                        Else
                            _properties.Add(propKey, retString.Substring(propDivider + 1).Trim)
                        End If
                    Else
                        ' If not, check if line is an empty line or garbage
                        If retString.Trim <> "" AndAlso Not _garbageDetectedInFile Then
                            _warningMessages.Add(StringTable.GetString(OneParameterStringResourceId.GarbageDetectedInImportFileWarning, retString))
                            _garbageDetectedInFile = True
                        End If
                    End If
                End If
            Loop

            Return Nothing
        End Function

    End Class

End Class
