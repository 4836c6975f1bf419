' Builds the sample command's dynamic data, creates optional predefined result columns on request,
' writes the command's option flags to XML and lists the parts other commands can reference.
' CreateInternalDataPlaceholders runs CreateDynamicData, which registers the solution field under
' the sample-name descriptor first and then links position, volume and overfill to that field's
' Id. LoadPredefinedColumns looks that same object up by name, so it can only work after
' CreateDynamicData has run. Both CreateFieldData and CreateSystemData register each new object
' under its descriptor name, and every lookup here goes through that registry.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Xml

Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.MethodRun.CommandCapture

Partial Public Class Sample
    Inherits BaseCommand

    ''' <summary>
    ''' Returns True after creating and registering one field when columnName equals one of the
    ''' configured predefined column names, and False when it matches none. The names come from
    ''' SampleConfiguration at each call, so a configuration change takes effect on the next call
    ''' without rebuilding anything.
    ''' </summary>
    Public Function LoadPredefinedColumns(ByVal columnName As String) As Boolean
        ' Each of these twelve reads only fetches a display name. Nothing is created until the
        ' Select below finds a match, so an unmatched name leaves the command unchanged.
        Dim concentration As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONCENTRATION)
        Dim dilution As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_DILUTION_FACTOR)
        Dim molecularWeigth As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_MOLECULAR_WEIGHT)
        Dim concB As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONC_B)
        Dim concA As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONC_A)
        Dim concBFix As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONC_BFIX)
        Dim conc1 As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONC_1)
        Dim conc2 As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_CONC_2)
        Dim MW1 As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_MW_1)
        Dim MW2 As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_MW_2)
        Dim dif As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_DIFF_COEFICIENT)
        Dim blank As String = SampleConfiguration.Instance.PredefinedColumns.ItemValue(_PREDEFINED_COLUMN_BLANK)

        ' Select Case takes the first Case that matches. If two configured names were equal, only
        ' the earlier branch in this order would ever run (concentration, dilution, dif, blank,
        ' molecular weight, concB, concA, concBFix, conc1, conc2, MW1, MW2). This order differs
        ' from the order of the reads above.
        Select Case columnName
            Case concentration
                ' Looks up the object that CreateDynamicData registered under the sample-name
                ' descriptor. Its Id goes in the same constructor slot where CreateDynamicData
                ' passes dataClass, which ties this column to the sample solution.
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_DECIDED_BY_SAMPLE_SOLUTION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                ' Min and Max span the whole Double range, so this value sets no bounds of its own
                ' on the entered number. Every numeric branch below repeats this pattern.
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                ' The command Name is the owner text and the configured column name is the field
                ' text, so the column appears under the name the configuration gives it. The field
                ' is marked variable and shown in the method definition.
                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                concentration, _
                                FieldDataVisibility.MethodDefinition)
                ' Returning right after registration means a single call creates at most one
                ' column.
                Return True

            ' Dilution factor uses the UserDefinedColumn data type rather than Concentration, but
            ' it otherwise has the same shape as the concentration branch.
            Case dilution
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_DILUTIONFACTOR, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.UserDefinedColumn, True, _
                            _UITEXT_DECIDED_BY_SAMPLE_SOLUTION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                dilution, _
                                FieldDataVisibility.MethodDefinition)
                ' The caller only learns whether a column was made; the new FieldData is found
                ' later through the registry under _DYN_DATA_DILUTIONFACTOR.
                Return True

            ' The diffusion coefficient column is also a UserDefinedColumn with an unbounded float
            ' value.
            Case dif
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_DIFF_COEFICIENT, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.UserDefinedColumn, True, _
                            _UITEXT_DECIDED_BY_SAMPLE_SOLUTION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                dif, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' Unlike the other branches, the blank column holds a StringValue, so it carries no
            ' numeric range.
            Case blank
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_BLANK, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.UserDefinedColumn, True, _
                            _UITEXT_DECIDED_BY_SAMPLE_SOLUTION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                ' No Min or Max is set here, because StringValue has no range members in use.
                Dim vf1 As New StringValue()


                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                blank, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' Molecular weight columns (this one, MW1 and MW2) use the MoleculeWeight data type.
            Case molecularWeigth
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_MW, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.MoleculeWeight, True, _
                            _UITEXT_DECIDED_BY_SAMPLE_SOLUTION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue


                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                molecularWeigth, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' The concB, concA, concBFix, conc1 and conc2 branches differ only in their descriptor
            ' name and UI text constant; all are Concentration-typed with unbounded float values.
            Case concB
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC_B, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_CONCB_CALIBRATION, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                ' This is the same full-range float as the other numeric columns.
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                concB, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' Only the UI text constant marks this column as the variable A concentration.
            Case concA
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC_A, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_CONCA_VARIABLE, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                concA, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' The fixed B concentration gets its own descriptor name, so it is registered
            ' separately from concB.
            Case concBFix
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC_B_FIX, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_CONCB_FIX, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                concBFix, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' Conc1 and conc2 are separate registry entries, each with its own UI text.
            Case conc1
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC_1, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_CONC_1, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue


                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                conc1, _
                                FieldDataVisibility.MethodDefinition)


                Return True

            ' This is the same pattern as conc1, but with the _2 descriptor and text.
            Case conc2
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_CONC_2, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.Concentration, True, _
                            _UITEXT_CONC_2, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                conc2, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' MW1 and MW2 mirror conc1 and conc2, but use MoleculeWeight.
            Case MW1
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_MW_1, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.MoleculeWeight, True, _
                            _UITEXT_MW1, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue

                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                MW1, _
                                FieldDataVisibility.MethodDefinition)
                Return True

            ' This is the last configured name checked; any name that reaches Case Else has
            ' matched none of the twelve.
            Case MW2
                Dim sampleDataObjectId As String = GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME).Id
                Dim dynamicDataDescriptor As DynamicDataDescriptor = New DynamicDataDescriptor( _
                            Id, DynamicDataOwnerType.Command, _DYN_DATA_MW_2, _
                            DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                            DynamicDataType.MoleculeWeight, True, _
                            _UITEXT_MW2, 1, "", False, sampleDataObjectId, SolutionType.Sample)
                Dim vf1 As New FloatRangeValue()
                vf1.Min = Double.MinValue
                vf1.Max = Double.MaxValue


                CreateFieldData(dynamicDataDescriptor, _
                                vf1, _
                                Name, _
                                True, _
                                MW2, _
                                FieldDataVisibility.MethodDefinition)

                Return True
            ' False tells the caller that the name is not a predefined column. No field is created
            ' and no command state changes.
            Case Else
                Return False
        End Select


    End Function

    ''' <summary>
    ''' Appends one child element per option to node, each created through the method document so it
    ''' belongs to that document. Despite the variable's name these are elements, not XML
    ''' attributes, and the boolean options are written as the literal text True or False.
    ''' </summary>
    Private Sub SaveCommandSpecificData(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim attribute As XmlElement
        ' _purpose is written straight from the field, while the evaluation purpose goes through
        ' its property.
        attribute = method.CreateElement(_COMMAND_PURPOSE_ATTRIBUTE_NAME)
        attribute.InnerText = Me._purpose
        node.AppendChild(attribute)

        attribute = method.CreateElement(_COMMAND_EVALUATION_PURPOSE_ATTRIBUTE_NAME)
        attribute.InnerText = Me.EvaluationPurpose
        node.AppendChild(attribute)

        ' This flag decides the shape of RefereableParts: separate numbered inject entries when it
        ' is on, a single inject entry when it is off.
        attribute = method.CreateElement(_COMMAND_USE_SINGLE_CYCLE_KINETICS_ATTRIBUTE_NAME)
        If Me.UseSingleCycleKinetics Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)

        attribute = method.CreateElement(_COMMAND_NUMBER_OF_KINJECTS_ATTRIBUTE_NAME)
        ' Invariant culture keeps the saved count independent of the machine's regional settings.
        attribute.InnerText = _numberOfKinjects.ToString(CultureInfo.InvariantCulture)
        node.AppendChild(attribute)

        ' Each boolean block has the same shape: create the element, choose the literal text, then
        ' append. The elements follow the fixed order of these blocks.
        attribute = method.CreateElement(_COMMAND_USE_PREDIP_ATTRIBUTE_NAME)
        If Me._usePredip Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)


        attribute = method.CreateElement(_COMMAND_USE_MIX_ATTRIBUTE_NAME)
        If Me._useMix Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)


        ' The mix stabilization element is written only when mix is on, so a document saved with
        ' mix off contains no such element at all.
        If (Me._useMix) Then
            attribute = method.CreateElement(_COMMAND_USE_MIX_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If Me._useMixWithStabilizationPeriod Then
                attribute.InnerText = "True"
            Else
                attribute.InnerText = "False"
            End If
            node.AppendChild(attribute)

        End If

        ' Extra wash and extra wash with buffer are saved as two independent elements, so either
        ' can be True regardless of the other.
        attribute = method.CreateElement(_COMMAND_USE_EXTRA_WASH_ATTRIBUTE_NAME)
        If Me._useExtraWash Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)

        attribute = method.CreateElement(_COMMAND_USE_EXTRA_WASH_WITH_BUFFER_ATTRIBUTE_NAME)
        If Me._useExtraWashWithBuffer Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)

        attribute = method.CreateElement(_COMMAND_USE_STABILIZATION_PERIOD_ATTRBUTE_NAME)
        If Me._useStabilizationPeriod Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)

        ' The adaptive wash element is the last child this method appends.
        attribute = method.CreateElement(_COMMAND_USE_ADAPTIVE_WASH_NAME)
        If (Me._useAdaptiveWash) Then
            attribute.InnerText = "True"
        Else
            attribute.InnerText = "False"
        End If
        node.AppendChild(attribute)
    End Sub
    ''' <summary>
    ''' Provides a list of parts of this commands that can be referenced from one command to another.
    ''' </summary>
    Private Function RefereableParts() As KeyValueList
        ' Maps a reference key to the display suffix shown for it. With single cycle kinetics and
        ' _numberOfKinjects = 3, the entries come out in order as INJECT1, DISSTIME1, INJECT2,
        ' DISSTIME2, INJECT3, DISSTIME3. If the count is zero or negative the loop does not run
        ' and the list is empty.
        Dim result As New KeyValueList
        If Me.UseSingleCycleKinetics Then
            For i As Integer = 1 To _numberOfKinjects
                ' Keys are numbered from 1, matching the " - Concentration n" text, so INJECT2
                ' reads " - Concentration 2".
                Dim inject As String = "INJECT" + CStr(i)
                result.Add(inject, " - Concentration " + CStr(i))

                Dim dissTime As String = "DISSTIME" + CStr(i)
                result.Add(dissTime, " - Concentration " + CStr(i) + " - Dissociation Time")


            Next
        Else
            ' Without single cycle kinetics there is exactly one injection, so the key is the
            ' unnumbered INJECT with an empty suffix, plus one DISSTIME entry.
            Dim refereableInject As String = "INJECT"
            result.Add(refereableInject, "")

            Dim disstime As String = "DISSTIME"
            result.Add(disstime, " - Dissociation Time")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only delegates to CreateDynamicData; all the setup order lives there.
    ''' </summary>
    Private Sub CreateInternalDataPlaceholders()
        CreateDynamicData()

    End Sub


    ''' <summary>
    ''' Wraps a descriptor and a value in a FieldData, sets its variability, text and visibility,
    ''' registers it under the descriptor's name and returns it. Callers use the return value when
    ''' they need its Id, as CreateDynamicData does for the solution field.
    ''' </summary>
    Private Function CreateFieldData( _
                    ByVal dynamicDataObject As DynamicDataDescriptor, _
                    ByVal value As ValueBase, _
                    ByVal ownerUiText As String, _
                    ByVal isVariable As Boolean, _
                    ByVal fieldUiText As String, _
                    Optional ByVal visibility As FieldDataVisibility = FieldDataVisibility.MethodDefinition) As FieldData

        ' UiText is set again right after this constructor, with the same fieldUiText that is
        ' passed here.
        Dim data As FieldData = New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)

        data.IsVariable = isVariable
        data.UiText = fieldUiText
        data.Visibility = visibility
        ' The registry key is the descriptor name, not the field's Id. That is why
        ' GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME) in LoadPredefinedColumns returns the
        ' solution field.
        Me.AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)
        Return data
    End Function
    ''' <summary>
    ''' Same as CreateFieldData but builds a SystemData, which gets no owner text, field text or
    ''' visibility. The objects made through it here are position, volume, overfill and dissociation
    ''' end time.
    ''' </summary>
    Private Function CreateSystemData( _
                    ByVal dynamicDataObject As DynamicDataDescriptor, _
                    ByVal value As ValueBase, ByVal isVariable As Boolean) As SystemData

        Dim data As SystemData = New SystemData(dynamicDataObject, value)

        data.IsVariable = isVariable

        ' System data shares the descriptor-name registry with field data.
        Me.AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)
        Return data
    End Function

    ''' <summary>
    ''' Adds variables and constants to the command. 
    ''' </summary>
    Private Sub CreateDynamicData()
        ' Order matters here. The sample-name descriptor and solution field must come first,
        ' because their Id becomes dataClass for the position, volume and overfill descriptors.
        ' The option flags are read last, after every field they update exists.
        Dim dynamicDataDescriptor As DynamicDataDescriptor
        ' Constraints and settings are each fetched once and reused for every value below.
        Dim constraints As KeyValueList = GetCurrentConstraints()
        Dim settings As KeyValueList = GetCurrentSettings()


        'Sample Name 
           dynamicDataDescriptor = New DynamicDataDescriptor( _
                       Id, DynamicDataOwnerType.Command, _DYN_DATA_SAMPLE_NAME, _
                       DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                       DynamicDataType.Solution, True, Nothing, 1, "", True, Nothing, SolutionType.Sample)

        ' fieldValue and dynamicDataDescriptor are reused for each item, and every object keeps
        ' the instance it was created with before the variable is reassigned.
        Dim fieldValue As ValueBase
        Dim dataClass As String

        'Solution
        Dim solutionField As FieldData


        ' The solution field is built on the sample-name descriptor, and its initial text comes
        ' from the solution setting.
        fieldValue = New StringValue()
            CType(fieldValue, StringValue).Value = CType(settings.ItemValue(_SETTINGS_SOLUTION), String)
            solutionField = CreateFieldData( _
                    dynamicDataDescriptor, fieldValue, Name, True, _TEXT_SOLUTION, FieldDataVisibility.MethodDefinition)
            ' Later descriptors that receive dataClass are linked to this solution field. Contact
            ' time, dissociation time, dissociation end time, flow and flow path pass Nothing
            ' instead.
            dataClass = solutionField.Id

        'Position
        dynamicDataDescriptor = New DynamicDataDescriptor( _
               Id, DynamicDataOwnerType.Command, _DYN_DATA_POS, _
               DynamicDataVaries.CanVary, DynamicDataScope.internal, _
               DynamicDataType.Position, True, Nothing, 1, "", True, dataClass, SolutionType.Sample)

        ' The position starts as an empty PositionValue and is registered as variable system data.
        fieldValue = New PositionValue()

        CreateSystemData(dynamicDataDescriptor, fieldValue, True)

        'Volume
        dynamicDataDescriptor = New DynamicDataDescriptor( _
                           Id, DynamicDataOwnerType.Command, _DYN_DATA_VOL, _
                           DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                           DynamicDataType.Generic, False, Nothing, 1, "", True, dataClass, SolutionType.Sample)
        ' All three volume numbers are read from the constraints list. Each CType to Integer
        ' throws if the stored item cannot be converted.
        fieldValue = New IntegerRangeValue( _
                CType(constraints.ItemValue(_SETTINGS_VOLUME), Integer), _
                CType(constraints.ItemValue(_CONSTRAINT_MIN_VOLUME), Integer), _
                CType(constraints.ItemValue(_CONSTRAINT_MAX_VOLUME), Integer))

        CreateSystemData(dynamicDataDescriptor, fieldValue, True)

        'Overfill 
        dynamicDataDescriptor = New DynamicDataDescriptor( _
                          Id, DynamicDataOwnerType.Command, _DYN_DATA_OVERFILL, _
                          DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                          DynamicDataType.Volume, False, Nothing, 1, "", True, dataClass, SolutionType.Sample)
        ' Overfill takes only the _DEFAULT_OVER_FILL constant and reads no settings or
        ' constraints.
        fieldValue = New IntegerRangeValue(_DEFAULT_OVER_FILL)

        CreateSystemData(dynamicDataDescriptor, fieldValue, True)

        'Contact Time
        dynamicDataDescriptor = New DynamicDataDescriptor( _
                    Id, DynamicDataOwnerType.Command, _DYN_DATA_CONTACT_TIME, _
                    DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                    DynamicDataType.Generic, False, Nothing, 1, "", True, Nothing, SolutionType.Sample)
        ' For contact time, the first value comes from settings and the bounds come from
        ' constraints. Unlike volume, this is a user-facing field, created with isVariable False.
        fieldValue = New IntegerRangeValue( _
          CType(settings.ItemValue(_SETTINGS_CONTACT_TIME), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MIN_CONTACT_TIME), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MAX_CONTACT_TIME), Integer))
        CreateFieldData( _
                    dynamicDataDescriptor, fieldValue, Name, False, _TEXT_CONTACT_TIME, FieldDataVisibility.MethodDefinition)

        'Dissociation Time
        dynamicDataDescriptor = New DynamicDataDescriptor( _
                    Id, DynamicDataOwnerType.Command, _DYN_DATA_DISSOCIATION_TIME, _
                    DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                    DynamicDataType.Generic, False, Nothing, 1, "", True, Nothing, SolutionType.Sample)
        fieldValue = New IntegerRangeValue( _
          CType(settings.ItemValue(_SETTINGS_DISSOCIATION_TIME), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MIN_DISSOCIATION_TIME), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MAX_DISSOCIATION_TIME), Integer))

        ' The dissociation time field is created with the same settings-plus-constraints pattern
        ' as contact time.
        CreateFieldData( _
            dynamicDataDescriptor, fieldValue, Name, False, _TEXT_DISSOCIATION_TIME, FieldDataVisibility.MethodDefinition)
        ' The flag is set after the dissociation time field has been registered.
        _useDissociationTime = True

        'Dissociation End Time
        dynamicDataDescriptor = New DynamicDataDescriptor( _
                    Id, DynamicDataOwnerType.Command, _DYN_DATA_RPT_DISSOCIATION_END_TIME, _
                    DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                    DynamicDataType.Generic, False, Nothing, 1, "", True, Nothing, SolutionType.Sample)
        ' Dissociation end time starts as a default IntegerRangeValue with no settings applied.
        fieldValue = New IntegerRangeValue()

        CreateSystemData(dynamicDataDescriptor, fieldValue, True)

        'Flow
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_FLOW, _
                    DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                    DynamicDataType.Generic, False, Nothing, 1, "", True, Nothing, CType(Nothing, SolutionType))

        'Flow field
        fieldValue = New IntegerRangeValue( _
          CType(settings.ItemValue(_SETTINGS_FLOW), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MIN_FLOW), Integer), _
          CType(constraints.ItemValue(_CONSTRAINT_MAX_FLOW), Integer))
        ' The flow and flow path descriptors pass CType(Nothing, SolutionType), which gives the
        ' enum's default value rather than a missing one. Their last constructor argument is
        ' therefore not SolutionType.Sample.
        CreateFieldData(dynamicDataDescriptor, fieldValue, Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)

        'Flow Path field
        dynamicDataDescriptor = New DynamicDataDescriptor(Id, DynamicDataOwnerType.Command, _DYN_DATA_FLOW_PATH, _
                        DynamicDataVaries.CanVary, DynamicDataScope.internal, _
                        DynamicDataType.Generic, False, Nothing, 1, "", True, Nothing, CType(Nothing, SolutionType))

        ' The flow path starts as an empty StringValue, and no setting is applied to it.
        fieldValue = New StringValue()

        ' Flow path is the last field created before the option flags are read.
        CreateFieldData(dynamicDataDescriptor, fieldValue, Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.MethodDefinition)

        ' This is a case-insensitive match against _USED_YES using invariant upper-casing. If the
        ' setting is missing, CType yields Nothing and ToUpperInvariant throws, so this setting
        ' must be present.
        If (CType(settings.ItemValue(_SETTINGS_PREDIP), String).ToUpperInvariant() = _USED_YES.ToUpperInvariant()) Then
            Me._usePredip = True
            ' In every branch below, the flag is stored before the matching Update call, and the
            ' Update call receives the same value.
            UpdatePredipFields(True)
        Else
            Me._usePredip = False
            UpdatePredipFields(False)
        End If

        ' Unlike the other flags, mix uses String.Compare with ignoreCase, which uses the current
        ' culture. A missing setting here does not throw and simply counts as not used.
        If String.Compare(CType(settings.ItemValue(_SETTINGS_USE_MIX_WITH), String), _
                            _USED_YES, True) = 0 Then
            Me._useMix = True
            ' SaveCommandSpecificData writes the mix stabilization element only while _useMix is
            ' True.
            UpdateMixField(True)
        Else
            Me._useMix = False
            UpdateMixField(False)
        End If
 

        ' Extra wash is read with the same invariant upper-case test as predip.
        ' _useExtraWashWithBuffer is not set anywhere in this method.
        If (CType(settings.ItemValue(_SETTINGS_USE_EXTRA_WASH), String).ToUpperInvariant() = _USED_YES.ToUpperInvariant()) Then
            Me._useExtraWash = True
            UpdateExtraWashField(True)
        Else
            Me._useExtraWash = False
            UpdateExtraWashField(False)
        End If


        ' The stabilization period setting follows the same pattern and also throws if the setting
        ' is missing.
        If (CType(settings.ItemValue(_SETTINGS_USE_STABILIZATION_PERIOD), String).ToUpperInvariant() = _USED_YES.ToUpperInvariant()) Then
            Me._useStabilizationPeriod = True
            UpdateStabilizationPeriodField(True)
        Else
            Me._useStabilizationPeriod = False
            UpdateStabilizationPeriodField(False)
        End If
 
        ' Adaptive wash is the last flag taken from settings.
        If (CType(settings.ItemValue(_SETTINGS_USE_ADAPTIVE_WASH), String).ToUpperInvariant() = _USED_YES.ToUpperInvariant()) Then
            Me._useAdaptiveWash = True
            UpdateAdaptiveWashField(True)
        Else
            Me._useAdaptiveWash = False
            UpdateAdaptiveWashField(False)
        End If
        ' This runs last, with False, once every field and flag above exists.
        UpdateDynamicDataDescriptorsSpecificForMergedInjectionPurpose(False)


    End Sub

End Class
