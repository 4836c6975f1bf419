Public NotInheritable Class PositionDataHandler
    Private Sub New()
    End Sub

    Private Const POSITION_TABLE As String = "positionTable"
    Private Const POSITION_COLUMN As String = "Position"
    Private Const USED_COLUMN As String = "Used"
    ''' <summary>
    ''' 1. lee el archivo de entrada 
    ''' 2. el programa incluye una serie de filas de texto, una por cada posición, que se importa con los campos delimitados por tabulaciones.
    ''' </summary>
    ''' <returns>bool</returns>
    Public Shared Function UpdatePositionInformation() As Boolean
        Dim headerRow As String = ""
        Dim lastSavedFileName As String
        Dim importedDS As New sampleData
        Dim positionDS As DataSet = Nothing

        Try
            ' A missing list and an empty list give the same message, differing only in icon.
            If My.Settings.FileNames Is Nothing Then
                MessageBox.Show( _
                    My.Resources.NO_SAMPLE_IMPORT_INFORMATION, _
                    My.Application.Info.Title, _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning)
                Return False
            End If

            If My.Settings.FileNames.Count > 0 Then
                lastSavedFileName = SavedFileHandler.GetLatestSavedFileName()
            Else
                MessageBox.Show( _
                    My.Resources.NO_SAMPLE_IMPORT_INFORMATION, _
                    My.Application.Info.Title, _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Information)
                Return False
            End If

            ' lee el conjunto de datos guardado
            importedDS.ReadXml(lastSavedFileName)

            ' Reads the text input file and creates a datatable
            positionDS = ReadFileAndCreateDataSet(headerRow)

            ' agrega la columna de posicion al conjunto de datos de muestra
            UpdatePosition(importedDS, positionDS)
            If Checkpositions(positionDS) Then
                WriteFile(headerRow, positionDS, importedDS)
            End If
        Finally
            ' Both data sets are disposed even when reading or matching throws.
            If importedDS IsNot Nothing Then
                importedDS.Dispose()
                importedDS = Nothing
            End If
            If positionDS IsNot Nothing Then
                positionDS.Dispose()
                positionDS = Nothing
            End If
        End Try

        ' True is returned even when the user declined and nothing was written. False means only
        ' that no saved file name exists.
        Return True
    End Function


    ''' <summary>primera fila para imprimir de archivo y crear un conjunto de datos</summary>
    ''' <param name="headerRow">receives the header row read from the file</param>
    ''' <returns>conjunto de datos que concurre con los datos en el archivo</returns>
    ''' <remarks>Reads the text input file and creates a datatable
    ''' </remarks>
    Private Shared Function ReadFileAndCreateDataSet(ByRef headerRow As String) As DataSet
        Dim streamReader As IO.StreamReader = Nothing
        Dim currentString As String = ""
        Dim dRow As DataRow
        Dim positionDS As New DataSet
        Dim dC As DataColumn

        Try
            ' obtiene el lector de secuencias de datos
            streamReader = WindowsFileHandler.GetStreamReader(ProgramSettings.ArgumentFilePath)
            ' crear una tabla en DS
            positionDS.Tables.Add(POSITION_TABLE)

            ' lee el archivo de entrada, determina el número de columnas, crear nuevas columnas en la posición DS y agregar filas a la posición DS
            Do
                currentString = streamReader.ReadLine
                If currentString IsNot Nothing Then
                    ' The header line is recognised by its Position prefix, and its tab-separated
                    ' names become the columns in file order.
                    If currentString.StartsWith(POSITION_COLUMN) Then
                        'crea las columnas en el DS
                        Dim columns() As String = currentString.Split(CChar(vbTab))
                        For Each column As String In columns
                            positionDS.Tables(POSITION_TABLE).Columns.Add(column)
                        Next

                        ' agrega una columna para mantener un registro de posiciones utilizadas
                        dC = New DataColumn(USED_COLUMN, Type.GetType("System.Boolean"))
                        positionDS.Tables(POSITION_TABLE).Columns.Add(dC)
                    End If
                    ' Rack lines and the header are not data. Data lines must follow the header
                    ' and hold no more fields than it, or the ItemArray assignment throws.
                    If Not currentString.StartsWith("Rack") AndAlso Not currentString.StartsWith(POSITION_COLUMN) Then
                        ' agrega filas a la tabla con los datos para el paso de importacion
                        Dim fields() As String = currentString.Split(CChar(vbTab))
                        dRow = positionDS.Tables(POSITION_TABLE).NewRow()
                        dRow.ItemArray = fields
                        dRow(USED_COLUMN) = False
                        positionDS.Tables(POSITION_TABLE).Rows.Add(dRow)
                    End If
                    If currentString.StartsWith(POSITION_COLUMN) Then
                        headerRow = currentString
                    End If
                End If
            Loop Until currentString Is Nothing

        Finally
            If streamReader IsNot Nothing Then
                streamReader.Close()
                streamReader = Nothing
            End If
        End Try

        Return positionDS
    End Function

    ''' <remarks>
    '''Loop through the savedDS to check which info is needed for which assayStep
    '''In the positionTable all import steps have a particular info in the assaystep, command and field-name

    '''The info in the sampleDetailsDS is in the positionDS
    '''in the samedetailsDS the init command is not kept
    '''occurred twice in tables:
    '''   a. different column info and the same position for the same sample. Answer: first position chosen and deleted
    '''   b. same reagent is both the capture or immobilisation solution AND the cycle solution.
    '''       answer: choose the first occurence in the tablePosition.

    ''' </remarks>
    Private Shared Sub UpdatePosition(ByVal sampleImportDS As sampleData, ByVal positionDS As DataSet)
        Dim sampleCommand As sampleData.CommandRow
        Dim field As sampleData.FieldValueRow
        Dim value As String = ""

        For Each assayStep As sampleData.AssayStepRow In sampleImportDS.AssayStep.Rows
            For Each sampleCommand In assayStep.GetCommandRows
                ' Every filter starts with Used=false, so a command can only claim a row no
                ' earlier command has taken. A second command with the same content gets the next
                ' matching row.
                Dim search As String = " Used=false"
                For Each field In sampleCommand.GetFieldValueRows

                    ' The command name must contain a space, because the text before the first
                    ' space picks the solution type. With no space, IndexOf returns -1 and
                    ' Substring throws.
                    Select Case sampleCommand.CommandName.Substring(0, sampleCommand.CommandName.IndexOf(" "c)).ToUpper
                        Case "SAMPLE"
                            value = "SAMPLE SOLUTION"
                        Case "CAPTURE"
                            value = "CAPTURE SOLUTION"
                        Case "ENHANCEMENT"
                            value = "ENHANCEMENT SOLUTION"
                        Case "REGENERATION"
                            value = "REGENERATION SOLUTION"
                        Case "GENERAL"
                            value = "SOLUTION"
                        Case "INJECTANDRECOVER"
                            value = "SAMPLE SOLUTION"
                        Case Else
                            ' This value never equals a field name, so each field of an unknown
                            ' command falls through to GetColumnName.
                            value = "XXXXXZZZZYYYY" 'Will not match
                            ' The clause is added once per field, so an unknown command only
                            ' matches a row whose Content is that literal.
                            search &= " AND Content='$$'"
                    End Select

                    ' The field named after the solution is matched on Content. Every other field
                    ' is matched on the column whose name starts with the command name and field
                    ' name.
                    If field.FieldName.ToUpper = value Then
                        search &= " AND Content='" & EscapeFilterValue(field.Value) & "'"
                    Else
                        search &= GetColumnName(sampleCommand.CommandName & " " & field.FieldName, field.Value, positionDS)
                    End If
                Next

                ' Select returns rows in table order, so row(0) is the earliest free match in the
                ' file.
                Dim row() As DataRow = positionDS.Tables(POSITION_TABLE).Select(search)

                If row.Length > 0 Then
                    row(0).Item(POSITION_COLUMN) = sampleCommand.Position
                    row(0).Item(USED_COLUMN) = True
                End If
            Next
        Next
    End Sub

    ''' <remarks>Loop through the positions in the file and check if each position is used (should be empty).
    ''' Of all double selected positions the position indicator is blanked out,
    ''' </remarks>
    Private Shared Function Checkpositions(ByVal positionDS As DataSet) As Boolean
        Dim conflictFound As Boolean = False
        ' Only unassigned sample rows on positions starting with R1 trigger the prompt. Answering
        ' No leaves the file unwritten.
        Dim unusedSolutions() As DataRow = positionDS.Tables(POSITION_TABLE).Select("Used= false AND Position Like 'R1%' AND Type = 'Sample'")

        If unusedSolutions.Length > 0 Then
            If MessageBox.Show(My.Resources.IMPORT_FILE_MISMATCH, _
                               My.Application.Info.Title, _
                               MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button1) = DialogResult.No Then
                Return False
            End If
        End If

        ' Checks run against this snapshot, so blanking rows in positionDS cannot change the
        ' answers for later rows.
        Dim positionDStemp As DataSet = positionDS.Copy
        Dim unusedPositions() As DataRow = positionDS.Tables(POSITION_TABLE).Select("Used= false")


        For index As Integer = 0 To unusedPositions.Length - 1
            ' Check if position is used
            If positionDStemp.Tables(POSITION_TABLE).Select("Used= true AND " & _
                                                            "(Position ='" & _
                                                            EscapeFilterValue(unusedPositions(index).Item(POSITION_COLUMN).ToString) & "')").Length > 0 Then
                ' A free row that shares a position with an assigned row is blanked. conflictFound
                ' is set when such a conflict is found and only controls the message.
                unusedPositions(index).Item(POSITION_COLUMN) = " "
                conflictFound = True
            End If

        Next
        If conflictFound Then
            MessageBox.Show(My.Resources.POSITION_CONFLICT, _
                            My.Application.Info.Title, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        End If
        For Each row As DataRow In positionDS.Tables(POSITION_TABLE).Rows
            If row.Item(POSITION_COLUMN).ToString = "" Then
                ' Position is the first column, and WriteFile decides whether to add a tab by
                ' checking if the line is still empty. An empty first field would drop the tab and
                ' shift every later column left, so a single space is written instead.
                row.Item(POSITION_COLUMN) = " "
            End If
        Next
        If positionDStemp IsNot Nothing Then
            positionDStemp = Nothing
        End If

        ' Once the prompt has passed, the result is always True, whether or not conflicts were
        ' found.
        Return True
    End Function

    ''' <summary>
    ''' 'Search for the name in the columnnames, return the complete columnname
    ''' </summary>
    ''' <remarks>Returns an empty string when no column starts with the search string.</remarks>
    Private Shared Function GetColumnName(ByVal searchString As String, ByVal fieldValue As String, ByVal positionDS As DataSet) As String
        For Each column As DataColumn In positionDS.Tables(POSITION_TABLE).Columns
            If column.ColumnName.StartsWith(searchString) Then
                ' Brackets let column names with spaces work in the filter.
                Return " AND [" & column.ColumnName & "]='" & EscapeFilterValue(fieldValue) & "'"
            End If
        Next

        Return ""
    End Function

    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        ' Doubling quotes keeps the filter literal intact, for example 5'-end becomes 5''-end.
        Return value.Replace("'", "''")
    End Function


    Private Shared Sub WriteFile(ByVal headerRow As String, ByVal positionDS As DataSet, ByVal sampleDS As sampleData)
        Dim streamWriter As IO.StreamWriter
        Dim currentline As String = ""

        ' obtiene el escritor de secuencias de datos
        streamWriter = WindowsFileHandler.GetStreamWriter(ProgramSettings.ArgumentFilePath)
        ' The writer targets the same path that was read, so the file is replaced. Settings come
        ' first as Setting=Value lines, then the header, then one line per row.
        Try
            ' writes general information from original file to new file
            For Each general As sampleData.GeneralSettingsRow In sampleDS.GeneralSettings.Rows
                streamWriter.WriteLine(general.Setting & "=" & general.Value)
            Next
            ' writes headerrow to new file
            streamWriter.WriteLine(headerRow)

            For Each positionRow As DataRow In positionDS.Tables(POSITION_TABLE).Rows
                For Each positionValue In positionRow.ItemArray
                    ' Boolean values come only from the Used column, so skipping them keeps the
                    ' output to the original columns.
                    If TypeOf positionValue IsNot Boolean Then
                        If String.IsNullOrEmpty(currentline) Then
                            currentline = positionValue.ToString
                        Else
                            currentline &= vbTab & positionValue.ToString
                        End If
                    End If
                Next
                currentline &= vbCrLf
                streamWriter.Write(currentline)
                currentline = ""
            Next
        Finally
            If streamWriter IsNot Nothing Then
                streamWriter.Close()
                streamWriter = Nothing
            End If
        End Try


    End Sub

    Public Shared Sub LoadPositionInformation(ByVal sampleDataDS As sampleData)
        Dim saveDataDS As New sampleData
        Try
            If (My.Settings.FileNames IsNot Nothing AndAlso _
                My.Settings.FileNames.Count > 0) Then
                Dim lastSavedFileName As String = SavedFileHandler.GetLatestSavedFileName()
                saveDataDS.ReadXml(lastSavedFileName)

                'Check if files are from same protocol
                If sampleDataDS.AssayStep.Rows.Count = saveDataDS.AssayStep.Rows.Count Then
                    Dim sampleAssayStepRow As sampleData.AssayStepRow
                    Dim savedAssayStepRow As sampleData.AssayStepRow

                    For stepIndex As Integer = 0 To sampleDataDS.AssayStep.Rows.Count - 1
                        sampleAssayStepRow = CType(sampleDataDS.AssayStep.Rows(stepIndex), sampleData.AssayStepRow)
                        savedAssayStepRow = CType(saveDataDS.AssayStep.Rows(stepIndex), sampleData.AssayStepRow)
                        If (sampleAssayStepRow.AssayStepName = savedAssayStepRow.AssayStepName) AndAlso _
                            (sampleAssayStepRow.AssayStepIndex = savedAssayStepRow.AssayStepIndex) AndAlso _
                        (sampleAssayStepRow.GetCommandRows.Length = savedAssayStepRow.GetCommandRows.Length) Then

                            Dim sampleCommand As sampleData.CommandRow
                            Dim savedCommand As sampleData.CommandRow

                            For commandIndex As Integer = 0 To sampleAssayStepRow.GetCommandRows.Length - 1
                                sampleCommand = sampleAssayStepRow.GetCommandRows(commandIndex)
                                savedCommand = savedAssayStepRow.GetCommandRows(commandIndex)
                                ' Positions are copied only for commands whose fields match, and
                                ' all other commands keep their own.
                                If IsEqual(sampleCommand, savedCommand) Then
                                    sampleCommand.Position = savedCommand.Position
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Finally
            If saveDataDS IsNot Nothing Then
                saveDataDS.Dispose()
                saveDataDS = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fields are compared by index, so the same fields in a different order do not match.
    ''' </summary>
    Private Shared Function IsEqual(ByVal sampleCommand As sampleData.CommandRow, ByVal savedCommand As sampleData.CommandRow)
        If sampleCommand.GetFieldValueRows.Length = savedCommand.GetFieldValueRows.Length Then

            Dim sampleField As sampleData.FieldValueRow
            Dim savedField As sampleData.FieldValueRow

            For fieldIndex As Integer = 0 To sampleCommand.GetFieldValueRows.Length - 1
                sampleField = sampleCommand.GetFieldValueRows(fieldIndex)
                savedField = savedCommand.GetFieldValueRows(fieldIndex)
                If Not ((sampleField.FieldName = savedField.FieldName) AndAlso _
                     (sampleField.Group = savedField.Group) AndAlso _
                     (sampleField.Value = savedField.Value)) Then
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If

    End Function

End Class
