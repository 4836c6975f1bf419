' Moves sample data for assay steps between an XML import file, the typed data set held in
' ProgramSettings.SampleInformation, and one flat table bound to a DataGridView for editing.
' ReadSampleInformation loads the file into the typed set and fills the ProgramSettings.AssaySteps
' model. DisplaySampleInformiatonInOneTable builds the flat table, with one column per command
' field and one per command position, and binds it to the grid. ValidateFlatDataSet checks the
' edited rows and assigns the row numbers that TransformFromDataSet and
' ValidateHierarchicalDataSet read back, and WriteSampleInformationToXML or
' PerformSaveOfSampleDataSet persist the result. The column ordinals recorded while the flat
' columns are built are shared by the other flat-table methods, so the table must be built before
' they are called.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' State shared across calls lives in the column index record and in ProgramSettings, never in an
''' instance.
''' </summary>
Public NotInheritable Class SampleDataHandler
#Region "Declarations"

    ''' <summary>
    ''' Records where each kind of column landed in the flat table, so the other methods can address
    ''' cells by ordinal instead of by name; -1 marks a single index that is not yet assigned.
    ''' </summary>
    Private Class ColumnIndexHandler
        Private _assayStepColumnIndex As Integer
        Private _rowNumberColumnIndex As Integer
        ''' <summary>
        ''' One ordinal per distinct command position column.
        ''' </summary>
        Private _positionColumnIndexes As List(Of System.Int32)
        ''' <summary>
        ''' One ordinal per distinct command and field pair.
        ''' </summary>
        Private _fieldColumnIndexes As List(Of System.Int32)
        ''' <summary>
        ''' Subset of the field ordinals whose field name ends with "solution"; these cells must be
        ''' filled for the steps the column applies to.
        ''' </summary>
        Private _solutionFieldColumnIndexes As List(Of System.Int32)

        Public Sub New()
            _positionColumnIndexes = New List(Of System.Int32)
            _fieldColumnIndexes = New List(Of System.Int32)
            _solutionFieldColumnIndexes = New List(Of System.Int32)

            ' Clear also sets the two single indexes to -1, and the constructor relies on that for
            ' its starting state.
            Clear()
        End Sub

        Public Property AssayStepColumnIndex() As Integer
            Get
                Return _assayStepColumnIndex
            End Get
            Set(ByVal Value As Integer)
                _assayStepColumnIndex = Value
            End Set
        End Property

        Public Property RowNumberColumnIndex() As Integer
            Get
                Return _rowNumberColumnIndex
            End Get
            Set(ByVal Value As Integer)
                _rowNumberColumnIndex = Value
            End Set
        End Property

        Public ReadOnly Property PositionColumnIndexes() As List(Of System.Int32)
            Get
                Return _positionColumnIndexes
            End Get
        End Property

        Public Property FieldColumnIndexes() As List(Of System.Int32)
            Get
                Return _fieldColumnIndexes
            End Get
            Set(ByVal Value As List(Of System.Int32))
                _fieldColumnIndexes = Value
            End Set
        End Property

        Public ReadOnly Property SolutionFieledColumnIndexes() As List(Of System.Int32)
            Get
                Return _solutionFieldColumnIndexes
            End Get
        End Property


        ''' <summary>
        ''' Called at the start of each flat column build, so ordinals from an earlier layout never
        ''' mix with the new one.
        ''' </summary>
        Public Sub Clear()
            _assayStepColumnIndex = -1
            _rowNumberColumnIndex = -1
            _positionColumnIndexes.Clear()
            _fieldColumnIndexes.Clear()
            _solutionFieldColumnIndexes.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' Shared by every call, so only one flat table layout is known at a time, and building a new
    ''' table replaces it.
    ''' </summary>
    Private Shared _columnIndexHandler As ColumnIndexHandler = New ColumnIndexHandler

    ''' <summary>
    ''' Name of the flat table, and also the element name written for each field value in the XML.
    ''' </summary>
    Private Const DYNAMIC_TABLE_NAME As String = "Data"
    ''' <summary>
    ''' The grid is padded with blank rows up to this count, which gives the user empty rows to type
    ''' into.
    ''' </summary>
    Private Const DEFAULT_NUMBER_OF_ROWS As Integer = 500
    ''' <summary>
    ''' Field values must be 1 to 20 characters drawn from letters, digits, a few accented letters,
    ''' space and the listed punctuation; GetInvalidChars tests single characters against the same
    ''' pattern.
    ''' </summary>
    Private Const DEFAULT_REGEX_PATTERN As String = "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$"

#End Region

