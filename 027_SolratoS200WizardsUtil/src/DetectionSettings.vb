' Registers the method's detection fields with the shared detection adapter. Each field is a
' FieldData holding a StaticSetValue, which carries a default value and the list of values it
' allows. DetectionHandler reads these entries back by key. It uses the literal "Detection" for
' the mode, and the names of its Detection enum members (DetectionSingle, DetectionDual,
' DetectionMulti) for the per-mode flow cell lists. These keys and the "Single", "Dual" and
' "Multi" values must therefore stay spelled exactly as here. This method must run before
' DetectionHandler looks anything up, because those calls cast the fetched entry's value directly.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util


''' <summary>
''' Contains only a shared method and keeps no state between calls.
''' </summary>
Public Class DetectionSettings


#Region "Constructors"

    ''' <summary>
    ''' Adds seven entries in a fixed sequence. Each one builds a descriptor and wraps it in a
    ''' FieldData that is not variable and is visible in the method definition. It then attaches the
    ''' allowed values and the default, and registers the entry under the same name the descriptor
    ''' uses.
    ''' </summary>
    Public Shared Sub AddMethodRunDetectionSettings()
        Dim detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter()

        ' detection
        Dim attributes As New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "Detection", _
                                                    DynamicDataVaries.MayNotVary, DynamicDataScope.internal, _
                                                    DynamicDataType.Generic, False, "", 0, "", True, _
                                                    Nothing, SolutionType.NotASolution)
        Dim detection As New FieldData(attributes, Nothing, "", "Detection")
        detection.IsVariable = False
        detection.UiText = "Detection"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        Dim availableValues As New KeyValueList

        availableValues.Add("Single", "Single")
        availableValues.Add("Dual", "Dual")
        availableValues.Add("Multi", "Multi")
        ' The default mode is "Multi", which GetSelectedDetection maps to
        ' Detection.DetectionMulti. Any string outside the three listed would map to
        ' Detection.None, and GetAvailableFlowCellValues throws ArgumentOutOfRangeException for
        ' None.
        detection.Value = New StaticSetValue("Multi", availableValues)
        detectionAdapter.AddDetectionValue("Detection", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add single detection
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "DetectionSingle", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "DetectionSingle")
        detection.IsVariable = False
        detection.UiText = "Detection single"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        availableValues.Add("1", "1")
        availableValues.Add("2", "2")
        availableValues.Add("3", "3")
        availableValues.Add("4", "4")
        ' The empty entry lets each per-mode flow cell start unset. GetDetectionForFlowCell
        ' returns None for an empty string before searching any list, and the GxP list method
        ' removes the empty key before returning.
        availableValues.Add("", "")
        ' Because the default is empty, GetSelectedFlowCell returns "" right after setup. The
        ' first UpdateDetectionData call with any non-empty flow cell therefore passes its
        ' inequality check and updates the values.
        detection.Value = New StaticSetValue("", availableValues)
        detectionAdapter.AddDetectionValue("DetectionSingle", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add dual detection
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "DetectionDual", DynamicDataVaries.MayNotVary, DynamicDataScope.internal, DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "DetectionDual")
        detection.IsVariable = False
        detection.UiText = "Detection dual"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        ' "1,2" and "3,4" also appear under FlowCellMulti. However, GetDetectionForFlowCell
        ' searches the DetectionMulti list, not FlowCellMulti, so selecting "1,2" resolves to dual
        ' detection.
        availableValues.Add(DetectionHandler.MULTI_DETECTION_1_2_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_1_2_COMMAND_FLOWPATH)
        availableValues.Add(DetectionHandler.MULTI_DETECTION_3_4_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_3_4_COMMAND_FLOWPATH)
        ' IsReferenceSubtractionFlowPath treats any entry containing "-" as reference subtraction.
        ' For example, selecting "2-1" under dual detection gives capture commands the "Second"
        ' flow path, while "1,2" has no dash and gives "Both". In GxP mode, the dual list is
        ' narrowed to entries on the same side of this dash test as the current selection.
        availableValues.Add("2-1", "2-1")
        availableValues.Add("4-3", "4-3")
        availableValues.Add("", "")
        detection.Value = New StaticSetValue("", availableValues)
        detectionAdapter.AddDetectionValue("DetectionDual", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add Multi detection
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "DetectionMulti", _
                                               DynamicDataVaries.MayNotVary, DynamicDataScope.internal, _
                                               DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "DetectionMulti")
        detection.IsVariable = False
        detection.UiText = "Detection multi"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        ' "1,2,3,4" matches the flow path GetCorrectCommandFlowPath assigns to every command type
        ' under multi detection.
        availableValues.Add(DetectionHandler.MULTI_DETECTION_ALL_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_ALL_COMMAND_FLOWPATH)
        ' GetDetectionForFlowCell checks this list before the dual and single lists. Any value
        ' placed here resolves to multi detection, even if the same string is also added to
        ' another list.
        availableValues.Add("2-1,4-3", "2-1,4-3")
        availableValues.Add("2-1,3-1,4-1", "2-1,3-1,4-1")
        availableValues.Add("", "")
        detection.Value = New StaticSetValue("", availableValues)
        detectionAdapter.AddDetectionValue("DetectionMulti", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add FlowCell single
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "FlowCellSingle", _
                                               DynamicDataVaries.MayNotVary, DynamicDataScope.internal, _
                                               DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "FlowCellSingle")
        detection.IsVariable = False
        detection.UiText = "Flow cell single"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        availableValues.Add("Active", "Active")
        ' Unlike the per-mode lists, the FlowCell entries have no empty option and start with a
        ' concrete default: "Active" here, "First" for dual and "1,2,3,4" for multi.
        detection.Value = New StaticSetValue("Active", availableValues)
        detectionAdapter.AddDetectionValue("FlowCellSingle", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add FlowCell dual
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "FlowCellDual", _
                                               DynamicDataVaries.MayNotVary, DynamicDataScope.internal, _
                                               DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "FlowCellDual")
        detection.IsVariable = False
        detection.UiText = "Flow cell dual"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        availableValues.Add(DetectionHandler.DUAL_DETECTION_FIRST_COMMAND_FLOWPATH, DetectionHandler.DUAL_DETECTION_FIRST_COMMAND_FLOWPATH)
        availableValues.Add(DetectionHandler.DUAL_DETECTION_SECOND_COMMAND_FLOWPATH, DetectionHandler.DUAL_DETECTION_SECOND_COMMAND_FLOWPATH)
        availableValues.Add(DetectionHandler.DUAL_DETECTION_BOTH_COMMAND_FLOWPATH, DetectionHandler.DUAL_DETECTION_BOTH_COMMAND_FLOWPATH)
        detection.Value = New StaticSetValue(DetectionHandler.DUAL_DETECTION_FIRST_COMMAND_FLOWPATH, availableValues)
        detectionAdapter.AddDetectionValue("FlowCellDual", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

        ' Add FlowCell multi
        attributes = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "FlowCellMulti", _
                                               DynamicDataVaries.MayNotVary, DynamicDataScope.internal, _
                                               DynamicDataType.Generic, False, "", 0, "", True, Nothing, SolutionType.NotASolution)
        detection = New FieldData(attributes, Nothing, "", "FlowCellMulti")
        detection.IsVariable = False
        detection.UiText = "Flow cell multi"
        detection.Visibility = FieldDataVisibility.MethodDefinition
        availableValues = New KeyValueList
        availableValues.Add("1", "1")
        availableValues.Add("2", "2")
        availableValues.Add("3", "3")
        availableValues.Add("4", "4")
        availableValues.Add(DetectionHandler.MULTI_DETECTION_1_2_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_1_2_COMMAND_FLOWPATH)
        availableValues.Add(DetectionHandler.MULTI_DETECTION_3_4_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_3_4_COMMAND_FLOWPATH)
        availableValues.Add(DetectionHandler.MULTI_DETECTION_ALL_COMMAND_FLOWPATH, DetectionHandler.MULTI_DETECTION_ALL_COMMAND_FLOWPATH)
        detection.Value = New StaticSetValue(DetectionHandler.MULTI_DETECTION_ALL_COMMAND_FLOWPATH, availableValues)
        detectionAdapter.AddDetectionValue("FlowCellMulti", detection)
        attributes = Nothing
        availableValues = Nothing
        detection = Nothing

    End Sub

#End Region

End Class
