' Adds settings checks, purpose and flow-path lists, evaluation columns and keyword output to the
' Other command. Each Verify method tests one entered string against its field's value object. On
' failure it appends a localized message and the field's own text to the caller's StringBuilder.
' Every evaluation column exists twice: as a FieldData made by CreateFieldData, and as a
' UserDefinedValues entry in UserDefinedColumns keyed by display name, whose VariableName names
' that field. GetKeyWords resolves each column through that name, so both halves must be created
' together. The purpose, configured in OtherConfiguration, decides the column constraints and
' which generator GenerateMDLCode calls.
Imports System.Text
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Util

Partial Public Class Other
    Inherits BaseCommand

    'Puropse

    'Dynamic data names

    'Puroposes


    'Variable names for predefined columns


    'Error message

    'Detection Single, Dual or Multi


#Region "Constructor"

    Public Sub New()
    End Sub ' New

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reports whether the stabilization period field is marked variable. When the command has no
    ''' such field it returns False instead of failing. If the classifier exists but is not a
    ''' FieldData, the CType throws InvalidCastException. The three properties below follow the same
    ''' pattern for the mix fields.
    ''' </summary>
    Friend ReadOnly Property IsStabilizationPeriodVariable() As Boolean
        Get
            Dim dataClassifier As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)

            If Not dataClassifier Is Nothing Then
                Return CType(dataClassifier, FieldData).IsVariable
            Else
                Return False
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixWithSolutionVariable() As Boolean
        Get
            Dim dataClassifier As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)

            If Not dataClassifier Is Nothing Then
                Return CType(dataClassifier, FieldData).IsVariable
            Else
                Return False
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixWithFractionVariable() As Boolean
        Get
            Dim dataClassifier As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION)

            If Not dataClassifier Is Nothing Then
                Return CType(dataClassifier, FieldData).IsVariable
            Else
                Return False
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixStabilizationPeridodVariable() As Boolean
        Get
            Dim dataClassifier As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD)

            If Not dataClassifier Is Nothing Then
                Return CType(dataClassifier, FieldData).IsVariable
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' A fixed rate of 1 for this command, whatever its settings.
    ''' </summary>
    Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Always True for this command; no setting changes it.
    ''' </summary>
    Public Overrides ReadOnly Property Refereable() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Verify use settings"
    ''' <summary>
    ''' Checks a proposed first-solution name against the field's value rules. The message is only
    ''' appended to, never cleared, so one StringBuilder can collect the failures of several Verify
    ''' calls in a row. The solution field must exist, because the cast result is dereferenced at
    ''' once.
    ''' </summary>
    Public Function VerifySolutionName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim temsg As New StringBuilder
        ' The field's own Verify writes its detail text into temsg. That text is appended after
        ' the localized message, so the caller sees both the general and the specific reason.
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value.Verify(value, temsg) Then
            ' The command's GUI name and the rejected value fill the message placeholders, in that
            ' order.
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION, New String() {Me.GuiName, value})
            ' The trailing space separates the localized message from the detail text appended
            ' next.
            message.Append(errorMessage & " ")
            message.Append(temsg.ToString)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same check as VerifySolutionName, but against the second solution field and its own message
    ''' key.
    ''' </summary>
    Public Function VerifySolution2Name(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim temsg As New StringBuilder
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData).Value.Verify(value, temsg) Then
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_SOLUTION2, New String() {Me.GuiName, value})
            message.Append(errorMessage & " ")
            message.Append(temsg.ToString)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates the contact time text against the contact-time field's value object. On failure it
    ''' appends the localized contact-time message and the field's detail text, then returns False.
    ''' </summary>
    Public Function VerifyContactTime(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim temsg As New StringBuilder
        Dim conttimeId As String = CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Id
        If Not CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(value, temsg) Then
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_CONTACT_TIME, New String() {Me.GuiName, value})
            message.Append(errorMessage & " ")
            message.Append(temsg.ToString)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates the flow-rate text against the flow field's value object, reporting failures the
    ''' same way as the other Verify methods.
    ''' </summary>
    Public Function VerifyFlowRate(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim temsg As New StringBuilder
        Dim flowId As String = CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Id
        If Not CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value.Verify(value, temsg) Then
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, New String() {Me.GuiName, value})
            message.Append(errorMessage & " ")
            message.Append(temsg.ToString)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates the stabilization period text the same way. It uses the stabilization message key
    ''' and needs the stabilization field to exist.
    ''' </summary>
    Public Function VerifyStabilizationPeriod(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim temsg As New StringBuilder
        Dim id As String = CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Id
        If Not CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value.Verify(value, temsg) Then
            Dim errorMessage As String = MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_STABILZATION_PERIOD, New String() {Me.GuiName, value})
            message.Append(errorMessage & " ")
            message.Append(temsg.ToString)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Both volume checks delegate to VerifyAnySolutionVolume with the same message key. They
    ''' differ only in the volume field name, so the flow rate and contact time are judged against
    ''' solution 1 or solution 2.
    ''' </summary>
    Public Function VerifySolution1Volume(ByVal flowRate As Integer, ByVal contactTime As Integer, ByVal message As StringBuilder) As Boolean
        Return VerifyAnySolutionVolume(_DYN_DATA_VOL, _VERIFY_MESSAGE_VOLUME, flowRate, contactTime, message)
    End Function

    Public Function VerifySolution2Volume(ByVal flowRate As Integer, ByVal contactTime As Integer, ByVal message As StringBuilder) As Boolean
        Return VerifyAnySolutionVolume(_DYN_DATA_VOL2, _VERIFY_MESSAGE_VOLUME, flowRate, contactTime, message)
    End Function

#End Region


    ''' <summary>
    ''' Builds the purpose list in the order set by the configured positions. Each returned entry
    ''' pairs the purpose constant, used as key, with its configured display name.
    ''' </summary>
    Public Function GetPurposes() As KeyValueList
        Dim ret As New KeyValueList

        '  Hashtable for reading the purpose as configured in the 
        '  configuration file 
        Dim hash As New SortedList
        ' SortedList orders entries by key, so iterating by index yields the purposes in position
        ' order. For example, positions quality=2, speed=0 and coinject=1 produce speed, coinject,
        ' quality. Two purposes with the same position make Add throw ArgumentException, and the
        ' keys must be comparable with each other.
        hash.Add(OtherConfiguration.Instance.QualityPurposePosition, _PURPOSE_QUALITY)
        hash.Add(OtherConfiguration.Instance.SpeedPurposePosition, _PURPOSE_SPEED)
        hash.Add(OtherConfiguration.Instance.CoInjectPurposePosition, _PURPOSE_COINJECT)

        ' make a purposeList to return and add in the correct order as stated in
        ' the config file
        For i As Integer = 0 To hash.Count - 1
            ' The value stored at each index is the purpose constant, so matching it here picks
            ' the right configured display name.
            If CStr(hash.GetByIndex(i)).Equals(_PURPOSE_QUALITY) Then
                ret.Add(_PURPOSE_QUALITY, OtherConfiguration.Instance.QualityPurposeName)
            ElseIf CStr(hash.GetByIndex(i)).Equals(_PURPOSE_SPEED) Then
                ret.Add(_PURPOSE_SPEED, OtherConfiguration.Instance.SpeedPurposeName)
            ElseIf CStr(hash.GetByIndex(i)).Equals(_PURPOSE_COINJECT) Then
                ret.Add(_PURPOSE_COINJECT, OtherConfiguration.Instance.CoinjectPurposeName)
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Maps the configured default purpose onto one of the three known constants. Any other
    ''' configured text makes it return an empty string instead of a purpose.
    ''' </summary>
    Public Function GetDefaultPurpose() As String

        If OtherConfiguration.Instance.DefaultPurpose = _PURPOSE_QUALITY Then
            Return _PURPOSE_QUALITY
        ElseIf OtherConfiguration.Instance.DefaultPurpose = _PURPOSE_SPEED Then
            Return _PURPOSE_SPEED
        ElseIf OtherConfiguration.Instance.DefaultPurpose = _PURPOSE_COINJECT Then
            Return _PURPOSE_COINJECT
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Lists the flow-path choices that fit the current detection setting. Single detection yields
    ''' the one placeholder "-". Dual and multi detection yield every available value of their
    ''' flow-cell setting, in listed order. An unrecognized detection value yields an empty list.
    ''' </summary>
    Public Function GetCurrentFlowPathValues() As ArrayList
        Dim retValue As New ArrayList
        Dim currentDetectionSetting As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")

        ' The setting is upper-cased before the case-sensitive Equals. A match therefore depends
        ' on the detection constants being written in upper case.
        If currentDetectionSetting.Value.ToString.ToUpper.Equals(_DETECTION_SINGLE) Then
            retValue.Add("-")
        ElseIf currentDetectionSetting.Value.ToString.ToUpper.Equals(_DETECTION_DUAL) Then
            ' Only the value's AvailableValues are read, not the one currently chosen, so the list
            ' offers every flow cell the setting allows.
            Dim dualFlowCellSetting As StaticSetValue = _detectionAdapter.GetDetectionValue("FlowCellDual").Value
            For idx As Integer = 0 To dualFlowCellSetting.AvailableValues.Count - 1
                Dim nextValue As String = dualFlowCellSetting.AvailableValues.Item(idx).Value
                retValue.Add(nextValue)
            Next
        ElseIf currentDetectionSetting.Value.ToString.ToUpper.Equals(_DETECTION_MULTI) Then
            Dim multiFlowCellSetting As StaticSetValue = _detectionAdapter.GetDetectionValue("FlowCellMulti").Value
            For idx As Integer = 0 To multiFlowCellSetting.AvailableValues.Count - 1
                Dim nextValue As String = multiFlowCellSetting.AvailableValues.Item(idx).Value
                retValue.Add(nextValue)
            Next
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' Creates one of the three predefined numeric evaluation columns (concentration, dilution
    ''' factor or molecular weight). columnName must be exactly the enum member name, for example
    ''' "concentration". It returns False when the name matches none of them or the column already
    ''' exists. It returns True after creating both the field and the UserDefinedValues entry.
    ''' </summary>
    Public Function AddPredefinedColumns(ByVal columnName As String) As Boolean

        Dim constraints As KeyValueList
        Dim settings As KeyValueList

        ' The purpose is checked before the column name. An unknown purpose throws ModelException
        ' even when columnName would not match any predefined column.
        If _purpose.Equals(_PURPOSE_QUALITY) Then
            constraints = OtherConfiguration.Instance.ConstraintsQuality
            settings = OtherConfiguration.Instance.QualitySettings

        ElseIf _purpose.Equals(_PURPOSE_SPEED) Then
            constraints = OtherConfiguration.Instance.ConstraintsSpeed
            settings = OtherConfiguration.Instance.SpeedSettings

        ElseIf _purpose.Equals(_PURPOSE_COINJECT) Then
            constraints = OtherConfiguration.Instance.ConstraintsCoInject
            settings = OtherConfiguration.Instance.CoInjectSettings

        Else
            Throw New ModelException("Unknown purpose found during instanciation of the command " & Me.GetType.ToString & ".")
        End If

        'Populate column names

        If columnName.Equals(PreDefinedColumnType.concentration.ToString) Then
            ' The display name comes from the configured PredefinedColumns list. That name, not
            ' the enum name, is the key in UserDefinedColumns.
            Dim columnNameHere As String = OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONCENTRATION)
            ' Guards against adding the same predefined column twice. A second call returns False
            ' without creating another field.
            If Me.UserDefinedColumns.Contains(columnNameHere) Then
                Return False
            End If

            ' All columns are tied to the solution-name field's Id, which is passed to the
            ' descriptor below. The solution field must therefore exist before any column is
            ' added.
            Dim parameterIdValue As String = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
            Dim descriptor As New Solrato.MethodRun.Model.DynamicDataDescriptor( _
                                                                                Me.Id, _
                                                                                DynamicDataOwnerType.Command, _
                                                                                _DYN_DATA_CONC, _
                                                                                DynamicDataVaries.AlwaysVaries, _
                                                                                DynamicDataScope.internal, _
                                                                                DynamicDataType.Concentration, _
                                                                                True, _
                                                                                "Conc", _
                                                                                1, _
                                                                                "", _
                                                                                False, _
                                                                                parameterIdValue, _
                                                                                SolutionType.NotASolution)


            ' Min and Max at the Double extremes leave the range unbounded, so any numeric entry
            ' passes the range check. Its being a FloatRangeValue is also what makes GetKeyWords
            ' add the "#" marker for this column.
            Dim value As ValueBase = New FloatRangeValue
            CType(value, FloatRangeValue).Min = Double.MinValue
            CType(value, FloatRangeValue).Max = Double.MaxValue

            ' Creates the field under the dynamic-data name, with the configured display name as
            ' its label.
            CreateFieldData(descriptor, value, Name, True, columnNameHere, FieldDataVisibility.MethodDefinition)

            'Create user defined value
            Dim userDefinedValue As New UserDefinedValues
            ' VariableName must equal the dynamic-data name given to the descriptor. GetKeyWords
            ' and the rest of the code use it to find this field again.
            userDefinedValue.VariableName = _DYN_DATA_CONC
            userDefinedValue.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
            userDefinedValue.PredefinedColumn = True

            ' Predefined columns go straight into UserDefinedColumns with PredefinedColumn set
            ' True. GetPredefinedVariableColumns reports these entries and GetUserDefinedColumns
            ' skips them.
            Me.UserDefinedColumns.Add(columnNameHere, userDefinedValue)
            Return True


        ElseIf columnName.Equals(PreDefinedColumnType.dilutionFactor.ToString) Then
            Dim parameterIdValue As String = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id

            ' Same sequence as concentration: configured display name, duplicate guard, unbounded
            ' numeric field and then the collection entry, this time for the dilution type.
            Dim asName As String = OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_DILUTION_FACTOR)
            If Me.UserDefinedColumns.Contains(asName) Then
                Return False
            End If
            Dim descriptor As New Solrato.MethodRun.Model.DynamicDataDescriptor( _
                                                                                Me.Id, _
                                                                                DynamicDataOwnerType.Command, _
                                                                                _DYN_DATA_DILUTIONFACTOR, _
                                                                                DynamicDataVaries.AlwaysVaries, _
                                                                                DynamicDataScope.internal, _
                                                                                DynamicDataType.Dilution, _
                                                                                True, _
                                                                                "Dilution", _
                                                                                1, _
                                                                                "", _
                                                                                False, _
                                                                                parameterIdValue, _
                                                                                SolutionType.NotASolution)


            Dim value As ValueBase = New FloatRangeValue
            CType(value, FloatRangeValue).Min = Double.MinValue
            CType(value, FloatRangeValue).Max = Double.MaxValue

            CreateFieldData(descriptor, value, Name, True, asName, FieldDataVisibility.MethodDefinition)
            'Create user defined value
            Dim userDefinedValue As New UserDefinedValues
            userDefinedValue.VariableName = _DYN_DATA_DILUTIONFACTOR
            userDefinedValue.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
            userDefinedValue.PredefinedColumn = True

            Me.UserDefinedColumns.Add(asName, userDefinedValue)
            Return True


        ElseIf columnName.Equals(PreDefinedColumnType.molecularWeight.ToString) Then

            ' Same sequence again for molecular weight, stored under the MoleculeWeight data type.
            Dim asName As String = OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_MOLECULAR_WEIGHT)
            If Me.UserDefinedColumns.Contains(asName) Then
                Return False
            End If
            Dim parameterIdValue As String = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id

            Dim descriptor As New Solrato.MethodRun.Model.DynamicDataDescriptor( _
                                                                                Me.Id, _
                                                                                DynamicDataOwnerType.Command, _
                                                                                _DYN_DATA_MW, _
                                                                                DynamicDataVaries.AlwaysVaries, _
                                                                                DynamicDataScope.internal, _
                                                                                DynamicDataType.MoleculeWeight, _
                                                                                True, _
                                                                                "MW", _
                                                                                1, _
                                                                                "", _
                                                                                False, _
                                                                                parameterIdValue, _
                                                                                SolutionType.NotASolution)


            Dim value As ValueBase = New FloatRangeValue()
            CType(value, FloatRangeValue).Min = Double.MinValue
            CType(value, FloatRangeValue).Max = Double.MaxValue

            CreateFieldData(descriptor, value, Name, True, asName, FieldDataVisibility.MethodDefinition)
            'Create user defined value
            Dim userDefinedValue As New UserDefinedValues
            userDefinedValue.VariableName = _DYN_DATA_MW
            userDefinedValue.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
            userDefinedValue.PredefinedColumn = True

            Me.UserDefinedColumns.Add(asName, userDefinedValue)
            Return True
        Else
            ' Any column name other than the three enum names is not predefined, so nothing is
            ' created.
            Return False
        End If
    End Function


    ''' <summary>
    ''' Removal goes through the base class for predefined and user columns alike, keyed by display
    ''' name.
    ''' </summary>
    Public Function DeleteUserDefinedColumn(ByVal columnName As String) As Boolean
        Return MyBase.RemoveUserDefinedColumn(columnName)
    End Function


    ''' <summary>
    ''' Returns the FieldData objects that belong to the command itself, with all evaluation columns
    ''' left out. It reads the cycle's field list filtered by this command's Id.
    ''' </summary>
    Public Function GetCommandOriginalVariables() As ArrayList

        Dim retVal As New ArrayList
        Dim list As KeyValueList = MyBase.CycleReference.GetFields.CreateFieldList(Id)
        For i As Integer = 0 To list.Count - 1
            Dim asDc As Solrato.MethodRun.Model.DataClassifierBase
            asDc = CType(list.Item(i).Value(), Solrato.MethodRun.Model.DataClassifierBase)
            ' Classifiers that are not FieldData are skipped entirely.
            If TypeOf (asDc) Is FieldData Then
                Dim fd As FieldData = CType(asDc, FieldData)
                ' Dropping these four types leaves only the command's own fields. The three
                ' predefined columns carry concentration, molecular weight and dilution factor
                ' types, and user-defined columns are typed UserDefinedColumn.
                If (fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.Concentration AndAlso fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.UserDefinedColumn AndAlso _
                    fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.MoleculeWeight AndAlso fd.DynamicDataDescriptor.TypeOfData <> DynamicDataType.Dilution) Then
                    retVal.Add(fd)
                End If
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Returns the configured list itself, keyed by enum member name with display names as values.
    ''' </summary>
    Public Function GetPredefinedColumns() As KeyValueList
        Return OtherConfiguration.Instance.PredefinedColumns
    End Function

    ''' <summary>
    ''' Reports "Numeric" for each configured predefined column whose key is one of the three enum
    ''' names, in configuration order. Keys that match no enum name are left out.
    ''' </summary>
    Public Function GetPredefinedColumnsValueType() As KeyValueList
        Dim kVL As New KeyValueList
        For i As Integer = 0 To OtherConfiguration.Instance.PredefinedColumns.Count - 1
            If OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString.Equals(PreDefinedColumnType.concentration.ToString) Then
                kVL.Add(OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString, "Numeric")
            ElseIf OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString.Equals(PreDefinedColumnType.molecularWeight.ToString) Then
                kVL.Add(OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString, "Numeric")
            ElseIf OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString.Equals(PreDefinedColumnType.dilutionFactor.ToString) Then
                kVL.Add(OtherConfiguration.Instance.PredefinedColumns.Item(i).Key.ToString, "Numeric")
            End If
        Next

        Return kVL
    End Function
    ''' <summary>
    ''' Lists the predefined columns actually added to this command, keyed by display name.
    ''' AddPredefinedColumns always stores them as numeric, so entries it created report "Numeric".
    ''' </summary>
    Public Function GetPredefinedVariableColumns() As KeyValueList

        Dim kVL As New KeyValueList
        Dim valueType As String = ""

        For i As Integer = 0 To MyBase.UserDefinedColumns.Count - 1
            Dim cc As UserDefinedValues = MyBase.UserDefinedColumns.Item(i).Value
            ' Only entries flagged PredefinedColumn are taken; ordinary user columns are ignored.
            If cc.PredefinedColumn Then

                If cc.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText Then
                    valueType = "Text"
                ElseIf cc.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric Then
                    valueType = "Numeric"
                End If

                kVL.Add(MyBase.UserDefinedColumns.Item(i).Key, valueType)
            End If
        Next

        Return kVL

    End Function

    ''' <summary>
    ''' Adds a numeric or text user-defined column after four checks, in order: duplicate display
    ''' name, reserved predefined name, prefixed-name length, and clash with the command's own
    ''' variables. errorMessage is set only when it returns False and is left unchanged on success.
    ''' </summary>
    Public Function AddUsersDefinedColumn(ByVal columnName As String, ByVal dataValueType As UserDefinedColumnsControl.dataTypeValue, ByRef errorMessage As String) As Boolean
        If Me.UserDefinedColumns.Contains(columnName) Then
            errorMessage = "The evaluation variable '" & columnName & "' already exists."
            Return False
        End If

        ' Stops the user from taking a name that belongs to a predefined column.
        If Me.IsIncludedInPredefinedColumns(columnName) Then
            errorMessage = "The variable name '" & columnName & "' is reserved and may not be used."
            Return False
        End If


        ' Every user column's variable name is the command name plus an underscore plus the column
        ' name. GetUserDefinedColumnFieldByColumnName rebuilds the same form, so both must stay in
        ' step.
        Const _VAR_PREFIX As String = _COMMAND_NAME & "_"
        Dim columnNameIncludingPrefix As String = _VAR_PREFIX & columnName
        ' The whole prefixed name may be at most 31 characters. For example, with a 5-character
        ' command name the prefix has 6 characters, so a 25-character column name passes (31
        ' total) and a 26-character one fails.
        If columnNameIncludingPrefix.Length > 31 Then
            errorMessage = "The name of the evaluation variable may not exceed " & 31 - _COMMAND_NAME.Length & " characters."
            Return False
        End If

        ' Checked on the prefixed form, because that is the name the new field would share with
        ' the command's existing variables.
        If IsIncludedInOriginalVariables(columnNameIncludingPrefix) Then
            errorMessage = "The name '" & columnName & "' may not be used."
            Return False
        End If

        ' Ties the new column to the solution field's Id, as the predefined columns are.
        Dim parameterIdValue As String = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
        Dim descriptor As DynamicDataDescriptor
        Dim value As ValueBase
        Dim userDefinedValue As UserDefinedValues
        'Create user defined value
        If dataValueType = UserDefinedColumnsControl.dataTypeValue.dataValueNumeric Then
            ' User columns are typed DynamicDataType.UserDefinedColumn whether numeric or text,
            ' so GetCommandOriginalVariables filters them out like the predefined
            ' dilution factor column.
            descriptor = New DynamicDataDescriptor( _
                                                      Me.Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      columnNameIncludingPrefix, _
                                                      DynamicDataVaries.AlwaysVaries, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.UserDefinedColumn, _
                                                      True, _
                                                      columnName, _
                                                      5, _
                                                      "userDefinedColumn", _
                                                      False, _
                                                      parameterIdValue, _
                                                      SolutionType.NotASolution)


            ' The numeric branch uses an unbounded FloatRangeValue, so GetKeyWords writes this
            ' column's keyword with the "#" marker.
            value = New FloatRangeValue
            CType(value, FloatRangeValue).Min = Double.MinValue
            CType(value, FloatRangeValue).Max = Double.MaxValue

            CreateFieldData(descriptor, value, Name, True, columnName, FieldDataVisibility.MethodDefinition)

            userDefinedValue = New UserDefinedValues
            userDefinedValue.VariableName = columnNameIncludingPrefix
            userDefinedValue.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
            userDefinedValue.PredefinedColumn = False

            ' User columns are registered through the base class under their display name.
            ' VariableName keeps the prefixed name, which is used to find the field.
            MyBase.AddUserDefinedColumn(columnName, userDefinedValue)
        Else 'Text
            descriptor = New DynamicDataDescriptor( _
                                                      Me.Id, _
                                                      DynamicDataOwnerType.Command, _
                                                      columnNameIncludingPrefix, _
                                                      DynamicDataVaries.AlwaysVaries, _
                                                      DynamicDataScope.internal, _
                                                      DynamicDataType.UserDefinedColumn, _
                                                      True, _
                                                      columnName, _
                                                      5, _
                                                      "userDefinedColumn", _
                                                      False, _
                                                      parameterIdValue, _
                                                      SolutionType.NotASolution)

            ' The text branch differs only in using a StringValue and the text data type. Its
            ' keyword line therefore gets no "#" marker.
            value = New StringValue

            CreateFieldData(descriptor, value, Name, True, columnName, FieldDataVisibility.MethodDefinition)

            userDefinedValue = New UserDefinedValues
            userDefinedValue.VariableName = columnNameIncludingPrefix
            userDefinedValue.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText
            userDefinedValue.PredefinedColumn = False

            MyBase.AddUserDefinedColumn(columnName, userDefinedValue)

        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds a user column's field from its display name by rebuilding the
    ''' command-name-plus-underscore variable name. Predefined columns use their dynamic-data names
    ''' instead, so they cannot be found this way.
    ''' </summary>
    Public Function GetUserDefinedColumnFieldByColumnName(ByVal columnName As String) As DataClassifierBase

        Return MyBase.GetDataClassifierObject(_COMMAND_NAME & "_" & columnName)

    End Function

    ''' <summary>
    ''' Lists only the non-predefined columns, keyed by display name, with "Text" or "Numeric" as
    ''' the value. A stored data type outside those two throws ModelException instead of being
    ''' skipped.
    ''' </summary>
    Public Function GetUserDefinedColumns() As KeyValueList
        Dim kVL As New KeyValueList
        Dim valueType As String
        For i As Integer = 0 To MyBase.UserDefinedColumns.Count - 1
            Dim cc As UserDefinedValues = CType(MyBase.UserDefinedColumns.Item(i).Value, UserDefinedValues)
            If cc.PredefinedColumn = False Then

                If cc.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText Then
                    valueType = "Text"
                ElseIf cc.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric Then
                    valueType = "Numeric"
                Else
                    Throw New ModelException("User defined column has a data type value that not exists")
                End If

                kVL.Add(Me.UserDefinedColumns.Item(i).Key, valueType)
            End If
        Next

        Return kVL
    End Function