#Region "Public - Shared"

    ''' <summary>
    ''' Builds the flat table from the current sample information, turns its typed columns into grid
    ''' columns, pads it to DEFAULT_NUMBER_OF_ROWS and binds it, then locks or unlocks each row's
    ''' cells according to that row's assay step. Returns False only when no table was built; a null
    ''' grid raises ArgumentException.
    ''' </summary>
    Public Shared Function DisplaySampleInformiatonInOneTable(ByVal gridView As DataGridView) As Boolean
        Dim ds As DataSet = Nothing

        If gridView Is Nothing Then
            Throw New ArgumentException( _
                "Internal error occured" & Environment.NewLine & _
                "Argument gridView has no value in method ""DisplaySampleInformiatonInOneTable""")
        End If

        Try
            ds = CreateDynamicDataSetWithData()

            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                gridView.AllowUserToOrderColumns = True
                With gridView
                    ' Grid columns come only from CreateDataGridColumns, which maps each flat
                    ' column type to its own grid column class.
                    gridView.AutoGenerateColumns = False
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                    CreateDataGridColumns(gridView, ds)

                    ' Padded rows carry an empty assay step index, so the TryParse in the loop
                    ' below fails for them and their cells keep the default state.
                    MakeSureThatMinimumNuberOfRowsExist(ds)

                    .DataSource = ds
                    .DataMember = ds.Tables(0).TableName

                    Dim assayStepIndexValue As Integer
                    ' Column 0 is the assay step index because CreateDynamicDataSetColumns adds it
                    ' first; each row whose index parses has its field and position cells set to
                    ' editable or read-only.
                    For loopIndex As Integer = 0 To gridView.Rows.Count - 1
                        If Integer.TryParse(CStr(gridView.Item(0, loopIndex).Value), assayStepIndexValue) Then
                            SampleDataHandler.UpdateColumnState(gridView, loopIndex, assayStepIndexValue)
                        End If

                    Next
                End With
            Else
                Return False
            End If

        Finally
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads the XML file at ProgramSettings.ArgumentFilePath into a new typed sampleData and
    ''' stores it in ProgramSettings.SampleInformation, replacing and disposing any earlier set.
    ''' While reading, it fills the ProgramSettings.AssaySteps model with each step's commands and
    ''' field names, which the flat column builder uses later.
    ''' </summary>
    Public Shared Function ReadSampleInformation() As Boolean
        Dim sr As StreamReader = Nothing
        Dim ds As sampleData = Nothing
        Dim doc As XmlDocument = New XmlDocument()
        Dim assayStepsNode As XmlNode
        Dim assayStepElement As XmlElement
        Dim rowNum As Int16
        Dim row As sampleData.AssayStepRow

        Dim cmdName As String = String.Empty
        Dim field As String = String.Empty
        Dim val As String = String.Empty
        Dim group As String = String.Empty
        Dim assayStepIndex As Int16
        Dim assayStepName As String = String.Empty

        ' The old set is released before loading, so a failed load leaves SampleInformation empty
        ' rather than holding the previous data.
        If Not ProgramSettings.SampleInformation Is Nothing Then
            ProgramSettings.SampleInformation.Dispose()
            ProgramSettings.SampleInformation = Nothing
        End If

        Try
            ds = New sampleData()


            ' The reader is closed right after loading; the Finally block closes it only when
            ' loading threw first.
            sr = WindowsFileHandler.GetStreamReader(ProgramSettings.ArgumentFilePath)
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' file.
            doc.XmlResolver = Nothing
            doc.Load(sr)
            sr.Close()
            sr = Nothing

            assayStepsNode = doc.SelectSingleNode("/MethodBuilderImport/AssaySteps")

            Dim assayStep As AssayStep
            Dim command As Command

            Dim importFileVersionAttribute As XmlAttribute
            ' A version other than "1.0" only shows a notice; parsing goes ahead in the same way.
            importFileVersionAttribute = DirectCast(doc.SelectSingleNode("/MethodBuilderImport"), XmlElement).Attributes.ItemOf("importFileVersion")

            If Not importFileVersionAttribute Is Nothing AndAlso Not importFileVersionAttribute.Value Is Nothing Then
                If importFileVersionAttribute.Value <> "1.0" Then
                    MessageBox.Show(My.Resources.NEW_VERSION_AVAILABLE)
                End If
            End If

            If Not assayStepsNode Is Nothing AndAlso assayStepsNode.HasChildNodes Then
                ' Steps are numbered 1, 2, 3 in document order, so the index comes from each
                ' element's position and the name attribute is stored only as the name.
                For Each assayStepElement In assayStepsNode.ChildNodes
                    assayStepIndex += 1S

                    GetXMLAttributeStringValue(assayStepElement, "name", assayStepName)
                    assayStep = GetAssayStep(assayStepIndex)
                    assayStep.Name = assayStepName

                    If Not assayStepElement Is Nothing Then
                        row = ds.AssayStep.AddAssayStepRow(CStr(assayStepIndex), assayStepName)

                        For Each dataTableNode As XmlNode In assayStepElement.ChildNodes
                            ' A missing row attribute leaves rowNum unchanged, and a non-numeric
                            ' one sets it to 0 through Int16.TryParse.
                            GetXMLAttributeShortValue(dataTableNode, "row", rowNum)

                            For Each element As XmlNode In dataTableNode.ChildNodes
                                ' Each entry is expected to carry cmd, fld, val and grp; a missing
                                ' attribute keeps the value read for the previous entry, because
                                ' these variables are declared outside the loop.
                                GetXMLAttributeStringValue(element, "cmd", cmdName)
                                GetXMLAttributeStringValue(element, "fld", field)
                                GetXMLAttributeStringValue(element, "val", val)
                                GetXMLAttributeStringValue(element, "grp", group)

                                ' The model keeps one command per name in each step and one field
                                ' entry per field name, however many rows repeat them.
                                command = assayStep.GetOrAddCommand(cmdName)

                                If Not command.ContainsFieldValueName(field) Then
                                    command.FieldNames.Add(New FieldValue(field, group))
                                End If

                                ' One command row per combination of step, command and row number;
                                ' later entries for the same combination only add field values.
                                If ds.Command.FindByAssayStepIndexCommandNameRowNumber(CStr(assayStepIndex), cmdName, rowNum) Is Nothing Then
                                    ds.Command.AddCommandRow(row, cmdName, String.Empty, rowNum)
                                End If

                                Try
                                    Dim fVal As Double

                                    ' Values that parse as invariant numbers and print back
                                    ' identically are shown in the current culture, e.g. "1.5"
                                    ' becomes "1,5" where the comma is the decimal separator;
                                    ' "1.50" prints back as "1.5", so it stays as written.
                                    If Double.TryParse(val, _
                                        NumberStyles.Float, _
                                        NumberFormatInfo.InvariantInfo, _
                                        fVal) AndAlso _
                                        fVal.ToString(NumberFormatInfo.InvariantInfo) = val.ToString(NumberFormatInfo.InvariantInfo) _
                                    Then
                                        val = fVal.ToString(NumberFormatInfo.CurrentInfo)
                                    End If
                                Catch ex As Exception
                                End Try

                                ds.FieldValue.AddFieldValueRow( _
                                    CStr(assayStepIndex), rowNum, cmdName, _
                                    field, val, group)

                            Next element

                        Next dataTableNode

                    End If
                Next assayStepElement

            End If

            If Not ProgramSettings.SampleInformation Is Nothing Then
                ProgramSettings.SampleInformation.Dispose()
                ProgramSettings.SampleInformation = Nothing
            End If
            ProgramSettings.SampleInformation = ds
            ' The stored data set stays alive; Finally disposes only one that was not stored.
            ds = Nothing

        Finally
            If Not doc Is Nothing Then
                doc = Nothing
            End If

            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If

            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Rewrites the AssaySteps section of the file at ProgramSettings.ArgumentFilePath from
    ''' ProgramSettings.SampleInformation, converting numbers in the current culture to invariant
    ''' form, which reverses ReadSampleInformation. Any exception makes it return False.
    ''' </summary>
    Public Shared Function WriteSampleInformationToXML() As Boolean
        Dim ds As sampleData = Nothing
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xRoot As XmlNode
        Dim assayStepElem As XmlElement = Nothing
        Dim assayStepRowNumElem As XmlElement = Nothing
        Dim assayStepDataElem As XmlElement
        Dim sw As StreamWriter
        Dim sr As StreamReader = Nothing
        Dim tempAssayStepIndex As Int16
        Dim tempRowNumber As Integer
        Dim assayStepView As DataView = New DataView()

        Try
            ds = New sampleData()
            ds = ProgramSettings.SampleInformation

            assayStepView.Table = ds.AssayStep

            ' The document is reloaded from disk, so elements outside AssaySteps are written back
            ' as they were loaded.
            sr = WindowsFileHandler.GetStreamReader(ProgramSettings.ArgumentFilePath)
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(sr)
            sr.Close()
            sr = Nothing

            xRoot = xmlDoc.SelectSingleNode("/MethodBuilderImport/AssaySteps")
            ' RemoveAll drops every child and attribute of AssaySteps, so the steps are written
            ' out from scratch.
            xRoot.RemoveAll()

            If Not ds Is Nothing Then
                Dim assayStepIndex As Int16
                Dim row As sampleData.AssayStepRow

                ' The index column holds strings, so sorting the view alone would put "10" before
                ' "2"; the list is sorted again by numeric value, giving 1, 2, 10.
                assayStepView.Sort = "AssayStepIndex ASC"

                Dim sortedRows As List(Of DataRowView) = New List(Of DataRowView)()
                For Each drv As DataRowView In assayStepView
                    sortedRows.Add(drv)
                Next
                sortedRows.Sort(AddressOf CompareAssayStepRowViews)

                For Each drv As DataRowView In sortedRows
                    row = TryCast(drv.Row, sampleData.AssayStepRow)
                    assayStepIndex = CShort(row.AssayStepIndex)

                    ' tempAssayStepIndex starts at 0, so a step numbered from 1 opens a new
                    ' AssayStep element; each new step also resets tempRowNumber, so its first
                    ' command opens a DataTable element.
                    If tempAssayStepIndex <> assayStepIndex Then
                        assayStepElem = xmlDoc.CreateElement("AssayStep")
                        assayStepElem.SetAttribute("name", row.AssayStepName)

                        xRoot.AppendChild(assayStepElem)
                        tempAssayStepIndex = assayStepIndex
                        tempRowNumber = 0
                    End If

                    Dim fVal As Double

                    For Each cmdRow As sampleData.CommandRow In row.GetCommandRows()
                        ' Consecutive commands with the same row number share one DataTable
                        ' element, and a change of row number opens a new one; for example, rows
                        ' 1, 1, 2 give two elements.
                        If tempRowNumber <> cmdRow.RowNumber Then
                            assayStepRowNumElem = xmlDoc.CreateElement("DataTable")
                            assayStepRowNumElem.SetAttribute("row", CStr(cmdRow.RowNumber))

                            assayStepElem.AppendChild(assayStepRowNumElem)
                            tempRowNumber = cmdRow.RowNumber
                        End If

                        For Each fieldRow As sampleData.FieldValueRow In cmdRow.GetFieldValueRows()
                            assayStepDataElem = xmlDoc.CreateElement(DYNAMIC_TABLE_NAME)

                            assayStepDataElem.SetAttribute("cmd", fieldRow.CommandName)
                            assayStepDataElem.SetAttribute("grp", fieldRow.Group)
                            assayStepDataElem.SetAttribute("fld", fieldRow.FieldName)
                            Try
                                ' Mirrors the read conversion: "1,5" in a comma-decimal culture
                                ' round-trips and is saved as "1.5", while text that does not
                                ' round-trip, such as "abc" or "1,50", is saved unchanged.
                                If Double.TryParse( _
                                    fieldRow.Value, _
                                        NumberStyles.Float, _
                                        NumberFormatInfo.CurrentInfo, fVal) _
                                    AndAlso fVal.ToString(NumberFormatInfo.CurrentInfo) = _
                                        fieldRow.Value.ToString(NumberFormatInfo.CurrentInfo) _
                                Then
                                    assayStepDataElem.SetAttribute("val", fVal.ToString(NumberFormatInfo.InvariantInfo))
                                Else
                                    assayStepDataElem.SetAttribute("val", fieldRow.Value)
                                End If

                            Catch ex As Exception
                                assayStepDataElem.SetAttribute("val", fieldRow.Value)
                            End Try
                            assayStepRowNumElem.AppendChild(assayStepDataElem)
                        Next fieldRow
                    Next cmdRow
                Next drv
            End If

            ' The same path that was read is overwritten.
            sw = WindowsFileHandler.GetStreamWriter(ProgramSettings.ArgumentFilePath)
            xmlDoc.Save(sw)
            sw.Close()
            sw = Nothing

            If Not ProgramSettings.SampleInformation Is Nothing Then
                ProgramSettings.SampleInformation.Dispose()
                ProgramSettings.SampleInformation = Nothing
            End If
            ProgramSettings.SampleInformation = ds
            ds = Nothing

        Catch ex As Exception
            Return False
        Finally
            If Not xmlDoc Is Nothing Then
                xmlDoc = Nothing
            End If

            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If

            If Not assayStepView Is Nothing Then
                assayStepView.Dispose()
                assayStepView = Nothing
            End If

            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Stores the rack types in the GeneralSettings table before handing the whole set to
    ''' SavedFileHandler, so the saved data includes them.
    ''' </summary>
    Public Shared Sub PerformSaveOfSampleDataSet()
        SampleDataHandler.WriteRackInfo()
        SavedFileHandler.SaveDataSetToXML(ProgramSettings.SampleInformation)
    End Sub

    ''' <summary>
    ''' Replaces GeneralSettings with exactly two key/value rows, Rack1 for the sample rack and
    ''' Rack2 for the reagent rack, each holding that rack type's display name.
    ''' </summary>
    Public Shared Sub WriteRackInfo()
        ProgramSettings.SampleInformation.GeneralSettings.Rows.Clear()
        ProgramSettings.SampleInformation.GeneralSettings.Rows.Add( _
            New String() {"Rack1", ProgramSettings.SampleRackType.DisplayName})
        ProgramSettings.SampleInformation.GeneralSettings.Rows.Add( _
            New String() {"Rack2", ProgramSettings.ReagentRackType.DisplayName})
    End Sub

    ''' <summary>
    ''' Reapplies the editable or read-only state to every grid row whose assay step cell parses as
    ''' an integer, reading the recorded assay step ordinal rather than column 0.
    ''' </summary>
    Public Shared Sub UpdateColumnState(ByVal dataGrid As DataGridView)
        Dim assayStepIndexValue As Integer

        For Each row As DataGridViewRow In DirectCast(dataGrid.Rows, IEnumerable)
            If Integer.TryParse( _
                    CStr(row.Cells(_columnIndexHandler.AssayStepColumnIndex).Value), _
                    assayStepIndexValue _
                ) Then
                UpdateColumnState(dataGrid, row.Index, assayStepIndexValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' For one row, makes each field or position cell editable with a white background when its
    ''' column applies to the given step, and read-only with the control colour otherwise, blanking
    ''' the locked cell when clearContent is set. Int32.MinValue unlocks every cell in the row, and
    ''' columns not of the expected grid column class are skipped.
    ''' </summary>
    Public Shared Sub UpdateColumnState(ByVal dataGrid As DataGridView, ByVal rowIndex As Integer, _
        ByVal assayStepIndexValue As Integer, Optional ByVal clearContent As Boolean = False)
        Dim column As FieldDataGridColumn
        Dim positionColumn As PositionGridColumn
        Dim style As DataGridViewCellStyle

        If dataGrid Is Nothing Then
            Throw New ArgumentException( _
                "Internal error occured" & Environment.NewLine & _
                "Argument dataGrid has no value in method ""UpdateColumnState""")
        End If

        For Each loopIndex As Integer In _columnIndexHandler.FieldColumnIndexes
            column = TryCast(dataGrid.Columns(loopIndex), FieldDataGridColumn)
            If Not column Is Nothing Then
                style = dataGrid(loopIndex, rowIndex).Style
                ' Example: a column built for steps 1 and 3 is editable in a step 3 row and locked
                ' in a step 2 row.
                If assayStepIndexValue = Int32.MinValue Or column.MatchinAssayStepIndexes.Contains(assayStepIndexValue) Then
                    dataGrid(loopIndex, rowIndex).ReadOnly = False
                    style.BackColor = Color.White
                Else
                    If clearContent Then
                        dataGrid(loopIndex, rowIndex).Value = String.Empty
                    End If

                    dataGrid(loopIndex, rowIndex).ReadOnly = True
                    style.BackColor = SystemColors.Control
                End If

                dataGrid(loopIndex, rowIndex).Style = style
            End If
        Next

        For Each loopIndex As Integer In _columnIndexHandler.PositionColumnIndexes
            positionColumn = TryCast(dataGrid.Columns(loopIndex), PositionGridColumn)
            If Not positionColumn Is Nothing Then
                style = dataGrid(loopIndex, rowIndex).Style
                If assayStepIndexValue = Int32.MinValue Or positionColumn.MatchingAssayStepIndexes.Contains(assayStepIndexValue) Then
                    dataGrid(loopIndex, rowIndex).ReadOnly = False
                    style.BackColor = Color.White
                Else
                    If clearContent Then
                        dataGrid(loopIndex, rowIndex).Value = String.Empty
                    End If

                    dataGrid(loopIndex, rowIndex).ReadOnly = True
                    style.BackColor = SystemColors.Control
                End If

                dataGrid(loopIndex, rowIndex).Style = style
            End If
        Next

    End Sub

    ''' <summary>
    ''' Blanks, in the first table, every field and position value whose column does not apply to
    ''' the row's assay step, which matches the cells UpdateColumnState locks. Rows whose step cell
    ''' does not parse are left alone, and the result is always True.
    ''' </summary>
    Public Shared Function RemoveValuesForCellsThatShallBeReadOnly(ByVal ds As DataSet) As Boolean
        Dim dt As DataTable
        Dim assayStepIndexValue As Integer
        Dim fieldColumn As FieldDataSetColumn
        Dim positionColumn As PositionDataSetColumn

        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)

            For Each dr As DataRow In DirectCast(dt.Rows, IEnumerable)
                If Integer.TryParse(CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), assayStepIndexValue) Then
                    For Each loopIndex As System.Int32 In _columnIndexHandler.FieldColumnIndexes
                        fieldColumn = TryCast(dt.Columns(loopIndex), FieldDataSetColumn)
                        If Not fieldColumn Is Nothing Then
                            If Not fieldColumn.AssayStepIndexes.Contains(assayStepIndexValue) AndAlso Not String.IsNullOrEmpty(CStr(dr(loopIndex))) Then
                                dr(loopIndex) = String.Empty
                            End If
                        End If
                    Next

                    For Each loopIndex As System.Int32 In _columnIndexHandler.PositionColumnIndexes
                        positionColumn = TryCast(dt.Columns(loopIndex), PositionDataSetColumn)
                        If Not positionColumn Is Nothing Then
                            If Not positionColumn.AssayStepIndexes.Contains(assayStepIndexValue) AndAlso Not String.IsNullOrEmpty(CStr(dr(loopIndex))) Then
                                dr(loopIndex) = String.Empty
                            End If
                        End If
                    Next
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the flat data set, then copies by hand the extra column properties onto the matching
    ''' columns of the copy, addressed by the recorded ordinals: column type, command name and assay
    ''' step list, plus the solution flag for field columns. Returns Nothing when the input is null
    ''' or has no tables.
    ''' </summary>
    Public Shared Function CreateCopyOfFlatDataset(ByVal ds As DataSet) As DataSet
        Dim dsCopy As DataSet = Nothing
        Dim fromTable As DataTable
        Dim toTable As DataTable
        Dim fromFieldColumn As FieldDataSetColumn
        Dim fromPositionColumn As PositionDataSetColumn
        Dim toFieldColumn As FieldDataSetColumn
        Dim toPositionColumn As PositionDataSetColumn

        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
            dsCopy = ds.Copy()

            fromTable = ds.Tables(0)
            toTable = dsCopy.Tables(0)

            For Each columnIndex As Int32 In _columnIndexHandler.FieldColumnIndexes
                fromFieldColumn = TryCast(fromTable.Columns(columnIndex), FieldDataSetColumn)
                toFieldColumn = TryCast(toTable.Columns(columnIndex), FieldDataSetColumn)

                toFieldColumn.DataColumnType = fromFieldColumn.DataColumnType
                toFieldColumn.CommandName = fromFieldColumn.CommandName
                toFieldColumn.AssayStepIndexes = fromFieldColumn.AssayStepIndexes
                toFieldColumn.IsSolutionField = fromFieldColumn.IsSolutionField
            Next

            For Each columnIndex As Int32 In _columnIndexHandler.PositionColumnIndexes
                fromPositionColumn = TryCast(fromTable.Columns(columnIndex), PositionDataSetColumn)
                toPositionColumn = TryCast(toTable.Columns(columnIndex), PositionDataSetColumn)

                toPositionColumn.DataColumnType = fromPositionColumn.DataColumnType
                toPositionColumn.CommandName = fromPositionColumn.CommandName
                toPositionColumn.AssayStepIndexes = fromPositionColumn.AssayStepIndexes
            Next

        End If

        Return dsCopy
    End Function

    ''' <summary>
    ''' Rebuilds a typed sampleData from the flat table. Each row with data adds its step once, then
    ''' for every command the model holds for that step it adds one command row with its position
    ''' and one field value row per field. Field values are read at the ordinal each FieldValue
    ''' received when the flat columns were built, so that layout must be the current one.
    ''' </summary>
    Public Shared Function TransformFromDataSet(ByVal ds As DataSet) As sampleData
        Dim resultDS As sampleData = New sampleData()

        If ds Is Nothing Then
            Throw New ArgumentException( _
                "Internal error occured" & Environment.NewLine & _
                "Argument ds has no value in method ""TransformFromDataset""")
        End If

        Dim assayStepIndex As Int16
        Dim assayStepName As String
        Dim rowNumber As Int16
        Dim assayStep As AssayStep
        Dim assayStepRow As sampleData.AssayStepRow
        Dim positionValue As String

        For Each row As DataRow In ds.Tables(0).Rows
            If RowContainsData(row) Then
                ' The assay step cell must convert to Int16 here; ValidateFlatDataSet rejects rows
                ' with data where it does not.
                assayStepIndex = CShort(row(_columnIndexHandler.AssayStepColumnIndex))
                assayStepName = GetAssayStepName(assayStepIndex)

                ' Row numbers come from the column that ValidateFlatDataSet fills separately for
                ' each step.
                If Not String.IsNullOrEmpty(CStr(row(_columnIndexHandler.RowNumberColumnIndex))) Then
                    rowNumber = CShort(row(_columnIndexHandler.RowNumberColumnIndex))
                End If

                assayStep = GetAssayStep(assayStepIndex)

                assayStepRow = resultDS.AssayStep.FindByAssayStepIndex(CStr(assayStepIndex))
                If assayStepRow Is Nothing Then
                    assayStepRow = resultDS.AssayStep.AddAssayStepRow(CStr(assayStepIndex), assayStepName)
                End If

                ' Every command of the step is written for every row, even when the row leaves
                ' that command's cells empty.
                For Each command As Command In assayStep.Commands
                    If Not row.IsNull(GetPositionColumnName(command.Name)) Then
                        positionValue = CStr(row(GetPositionColumnName(command.Name)))
                    Else
                        positionValue = String.Empty
                    End If

                    resultDS.Command.AddCommandRow(assayStepRow, command.Name, positionValue, rowNumber)

                    For Each field As FieldValue In command.FieldNames
                        resultDS.FieldValue.AddFieldValueRow(CStr(assayStepIndex), rowNumber, command.Name, _
                            field.Name, CStr(row(field.ColumnIndex)), field.Group)
                    Next field
                Next command
            End If
        Next row

        Return resultDS
    End Function

    ''' <summary>
    ''' Checks every row of the flat table and throws a specific exception, carrying the row index
    ''' and column name, at the first problem; otherwise returns True. It also writes to the table:
    ''' empty dilution cells become "1", and each data row gets a row number counted separately for
    ''' each assay step.
    ''' </summary>
    Public Shared Function ValidateFlatDataSet(ByVal ds As DataSet) As Boolean
        Dim dr As DataRow
        Dim dt As DataTable
        Dim assayStepIndexValue As Int16
        Dim solutionColumnIndex As Int32
        ' One counter per assay step in the current sample information, addressed by step index
        ' minus one, so step 1 uses slot 0; every counter starts at 1.
        Dim rowNumbers As Integer() = New Integer(ProgramSettings.SampleInformation.AssayStep.Rows.Count - 1) {}
        Dim columnIndex As Integer
        Dim maxAssayStepIndexValue As Integer
        Dim minAssayStepIndexValue As Integer
        Dim assayStepIndexValues As List(Of Integer) = New List(Of Integer)()
        Dim invalidCharacters As String
        Dim dilutionColumn As Integer = -1
        Dim tableContainsNoData As Boolean = True

        If ds Is Nothing Then
            Throw New ArgumentException( _
                "Internal error occured" & Environment.NewLine & _
                "Argument ds has no value in method ""ValidateFlatDataset""")
        End If

        For loopIndex As Integer = 0 To rowNumbers.GetLength(0) - 1
            rowNumbers(loopIndex) = 1
        Next loopIndex

        dt = ds.Tables(DYNAMIC_TABLE_NAME)
        For loopIndex As Integer = 0 To dt.Columns.Count - 1
            ' Only the first column whose caption ends with "Dilution" receives the default value;
            ' field captions hold the command name, a line break and the field name.
            If dt.Columns(loopIndex).Caption.EndsWith("Dilution") Then
                dilutionColumn = loopIndex
                Exit For
            End If
        Next

        ' assayStepIndexValues starts with every known step and loses each step as rows use it, so
        ' whatever remains at the end was never used.
        SampleDataHandler.GetAssayStepIndexValues(minAssayStepIndexValue, maxAssayStepIndexValue, assayStepIndexValues)

        For rowIndex As Integer = 0 To dt.Rows.Count - 1
            dr = dt.Rows(rowIndex)

            If RowContainsData(dr) Then
                tableContainsNoData = False
                ' A data row must carry an index that fits Int16 and exists in the AssayStep
                ' table.
                If Not Int16.TryParse(CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), assayStepIndexValue) Then
                    Throw New AssayStepIndexIsNotAShortException(rowIndex, dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName, _
                        minAssayStepIndexValue, maxAssayStepIndexValue)
                End If

                assayStepIndexValues.Remove(assayStepIndexValue)

                If ProgramSettings.SampleInformation.AssayStep.FindByAssayStepIndex(assayStepIndexValue.ToString()) Is Nothing Then
                    Throw New AssayStepIndexOutOfBoundsException(rowIndex, dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName, _
                        CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), minAssayStepIndexValue, maxAssayStepIndexValue)
                End If

                For Each columnIndex In _columnIndexHandler.FieldColumnIndexes
                    ' The 20-character limit is checked before GetInvalidChars, whose pattern also
                    ' caps length at 20.
                    If dr(columnIndex).ToString().Length > 20 Then
                        Throw New InvalidLengthException(rowIndex, dt.Columns(columnIndex).ColumnName, dr(columnIndex).ToString())
                    End If

                    invalidCharacters = GetInvalidChars(dr(columnIndex).ToString())

                    If invalidCharacters <> "" Then
                        Throw New InvalidCharactersException(rowIndex, dt.Columns(columnIndex).ColumnName, invalidCharacters)
                    End If

                    If dilutionColumn = columnIndex AndAlso dr(columnIndex).ToString() = "" Then
                        dr(columnIndex) = "1"
                    End If
                Next

                ' A solution cell may be empty only when its column does not apply to the row's
                ' step; a column for steps 1 and 2 must be filled in a step 2 row.
                For Each solutionColumnIndex In _columnIndexHandler.SolutionFieledColumnIndexes
                    If String.IsNullOrEmpty(CStr(dr(solutionColumnIndex)).Trim()) AndAlso DirectCast(dt.Columns(solutionColumnIndex), FieldDataSetColumn).AssayStepIndexes.Contains(assayStepIndexValue) Then
                        Throw New EmptySolutionException(rowIndex, dt.Columns(solutionColumnIndex).ColumnName)
                    End If
                Next

                ' Example: data rows for steps 1, 1, 2, 1 get row numbers 1, 2, 1, 3.
                dr(_columnIndexHandler.RowNumberColumnIndex) = rowNumbers(assayStepIndexValue - 1)
                rowNumbers(assayStepIndexValue - 1) += 1
            Else
                ' A row without field or position data may still carry an index; that index must
                ' parse and lie between the smallest and largest known step, and need not be a
                ' step that exists.
                If Not CStr(dr(_columnIndexHandler.AssayStepColumnIndex)) = "" Then
                    If Not Int16.TryParse(CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), assayStepIndexValue) Then
                        Throw New AssayStepIndexOutOfBoundsException(rowIndex, dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName, CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), minAssayStepIndexValue, maxAssayStepIndexValue)
                    ElseIf CShort(dr(_columnIndexHandler.AssayStepColumnIndex)) < minAssayStepIndexValue _
                        Or CShort(dr(_columnIndexHandler.AssayStepColumnIndex)) > maxAssayStepIndexValue Then
                        Throw New AssayStepIndexOutOfBoundsException(rowIndex, dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName, CStr(dr(_columnIndexHandler.AssayStepColumnIndex)), minAssayStepIndexValue, maxAssayStepIndexValue)
                    End If
                End If
            End If
        Next rowIndex

        ' Any unused step is an error: an entirely empty table reports the first solution column
        ' if there is one, otherwise the assay step column, and a table with data lists the unused
        ' indexes.
        If assayStepIndexValues.Count > 0 Then
            If tableContainsNoData Then
                If _columnIndexHandler.SolutionFieledColumnIndexes.Count > 0 Then
                    Throw New EmptyTableException(dt.Columns(_columnIndexHandler.SolutionFieledColumnIndexes(0)).ColumnName)
                Else
                    Throw New EmptyTableException(dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName)
                End If
            Else
                Throw New AssayStepIndexNotUsedException(0, _
                    dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName, assayStepIndexValues)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Normalises each non-blank command position in place through VerifyPositionPart1, and rejects
    ''' a position used twice in the typed set, reporting the matching flat row found by step and
    ''' row number (-1 if none). The duplicate check runs after normalisation, so "a5" and "R1 A05"
    ''' count as the same place.
    ''' </summary>
    Public Shared Function ValidateHierarchicalDataSet(ByVal typedDs As sampleData, ByVal flatDs As DataSet) As Boolean
        Dim createdPositions As StringCollection = New StringCollection()

        If typedDs Is Nothing Then
            Throw New ArgumentException( _
                "Internal error occured" & Environment.NewLine & _
                "Argument ds has no value in method ""ValidateDataset""")
        End If

        For Each commandItem As sampleData.CommandRow In typedDs.Command
            If Not String.IsNullOrEmpty(commandItem.Position) Then
                If Not String.IsNullOrEmpty(commandItem.Position.Trim()) Then
                    SampleDataHandler.VerifyPositionPart1(commandItem.Position, _
                        commandItem, SampleDataHandler.GetRowNumberInFlatDataSet(commandItem, flatDs))
                End If

                If createdPositions.Contains(commandItem.Position) Then
                    Throw New PositionAlreadyUsedException(SampleDataHandler.GetRowNumberInFlatDataSet(commandItem, flatDs), _
                        SampleDataHandler.GetPositionColumnName(commandItem.CommandName), commandItem.Position)
                End If

                createdPositions.Add(commandItem.Position)
            End If
        Next commandItem

        Return True
    End Function

    ''' <summary>
    ''' With only one assay step the index column is hidden in the grid, so every row of the first
    ''' table, padded rows included, is set to step "1".
    ''' </summary>
    Public Shared Sub UpdateAssayStepIndexIfOnlyOneAssayStep(ByVal ds As DataSet)
        Dim columnIndex As Integer = _columnIndexHandler.AssayStepColumnIndex

        If ProgramSettings.SampleInformation.AssayStep.Rows.Count = 1 Then
            For Each row As DataRow In ds.Tables(0).Rows
                row(columnIndex) = "1"
            Next
        End If
    End Sub

