' Creates one predefined data column on a sample command, chosen by a column-type name, and
' registers it in the command's UserDefinedColumns. For each recognised name, the method looks up
' the column's display name in SampleConfiguration.Instance.PredefinedColumns. It then builds a
' DynamicDataDescriptor owned by this command and linked to the classifier of the sample-name
' data, creates the field data through CreateFieldData, and records a UserDefinedValues entry
' flagged as PredefinedColumn. Several column types are gated by UseSingleCycleKinetics and
' _numberOfKinjects. The per-injection concentration columns also create a position datum through
' CreateSystemData before their concentration field. False means an unknown name or an
' already-registered column; exceptions are logged and rethrown.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.S200.MethodRun.CommandCapture


Partial Public Class Sample
    Inherits BaseCommand
    ' ***************************************************************
    '  Add a new user defined column
    Public Function AddPredefinedColumns(ByVal columnName As String) As Boolean
        ' Any failure inside a case reaches the Catch below, for example a missing configuration
        ' key or a failing CreateFieldData. The Catch does not remove field data or system data
        ' that earlier steps of the same case already created.
        Try
            ' Reused by every case; the injection cases assign it twice, first for the position
            ' datum and then for the concentration field.
            Dim descriptor As DynamicDataDescriptor
            ' Id of the classifier attached to the sample-name data. Every descriptor built here
            ' passes it as its final argument, so each new column shares the sample name's
            ' classifier.
            Dim sampleClassifierId As String


            ' columnName is compared as text with the enum member names that ToString produces.
            ' For example "dilutionFactor" selects the dilution case, while a name that matches no
            ' listed member falls through to Case Else and yields False.
            Select Case columnName

                ' Multi-cycle concentration column; in single-cycle mode the per-injection cases
                ' further down supply concentrations instead.
                Case PreDefinedColumnType.concentration.ToString()
                    ' When UseSingleCycleKinetics is True this case does nothing, yet execution
                    ' still reaches Return True. A True result therefore does not by itself prove
                    ' that a column was added.
                    If Not UseSingleCycleKinetics Then
                        ' Unlike the other cases, the configuration key here is the literal
                        ' "concentration" rather than a constant. The mapped value is the display
                        ' name, which serves both as the registry key and as the field-data column
                        ' name.
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item("concentration"), String)
                        ' UserDefinedColumns is keyed by display name. A repeated request
                        ' therefore returns False before any descriptor or field data is created,
                        ' and the existing column is left as it is.
                        If UserDefinedColumns.Contains(colName) Then
                            Return False
                        End If
                        ' The classifier lookup runs only after the duplicate check passes, so a
                        ' rejected request does no lookup in this case.
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Owner is this command (Me.Id, Command owner type), the variable name is
                        ' _DYN_DATA_CONC, and the displayed label is "Conc"; the type is
                        ' Concentration with internal scope and AlwaysVaries.
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc", 1, "", False, sampleClassifierId)
                        ' Min and Max are set to the full Double range, so the field itself places
                        ' no numeric limit on entered concentrations.
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        ' Binds the descriptor and value to this command under colName. This must
                        ' happen before the registry entry below, so that an exception here leaves
                        ' UserDefinedColumns without a dangling entry.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        ' The registry entry links the display name back to the dynamic-data
                        ' variable through VariableName, and declares the column numeric.
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = Me._DYN_DATA_CONC
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Keyed by the same colName that the Contains check tests, which is what
                        ' makes a second request for this type return False.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Dilution factor is offered in both kinetics modes, since no
                ' UseSingleCycleKinetics test guards it.
                Case PreDefinedColumnType.dilutionFactor.ToString()
                    ' Here the classifier is fetched before the duplicate check, so the lookup
                    ' also runs for a request that is then rejected.
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' The display name comes from the configuration entry keyed by
                    ' _PREDEFINED_COLUMN_DILUTION_FACTOR.
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_DILUTION_FACTOR), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    ' Typed as the generic UserDefinedColumn data type rather than a dedicated
                    ' type, with label "Dilution" and variable _DYN_DATA_DILUTIONFACTOR.
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_DILUTIONFACTOR, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, True, "Dilution", 1, "", False, sampleClassifierId)
                    ' Unbounded numeric range, as for the other numeric columns.
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Field data is created before registration, in the same order as the
                    ' concentration case.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAdd As New UserDefinedValues
                    itemToAdd.VariableName = Me._DYN_DATA_DILUTIONFACTOR
                    itemToAdd.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAdd.PredefinedColumn = True
                    ' Registration makes later requests for the dilution column return False.
                    UserDefinedColumns.Add(colName, itemToAdd)

                ' Molecular-weight column, available regardless of kinetics mode.
                Case PreDefinedColumnType.molecularWeight.ToString()
                    ' The display name is read from configuration before the duplicate check,
                    ' because that check is keyed by display name.
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_MOLECULAR_WEIGHT), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' Uses the MoleculeWeight data type with label "MW" and variable _DYN_DATA_MW.
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_MW, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.MoleculeWeight, True, "MW", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Creates the unbounded numeric field under the configured display name.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAdd1 As New UserDefinedValues
                    itemToAdd1.VariableName = Me._DYN_DATA_MW
                    itemToAdd1.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAdd1.PredefinedColumn = True
                    ' Registered as a numeric predefined column keyed by its display name.
                    UserDefinedColumns.Add(colName, itemToAdd1)
                ' Calibration concentration "B", available in both modes; it is checked against
                ' its own configured display name, independent of the other concentration columns.
                Case PreDefinedColumnType.concBCalibration.ToString()
                    ' Looked up through _PREDEFINED_COLUMN_CONC_B; an identical display name
                    ' configured for two types would make the second type return False.
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_CONC_B), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' VB identifiers are case-insensitive, so DynamicDataType.CONCENTRATION here
                    ' is the same member as DynamicDataType.Concentration in the first case. The
                    ' label is "ConcB-calibration".
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC_B, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.CONCENTRATION, True, "ConcB-calibration", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Same unbounded float field pattern as above, stored under variable
                    ' _DYN_DATA_CONC_B.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAddCB As New UserDefinedValues
                    itemToAddCB.VariableName = Me._DYN_DATA_CONC_B
                    itemToAddCB.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAddCB.PredefinedColumn = True
                    ' Registered under the display name so that repeat requests are refused.
                    UserDefinedColumns.Add(colName, itemToAddCB)

                ' Variable concentration "A", available in both modes, with label
                ' "ConcA-variable".
                Case PreDefinedColumnType.concAVariable.ToString()
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_CONC_A), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' Descriptor for variable _DYN_DATA_CONC_A, of concentration type and with the
                    ' shared sample classifier.
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC_A, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.CONCENTRATION, True, "ConcA-variable", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Field data is created before the registry entry, so a failure here leaves
                    ' the registry unchanged.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAddCA As New UserDefinedValues
                    itemToAddCA.VariableName = Me._DYN_DATA_CONC_A
                    itemToAddCA.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAddCA.PredefinedColumn = True
                    ' Records the column as numeric and predefined under its display name.
                    UserDefinedColumns.Add(colName, itemToAddCA)
                ' Fixed concentration "B", separate from the calibration variant above; each has
                ' its own variable and configuration key.
                Case PreDefinedColumnType.concBFix.ToString()
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_CONC_BFIX), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' Variable _DYN_DATA_CONC_B_FIX with label "ConcB-fix".
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC_B_FIX, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.CONCENTRATION, True, "ConcB-fix", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Creates the unbounded numeric field for the fixed concentration.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAddCBFIX As New UserDefinedValues
                    itemToAddCBFIX.VariableName = Me._DYN_DATA_CONC_B_FIX
                    itemToAddCBFIX.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAddCBFIX.PredefinedColumn = True
                    ' Registration under the display name guards later duplicates.
                    UserDefinedColumns.Add(colName, itemToAddCBFIX)

                ' First numbered concentration, gated like the plain concentration column.
                Case PreDefinedColumnType.conc1.ToString()
                    ' Skipped in single-cycle mode, in which case the method still returns True
                    ' without adding anything.
                    If Not UseSingleCycleKinetics Then
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_CONC_1), String)
                        If UserDefinedColumns.Contains(colName) Then
                            Return False
                        End If
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Variable _DYN_DATA_CONC_1 with label "Conc1".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC_1, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.CONCENTRATION, True, "Conc1", 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        ' Unbounded numeric field under the configured display name.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim Conc1ToAdd As New UserDefinedValues
                        Conc1ToAdd.VariableName = Me._DYN_DATA_CONC_1
                        Conc1ToAdd.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        Conc1ToAdd.PredefinedColumn = True
                        ' Registers Conc1 so that a repeat request returns False.
                        UserDefinedColumns.Add(colName, Conc1ToAdd)
                    End If

                ' Second numbered concentration, again only outside single-cycle mode.
                Case PreDefinedColumnType.conc2.ToString()
                    ' Same gate as conc1. With UseSingleCycleKinetics True, both conc1 and conc2
                    ' requests succeed but create nothing.
                    If Not UseSingleCycleKinetics Then
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_CONC_2), String)
                        If UserDefinedColumns.Contains(colName) Then
                            Return False
                        End If
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Variable _DYN_DATA_CONC_2 with label "Conc2".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_CONC_2, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.CONCENTRATION, True, "Conc2", 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        ' Creates the field before registration, as in every case.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim Conc2ToAdd As New UserDefinedValues
                        Conc2ToAdd.VariableName = Me._DYN_DATA_CONC_2
                        Conc2ToAdd.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        Conc2ToAdd.PredefinedColumn = True
                        ' Registers Conc2 under its display name.
                        UserDefinedColumns.Add(colName, Conc2ToAdd)
                    End If
                ' First numbered molecular weight; unlike conc1 and conc2 it is not gated by
                ' kinetics mode.
                Case PreDefinedColumnType.mw1.ToString()
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_MW_1), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' MoleculeWeight type with variable _DYN_DATA_MW_1 and label "MW1".
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_MW_1, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.MoleculeWeight, True, "MW1", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Unbounded numeric field for MW1.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAdd21 As New UserDefinedValues
                    itemToAdd21.VariableName = Me._DYN_DATA_MW_1
                    itemToAdd21.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAdd21.PredefinedColumn = True
                    ' Registered under the display name for the duplicate check.
                    UserDefinedColumns.Add(colName, itemToAdd21)
                ' Second numbered molecular weight, also ungated.
                Case PreDefinedColumnType.mw2.ToString()
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_MW_2), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' MoleculeWeight type with variable _DYN_DATA_MW_2 and label "MW2".
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_MW_2, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.MoleculeWeight, True, "MW2", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Unbounded numeric field for MW2.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAdd22 As New UserDefinedValues
                    itemToAdd22.VariableName = Me._DYN_DATA_MW_2
                    itemToAdd22.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAdd22.PredefinedColumn = True
                    ' Registers MW2; the next case starts the per-injection block.
                    UserDefinedColumns.Add(colName, itemToAdd22)

                    ' ==========================================================================================================================================================================================================
                    'BEGIN !!!HIDE SameForAllCycles COLUMNS for KinjectX or SSC KIN, REMOVE THIS CODE BLOCK (3 sections) FOR FULL FLEXIBILITY!!!
                    '    Temporary solution agreed with the GUI team, for SSC KIN E-Ligand (2011-07)!!!!!
                    '.............................................................................................................................................................................................................
                Case PreDefinedColumnType.concentrationKinj1.ToString()
                    ' Injection columns exist only in single-cycle mode and only up to the
                    ' configured injection count. For example, with _numberOfKinjects = 3, Kinj1
                    ' to Kinj3 create columns, while Kinj4 to Kinj9 add nothing and still return
                    ' True.
                    If UseSingleCycleKinetics AndAlso _numberOfKinjects >= 1 Then
                        ' Fetched once and reused for both descriptors of this injection.
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Builds the injection's position datum. "sample_pos_#" & 1 yields
                        ' "sample_pos_#1" because & converts the integer to text. It has no
                        ' display label and passes True where the field descriptors pass False.
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 1, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        ' The position is created as system data, not field data, and is not
                        ' entered in UserDefinedColumns; only the concentration below becomes a
                        ' listed column.
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#1", labelled "Conc_#1". Its
                        ' injection number matches the position datum created just above.
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 1, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 1, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        ' Unlike the non-injection cases, no Contains check guards this key before
                        ' the Add below.
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ1_CONCENTRATION), String)
                        ' Field data is created under the configured display name for the first
                        ' injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        ' VariableName points at the concentration variable, not the position
                        ' variable, so the registry entry refers to the concentration field.
                        itemToAdd2.VariableName = "sample_conc_#" & 1
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the first injection's concentration under its display name.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' ToString without parentheses is the same call in VB. The conditions appear in
                ' the opposite order to Kinj1, but AndAlso only short-circuits, so the result is
                ' the same.
                Case PreDefinedColumnType.concentrationKinj2.ToString
                    If _numberOfKinjects >= 2 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#2", created as system data ahead of the
                        ' concentration field.
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 2, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#2" with label "Conc_#2".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 2, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 2, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ2_CONCENTRATION), String)
                        ' Creates the second injection's concentration field.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 2
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the second injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least three injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj3.ToString()
                    If _numberOfKinjects >= 3 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#3".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 3, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#3" with label "Conc_#3".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 3, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 3, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ3_CONCENTRATION), String)
                        ' Field for the third injection under its configured display name.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 3
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the third injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least four injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj4.ToString()
                    If _numberOfKinjects >= 4 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#4".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 4, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#4" with label "Conc_#4".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 4, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 4, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ4_CONCENTRATION), String)
                        ' Field for the fourth injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 4
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the fourth injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least five injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj5.ToString()
                    If _numberOfKinjects >= 5 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#5".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 5, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#5" with label "Conc_#5".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 5, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 5, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ5_CONCENTRATION), String)
                        ' Field for the fifth injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 5
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the fifth injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least six injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj6.ToString()
                    If _numberOfKinjects >= 6 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#6".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 6, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#6" with label "Conc_#6".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 6, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 6, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ6_CONCENTRATION), String)
                        ' Field for the sixth injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 6
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the sixth injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least seven injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj7.ToString()
                    If _numberOfKinjects >= 7 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#7".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 7, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#7" with label "Conc_#7".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 7, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 7, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ7_CONCENTRATION), String)
                        ' Field for the seventh injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 7
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the seventh injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If

                ' Requires at least eight injections in single-cycle mode.
                Case PreDefinedColumnType.concentrationKinj8.ToString()
                    If _numberOfKinjects >= 8 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#8".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 8, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#8" with label "Conc_#8".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 8, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 8, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ8_CONCENTRATION), String)
                        ' Field for the eighth injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 8
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the eighth injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If
                Case PreDefinedColumnType.concentrationKinj9.ToString()
                    ' This test is an equality, unlike the >= tests above, so the ninth column is
                    ' created only when _numberOfKinjects is exactly 9. With 9 injections, all
                    ' nine injection cases qualify.
                    If _numberOfKinjects = 9 AndAlso UseSingleCycleKinetics Then
                        sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                        ' Position datum "sample_pos_#9".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_pos_#" & 9, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.POSITION, True, Nothing, 1, "", True, sampleClassifierId)
                        Dim pValue As ValueBase
                        pValue = New PositionValue
                        Me.CreateSystemData(descriptor, pValue, True)

                        ' Concentration variable "sample_conc_#9" with label "Conc_#9".
                        descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, "sample_conc_#" & 9, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.Concentration, True, "Conc_#" & 9, 1, "", False, sampleClassifierId)
                        Dim fValue1 As New FloatRangeValue
                        fValue1.Min = Double.MinValue
                        fValue1.Max = Double.MaxValue
                        Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_KINJ9_CONCENTRATION), String)
                        ' Field for the ninth injection.
                        Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                        Dim itemToAdd2 As New UserDefinedValues
                        itemToAdd2.VariableName = "sample_conc_#" & 9
                        itemToAdd2.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                        itemToAdd2.PredefinedColumn = True
                        ' Registers the ninth injection's concentration.
                        UserDefinedColumns.Add(colName, itemToAdd2)
                    End If
                    'END !!!HIDE SameForAllCycles COLUMNS for KinjectX or SSC KIN, REMOVE THE SELECTED CODE BLOCKS FOR FULL FLEXIBILITY!!!
                    '==========================================================================================================================================================================================================

                Case PreDefinedColumnType.diffCoeficient.ToString()
                    ' Diffusion-coefficient column, available in both modes; as in the dilution
                    ' case, the classifier is fetched before the duplicate check.
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' The display name comes from the _PREDEFINED_COLUMN_DIFF_COEFICIENT
                    ' configuration entry.
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_DIFF_COEFICIENT), String)
                    ' A repeat request returns False, although the classifier lookup above has
                    ' already run.
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    ' Generic UserDefinedColumn type with label "D" and variable
                    ' _DYN_DATA_DIFF_COEFICIENT.
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_DIFF_COEFICIENT, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, True, "D", 1, "", False, sampleClassifierId)
                    Dim fValue1 As New FloatRangeValue
                    fValue1.Min = Double.MinValue
                    fValue1.Max = Double.MaxValue
                    ' Unbounded numeric field under the configured display name.
                    Me.CreateFieldData(descriptor, fValue1, Me.Name, True, colName)
                    Dim itemToAddDiffCoef As New UserDefinedValues
                    itemToAddDiffCoef.VariableName = Me._DYN_DATA_DIFF_COEFICIENT
                    itemToAddDiffCoef.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeNumeric
                    itemToAddDiffCoef.PredefinedColumn = True
                    ' Registered as numeric and predefined under the display name.
                    UserDefinedColumns.Add(colName, itemToAddDiffCoef)

                ' Blank column, available in both modes, with the classifier fetched before the
                ' duplicate check.
                Case PreDefinedColumnType.blank.ToString()
                    sampleClassifierId = GetDataClassifierObject(Me._DYN_DATA_SAMPLE_NAME).Id
                    ' The display name comes from the _PREDEFINED_COLUMN_BLANK configuration
                    ' entry.
                    Dim colName As String = CType(SampleConfiguration.Instance.PredefinedColumns.Item(_PREDEFINED_COLUMN_BLANK), String)
                    If UserDefinedColumns.Contains(colName) Then
                        Return False
                    End If
                    ' Generic UserDefinedColumn type with label "Blank" and variable
                    ' _DYN_DATA_BLANK.
                    descriptor = New DynamicDataDescriptor(Me.Id, DynamicDataOwnerType.Command, Me._DYN_DATA_BLANK, DynamicDataVaries.AlwaysVaries, DynamicDataScope.internal, DynamicDataType.UserDefinedColumn, True, "Blank", 1, "", False, sampleClassifierId)
                    ' A StringValue with no range is used, so this is the one text-valued field
                    ' among the cases.
                    Dim tfValue As New StringValue
                    ' The text field is created under the configured display name.
                    Me.CreateFieldData(descriptor, tfValue, Me.Name, True, colName)
                    Dim itemToCreateBlank As New UserDefinedValues
                    itemToCreateBlank.VariableName = Me._DYN_DATA_BLANK
                    ' Declared as text rather than numeric, matching the StringValue passed to
                    ' CreateFieldData.
                    itemToCreateBlank.DataTypeValue = UserDefinedValues.userDefinedDataTypes.dataTypeText
                    itemToCreateBlank.PredefinedColumn = True
                    ' Registered like the others, so a repeat request for the blank column returns
                    ' False.
                    UserDefinedColumns.Add(colName, itemToCreateBlank)
                ' Unrecognised names, including any enum member without a case here, return False
                ' without touching UserDefinedColumns or creating data.
                Case Else
                    Return False
            End Select
            ' Reached by every matched case that did not return False, including gated cases that
            ' created nothing.
            Return True
        Catch exc As Exception
            ' The exception message is appended to a fixed prefix and logged as a command error
            ' before the exception is propagated.
            AddToLog("Error while adding a column " & exc.Message, logType.commandError)
            ' Rethrows the same exception object so that the caller still sees the failure.
            ' Because it uses Throw exc, the exception's stack trace is reported from this point.
            Throw exc
        End Try
    End Function

End Class
