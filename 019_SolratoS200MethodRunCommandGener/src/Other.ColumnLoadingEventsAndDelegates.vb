' Builds the dynamic data fields behind the command's table columns, keeps the fixed list of
' internal variable names that tells built-in variables apart from user columns, and reacts to
' data classifier and detection events. LoadUserDefinedColumnData walks UserDefinedColumns in
' order. It sends each predefined entry to LoadPredefinedColumns, which matches it against the
' configured concentration, dilution factor and molecular weight names, and every other entry to
' LoadUsersDefinedColumn, which creates a numeric or text field. Every field created here is tied
' to the id of the classifier object registered under _DYN_DATA_SOLUTION_NAME, so that object must
' exist before loading starts. Column names and purpose lists are read from the OtherConfiguration
' singleton, so its section handler must have filled it first.
Imports Solrato.MethodRun.Model

Partial Public Class Other
    Inherits Solrato.MethodRun.Model.BaseCommand

#Region "METHODS"

#Region "UserDefinedColumns"

    '------------------------------------------------------------------------------------------------
    'Load preDefinedColumns value and update the datatable. Return false If columnValue was not found
    '------------------------------------------------------------------------------------------------
    Private Function LoadPredefinedColumns(ByVal columnName As String) As Boolean

        ' The purpose must be one of the three known values, and anything else throws
        ' ModelException before any field is created. Whichever of the three branches runs, the
        ' column handling below is the same.
        If _purpose.Equals(_PURPOSE_QUALITY) Then
            With OtherConfiguration.Instance
                Dim _rules As Solrato.MethodRun.Util.KeyValueList = .ConstraintsQuality
                Dim _settings As Solrato.MethodRun.Util.KeyValueList = .QualitySettings
            End With
        ElseIf _purpose.Equals(_PURPOSE_SPEED) Then
            With OtherConfiguration.Instance
                Dim _rules As Solrato.MethodRun.Util.KeyValueList = .ConstraintsSpeed
                Dim _settings As Solrato.MethodRun.Util.KeyValueList = .SpeedSettings
            End With
        ElseIf _purpose.Equals(_PURPOSE_COINJECT) Then
            With OtherConfiguration.Instance
                Dim _rules As Solrato.MethodRun.Util.KeyValueList = .ConstraintsCoInject
                Dim _settings As Solrato.MethodRun.Util.KeyValueList = .CoInjectSettings
            End With
        Else
            Throw New ModelException("Unknown purpose found during instanciation of the command " & Me.GetType.ToString & ".")
        End If

        Dim concentration As String
        ' PredefinedColumns maps keys to column headings. Looking up the concentration key gives
        ' the heading that columnName must equal for the concentration branch to be taken.
        concentration = CStr(OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONCENTRATION))

        Dim dilutionFactor As String
        dilutionFactor = CStr(OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_DILUTION_FACTOR))

        Dim molecularWeight As String
        molecularWeight = CStr(OtherConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_MOLECULAR_WEIGHT))

        Dim _dataId As Solrato.MethodRun.Model.DynamicDataDescriptor
        Dim _value As Solrato.MethodRun.Model.ValueBase
        Dim solutionIdBuf As String

        ' Matching uses case-sensitive String.Equals, unlike IsIncludedInPredefinedColumns, which
        ' compares upper-cased text. For example, a column named "conc" with a configured heading
        ' "Conc" falls through to Return False here, even though IsIncludedInPredefinedColumns
        ' reports it as predefined.
        If columnName.Equals(concentration) Then

            ' GetDataClassifierObject must return an object for the solution variable, because its
            ' Id is read directly. That id links the new field to the solution's classifier.
            solutionIdBuf = Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
            ' The dilution and molecular weight branches use the same argument pattern and differ
            ' only in variable id, data type and short label.
            _dataId = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc", 1, "", False, solutionIdBuf)
            _value = New FloatRangeValue
            ' The range is given the widest bounds a Double allows. The same two assignments
            ' follow in each numeric branch.
            DirectCast(_value, FloatRangeValue).Min = Double.MinValue
            DirectCast(_value, FloatRangeValue).Max = Double.MaxValue
            ' The command Name and the configured heading are passed alongside the descriptor and
            ' the range value, so the heading ties the field to its table column.
            Me.CreateFieldData(_dataId, _value, Name, True, concentration)

        ElseIf columnName.Equals(dilutionFactor) Then

            solutionIdBuf = Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
            _dataId = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_DILUTIONFACTOR, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Dilution, True, "Dilution", 1, "", False, solutionIdBuf)
            _value = New FloatRangeValue
            DirectCast(_value, FloatRangeValue).Min = Double.MinValue
            DirectCast(_value, FloatRangeValue).Max = Double.MaxValue
            Me.CreateFieldData(_dataId, _value, Name, True, dilutionFactor)

        ElseIf columnName.Equals(molecularWeight) Then

            solutionIdBuf = Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id
            _dataId = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_MW, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.MoleculeWeight, True, "MW", 1, "", False, solutionIdBuf)
            _value = New FloatRangeValue
            DirectCast(_value, FloatRangeValue).Min = Double.MinValue
            DirectCast(_value, FloatRangeValue).Max = Double.MaxValue
            Me.CreateFieldData(_dataId, _value, Name, True, molecularWeight)

        Else
            ' False means the name matched none of the three configured headings.
            ' LoadUserDefinedColumnData ignores this result, so such a column gets no field at
            ' all.
            Return False
        End If
        Return True
    End Function


    '--------------------------------------------------------------------
    'Load UserDefinedColumn's value and update the dataTable
    '--------------------------------------------------------------------
    Private Sub LoadUserDefinedColumnData()
        Dim _item As UserDefinedValues
        Dim _columnName As String
        Dim _pos As Integer
        Dim _total As Integer

        ' _total is Count - 1, so the loop covers indices 0 through Count - 1. When
        ' UserDefinedColumns is empty, _total is -1 and the loop body never runs.
        _total = UserDefinedColumns.Count - 1
        For _pos = 0 To _total
            ' Each entry is a key/value pair. The key is the column name, and the value holds the
            ' flags, data type and variable name that decide how the column is loaded.
            _item = UserDefinedColumns.Item(_pos).Value
            _columnName = CStr(UserDefinedColumns.Item(_pos).Key)

            ' Predefined columns are routed by column name only, so their VariableName and data
            ' type are not consulted.
            If _item.PredefinedColumn Then
                LoadPredefinedColumns(_columnName)
            Else
                ' Only the text data type produces a string field. Every other data type value
                ' falls through to the numeric branch.
                If _item.DataTypeValue = Solrato.MethodRun.Model.UserDefinedValues.userDefinedDataTypes.dataTypeText Then
                    LoadUsersDefinedColumn(_columnName, _item.VariableName, Solrato.MethodRun.Designer.UserDefinedColumnsControl.dataTypeValue.dataValueText)
                Else
                    LoadUsersDefinedColumn(_columnName, _item.VariableName, Solrato.MethodRun.Designer.UserDefinedColumnsControl.dataTypeValue.dataValueNumeric)
                End If
            End If
        Next
    End Sub

    '----------------------------------------------------------------------
    'Load UsersDefined Column in the dataTable and the corresponding dynamicData object
    'Always returns true
    '----------------------------------------------------------------------
    Private Function LoadUsersDefinedColumn(ByVal columnName As String, ByVal variableName As String, ByVal dataValueType As Solrato.MethodRun.Designer.UserDefinedColumnsControl.dataTypeValue) As Boolean

        Dim _dataId As Solrato.MethodRun.Model.DynamicDataDescriptor
        Dim _value As Solrato.MethodRun.Model.ValueBase
        Dim solutionIdBuf As String

        ' The solution classifier is looked up once, before the type branch, so numeric and text
        ' fields carry the same solution id.
        solutionIdBuf = Me.GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME).Id

        If dataValueType = Solrato.MethodRun.Designer.UserDefinedColumnsControl.dataTypeValue.dataValueNumeric Then
            ' Unlike predefined columns, the variable id comes from the user's VariableName and
            ' the column name doubles as the label. The text branch builds an identical
            ' descriptor, and only the value type differs.
            _dataId = New Solrato.MethodRun.Model.DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, variableName, _
                                            DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, _
                                            True, columnName, 5, "userDefinedColumn", False, solutionIdBuf)

            _value = New FloatRangeValue()
            DirectCast(_value, FloatRangeValue).Min = Double.MinValue
            DirectCast(_value, FloatRangeValue).Max = Double.MaxValue

            Me.CreateFieldData(_dataId, _value, Name, True, columnName)
        Else
            _dataId = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, variableName, _
                                            DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, _
                                            True, columnName, 5, "userDefinedColumn", False, solutionIdBuf)

            ' Text columns get a StringValue with no Min or Max, because a range applies only to
            ' numeric values.
            _value = New StringValue()
            Me.CreateFieldData(_dataId, _value, Name, True, columnName)
        End If


        ' No path returns False, and LoadUserDefinedColumnData does not read the result.
        Return True

    End Function