#End Region

#Region "Private - Shared"

    ''' <summary>
    ''' Copies the attribute's text into value and returns True; when the attribute is absent, value
    ''' is left unchanged and False is returned.
    ''' </summary>
    Private Shared Function GetXMLAttributeStringValue(ByVal node As XmlNode, ByVal attributeName As String, ByRef value As String) As Boolean
        Dim attribute As XmlAttribute = node.Attributes.ItemOf(attributeName)

        If Not attribute Is Nothing Then
            If Not attribute.Value Is Nothing Then
                value = attribute.Value

            Else
                Return False
            End If
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False and leaves value untouched when the attribute is missing; when the text is not
    ''' an Int16, TryParse sets value to 0 and False is returned.
    ''' </summary>
    Private Shared Function GetXMLAttributeShortValue(ByVal node As XmlNode, ByVal attributeName As String, ByRef value As Int16) As Boolean
        Dim attribute As XmlAttribute = node.Attributes.ItemOf(attributeName)

        If Not attribute Is Nothing Then
            If Not Int16.TryParse(attribute.Value, value) Then
                Return False
            End If
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Creates the flat table's columns, then merges the typed data into it. Commands of one step
    ''' that share a row number land in one flat row, found with a Select on the step and row number
    ''' columns, and each command adds its field values and position to that row.
    ''' </summary>
    Private Shared Function CreateDynamicDataSetWithData() As DataSet
        Dim dt As DataTable = Nothing
        Dim ds As DataSet
        Dim rowDataArray As System.Data.DataRow()
        Dim dr As System.Data.DataRow

        Try
            dt = New DataTable(DYNAMIC_TABLE_NAME)
            ds = New DataSet()

            CreateDynamicDataSetColumns(dt)
            ds.Tables.Add(dt)

            For Each assayStepRow As sampleData.AssayStepRow In ProgramSettings.SampleInformation.AssayStep
                For Each commandRow As sampleData.CommandRow In assayStepRow.GetCommandRows()
                    rowDataArray = dt.Select(dt.Columns(_columnIndexHandler.AssayStepColumnIndex).ColumnName & " = " & assayStepRow.AssayStepIndex & _
                        " AND " & dt.Columns(_columnIndexHandler.RowNumberColumnIndex).ColumnName & " = " & CStr(commandRow.RowNumber))

                    If rowDataArray Is Nothing OrElse rowDataArray.GetLength(0) = 0 Then
                        ' A new row starts from the defaults and then gets this step's index and
                        ' row number, so the next command with the same pair finds it.
                        dr = dt.Rows.Add(GetDefaultRowDataForDynamicDataSet(dt.Columns.Count))

                        dr(ProgramSettings.SampleInformation.AssayStep.AssayStepIndexColumn.ColumnName) = assayStepRow.AssayStepIndex
                        dr(ProgramSettings.SampleInformation.Command.RowNumberColumn.ColumnName) = commandRow.RowNumber
                    Else
                        dr = rowDataArray(0)
                    End If

                    For Each fieldRow As sampleData.FieldValueRow In commandRow.GetFieldValueRows()
                        ' Field cells are addressed by command name plus field name, e.g. command
                        ' "Mix" with field "Speed" writes column "MixSpeed".
                        dr(GetFieldValueColumnName(fieldRow.CommandName, fieldRow.FieldName)) = fieldRow.Value
                    Next

                    dr(GetPositionColumnName(commandRow.CommandName)) = commandRow.Position
                Next

            Next
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Relies on the column order set by CreateDynamicDataSetColumns: slot 0 holds the assay step
    ''' index, slot 1 the row number, and every other slot an empty string.
    ''' </summary>
    Private Shared Function GetDefaultRowDataForDynamicDataSet(ByVal numberOfColumns As Int32) As Object()
        Dim result As Object() = New Object(numberOfColumns - 1) {}

        result(0) = 1 'Assay Step Index
        result(1) = 1 'Row Number
        For loopIndex As Integer = 2 To numberOfColumns - 1
            result(loopIndex) = String.Empty 'FieldValues
        Next

        Return result
    End Function

    ''' <summary>
    ''' The distinct assay step indexes of the current sample information as integers, in table
    ''' order; empty when there is no sample information.
    ''' </summary>
    Private Shared Function GetAllAssayStepIndexes() As Collection(Of Int32)
        Dim result As Collection(Of Int32) = New Collection(Of Int32)

        If Not ProgramSettings.SampleInformation Is Nothing AndAlso ProgramSettings.SampleInformation.AssayStep.Rows.Count > 0 Then
            For Each row As sampleData.AssayStepRow In ProgramSettings.SampleInformation.AssayStep
                If Not result.Contains(CInt(row.AssayStepIndex)) Then
                    result.Add(CInt(row.AssayStepIndex))
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Joined without a separator, e.g. "Mix" and "Speed" give "MixSpeed"; the same name identifies
    ''' the column in both the flat table and the grid.
    ''' </summary>
    Private Shared Function GetFieldValueColumnName(ByVal commandName As String, ByVal fieldValueName As String) As String
        Return commandName & fieldValueName
    End Function

    ''' <summary>
    ''' e.g. "Mix" gives "MixPosition".
    ''' </summary>
    Private Shared Function GetPositionColumnName(ByVal commandName As String) As String
        Return commandName & "Position"
    End Function

    ''' <summary>
    ''' Compares by Int16 value so steps sort numerically, which requires every index to convert to
    ''' Int16.
    ''' </summary>
    Private Shared Function CompareAssayStepRowViews(ByVal x As DataRowView, ByVal y As DataRowView) As Integer
        Return CShort(DirectCast(x.Row, sampleData.AssayStepRow).AssayStepIndex).CompareTo( _
            CShort(DirectCast(y.Row, sampleData.AssayStepRow).AssayStepIndex))
    End Function

    ''' <summary>
    ''' Returns the model entry for the index from ProgramSettings.AssaySteps, creating and
    ''' appending a new one on first use, so repeated calls for the same index share one object.
    ''' </summary>
    Private Shared Function GetAssayStep(ByVal assayStepIndex As Integer) As AssayStep
        If Not ProgramSettings.AssaySteps Is Nothing Then
            For Each assayStep As AssayStep In ProgramSettings.AssaySteps
                If assayStep.Index = assayStepIndex Then
                    Return assayStep
                End If
            Next assayStep
        End If

        Dim newAssayStep As AssayStep = New AssayStep(assayStepIndex)

        ProgramSettings.AssaySteps.Add(newAssayStep)
        Return newAssayStep
    End Function

    ''' <summary>
    ''' The last matching row wins, and an unknown index yields an empty name.
    ''' </summary>
    Private Shared Function GetAssayStepName(ByVal assayStepIndex As Integer) As String
        Dim assayStepName As String = String.Empty

        For Each assayStepRow As sampleData.AssayStepRow In ProgramSettings.SampleInformation.AssayStep
            If CDbl(assayStepRow.AssayStepIndex) = assayStepIndex Then
                assayStepName = assayStepRow.AssayStepName
            End If
        Next

        Return assayStepName
    End Function

    ''' <summary>
    ''' A row has data when any field or position cell holds more than whitespace; the assay step
    ''' and row number cells are ignored, so a row carrying only an index counts as empty.
    ''' </summary>
    Private Shared Function RowContainsData(ByVal row As DataRow) As Boolean
        Dim columnIndex As Int32

        For Each columnIndex In _columnIndexHandler.FieldColumnIndexes
            If Not IsDBNull(row(columnIndex)) AndAlso Not String.IsNullOrEmpty(CStr(row(columnIndex)).Trim) Then
                Return True
            End If
        Next

        For Each columnIndex In _columnIndexHandler.PositionColumnIndexes
            If Not IsDBNull(row(columnIndex)) AndAlso Not String.IsNullOrEmpty(CStr(row(columnIndex)).Trim) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds the command name followed by its field values, separated by spaces and ordered by
    ''' field name, e.g. fields Volume=5 and Speed=2 under "Mix" give "Mix 2 5". A field name that
    ''' appears twice makes the dictionary Add throw.
    ''' </summary>
    Private Shared Function GetCommandString(ByVal commandItem As sampleData.CommandRow) As String
        Dim result As StringBuilder = New StringBuilder
        Dim fieldValues As SortedDictionary(Of String, String) = New SortedDictionary(Of String, String)

        result.Append(commandItem.CommandName)

        For Each fieldItem As sampleData.FieldValueRow In commandItem.GetFieldValueRows()
            fieldValues.Add(fieldItem.FieldName, fieldItem.Value)
        Next

        For Each field As KeyValuePair(Of String, String) In fieldValues
            result.Append(" ")
            result.Append(field.Value)
        Next

        Return result.ToString()
    End Function

