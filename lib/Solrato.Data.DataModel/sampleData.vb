''' <summary>
''' Typed data set of the sample import (PellaTec) and of the .sampledata files it saves: the assay
''' steps, their commands (one per step, command name and row number) with the position of each, the
''' commands' field values, and general settings such as the rack names (Rack1, Rack2).
''' </summary>
Public Class sampleData
    Inherits DataSet

    ''' <summary>
    ''' The constructor uses these names to create the relations, and GetCommandRows and
    ''' GetFieldValueRows use them to follow those relations, so all of them must use the same text.
    ''' </summary>
    Private Const ASSAY_STEP_COMMAND As String = "AssayStep_Command"
    Private Const COMMAND_FIELD_VALUE As String = "Command_FieldValue"

    Private ReadOnly _assayStep As New AssayStepDataTable
    Private ReadOnly _command As New CommandDataTable
    Private ReadOnly _fieldValue As New FieldValueDataTable
    Private ReadOnly _generalSettings As New GeneralSettingsDataTable

    Public Sub New()
        DataSetName = "sampleData"
        ' The tables must belong to this data set before the relations are added, because a
        ' relation can only join columns of tables in the same set.
        Tables.AddRange(New DataTable() {_assayStep, _command, _fieldValue, _generalSettings})
        ' Adding a relation this way also creates constraints: a command row whose AssayStepIndex
        ' is not in AssayStep throws, and deleting an assay step also deletes its commands under
        ' the default cascade rule.
        Relations.Add(ASSAY_STEP_COMMAND, _assayStep.AssayStepIndexColumn, _command.Columns("AssayStepIndex"))
        ' The three parent columns are the Command primary key, and each child column pairs with
        ' the parent column in the same position, not the one in the same table position;
        ' RowNumber is Short on both sides because AddColumns types it by name, which the relation
        ' needs. A field value row must therefore match an existing command.
        Relations.Add(COMMAND_FIELD_VALUE, _
            New DataColumn() {_command.Columns("AssayStepIndex"), _command.Columns("CommandName"), _command.RowNumberColumn}, _
            New DataColumn() {_fieldValue.Columns("AssayStepIndex"), _fieldValue.Columns("CommandName"), _fieldValue.Columns("RowNumber")})
    End Sub

    Public ReadOnly Property AssayStep() As AssayStepDataTable
        Get
            Return _assayStep
        End Get
    End Property

    Public ReadOnly Property Command() As CommandDataTable
        Get
            Return _command
        End Get
    End Property

    Public ReadOnly Property FieldValue() As FieldValueDataTable
        Get
            Return _fieldValue
        End Get
    End Property

    Public ReadOnly Property GeneralSettings() As GeneralSettingsDataTable
        Get
            Return _generalSettings
        End Get
    End Property

    ''' <summary>
    ''' Columns are added in the order given, and AddRow expects its values in that same order.
    ''' </summary>
    Private Shared Sub AddColumns(ByVal table As DataTable, ByVal ParamArray names As String())
        For Each name As String In names
            ' RowNumber is the only number; every other column holds text.
            table.Columns.Add(name, If(name = "RowNumber", GetType(Short), GetType(String)))
        Next
    End Sub

    Private Shared Function AddRow(Of TRow As DataRow)(ByVal table As DataTable, ByVal ParamArray values As Object()) As TRow
        ' Rows.Add fills values by column position and the typed table's NewRowFromBuilder makes
        ' the row, so the cast to TRow holds; a duplicate primary key or a missing parent row
        ' throws here.
        Return CType(table.Rows.Add(values), TRow)
    End Function

    Public Class AssayStepDataTable
        Inherits TypedTableBase(Of AssayStepRow)

        Public Sub New()
            TableName = "AssayStep"
            AddColumns(Me, "AssayStepIndex", "AssayStepName")
            ' Makes AssayStepIndex unique, which both FindByAssayStepIndex and the parent side of
            ' AssayStep_Command rely on.
            PrimaryKey = New DataColumn() {AssayStepIndexColumn}
        End Sub

        Public ReadOnly Property AssayStepIndexColumn() As DataColumn
            Get
                Return Columns("AssayStepIndex")
            End Get
        End Property

        Public Function AddAssayStepRow(ByVal assayStepIndex As String, ByVal assayStepName As String) As AssayStepRow
            Return AddRow(Of AssayStepRow)(Me, assayStepIndex, assayStepName)
        End Function

        Public Function FindByAssayStepIndex(ByVal assayStepIndex As String) As AssayStepRow
            ' Rows.Find gives Nothing when no step has this index.
            Return CType(Rows.Find(assayStepIndex), AssayStepRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' The table calls this whenever it makes a row, so every row in it is an AssayStepRow;
            ' the other tables do the same for their own row types.
            Return New AssayStepRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(AssayStepRow)
        End Function
    End Class

    Public Class CommandDataTable
        Inherits TypedTableBase(Of CommandRow)

        Public Sub New()
            TableName = "Command"
            AddColumns(Me, "AssayStepIndex", "CommandName", "Position", "RowNumber")
            ' A step may hold the same command name more than once as long as the row numbers
            ' differ; adding the same three values twice throws ConstraintException.
            PrimaryKey = New DataColumn() {Columns("AssayStepIndex"), Columns("CommandName"), RowNumberColumn}
        End Sub

        Public ReadOnly Property RowNumberColumn() As DataColumn
            Get
                Return Columns("RowNumber")
            End Get
        End Property

        Public Function AddCommandRow(ByVal parentAssayStepRow As AssayStepRow, ByVal commandName As String, ByVal position As String, ByVal rowNumber As Short) As CommandRow
            ' The step index comes from the parent row, so the command ties to that step; position
            ' stays text and can be changed later through CommandRow.Position.
            Return AddRow(Of CommandRow)(Me, parentAssayStepRow.AssayStepIndex, commandName, position, rowNumber)
        End Function

        Public Function FindByAssayStepIndexCommandNameRowNumber(ByVal assayStepIndex As String, ByVal commandName As String, ByVal rowNumber As Short) As CommandRow
            ' Key values go in primary key order: index, name, then row number as Short; the
            ' result is Nothing when no command matches.
            Return CType(Rows.Find(New Object() {assayStepIndex, commandName, rowNumber}), CommandRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New CommandRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(CommandRow)
        End Function
    End Class

    Public Class FieldValueDataTable
        Inherits TypedTableBase(Of FieldValueRow)

        Public Sub New()
            TableName = "FieldValue"
            ' There is no primary key, so identical field rows are allowed; RowNumber is the
            ' second column, which is why AddFieldValueRow passes rowNumber second.
            AddColumns(Me, "AssayStepIndex", "RowNumber", "CommandName", "FieldName", "Value", "Group")
        End Sub

        Public Function AddFieldValueRow(ByVal assayStepIndex As String, ByVal rowNumber As Short, ByVal commandName As String, ByVal fieldName As String, ByVal value As String, ByVal group As String) As FieldValueRow
            Return AddRow(Of FieldValueRow)(Me, assayStepIndex, rowNumber, commandName, fieldName, value, group)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New FieldValueRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(FieldValueRow)
        End Function
    End Class

    Public Class GeneralSettingsDataTable
        Inherits TypedTableBase(Of GeneralSettingsRow)

        Public Sub New()
            TableName = "GeneralSettings"
            ' Setting and Value have no key, so the same setting name can be added more than once.
            AddColumns(Me, "Setting", "Value")
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GeneralSettingsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GeneralSettingsRow)
        End Function
    End Class

    Public Class AssayStepRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property AssayStepIndex() As String
            Get
                ' CStr throws InvalidCastException on a DBNull cell, so these getters expect every
                ' column to be filled.
                Return CStr(Me("AssayStepIndex"))
            End Get
        End Property

        Public ReadOnly Property AssayStepName() As String
            Get
                Return CStr(Me("AssayStepName"))
            End Get
        End Property

        Public Function GetCommandRows() As CommandRow()
            ' Follows AssayStep_Command to the commands that carry this step's index, and gives an
            ' empty array when the step has none.
            Return GetChildRows(ASSAY_STEP_COMMAND).Cast(Of CommandRow)().ToArray()
        End Function
    End Class

    Public Class CommandRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property AssayStepIndex() As String
            Get
                Return CStr(Me("AssayStepIndex"))
            End Get
        End Property

        Public ReadOnly Property CommandName() As String
            Get
                Return CStr(Me("CommandName"))
            End Get
        End Property

        Public Property Position() As String
            Get
                Return CStr(Me("Position"))
            End Get
            Set(ByVal value As String)
                ' Position is the only column these row classes let callers change.
                Me("Position") = value
            End Set
        End Property

        Public ReadOnly Property RowNumber() As Short
            Get
                ' AddColumns types RowNumber as Short, so CShort only unboxes; a DBNull cell
                ' throws.
                Return CShort(Me("RowNumber"))
            End Get
        End Property

        Public Function GetFieldValueRows() As FieldValueRow()
            ' Follows Command_FieldValue, matching index, command name and row number together;
            ' the array is empty when the command has no field values.
            Return GetChildRows(COMMAND_FIELD_VALUE).Cast(Of FieldValueRow)().ToArray()
        End Function
    End Class

    Public Class FieldValueRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property CommandName() As String
            Get
                Return CStr(Me("CommandName"))
            End Get
        End Property

        Public ReadOnly Property FieldName() As String
            Get
                Return CStr(Me("FieldName"))
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return CStr(Me("Value"))
            End Get
        End Property

        Public ReadOnly Property Group() As String
            Get
                Return CStr(Me("Group"))
            End Get
        End Property
    End Class

    Public Class GeneralSettingsRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Setting() As String
            Get
                Return CStr(Me("Setting"))
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                ' Value is returned as the stored text; nothing here converts it to a number or
                ' another type.
                Return CStr(Me("Value"))
            End Get
        End Property
    End Class

End Class