#End Region

    '--------------------------------------------------------------------
    'Check if the columnName is a predefined column
    '--------------------------------------------------------------------
    Private Function IsIncludedInPredefinedColumns(ByVal columnName As String) As Boolean
        ' Compares the configured headings (the values, not the keys) after upper-casing both
        ' sides. For example, "conc" and "CONC" both match a configured heading of "Conc".
        For pos As Integer = 0 To OtherConfiguration.Instance.PredefinedColumns.Count - 1

            If OtherConfiguration.Instance.PredefinedColumns.Item(pos).Value.ToString.ToUpper.Equals(columnName.ToUpper) Then
                Return True
            End If
        Next

        'Sample is a predefined column, however it is never in the table of variable names
        If columnName.ToUpper.Equals("SAMPLE") Then
            Return True
        End If

        Return False
    End Function

    '--------------------------------------------------------------------
    'Check if the columnName is in the original variable names list
    '--------------------------------------------------------------------
    Private Function IsIncludedInOriginalVariables(ByVal columnName As String) As Boolean
        ' Case-insensitive linear search of the list built by CreateOriginalVariablesList. That
        ' method must have run first, because _originalVariableNames is assigned there.
        For pos As Integer = 0 To _originalVariableNames.Count - 1
            If _originalVariableNames(pos).ToString.ToUpper.Equals(columnName.ToUpper) Then
                Return True
            End If
        Next
        Return False
    End Function

    '----------------------------------------------------------------------
    'All the variables are named internally, these names will not change.
    'Populate _originalVariableNames with all the internal variable names
    '----------------------------------------------------------------------
    Private Sub CreateOriginalVariablesList()
        ' A new ArrayList replaces any earlier one, so calling this again rebuilds the list
        ' instead of appending duplicate names.
        _originalVariableNames = New ArrayList
        _originalVariableNames.Add(_DYN_DATA_SOLUTION_NAME)
        _originalVariableNames.Add(_DYN_DATA_POS)
        _originalVariableNames.Add(_DYN_DATA_VOL)
        _originalVariableNames.Add(_DYN_DATA_OVERFILL)
        _originalVariableNames.Add(_DYN_DATA_SOLUTION_NAME2)
        _originalVariableNames.Add(_DYN_DATA_POS2)
        _originalVariableNames.Add(_DYN_DATA_VOL2)
        _originalVariableNames.Add(_DYN_DATA_OVERFILL2)
        _originalVariableNames.Add(_DYN_DATA_FLOW)
        _originalVariableNames.Add(_DYN_DATA_FLOW_PATH)
        _originalVariableNames.Add(_DYN_DATA_PURPOSE)
        _originalVariableNames.Add(_DYN_DATA_CONTACT_TIME)
        _originalVariableNames.Add(_DYN_DATA_CONTACT_TIME2)
        _originalVariableNames.Add(_DYN_DATA_DISSOCIATION_TIME)
        _originalVariableNames.Add(_DYN_DATA_STABILIZATION_PERIOD)
        _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
        _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_POS)
        _originalVariableNames.Add(_DYN_DATA_EXTRA_WASH_VOLUME)
        _originalVariableNames.Add(_DYN_DATA_RPT_DISSOCIATION_END_TIME)
        _originalVariableNames.Add(_DYN_DATA_RPT_COINJECT_END_TIME)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_SOLUTION)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_POSITION)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_VOLUME)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_SOLUTION_2)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_POSITION_2)
        _originalVariableNames.Add(_DYN_DATA_PREDIP_VOLUME_2)
        'Micromix
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_SOLUTION)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_FRACTION)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_SOLUTION)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_POSITION)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_PREDIP_VOLUME)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_POS)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_VOL)
        _originalVariableNames.Add(_DYN_DATA_MIX_WITH_OVERFILL)
        _originalVariableNames.Add(_DYN_DATA_MIX_POS)
        _originalVariableNames.Add(_DYN_DATA_MIX_VOL)
        _originalVariableNames.Add(_DYN_DATA_MIX_STABILIZATION_PERIOD)
        _originalVariableNames.Add(_DYN_DATA_MIX_OVERFILL)
        _originalVariableNames.Add(_DYN_DATA_MIX_SOLUTION)
        _originalVariableNames.Add(_DYN_DATA_TOTAL_MIX_VOL)
        _originalVariableNames.Add(_DYN_DATA_MIX_VIAL_OVERFILL)

    End Sub