#End Region

#Region "Private Constructors"

    ''' <summary>
    ''' Prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Private - Shared - Helpers - Create DataGrid"

    ''' <summary>
    ''' Appends copies of one blank row until the table has DEFAULT_NUMBER_OF_ROWS rows, so a table
    ''' already that long gains none. Each blank row has an empty step index, row number 1, and
    ''' empty field and position cells.
    ''' </summary>
    Private Shared Sub MakeSureThatMinimumNuberOfRowsExist(ByVal ds As DataSet)
        Dim dt As DataTable = ds.Tables(DYNAMIC_TABLE_NAME)
        Dim defaultValues As Object() = New Object(dt.Columns.Count - 1) {}

        defaultValues(_columnIndexHandler.AssayStepColumnIndex) = String.Empty
        defaultValues(_columnIndexHandler.RowNumberColumnIndex) = 1

        For Each columnIndex As Int32 In _columnIndexHandler.FieldColumnIndexes
            defaultValues(columnIndex) = String.Empty
        Next

        For Each columnIndex As Int32 In _columnIndexHandler.PositionColumnIndexes
            defaultValues(columnIndex) = String.Empty
        Next

        While dt.Rows.Count < DEFAULT_NUMBER_OF_ROWS
            dt.Rows.Add(defaultValues)
        End While
    End Sub

    ''' <summary>
    ''' Adds one grid column per flat column in ordinal order, choosing the grid column class from
    ''' the column's DataColumnType and binding it by name through DataPropertyName. The assay step
    ''' column is hidden when only one step exists, the row number column is always hidden, and an
    ''' Undefined column type aborts with ArgumentException.
    ''' </summary>
    Private Shared Sub CreateDataGridColumns(ByVal grid As DataGridView, ByVal ds As DataSet)
        Dim col As DataGridViewColumn
        Dim assayStepIndexCol As AssayStepIndexGridColumn
        Dim fieldCol As FieldDataGridColumn
        Dim typedCol As TypedDataSetColumn
        Dim posCol As PositionDataSetColumn
        Dim fieldValueCol As FieldDataSetColumn
        Dim positionCol As PositionGridColumn
        Dim dt As DataTable
        Dim assayStepIndexes As Collection(Of Int32)
        Dim cellTemplate As DataGridViewCell = Nothing

        Try
            ' One template is used for every column, white by default, which matches the colour
            ' UpdateColumnState gives editable cells.
            cellTemplate = New DataGridViewTextBoxCell()
            cellTemplate.Style.BackColor = Color.White
            dt = ds.Tables(DYNAMIC_TABLE_NAME)
            assayStepIndexes = GetAllAssayStepIndexes()

            With grid
                For loopIndex As Integer = 0 To dt.Columns.Count - 1
                    typedCol = DirectCast(dt.Columns(loopIndex), TypedDataSetColumn)
                    Select Case typedCol.DataColumnType
                        Case DataColumnType.AssayStepIndex
                            assayStepIndexCol = New AssayStepIndexGridColumn(loopIndex, cellTemplate)

                            assayStepIndexCol.HeaderText = "Assay Step Index"
                            assayStepIndexCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                            assayStepIndexCol.MinimumWidth = 100
                            assayStepIndexCol.Name = ProgramSettings.SampleInformation.AssayStep.AssayStepIndexColumn.ColumnName
                            assayStepIndexCol.DataPropertyName = assayStepIndexCol.Name
                            assayStepIndexCol.ExistingAssayStepIndexes = assayStepIndexes

                            .Columns.Add(assayStepIndexCol)

                            ' With a single step the index is implied, and
                            ' UpdateAssayStepIndexIfOnlyOneAssayStep fills it in.
                            If assayStepIndexes.Count = 1 Then
                                assayStepIndexCol.Visible = False
                            End If

                            If Not assayStepIndexCol Is Nothing Then
                                assayStepIndexCol.Dispose()
                                assayStepIndexCol = Nothing
                            End If
                        Case DataColumnType.RowNumber
                            col = New PositionGridColumn(loopIndex, cellTemplate)
                            col.HeaderText = "Row Number"
                            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                            col.MinimumWidth = 100
                            col.Name = ProgramSettings.SampleInformation.Command.RowNumberColumn.ColumnName
                            col.DataPropertyName = col.Name
                            col.Visible = False

                            .Columns.Add(col)

                            If Not col Is Nothing Then
                                col.Dispose()
                                col = Nothing
                            End If
                        Case DataColumnType.FieldData
                            fieldValueCol = DirectCast(typedCol, FieldDataSetColumn)
                            fieldCol = New FieldDataGridColumn(loopIndex, cellTemplate)
                            ' The header shows the command name and field name on two lines, taken
                            ' from the flat column's caption.
                            fieldCol.HeaderText = ds.Tables(0).Columns(loopIndex).Caption
                            fieldCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                            fieldCol.MinimumWidth = 100
                            fieldCol.Name = ds.Tables(0).Columns(loopIndex).ColumnName
                            fieldCol.DataPropertyName = fieldCol.Name
                            ' The step list decides, in UpdateColumnState, which rows may edit
                            ' this column.
                            fieldCol.MatchinAssayStepIndexes = fieldValueCol.AssayStepIndexes

                            .Columns.Add(fieldCol)

                            If Not fieldCol Is Nothing Then
                                fieldCol.Dispose()
                                fieldCol = Nothing
                            End If
                        Case DataColumnType.Position
                            posCol = DirectCast(typedCol, PositionDataSetColumn)
                            ' Only one grid column is added per command position, matched on the
                            ' column name.
                            If Not .Columns.Contains(GetPositionColumnName(posCol.CommandName)) Then
                                positionCol = New PositionGridColumn(loopIndex, cellTemplate)
                                positionCol.HeaderText = posCol.CommandName & " Position"
                                positionCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                                positionCol.MinimumWidth = 100
                                positionCol.Name = GetPositionColumnName(posCol.CommandName)
                                positionCol.DataPropertyName = positionCol.Name
                                positionCol.MatchingAssayStepIndexes = posCol.AssayStepIndexes

                                .Columns.Add(positionCol)

                                positionCol.Dispose()
                                positionCol = Nothing
                            End If
                        Case DataColumnType.Undefined
                            Throw New ArgumentException( _
                                "DisplaySampleInformiatonInOneTable " & Environment.NewLine & _
                                "DataColumnTypes.Undefined found which is wrong.")
                    End Select
                Next
            End With
        Finally
            If Not cellTemplate Is Nothing Then
                cellTemplate.Dispose()
                cellTemplate = Nothing
            End If
        End Try

    End Sub

#End Region

#Region "Private - Shared - Helpers - Create DataSet"

    ''' <summary>
    ''' Builds the flat table schema: the assay step index column first, the row number column
    ''' second, then, for each step and command, a string column per distinct command/field pair and
    ''' one per command position. A column shared by several steps collects all their indexes, and
    ''' each ordinal is recorded in the shared column index record and in the model's FieldValue
    ''' entries.
    ''' </summary>
    Private Shared Sub CreateDynamicDataSetColumns(ByVal table As DataTable)
        Dim typedColumn As TypedDataSetColumn
        Dim assayStep As AssayStep
        Dim command As Command
        Dim fieldValue As FieldValue
        Dim fieldSet As FieldDataSetColumn
        Dim posSet As PositionDataSetColumn

        ' Clearing first keeps ordinals from an earlier build out of the new record.
        _columnIndexHandler.Clear()

        typedColumn = New TypedDataSetColumn()
        ' Stored as text; callers convert it with TryParse or CShort when they need the number.
        typedColumn.DataType = System.Type.GetType("System.String")
        typedColumn.Caption = "Assay Step Index"
        typedColumn.ColumnName = ProgramSettings.SampleInformation.AssayStep.AssayStepIndexColumn.ColumnName
        typedColumn.DefaultValue = 1
        typedColumn.DataColumnType = DataColumnType.AssayStepIndex
        table.Columns.Add(typedColumn)
        ' Count minus one is the ordinal just added; the same pattern records every later column.
        _columnIndexHandler.AssayStepColumnIndex = table.Columns.Count - 1

        If Not typedColumn Is Nothing Then
            typedColumn.Dispose()
            typedColumn = Nothing
        End If

        typedColumn = New TypedDataSetColumn()
        typedColumn.DataType = System.Type.GetType("System.Int16")
        typedColumn.Caption = "Row Number"
        typedColumn.ColumnName = ProgramSettings.SampleInformation.Command.RowNumberColumn.ColumnName
        typedColumn.DefaultValue = 1
        typedColumn.DataColumnType = DataColumnType.RowNumber
        table.Columns.Add(typedColumn)
        _columnIndexHandler.RowNumberColumnIndex = table.Columns.Count - 1

        If Not typedColumn Is Nothing Then
            typedColumn.Dispose()
            typedColumn = Nothing
        End If

        If Not ProgramSettings.SampleInformation Is Nothing Then
            '       GENERATE DYNAMIC COLUMNS 
            For Each assayStepRow As sampleData.AssayStepRow In ProgramSettings.SampleInformation.AssayStep
                assayStep = GetAssayStep(CInt(assayStepRow.AssayStepIndex))

                For Each commandRow As sampleData.CommandRow In assayStepRow.GetCommandRows()
                    command = assayStep.GetOrAddCommand(commandRow.CommandName)

                    For Each fieldRow As sampleData.FieldValueRow In commandRow.GetFieldValueRows()
                        If Not table.Columns.Contains( _
                            GetFieldValueColumnName(fieldRow.CommandName, fieldRow.FieldName)) Then

                            fieldSet = New FieldDataSetColumn()
                            fieldSet.DataType = System.Type.GetType("System.String")
                            fieldSet.Caption = fieldRow.CommandName & _
                                Environment.NewLine & fieldRow.FieldName
                            fieldSet.ColumnName = GetFieldValueColumnName( _
                                fieldRow.CommandName, fieldRow.FieldName)
                            fieldSet.DefaultValue = String.Empty
                            fieldSet.DataColumnType = DataColumnType.FieldData

                            With fieldSet
                                fieldValue = command.GetFieldValue(fieldRow.FieldName)
                                .CommandName = commandRow.CommandName
                                ' A field whose name ends with "solution" in any case, e.g.
                                ' "BufferSolution", is a solution field and must be filled for its
                                ' steps.
                                .IsSolutionField = fieldRow.FieldName.EndsWith("solution", StringComparison.CurrentCultureIgnoreCase)
                            End With

                            table.Columns.Add(fieldSet)
                            ' TransformFromDataSet reads each field value at this ordinal.
                            fieldValue.ColumnIndex = table.Columns.Count - 1

                            _columnIndexHandler.FieldColumnIndexes.Add(table.Columns.Count - 1)
                            If fieldSet.IsSolutionField Then
                                _columnIndexHandler.SolutionFieledColumnIndexes.Add(table.Columns.Count - 1)
                            End If
                        Else
                            fieldValue = command.GetFieldValue(fieldRow.FieldName)
                            ' When an earlier step already created the column, this step's model
                            ' entry is pointed at the same ordinal.
                            fieldValue.ColumnIndex = table.Columns(GetFieldValueColumnName(fieldRow.CommandName, fieldRow.FieldName)).Ordinal

                            fieldSet = DirectCast( _
                                table.Columns(GetFieldValueColumnName(fieldRow.CommandName, fieldRow.FieldName)), _
                                FieldDataSetColumn _
                            )
                        End If

                        ' The index is added once per field row, so a step that has the field on
                        ' several rows lists its index more than once; the Contains checks that
                        ' read the list are unaffected.
                        fieldSet.AssayStepIndexes.Add(CInt(assayStepRow.AssayStepIndex))
                    Next fieldRow

                    If Not table.Columns.Contains(GetPositionColumnName(commandRow.CommandName)) Then
                        posSet = New PositionDataSetColumn()
                        posSet.DataType = System.Type.GetType("System.String")
                        posSet.Caption = commandRow.CommandName & " Position"
                        posSet.ColumnName = GetPositionColumnName(commandRow.CommandName)
                        posSet.DefaultValue = String.Empty
                        posSet.DataColumnType = DataColumnType.Position
                        posSet.CommandName = commandRow.CommandName

                        table.Columns.Add(posSet)
                        _columnIndexHandler.PositionColumnIndexes.Add(table.Columns.Count - 1)
                    Else
                        posSet = DirectCast( _
                            table.Columns(GetPositionColumnName(commandRow.CommandName)), _
                            PositionDataSetColumn _
                        )
                    End If

                    ' Example: command "Mix" used in steps 1 and 3 yields one position column
                    ' whose list holds 1 and 3, so its cells are editable only in rows of those
                    ' steps.
                    posSet.AssayStepIndexes.Add(CInt(assayStepRow.AssayStepIndex))
                Next commandRow

            Next assayStepRow

        End If
    End Sub

