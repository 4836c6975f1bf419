''' <summary>
''' Turns the spot-map rows in DipSettings into a list of "rawdata" command strings. Each command
''' names a batch of detector rows and ends with flags for read format, row width and amplification.
''' GetRows does the batching: it maps each table row to its first detector row through
''' GetDetectorRow and spreads the rows across ports. GetCommandoFlag builds the option suffix that
''' every command ends with, and GetLogicalRow maps from a detector row back to its block.
''' </summary>
Public Class IMSEDetector

    <CLSCompliant(False)> _
    Public Function GetRows(ByVal settings As DipSettings, ByVal useAll As Boolean) As ArrayList
        Dim adLimit As Integer
        Dim detectorRow As Integer
        Dim commands As New ArrayList
        Dim detectorRows As String = ""
        Dim noOfRows As Integer
        Dim logicalRow As Integer
        Dim rowCount As Integer
        Dim detectorRowOffset As Integer
        Dim commandString As String = "rawdata "

        ' Caps a batch at one row per AD converter, and lower still in normalized format.
        Dim noOfRowsLimit As Integer = settings.AdConverters
        If (settings.ReadFormat = ReadFormat.Normalized) Then
            noOfRowsLimit = Math.Min(noOfRowsLimit, My.Settings.maxNoOfNormalizedRows)
        End If
        ' Rows are removed from this new list as they are assigned, so the settings table itself
        ' keeps its entries.
        Dim vals As New ArrayList(settings.SpotMapTable)
        Dim rowsPerPort As Integer = My.Settings.noRowsPerPort
        Dim noOfPorts As Integer = My.Settings.noOfIMSEPorts
        Dim i, j, row As Integer
        Dim tmp As RowData
        Dim foundRow As Boolean = False

        adLimit = 0
        logicalRow = 1
        detectorRow = 1
        ' Rows per port come from readout time: ADC frequency times AD cycle, divided by samples
        ' per row ((pixels + dummy pixels) × (scans + 1)), capped by maxNoRowsPerPort. Example:
        ' 1000 × 10 / ((100 + 28) × 2) = 39.06, floored to 39.
        rowCount = Math.Min(My.Settings.maxNoRowsPerPort, _
            CInt(Math.Floor(My.Settings.ADCFreq_kHz * settings.AdCycle / _
                ((settings.Pixels + My.Settings.dummyPixelsInReadout) * (settings.AdScans + 1)))))

        noOfRows = settings.AdRowWidthToUse
        ' A width that is a multiple of 3 divides the count by width/3; otherwise the full width
        ' is used. Example: 12 rows with width 6 give 6, and with width 4 they give 3.
        If (settings.AdRowWidthToUse Mod 3 = 0) Then
            noOfRows = CInt(Math.Floor(settings.AdRowWidthToUse / 3))
        End If
        rowCount = CInt(Math.Floor(rowCount / noOfRows))
        ' Zero means not one row fits in a cycle.
        If rowCount = 0 Then
            Throw New DipCheckException(DipCheckExceptionType.AdScansTooHigh)
        End If
        If (settings.AdRowWidthToUse < 0) Then
            Throw New DipCheckException(DipCheckExceptionType.IncorrectAdRowWidth)
        End If

        'remove all unselected rows
        If Not useAll Then
            row = 0
            While row < vals.Count
                If (CType(vals(row), RowData)).Selected Then
                    row += 1
                Else
                    vals.RemoveAt(row)
                End If
            End While
        End If

        row = 0

        ' Each pass builds one command and ends when every entry has been assigned or dropped as
        ' out of range.
        While (vals.Count > 0)
            Dim logicalRows As New ArrayList
            For i = 1 To rowCount
                For j = 1 To noOfPorts
                    foundRow = False
                    ' Searches from row for an entry whose detector row lies in port j's band
                    ' (rowsPerPort*(j-1), rowsPerPort*j]. Row is not advanced after a removal
                    ' because the next entry moves into that index. Example: rowsPerPort 64 and
                    ' j=2 take rows 65 to 128.
                    While (Not foundRow) And _
                        (row < vals.Count) And _
                        (adLimit < noOfRowsLimit)
                        tmp = CType(vals(row), RowData)
                        logicalRow = GetDetectorRow(tmp.Row, settings.DetectorRowMax, settings.AdRowWidthToUse)
                        If logicalRow < 0 Then
                            vals.RemoveAt(row)
                        Else
                            If ((logicalRow > rowsPerPort * (j - 1)) And (logicalRow <= rowsPerPort * j)) And (useAll Or tmp.Selected) Then
                                vals.RemoveAt(row)
                                adLimit += 1
                                logicalRows.Add(logicalRow)
                                foundRow = True
                            Else
                                row += 1
                            End If
                        End If
                    End While
                    If (row >= vals.Count) Then
                        row = 0
                    End If
                Next
                row = 0
            Next
            logicalRows.Sort()
            For Each logicalRow In logicalRows
                detectorRows += logicalRow.ToString & ","
            Next
            commands.Add(commandString + detectorRows.TrimEnd(","c) + GetCommandoFlag(settings))
            adLimit = 0
            detectorRows = ""
        End While

        If detectorRows.Length > 0 Then
            commands.Add(commandString + detectorRows.TrimEnd(","c) + GetCommandoFlag(settings))
        End If

        Return commands
    End Function


    ''' <summary>
    ''' Returns the first detector row of a block of adRowWidth rows, or -1 when the block starts
    ''' below 1 or runs past maxRow. Example: width 2 and maxRow 6 turn logical row 3 into 5, but
    ''' logical row 4 gives -1.
    ''' </summary>
    Public Function GetDetectorRow(ByVal logicalRow As Integer, ByVal maxRow As Integer, ByVal adRowWidth As Integer) As Integer
        If (((logicalRow - 1) * adRowWidth) + 1) < 1 Then
            Return -1
        End If
        If ((logicalRow - 1) * adRowWidth) > maxRow - adRowWidth Then
            Return - 1
        End If

        Return ((logicalRow - 1) * adRowWidth) + 1
    End Function

    ''' <summary>
    ''' Any row inside a block maps back to that block's logical row, and rows below 1 give -1.
    ''' </summary>
    Public Function GetLogicalRow(ByVal detectorRow As Integer, ByVal adRowWidth As Integer) As Integer
        If ((detectorRow - 1) < 0) Then
            Return -1
        End If

        ' Math.Floor keeps each detector row in its own block. Example: w=2 and detector row 2 gives Floor(0.5)+1 =
        ' 1.
        Return CInt((Math.Floor((detectorRow - 1) / adRowWidth) + 1))
    End Function

    <CLSCompliant(False)> _
    Public Function GetCommandoFlag(ByVal settings As DipSettings) As String
        Dim flag As String = ""

        If settings.ReadFormat = ReadFormat.Raw Then
            flag = " -u"
        End If
        If (Not settings.AdRowWidthToUse = -1) And _
                (Not settings.Amplification = -1) Then
            flag += " -k" & settings.AdRowWidthToUse.ToString & " -f" & settings.Amplification.ToString
        End If

        Return flag
    End Function

End Class
