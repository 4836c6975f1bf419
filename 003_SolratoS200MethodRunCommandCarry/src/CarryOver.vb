' Defines a carry-over method command that keeps two fields, a flow rate and a flow path, and uses
' them to produce MDL text, verification messages, detail lines and report points. Initialize must
' run first. It reads the carry-over configuration section and clamps the flow limits to the
' instrument range. It then sets Id and Name, takes the detection adapter, creates both fields
' from the configuration, and fits the flow path to the current detection mode. Most other members
' look fields up by their _DYN_DATA_ keys. When the detection adapter reports a change, the flow
' path is checked against the new mode's allowed values and reset if needed.
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Model
Imports System.Text
Imports Solrato.MessageManagement
Imports System.Collections.Specialized
Imports Solrato.ConfigurationManagement
Imports System.Xml
Imports System.Windows.Forms

Public Class CarryOver
    Inherits Solrato.MethodRun.Model.BaseCommand
    Private Const _COMMAND_NAME As String = "carry"

    ''' <summary>
    ''' Keys of the two fields. CreateFieldData stores each field under its descriptor name, which
    ''' is this text, so GetDataClassifierObject with these constants returns the fields created in
    ''' CreateDynamicData.
    ''' </summary>
    Private Const _DYN_DATA_FLOW_RATE As String = "carry_flowRate"
    Private Const _DYN_DATA_FLOW_PATH As String = "carryflow_path"

    ''' <summary>
    ''' Path of the configuration section that Initialize requests before
    ''' CarryOverConfiguration.Instance is read.
    ''' </summary>
    Private Const CARRY_OVER_CONFIGURATION_SECTION_NAME As String = "commandCarryOver/carryOverConfiguration"
    ''' <summary>
    ''' Keys into CarryOverConfiguration.Instance.Constraints for the flow limits.
    ''' AdjustConfigurationLimits narrows them first, and CreateDynamicData then uses them as the
    ''' IntegerRangeValue bounds.
    ''' </summary>
    Private Const _CONSTRAINT_MIN_FLOW As String = "minFlow"
    Private Const _CONSTRAINT_MAX_FLOw As String = "maxFlow"

    ''' <summary>
    ''' Keys into CarryOverConfiguration.Instance.Settings: the starting flow rate and the contact
    ''' time shown in details and passed to report point MDL.
    ''' </summary>
    Private Const _SETTINGS_FLOW As String = "defaultFlow"
    Private Const _SETTINGS_USED_CONTACT_TIME As String = "usedContactTime"

    Private Const _TEXT_FLOW_RATE As String = "Flow rate (µl/min)"
    Private Const _TEXT_FLOW_PATH As String = "Flow path"
    ''' <summary>
    ''' Message keys, all looked up in the verifyMessages section through MessageManager. The
    ''' flow-path and flow-rate texts take the command's GuiName and the offending value as
    ''' arguments.
    ''' </summary>
    Private Const _VERIFY_MESSAGE_VALUE_IN_CMD As String = "ValueDefinedInCommand"
    Private Const _VERIFY_MESSAGE_FLOW_PATH As String = "InvalidFlowPath"
    Private Const _VERIFY_MESSAGE_SECTION As String = "verifyMessages"
    Private Const _VERIFY_MESSAGE_FLOW_RATE As String = "InvalidFlowRate"
    Private Const _TEXT_VARIES_BY_CYCLE As String = "varies by cycle"

    ''' <summary>
    ''' Delegate for FlowRateChanged event.
    ''' </summary>
    Public Delegate Sub FlowRateChangedEventHandler()

    ''' <summary>
    ''' The FlowRateChanged event is raised when the user chooses to update
    ''' the flow rate value through the GUI.
    ''' </summary>
    Public Event FlowRateChanged As FlowRateChangedEventHandler

    ''' <summary>
    ''' Delegate for FlowPathChanged event.
    ''' </summary>
    Public Delegate Sub FlowPathChangedEventHandler()

    ''' <summary>
    ''' The FlowPathChanged event is raised when the user chooses to update
    ''' the flow path value through the GUI.
    ''' </summary>
    Public Event FlowPathChanged As FlowPathChangedEventHandler

    ''' <summary>
    ''' Declared WithEvents so that _detectionAdapter_DetectionChanged runs whenever this adapter
    ''' raises DetectionChanged. Initialize assigns it from MethodManager.
    ''' </summary>
    Private WithEvents _detectionAdapter As DetectionAdapter


    ''' <summary>
    ''' The flow rate for this command.
    ''' </summary>
    Public Property FlowRate() As Integer
        Get
            ' Goes from the stored classifier through FieldData to its IntegerRangeValue. This
            ' needs the field created by Initialize, and a cast fails if another value type is
            ' stored under this key.
            Return DirectCast(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            ' The event is raised on every assignment, even when the new value equals the old one.
            CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent FlowRateChanged()
        End Set
    End Property

    ''' <summary>
    ''' Text of the flow path field. Assigning it raises FlowPathChanged, and SetFlowPath relies on
    ''' this when it resets the path.
    ''' </summary>
    Public Property FlowPath() As String
        Get
            Return (CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value)
        End Get

        Set(ByVal Value As String)
            CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value = Value
            RaiseEvent FlowPathChanged()
        End Set
    End Property

    ''' <summary>
    ''' Unlike FlowRate, this checks for a missing field and gives False instead of failing, so it
    ''' can be read before Initialize has created the fields.
    ''' </summary>
    Public ReadOnly Property IsFlowRateVariable() As Boolean
        Get
            Dim fldData As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
            If fldData Is Nothing Then
                Return False
            Else
                Return fldData.IsVariable
            End If
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds the MDL block from a leading newline, a Flow line, an INJECTID line, a Flowpath line,
    ''' a "* CarryOver" marker and the report point code. For example, a fixed rate of 30 gives
    ''' "Flow 30" and "* CarryOver 30". A variable rate puts the field's ParameterIdentifier in both
    ''' places instead.
    ''' </summary>
    Public Overrides Function GenerateMDLCode() As String

        Dim reportPointMDLCode As String
        Dim flowRateOrVariable As String
        Dim settings As KeyValueList = CarryOverConfiguration.Instance.Settings

        ' Chr(34) is a double quote, so the identifier is written quoted, as in INJECTID
        ' "Carry_over_2".
        Dim injectId As String = String.Concat("INJECTID ", Chr(34), GetIdentifierForMethod(), Chr(34))

        If GetDataClassifierObject(_DYN_DATA_FLOW_RATE).IsVariable Then
            flowRateOrVariable = CType(GetDataClassifierObject(_DYN_DATA_FLOW_RATE), FieldData).ParameterIdentifier
        Else
            ' The integer is implicitly converted to its decimal text, for example 30 becomes
            ' "30".
            flowRateOrVariable = FlowRate
        End If

        Dim retVal As String = String.Concat("", System.Environment.NewLine, "Flow ", flowRateOrVariable, System.Environment.NewLine)
        retVal &= String.Concat(injectId, System.Environment.NewLine)
        ' The Flowpath text comes from the detection settings through GetFlowPathMDLCode, not from
        ' the FlowPath property.
        retVal &= String.Concat("Flowpath ", GetFlowPathMDLCode(), System.Environment.NewLine)
        retVal &= String.Concat("* CarryOver ", flowRateOrVariable)

        ' Report point code is generated by the cycle the command belongs to. It takes this
        ' command's Id, the INJECT part from RefereableParts, and the configured contact time.
        reportPointMDLCode = CycleReference.GenerateReportPointMDLCode(Me.Id, CStr(Me.RefereableParts.ItemValue("INJECT")), Nothing, settings.ItemValue(_SETTINGS_USED_CONTACT_TIME))
        retVal &= String.Concat(System.Environment.NewLine, reportPointMDLCode, System.Environment.NewLine)
        Return retVal
    End Function

    Public Overrides Function GetKeyWords() As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds the flow rate's ParameterIdentifier, with a leading space, only when the flow rate is a
    ''' variable. The flow path is never included. A fixed rate gives back the initial value
    ''' unchanged.
    ''' </summary>
    Public Overrides Function GetParamCode() As String

        Dim paramCode As String = ""
        Dim flowRateField As FieldData

        flowRateField = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
        If flowRateField.IsVariable Then
            paramCode = paramCode & " " & flowRateField.ParameterIdentifier
        End If

        Return paramCode
    End Function

    ''' <summary>
    ''' Same pattern as GetParamCode, but uses VariableIdentifier, so the parameter list and the
    ''' template list stay in step for the variable flow rate.
    ''' </summary>
    Public Overrides Function GetTemplateCode() As String


        Dim flowRateField As FieldData
        Dim templateCode As String = ""

        flowRateField = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
        If flowRateField.IsVariable Then
            templateCode = templateCode & " " & flowRateField.VariableIdentifier
        End If

        Return templateCode
    End Function

    Public Overrides Sub HideCommand()

    End Sub

    ''' <summary>
    ''' The order of steps matters. Limits are clamped before the fields are built, so the
    ''' IntegerRangeValue gets the narrowed bounds. Id and Name are set before CreateDynamicData,
    ''' because the descriptors and the owner text use them. The detection adapter is assigned
    ''' before SetFlowPath, which reads it.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        ' A failure to get the section is written to the console and rethrown, so
        ' initialization stops before reading CarryOverConfiguration.Instance.
        Try
            Dim configSection As Object = ConfigurationManager.Instance.GetSection(CARRY_OVER_CONFIGURATION_SECTION_NAME)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw
        End Try

        ' Must come before CreateInternalDataPlaceholders, because CreateDynamicData reads the
        ' same constraint entries that this call adjusts.
        AdjustConfigurationLimits()

        Me.Id = id
        Me.Name = CarryOverConfiguration.Instance.carryOverName
        Me.CommandRuleType = CarryOverConfiguration.Instance.ruleType

        ' Assigning the WithEvents field also connects the DetectionChanged handler for this
        ' adapter.
        _detectionAdapter = MethodManager.Instance.GetDetectionAdapter
        CreateInternalDataPlaceholders()
        ' Makes the new flow path field hold a value the current detection mode allows.
        Me.SetFlowPath()
    End Sub

    Public Overrides Sub PrintTemplate()

    End Sub

    Public Overrides ReadOnly Property Refereable() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The control takes both this command and the parent control. Only construction and Show are
    ''' done here.
    ''' </summary>
    Public Overrides Sub ShowCommand(ByVal parentControl As Control)
        Dim carryOverControl As New CarryOverControl(Me, parentControl)
        carryOverControl.Show()
    End Sub

    ''' <summary>
    ''' In run mode, both fields are checked unconditionally. In any other mode, a Nothing
    ''' userDefinedVariables list first triggers an unconditional check. The conditional check then
    ''' always runs and skips fields named in userDefinedVariables. Each failing check appends to
    ''' message, and the result is False if any check failed.
    ''' </summary>
    Public Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As verificationMode) As Boolean
        Dim allOk As Boolean = True
        If verifyMode = BaseCommand.verificationMode.runMode Then
            If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                allOk = False
            End If
        Else
            If userDefinedVariables Is Nothing Then
                If Not VerifyMethodVariables(True, fieldList, methodValues, userDefinedVariables, message) Then
                    allOk = False
                End If
            End If
            If Not VerifyMethodVariables(False, fieldList, methodValues, userDefinedVariables, message) Then
                allOk = False
            End If
        End If
        Return allOk
    End Function

    ''' <summary>
    ''' Flow rate is checked only when it is fixed, because a variable rate has no stored value to
    ''' test. The non-short-circuit And means VerifyFlowPath always runs, so both messages are
    ''' collected.
    ''' </summary>
    Public Overrides Function Verify(ByRef message As System.Text.StringBuilder) As Boolean
        Dim ok As Boolean = True
        If Not IsFlowRateVariable Then
            ok = VerifyFieldData(True, _DYN_DATA_FLOW_RATE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, Nothing, Nothing, Nothing, message) = 0
        End If
        Return VerifyFlowPath(True, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, Nothing, Nothing, Nothing, message) = 0 And ok
    End Function

    ''' <summary>
    ''' Builds one entry per referable part. The key joins Id, a colon and the part's value. The
    ''' display text is GuiName followed by that value.
    ''' </summary>
    Public Overrides Function GetRefereableParts() As KeyValueList
        Dim returnList As KeyValueList
        Dim localRefList As KeyValueList
        Dim i As Integer

        returnList = New KeyValueList
        localRefList = Me.RefereableParts
        For i = 0 To localRefList.Count - 1
            returnList.Add(String.Concat(Me.Id, ":", localRefList.Item(i).Value), String.Concat(GuiName, localRefList.Item(i).Value))
        Next
        Return returnList
    End Function

    ''' <summary>
    ''' Enumerates the command itself as a dictionary of DictionaryEntry items. Every stored
    ''' classifier is returned, grouped under this command's Id.
    ''' </summary>
    Public Overrides Function GetAllFields() As FieldDataContainer
        Dim fields As New ArrayList
        Dim myEntry As DictionaryEntry

        For Each myEntry In Me
            fields.Add(myEntry.Value)
        Next

        Dim returnConteiner As New FieldDataContainer
        returnConteiner.Add(Me.Id, fields)
        Return returnConteiner

    End Function

    Public Overrides Function GetCalculatedSystemDataValues(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As KeyValueList
        Return Nothing
    End Function

    Public Overrides Function GetFields() As FieldDataContainer
        Dim fields As New ArrayList
        Dim myEntry As DictionaryEntry

        For Each myEntry In Me
            If TypeOf myEntry.Value Is FieldData Then
                ' Only MayNotVary fields are returned. The two fields created
                ' in CreateDynamicData are CanVary and are not selected.
                If CType(myEntry.Value, FieldData).DynamicDataDescriptor.Varies = DynamicDataVaries.MayNotVary Then
                    fields.Add(myEntry.Value)
                End If
            End If
        Next

        Dim returnConteiner As New FieldDataContainer
        returnConteiner.Add(Me.Id, fields)
        Return returnConteiner

    End Function


    ''' <summary>
    ''' Every entry is cast to DataClassifierBase, so anything stored in the command must derive
    ''' from it. Only entries marked IsVariable are collected, under this command's Id.
    ''' </summary>
    Public Overrides Function GetVariables() As FieldDataContainer
        Dim variables As New ArrayList
        Dim myEntry As DictionaryEntry

        For Each myEntry In Me
            If CType(myEntry.Value, DataClassifierBase).IsVariable Then
                variables.Add(myEntry.Value)
            End If
        Next

        Dim returnContainer As New FieldDataContainer
        returnContainer.Add(Me.Id, variables)
        Return returnContainer

    End Function

    ''' <summary>
    ''' The command asks for a data collection rate of 1.
    ''' </summary>
    Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides Function GetCommandSpecificInformation(ByVal commandValues As KeyValueList, ByVal methodValues As KeyValueList) As Object
        Return Nothing
    End Function

    Public Overrides Function GetCommandDataForCycle(ByVal commandValues As KeyValueList) As KeyValueList
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one line per detail: the configured contact time, then flow rate and flow path. Each
    ''' uses the field's UiText, set in CreateFieldData. Examples are "Flow rate (µl/min): 30" for a
    ''' fixed rate and "Flow path: varies by cycle" for a variable path.
    ''' </summary>
    Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
        Dim returnCollection As New StringCollection
        Dim detailField As FieldData

        returnCollection.Add(String.Concat("Contact time (s): ", CarryOverConfiguration.Instance.Settings.ItemValue(_SETTINGS_USED_CONTACT_TIME)))

        detailField = GetDataClassifierObject(_DYN_DATA_FLOW_RATE)
        If detailField.IsVariable Then
            returnCollection.Add(String.Concat(detailField.UiText, ": ", _TEXT_VARIES_BY_CYCLE))
        Else
            returnCollection.Add(String.Concat(detailField.UiText, ": ", FlowRate))
        End If

        detailField = GetDataClassifierObject(_DYN_DATA_FLOW_PATH)
        If detailField.IsVariable Then
            returnCollection.Add(String.Concat(detailField.UiText, ": ", _TEXT_VARIES_BY_CYCLE))
        Else
            returnCollection.Add(String.Concat(detailField.UiText, ": ", FlowPath))
        End If
        Return returnCollection

    End Function

    Public Overrides Function GetCommandSummary() As String
        Return ""
    End Function

    ''' <summary>
    ''' Field values are restored by the base class from the XML node. Only methodRunVersion is
    ''' passed on; commandVersionInLoadedMethod is not used here.
    ''' </summary>
    Public Overrides Sub LoadCommand(ByVal commandVersionInLoadedMethod As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)

        Me.LoadDataClassifierObjects(node, methodRunVersion)

    End Sub


    ''' <summary>
    ''' Writes the stored fields under the given node through the base class.
    ''' </summary>
    Public Overrides Sub SaveCommand(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)

        Me.SaveDataClassifierObjects(method, node)

    End Sub

    Public Overrides Sub SetDefaultValues(ByVal defaultValuesList As KeyValueList)

    End Sub

    Public Overrides Sub SetVariableValues(ByVal variableValuesList As KeyValueList)

    End Sub

    ''' <summary>
    ''' Gives the flow path values allowed by the adapter's Detection setting. Single allows only
    ''' "-". Dual and Multi allow each available value of the FlowCellDual or FlowCellMulti set, in
    ''' order. Any other mode gives an empty list, so no path passes VerifyFlowPath.
    ''' </summary>
    Friend Function GetCurrentFlowPathValues() As ArrayList
        Dim retVal As ArrayList = New ArrayList
        Dim detVal As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
        If detVal.Value.ToString.Equals("Single") Then
            retVal.Add("-")
        ElseIf detVal.Value.ToString.Equals("Dual") Then
            Dim flowCellAvailableSets As StaticSetValue = _detectionAdapter.GetDetectionValue("FlowCellDual").Value
            ' With an empty set this becomes -1, so the loop below does not run and the list stays
            ' empty.
            Dim lastValueIndex As Integer = flowCellAvailableSets.AvailableValues.Count - 1
            For n As Integer = 0 To lastValueIndex
                retVal.Add(CType(flowCellAvailableSets.AvailableValues.Item(n).Value, String))
            Next
        ElseIf detVal.Value.ToString.Equals("Multi") Then
            Dim flowCellAvailableSets As StaticSetValue = _detectionAdapter.GetDetectionValue("FlowCellMulti").Value
            Dim lastValueIndex As Integer = flowCellAvailableSets.AvailableValues.Count - 1
            For n As Integer = 0 To lastValueIndex
                retVal.Add(CType(flowCellAvailableSets.AvailableValues.Item(n).Value, String))
            Next
        End If
        Return retVal
    End Function

    Public Overrides Function GetFieldByEnum(ByVal enumType As Integer) As DataClassifierBase
        Return Nothing
    End Function

    ''' <summary>
    ''' Report points are built from configuration through AddReportPoints, which needs
    ''' CycleReference to be set.
    ''' </summary>
    Public Overrides Sub CreatePredefinedReportPoints()
        AddReportPoints()
    End Sub

    ''' <summary>
    ''' The only referable part is INJECT. GenerateMDLCode reads it, and GetRefereableParts
    ''' publishes it.
    ''' </summary>
    Private Function RefereableParts() As KeyValueList
        Dim retList As KeyValueList = New KeyValueList
        retList.Add("INJECT", "")

        Return retList
    End Function


    Private Sub CreateInternalDataPlaceholders()
        CreateDynamicData()
    End Sub


    ''' <summary>
    ''' Creates the two CanVary, internal fields, both fixed at first (isVariable False) and shown
    ''' at method definition. Flow rate starts at the configured default and is bounded by the
    ''' already adjusted min and max. Flow path starts as a new StringValue until SetFlowPath gives
    ''' it a value.
    ''' </summary>
    Private Sub CreateDynamicData()
        Dim constraints As KeyValueList = CarryOverConfiguration.Instance.Constraints
        Dim settings As KeyValueList = CarryOverConfiguration.Instance.Settings
        Dim dynamicDataObject As DynamicDataDescriptor
        Dim value As ValueBase

        ' Initialise the Flow
        dynamicDataObject = New DynamicDataDescriptor(Me.Id,
                                                DynamicDataOwnerType.Command,
                                                _DYN_DATA_FLOW_RATE,
                                                DynamicDataVaries.CanVary,
                                                DynamicDataScope.internal,
                                                DynamicDataType.Generic,
                                                False,
                                                Nothing,
                                                1,
                                                "CarryOver",
                                                True,
                                                Nothing,
                                                SolutionType.NotASolution)
        ' The arguments are the default, the minimum and the maximum. CInt throws if a
        ' configuration entry is not numeric.
        value = New IntegerRangeValue(CInt(settings.ItemValue(_SETTINGS_FLOW)),
                                 CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)),
                                 CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOw)))
        CreateFieldData(dynamicDataObject, value, Me.Name, False, _TEXT_FLOW_RATE, FieldDataVisibility.MethodDefinition)

        ' Initialise the Flow path
        dynamicDataObject = New DynamicDataDescriptor(Me.Id,
                                                DynamicDataOwnerType.Command,
                                                _DYN_DATA_FLOW_PATH,
                                                DynamicDataVaries.CanVary,
                                                DynamicDataScope.internal,
                                                DynamicDataType.Generic,
                                                False,
                                                Nothing,
                                                1,
                                                "CarryOver",
                                                True,
                                                Nothing,
                                                SolutionType.NotASolution)
        value = New StringValue
        CreateFieldData(dynamicDataObject, value, Me.Name, False, _TEXT_FLOW_PATH, FieldDataVisibility.MethodDefinition)

    End Sub


    ''' <summary>
    ''' Replaces spaces in Name and appends NameIdentifier. For example, Name "Carry over" with
    ''' NameIdentifier 2 gives "Carry_over_2".
    ''' </summary>
    Private Function GetIdentifierForMethod() As String

        Return Me.Name.Replace(" ", "_") & "_" & CStr(Me.NameIdentifier)

    End Function

    ''' <summary>
    ''' Builds a FieldData and stores it in the base dictionary under its descriptor name. Later
    ''' lookups by the _DYN_DATA_ constants depend on this.
    ''' </summary>
    Private Function CreateFieldData(ByVal dynamicDataObject As DynamicDataDescriptor, ByVal value As ValueBase, _
                        ByVal ownerUiText As String, ByVal isVariable As Boolean, _
                        ByVal fieldUiText As String, ByVal visibility As FieldDataVisibility) As FieldData
        Dim data As FieldData

        data = New FieldData(dynamicDataObject, value, ownerUiText, fieldUiText)
        data.IsVariable = isVariable
        data.UiText = fieldUiText
        data.Visibility = visibility
        MyBase.AddDataClassifierObject(data.DynamicDataDescriptor.Name, data)

        Return data
    End Function

    ''' <summary>
    ''' Reads a fresh adapter from MethodManager, not _detectionAdapter. Single uses the
    ''' DetectionSingle value as it is. Dual maps "1,2" and "2-1" to "1,2", and "3,4" and "4-3" to
    ''' "3,4". Multi always gives "1,2,3,4". Any other Dual value, or an unknown mode, leaves
    ''' mdlFlowPath at its initial value.
    ''' </summary>
    Private Function GetFlowPathMDLCode() As String
        Dim mdlFlowPath As String = ""
        Dim detAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter
        Dim detVal As DataClassifierBase = detAdapter.GetDetectionValue("Detection")
        Dim flowCellDetectionVal As DataClassifierBase
        If detVal.Value.ToString.Equals("Single") Then
            flowCellDetectionVal = detAdapter.GetDetectionValue("DetectionSingle")
            mdlFlowPath = CType(flowCellDetectionVal.Value, StaticSetValue).Value
        ElseIf detVal.Value.ToString.Equals("Dual") Then
            flowCellDetectionVal = detAdapter.GetDetectionValue("DetectionDual")
            If (CType(flowCellDetectionVal.Value, StaticSetValue).Value.Equals("1,2") Or _
                        CType(flowCellDetectionVal.Value, StaticSetValue).Value.Equals("2-1")) Then
                mdlFlowPath = "1,2"
            ElseIf (CType(flowCellDetectionVal.Value, StaticSetValue).Value.Equals("3,4") Or _
                        CType(flowCellDetectionVal.Value, StaticSetValue).Value.Equals("4-3")) Then
                mdlFlowPath = "3,4"
            End If
        ElseIf detVal.Value.ToString.Equals("Multi") Then
            flowCellDetectionVal = detAdapter.GetDetectionValue("DetectionMulti")
            mdlFlowPath = "1,2,3,4"
        End If
        Return mdlFlowPath
    End Function


    ''' <summary>
    ''' Returns 0 or 1 instead of a Boolean, so VerifyMethodVariables can add results. The check
    ''' runs when forced, or when the flow path is not a user-defined variable. It fails when the
    ''' stored path is not among GetCurrentFlowPathValues, and appends a message built from GuiName
    ''' and the stored path.
    ''' </summary>
    Private Function VerifyFlowPath(ByVal unconditionalVerification As Boolean, ByVal messageSection As String, ByVal messageKey As String, _
    ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, _
    ByRef message As StringBuilder) As Integer

        Dim errorText As StringBuilder
        Dim formattedMessage As String

        Dim result As Boolean = True
        Dim faultyFieldValue As String
        Dim args(1) As String

        errorText = New StringBuilder
        errorText.Length = 0

        If (Not IsFieldUserDefined(userDefinedVariables, _DYN_DATA_FLOW_PATH)) Or unconditionalVerification Then

            faultyFieldValue = CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value

            ' GetCurrentFlowPathValues is queried on every call, so the test follows the detection
            ' mode in effect at verify time.
            If Not Me.GetCurrentFlowPathValues.Contains(faultyFieldValue) Then
                result = False
                args(0) = Me.GuiName
                args(1) = faultyFieldValue
                formattedMessage = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
                message.Append(formattedMessage & " " & errorText.ToString & System.Environment.NewLine)
            End If

        End If

        If result = True Then
            Return 0
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' A Nothing list means no field is user-defined. Otherwise the match uses the field's Id, not
    ''' the _DYN_DATA_ key passed in.
    ''' </summary>
    Private Function IsFieldUserDefined(ByVal userDefinedVariables As StringCollection, ByVal dynamicData As String) As Boolean
        If userDefinedVariables Is Nothing Then
            Return False
        Else
            Return userDefinedVariables.Contains(Me.GetDataClassifierObject(dynamicData).Id)
        End If
    End Function
    ''' <summary>
    ''' Adds the 0 or 1 results of both checks. The + operator evaluates both sides, so a flow path
    ''' message is still collected when the flow rate has already failed.
    ''' </summary>
    Private Function VerifyMethodVariables(ByVal runMode As Boolean, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder) As Boolean
        If VerifyFieldData(runMode, _DYN_DATA_FLOW_RATE, "", _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_RATE, fieldList, methodValues, userDefinedVariables, message) + _
        VerifyFlowPath(runMode, _VERIFY_MESSAGE_SECTION, _VERIFY_MESSAGE_FLOW_PATH, fieldList, methodValues, userDefinedVariables, message) > 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' A variable field is checked against the value the variable dialog supplied in fieldList
    ''' under the field's Id, or against Nothing when there is no list. A fixed field is checked
    ''' with the overload that verifies its own stored value. Returns 0 on success and 1 on failure.
    ''' </summary>
    Private Function VerifyFieldData(ByVal unconditionalVerification As Boolean, ByVal dynamicData As String, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder) As Integer
        Dim faultyFieldData As FieldData
        Dim result As Boolean = True

        ' if the field in question is user-defined, we know that it will be checked when verifying the variable values
        If (Not Me.IsFieldUserDefined(userDefinedVariables, dynamicData)) Or unconditionalVerification Then
            faultyFieldData = Me.GetDataClassifierObject(dynamicData)

            ' If field is variable we need to check if there is a corresponding value in the KeyValueList returned from the variable dialog
            If faultyFieldData.IsVariable Then
                If Not fieldList Is Nothing Then
                    If Not Me.VerifyValue(faultyFieldData, optionalMessageArgument, CStr(fieldList.ItemValue(faultyFieldData.Id)), messageSection, messageKey, message) Then
                        result = False
                    End If
                Else
                    If Not Me.VerifyValue(faultyFieldData, optionalMessageArgument, Nothing, messageSection, messageKey, message) Then
                        result = False
                    End If
                End If
            Else
                If Not Me.VerifyValue(faultyFieldData, optionalMessageArgument, messageSection, messageKey, message) Then
                    result = False
                End If
            End If
        End If

        If result = True Then
            Return 0
        Else
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Checks the given text with the field value's Verify. On failure it appends the formatted
    ''' message, the error details, and, for a fixed field, a note naming the cycle, then a newline.
    ''' message is passed ByVal, but a StringBuilder is a reference type, so these appends reach the
    ''' caller's builder.
    ''' </summary>
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal value As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As System.Text.StringBuilder) As Boolean
        Dim ErrorText As StringBuilder
        Dim FormattedMessage As String
        Dim args(2) As String

        Dim result As Boolean
        ErrorText = New StringBuilder
        args(0) = Me.GuiName
        args(1) = value
        args(2) = optionalMessageArgument

        result = field.Value.Verify(value, ErrorText)
        If result = False Then
            'get the message
            FormattedMessage = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            ' Collect all verifications errors probably caused by not passing min, max in the call to VerifyValue 
            message.Append(FormattedMessage)
            ' Error details
            message.Append(" " & ErrorText.ToString)
            ' Add "value defined in command" to messagestring if the value comes from the command
            If Not field.IsVariable And TypeOf (field) Is FieldData Then
                ' The second message takes two arguments, so the array is shrunk from three to two
                ' before being refilled.
                ReDim args(1)
                args(0) = Me.GuiName
                args(1) = (Me.CycleReference.name)
                FormattedMessage = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(FormattedMessage)
            End If
            message.Append(System.Environment.NewLine)
        Else
            result = True
        End If

        Return result
    End Function

    ' Overloaded function
    Private Function VerifyValue(ByVal field As FieldData, ByVal optionalMessageArgument As String, ByVal messageSection As String, ByVal messageKey As String, ByVal message As System.Text.StringBuilder) As Boolean
        Dim ErrorText As StringBuilder
        Dim FormattedMessage As String
        Dim args(2) As String

        Dim result As Boolean
        ErrorText = New StringBuilder
        args(0) = Me.GuiName
        args(1) = field.Value.ToString
        args(2) = optionalMessageArgument

        result = field.Value.Verify(ErrorText)
        If result = False Then
            'get the message
            FormattedMessage = MessageManager.Instance.GetMessageText(messageSection, messageKey, args)
            ' Collect all verifications errors probably caused by not passing min, max in the call to VerifyValue 
            message.Append(FormattedMessage)
            ' Error details
            message.Append(" " & ErrorText.ToString)
            ' Add "value defined in command" to messagestring if the value comes from the command
            If Not field.IsVariable And TypeOf (field) Is FieldData Then
                ReDim args(1)
                args(0) = Me.GuiName
                args(1) = (Me.CycleReference.name)
                FormattedMessage = " " & MessageManager.Instance.GetMessageText(messageSection, _VERIFY_MESSAGE_VALUE_IN_CMD, args)
                message.Append(FormattedMessage)
            End If
            message.Append(System.Environment.NewLine)
        Else
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Does nothing while the current path is allowed. Otherwise it picks a default for the
    ''' detection mode: "-", "Both" or "1,2,3,4". The value goes through the FlowPath property, so
    ''' FlowPathChanged is raised. An unknown mode leaves the path unchanged.
    ''' </summary>
    Private Sub SetFlowPath()
        Dim currentFlowPath As String = DirectCast(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        If Not Me.GetCurrentFlowPathValues.Contains(currentFlowPath) Then
            Dim detVal As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If detVal.Value.ToString.Equals("Single") Then
                Me.FlowPath = "-"
            ElseIf detVal.Value.ToString.Equals("Dual") Then
                Me.FlowPath = "Both"
            ElseIf detVal.Value.ToString.Equals("Multi") Then
                Me.FlowPath = "1,2,3,4"
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each configured report point node, this reads its attributes and maps the text values
    ''' case-insensitively to CycleAdapter enums, with -1 when none matches. It then finds a name
    ''' not yet used in this command's cycle and adds the point, tagged with this command's Id and
    ''' GuiName.
    ''' </summary>
    Private Sub AddReportPoints()

        Dim rpNode As XmlNode
        Dim rpCustomName As String
        Dim rpName As String = ""
        Dim rpTime As Integer
        Dim rpLocation As CycleAdapter.TypeBeforeAfter
        Dim rpPosition As CycleAdapter.TypeStartEnd
        Dim rpCommandPart As String
        Dim rpReportPointWindow As Integer
        Dim rpBaseLineType As CycleAdapter.TypeBaseLine

        Dim currentCycleAdapter As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(Me.CycleReference.Id)

        For i As Integer = 0 To CarryOverConfiguration.Instance.ReportPoints.Count - 1
            rpNode = CarryOverConfiguration.Instance.ReportPoints.Item(i)
            rpCustomName = rpNode.Attributes("name").Value
            ' The attribute text is implicitly converted to Integer, which throws if it is not
            ' numeric. The window value below is converted the same way.
            rpTime = rpNode.Attributes("time").Value
            If rpNode.Attributes("beforeAfter").Value.ToUpper.Equals("BEFORE") Then
                rpLocation = CycleAdapter.TypeBeforeAfter.beforeInject
            ElseIf rpNode.Attributes("beforeAfter").Value.ToUpper.Equals("AFTER") Then
                rpLocation = CycleAdapter.TypeBeforeAfter.afterInject
            Else
                rpLocation = -1
            End If
            If rpNode.Attributes("startEnd").Value.ToUpper.Equals("START") Then
                rpPosition = CycleAdapter.TypeStartEnd.injectStart
            ElseIf rpNode.Attributes("startEnd").Value.ToUpper.Equals("END") Then
                rpPosition = CycleAdapter.TypeStartEnd.injectEnd
            Else
                rpPosition = -1
            End If
            rpCommandPart = rpNode.Attributes("commandPart").Value
            rpReportPointWindow = rpNode.Attributes("window").Value
            If rpNode.Attributes("baseline").Value.ToUpper.Equals("YES") Then
                rpBaseLineType = CycleAdapter.TypeBaseLine.Yes
            ElseIf rpNode.Attributes("baseline").Value.ToUpper.Equals("NO") Then
                rpBaseLineType = CycleAdapter.TypeBaseLine.No
            Else
                rpBaseLineType = -1
            End If

            ' Finds the first free name. If "Baseline" is taken, the loop tries "Baseline_2", then
            ' "Baseline_3", and so on. i2 goes from 1 to 2 on the first collision, so "_1" is
            ' never produced.
            Dim exit_loop As Boolean = False
            Dim i2 As Integer = 1
            While Not exit_loop
                If i2 = 1 Then
                    If Not currentCycleAdapter.ReportPointNameExist(rpCustomName) Then
                        exit_loop = True
                        rpName = rpCustomName
                    Else
                        i2 += 1
                    End If
                Else
                    If Not currentCycleAdapter.ReportPointNameExist(rpCustomName + "_" + CStr(i2)) Then
                        exit_loop = True
                        rpName = rpCustomName + "_" + CStr(i2)
                    Else
                        i2 += 1
                    End If
                End If
            End While
            currentCycleAdapter.AddReportPoint(rpName, rpTime, rpLocation, rpPosition, Me.Id, Me.GuiName,
                                        rpCommandPart, rpReportPointWindow, rpBaseLineType, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Narrows the configured flow range to the instrument range from CmdIfcReader, and only ever
    ''' tightens it. Config 1..100 with instrument 5..80 becomes 5..80, while config 10..50 stays
    ''' 10..50. The new limits are written back into the Constraints list, which CreateDynamicData
    ''' then reads.
    ''' </summary>
    Private Sub AdjustConfigurationLimits()

        Dim flowRateMinLimit As Int32
        Dim flowRateMaxLimit As Int32

        Dim constraints As KeyValueList = CarryOverConfiguration.Instance.Constraints

        MethodManager.Instance.CmdIfcReader.GetFlowRange(flowRateMinLimit, flowRateMaxLimit)
        If CInt(constraints.ItemValue(_CONSTRAINT_MIN_FLOW)) < flowRateMinLimit Then
            constraints.ItemValue(_CONSTRAINT_MIN_FLOW) = flowRateMinLimit
        End If
        If CInt(constraints.ItemValue(_CONSTRAINT_MAX_FLOw)) > flowRateMaxLimit Then
            constraints.ItemValue(_CONSTRAINT_MAX_FLOw) = flowRateMaxLimit
        End If

    End Sub

    ''' <summary>
    ''' After a detection change, the current flow path may no longer be allowed, so SetFlowPath
    ''' checks it and resets it if needed.
    ''' </summary>
    Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
        Me.SetFlowPath()
    End Sub

End Class