#End Region

#Region "EVENTS"

    ''' <summary>
    ''' Handles an added data classifier object.
    ''' </summary>
    ''' <param name="sender">The command which added the data classifier object.</param>
    ''' <param name="data">The added data classifier object.</param>
    ''' <remarks>Implemented as part of the <see cref="BaseCommand"/> implementation.</remarks>
    Protected Sub DataClassifierObjectAdded(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles Me.DataClassifierObjectAddedEvent

    End Sub

    ''' <summary>
    ''' Handles a removed data classifier object.
    ''' </summary>
    ''' <param name="sender">The command which removed the data classifier object.</param>
    ''' <param name="data">The removed data classifier object.</param>
    ''' <remarks>Implemented as part of the <see cref="BaseCommand"/> implementation.</remarks>
    Protected Sub DataClassifierObjectRemoved(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles Me.DataClassifierObjectRemovedEvent

    End Sub

    ''' <summary>
    ''' Handles a changed data classifier object.
    ''' </summary>
    ''' <param name="sender">The command which changed the data classifier object.</param>
    ''' <param name="data">The changed data classifier object.</param>
    ''' <remarks>Implemented as part of the <see cref="BaseCommand"/> implementation.</remarks>
    Protected Sub DataClassifierObjectChanged(ByVal sender As BaseCommand, ByVal data As DataClassifierBase) Handles Me.DataClassifierObjectChangedEvent
        'Notify listeners that the variable status has changed
        RaiseEvent VariableStatusChanged()

    End Sub

    Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
        ' Any detection change triggers EnsureValidFlowPath, so the flow path is rechecked against
        ' the new detection state.
        Me.EnsureValidFlowPath()
    End Sub


#End Region

#Region "DELEGATES AND ENUMS"

    ''' <summary>
    ''' These delegates take no parameters, so a listener gets neither a sender nor a new value and
    ''' must read the current state from the command itself.
    ''' </summary>
    Public Delegate Sub ContactTime2ChangedEventHandler()
    Public Delegate Sub ContactTimeChangedEventHandler()
    Public Delegate Sub DissociationTimeChangedEventHandler()
    Public Delegate Sub ExtraWashWithChangedEventHandler()

    ''' <summary>
    ''' Each member has an explicit value, so its number stays the same even if the members are
    ''' reordered.
    ''' </summary>
    Public Enum FieldDataType As Integer
        solution = 0
        flowRate = 1
        contactTime = 2
        dissociationTime = 3
        extraWashWith = 4
        stabilizationPeriod = 5
        solution2 = 6
    End Enum

    Public Delegate Sub FlowPathChangedEventHandler()
    Public Delegate Sub FlowRateChangedEventHandler()
    Public Delegate Sub MixStabiliationPeriodChangedEventHandler()
    Public Delegate Sub MixWithFractionChangedEventHandler()
    Public Delegate Sub MixWithSolutionChangedEventHandler()

    ''' <summary>
    ''' The member order here (concentration, molecularWeight, dilutionFactor) differs from the
    ''' branch order in LoadPredefinedColumns. Only the explicit values define each member's number.
    ''' </summary>
    Public Enum PreDefinedColumnType As Integer
        concentration = 0
        molecularWeight = 1
        dilutionFactor = 2
    End Enum

    Public Delegate Sub Predip2ChangedEventHandler()
    Public Delegate Sub PredipChangedEventHandler()
    Public Delegate Sub PurposeChangedEventHandler()
    Public Delegate Sub Solution2ChangedEventHandler()
    Public Delegate Sub SolutionChangedEventHandler()
    Public Delegate Sub StabilizationPeriodChangedEventHandler()
    Public Delegate Sub UseExtraWashChangedEventHandler()
    Public Delegate Sub UseMixStabilizationPeriodChangedEventHandler()
    Public Delegate Sub UseStabilizationPeriodChangedEventHandler()
    Public Delegate Sub VariableStatusChangedEventHandler()
    Public Delegate Sub useDissociationTimeChangedEventHandler()
    Public Delegate Sub useMixChangedEventHandler()

#End Region

End Class