#Region "Generate MDL Code"

    ''' <summary>
    ''' Co-inject purpose wins regardless of UseMix. Only for quality or speed does UseMix choose
    ''' between the with-mix and without-mix generators.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String
        If Purpose.Equals(_PURPOSE_COINJECT) Then
            Return GenerateCoInjectMethod()
        ElseIf UseMix Then
            Return GenerateQualityOrSpeedMethodWithMix()
        Else
            Return GenerateQualityOrSpeedMethodWithoutMix()
        End If
    End Function

    ''' <summary>
    ''' Builds the keyword lines for the method, one line per solution and per column, joined with
    ''' Environment.NewLine and without a trailing newline. Each line has the form KEYWORD
    ''' "identifier_suffix" followed by a value. For a fixed single solution "Buffer A" that would
    ''' read: KEYWORD "identifier_Solution" "Buffer A".
    ''' </summary>
    Public Overrides Function GetKeyWords() As String
        Dim keywords As String
        ' Chr(34) is the double quote. The prefix opens the quoted keyword name, and each line
        ' closes it after its suffix.
        Dim keywordPrefix As String = "KEYWORD " & Chr(34) & GetCommandIdentifierForMethod()
        'Solution sub commands
        Dim solutionField As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData)
        Dim solution2Field As FieldData = CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2), FieldData)
        ' The second-solution field is optional. When it exists the suffixes become _Solution1 and
        ' _Solution2, and otherwise the single suffix is _Solution. The first solution field must
        ' always exist.
        Dim hasSolution2 As Boolean = Not solution2Field Is Nothing
        Dim viSolutionName As String
        If hasSolution2 Then
            viSolutionName = "_Solution1"
        Else
            viSolutionName = "_Solution"
        End If

        ' A variable solution is written as its unquoted parameter identifier. A fixed one is
        ' written as the quoted solution name.
        If solutionField.IsVariable Then
            keywords = keywordPrefix & viSolutionName & Chr(34) & " " & solutionField.ParameterIdentifier.Trim
        Else
            keywords = keywordPrefix & viSolutionName & Chr(34) & " " & Chr(34) & SolutionName & Chr(34)
        End If
        If hasSolution2 Then
            viSolutionName = "_Solution2"
            If solution2Field.IsVariable Then
                keywords &= Environment.NewLine & keywordPrefix & viSolutionName & Chr(34) & " " & solution2Field.ParameterIdentifier.Trim
            Else
                keywords &= Environment.NewLine & keywordPrefix & viSolutionName & Chr(34) & " " & Chr(34) & SolutionName2 & Chr(34)
            End If
        End If

        '  Handle predefined columns and user defined columns
        Dim viVariableName As String
        Dim viPattern As String
        Dim viNewField As FieldData

        ' Walks predefined and user columns alike. Each entry's VariableName must resolve to a
        ' FieldData, or the cast result is dereferenced as Nothing.
        For i As Integer = 0 To MyBase.UserDefinedColumns.Count - 1

            viVariableName = CType(MyBase.UserDefinedColumns.Item(i).Value, UserDefinedValues).VariableName
            viNewField = CType(GetDataClassifierObject(viVariableName), FieldData)
            viPattern = viNewField.DynamicDataDescriptor.KeywordPattern

            ' Numeric columns, which hold a FloatRangeValue, get "#" after their keyword pattern.
            ' Text columns do not, and both write the field's parameter identifier as the value.
            If TypeOf viNewField.Value Is FloatRangeValue Then
                keywords &= Environment.NewLine & keywordPrefix & "_" & viPattern & "#" & Chr(34) & " " & viNewField.ParameterIdentifier.Trim
            Else
                keywords &= Environment.NewLine & keywordPrefix & "_" & viPattern & Chr(34) & " " & viNewField.ParameterIdentifier.Trim
            End If
        Next

        Return keywords

    End Function

#End Region
End Class