#End Region

#Region "Private - Shared - Helpers - Validate"

    ''' <summary>
    ''' Returns the smallest and largest parsable assay step index and a new list of the distinct
    ''' ones; when none parses, min stays Int32.MaxValue and max stays Int32.MinValue.
    ''' </summary>
    Private Shared Sub GetAssayStepIndexValues(ByRef minIndex As Int32, ByRef maxIndex As Int32, ByRef indexList As List(Of Int32))
        Dim minIndexValue As Int32 = Int32.MaxValue
        Dim maxIndexValue As Int32 = Int32.MinValue
        Dim assayStepIndexValue As Int32

        indexList = New List(Of Int32)()

        For Each row As sampleData.AssayStepRow In ProgramSettings.SampleInformation.AssayStep
            If Int32.TryParse(row.AssayStepIndex, assayStepIndexValue) Then
                minIndexValue = Math.Min(assayStepIndexValue, minIndexValue)
                maxIndexValue = Math.Max(assayStepIndexValue, maxIndexValue)

                If Not indexList.Contains(assayStepIndexValue) Then
                    indexList.Add(assayStepIndexValue)
                End If
            End If
        Next

        minIndex = minIndexValue
        maxIndex = maxIndexValue
    End Sub

    ''' <summary>
    ''' Finds the first flat row whose step cell equals the command's step index as text and whose
    ''' row number matches, returning its index or -1. The result is used only to report a row in
    ''' exceptions.
    ''' </summary>
    Private Shared Function GetRowNumberInFlatDataSet(ByVal commandItem As sampleData.CommandRow, ByVal flatDs As DataSet) As Int32
        Dim dr As DataRow
        Dim dt As DataTable
        Dim rowIndex As Integer = -1

        dt = flatDs.Tables(0)

        For loopIndex As Int32 = 0 To dt.Rows.Count - 1
            dr = dt.Rows(loopIndex)

            If CStr(dr(_columnIndexHandler.AssayStepColumnIndex)) = commandItem.AssayStepIndex AndAlso _
                CShort(dr(_columnIndexHandler.RowNumberColumnIndex)) = commandItem.RowNumber Then

                rowIndex = loopIndex
                Exit For
            End If
        Next

        Return rowIndex
    End Function

    ''' <summary>
    ''' Normalises a position to "R&lt;rack&gt; &lt;column&gt;&lt;row&gt;", where "R1" or "R2" at
    ''' the start selects the sample or reagent rack and no R prefix means the sample rack. For
    ''' example, " r2 b07 " becomes "R2 B7" and "c3" becomes "R1 C3"; any other digit after R throws
    ''' RackNotValidException.
    ''' </summary>
    Private Shared Sub VerifyPositionPart1(ByRef position As String, ByVal commandItem As sampleData.CommandRow, _
        ByVal rowNumber As Int32)

        Dim pos As String = ""

        position = position.Trim().ToUpper()

        ' A length above 1 ensures the second character exists before it is read.
        If position.Length > 1 AndAlso position.Substring(0, 1) = "R" Then

            If position.Substring(1, 1) = "1" Then

                pos = position.Substring(2, position.Length - 2).Trim()
                SampleDataHandler.VerifyPositionPart2(ProgramSettings.SampleRackType, pos, commandItem, rowNumber)
                position = "R1 " & pos
            ElseIf position.Substring(1, 1) = "2" Then

                pos = position.Substring(2, position.Length - 2).Trim()
                SampleDataHandler.VerifyPositionPart2(ProgramSettings.ReagentRackType, pos, commandItem, rowNumber)
                position = "R2 " & pos
            Else

                Throw New RackNotValidException(rowNumber, GetPositionColumnName(commandItem.CommandName))
            End If
        Else

            pos = position
            SampleDataHandler.VerifyPositionPart2(ProgramSettings.SampleRackType, pos, commandItem, rowNumber)
            position = "R1 " & pos
        End If
    End Sub

    ''' <summary>
    ''' Checks the column letter and the row digits against the rack type, then rewrites position
    ''' without a leading zero on the first digit, e.g. "A05" becomes "A5" and "A005" becomes "A05".
    ''' Empty text, no digits after the letter, or any non-digit there throws
    ''' PositionNotValidException; a column or row the rack rejects throws
    ''' PositionOutOfRangeException.
    ''' </summary>
    Private Shared Sub VerifyPositionPart2(ByVal rackType As RackType, ByRef position As String, ByVal commandItem As sampleData.CommandRow, _
        ByVal rowNumber As Int32)

        Dim row As String
        Dim columnString As String = ""
        Dim temppos As String = ""

        If position = "" Then
            Throw New PositionNotValidException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
        End If

        columnString = position.Substring(0, 1).ToUpper()

        If Not rackType.ValidColumn(columnString) Then
            Throw New PositionOutOfRangeException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
        End If

        row = position.Substring(1, position.Length - 1)

        If row = "" Then
            Throw New PositionNotValidException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
        End If

        For loopIndex As Integer = 0 To row.Length - 1

            If loopIndex = 0 Then

                ' Character codes 48 to 57 are the digits 0 to 9.
                If Asc(row.Chars(loopIndex)) < 48 Or Asc(row.Chars(loopIndex)) > 57 Then
                    Throw New PositionNotValidException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
                End If

                If Asc(row.Chars(loopIndex)) <> 48 Then
                    temppos = temppos & row.Chars(loopIndex)
                End If
            Else

                If Asc(row.Chars(loopIndex)) < 48 Or Asc(row.Chars(loopIndex)) > 57 Then
                    Throw New PositionNotValidException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
                End If
                temppos = temppos & row.Chars(loopIndex)
            End If
        Next loopIndex

        ' The range check uses the full number, so "05" is checked as 5.
        If Not rackType.ValidRow(CInt(row), columnString) Then
            Throw New PositionOutOfRangeException(rowNumber, GetPositionColumnName(commandItem.CommandName), position)
        End If

        position = columnString & temppos
    End Sub

    ''' <summary>
    ''' Returns each distinct offending character once, in first-seen order, e.g. "a$b$!" gives
    ''' "$!". Empty input yields an empty result because the per-character loop has nothing to
    ''' check, even though the whole-string pattern needs at least one character.
    ''' </summary>
    Private Shared Function GetInvalidChars(ByVal value As String) As String
        Dim invalidChars As StringBuilder = New StringBuilder()

        If Not Regex.IsMatch(value, DEFAULT_REGEX_PATTERN, RegexOptions.Compiled) Then
            For index As Int32 = 0 To value.Length - 1
                If Not Regex.IsMatch(CStr(value.Chars(index)), DEFAULT_REGEX_PATTERN, RegexOptions.Compiled) AndAlso _
                    invalidChars.ToString().IndexOf(value.Chars(index)) = -1 Then

                    invalidChars.Append(value.Chars(index))
                End If
            Next
        End If

        Return invalidChars.ToString()
    End Function

#End Region


End Class
