#Region " Imports "

Imports System.ComponentModel
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.S200.MethodRun.CommandSample
Imports Solrato.S200.MethodRun.CommandGeneral
Imports Solrato.S200.MethodRun.CommandEnhancement
Imports Solrato.S200.MethodRun.CommandCarryOver
Imports Solrato.S200.MethodRun.CommandRegeneration


#End Region

''' <summary>
''' Static-only helper. The private constructor blocks instances, and all state lives in the
''' detection adapter of MethodManager.Instance, so every call reads or writes the current method's
''' settings.
''' </summary>
Public NotInheritable Class DetectionHandler

#Region "Constants"

    ''' <summary>
    ''' Adapter keys for the per-mode flow cell entries. They must equal the names registered in
    ''' DetectionSettings and the Detection enum member names, because several methods look up
    ''' entries with Detection.ToString.
    ''' </summary>
    Private Const _detectionTextSingle As String = "DetectionSingle"
    Private Const _detectionTextDual As String = "DetectionDual"
    Private Const _detectionTextMulti As String = "DetectionMulti"
    Private Const _detectionText As String = "Detection"
    ''' <summary>
    ''' Values stored under the "Detection" key. They must match the choices DetectionSettings
    ''' registers for that entry.
    ''' </summary>
    Private Const _detectionSettingSingle As String = "Single"
    Private Const _detectionSettingDual As String = "Dual"
    Private Const _detectionSettingMulti As String = "Multi"

    ''' <summary>
    ''' Besides being the single-detection flow path, this "-" is the marker
    ''' IsReferenceSubtractionFlowPath searches for, so changing it changes both.
    ''' </summary>
    Public Const SINGLE_DETECTION_COMMAND_FLOWPATH As String = "-"
    Public Const DUAL_DETECTION_FIRST_COMMAND_FLOWPATH As String = "First"
    Public Const DUAL_DETECTION_SECOND_COMMAND_FLOWPATH As String = "Second"
    Public Const DUAL_DETECTION_BOTH_COMMAND_FLOWPATH As String = "Both"
    ''' <summary>
    ''' These strings are also selectable flow cells in the DetectionDual and DetectionMulti lists,
    ''' so changing one changes the registered choice too.
    ''' </summary>
    Public Const MULTI_DETECTION_1_2_COMMAND_FLOWPATH As String = "1,2"
    Public Const MULTI_DETECTION_3_4_COMMAND_FLOWPATH As String = "3,4"
    Public Const MULTI_DETECTION_ALL_COMMAND_FLOWPATH As String = "1,2,3,4"

#End Region

#Region " Constructor "

    Private Sub New()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Gets available detection values
    ''' </summary>
    ''' <returns>KeyValueList containing available data.</returns>
    ''' <remarks>Should be called only once when populating a list.</remarks>
    Public Shared Function GetAvailableDetections() As KeyValueList

        ' Lists the choices of the "Detection" entry (Single, Dual, Multi as registered by
        ' DetectionSettings.AddMethodRunDetectionSettings), which must have run first.
        Return CType(CType(MethodManager.Instance.GetDetectionAdapter.GetDetectionValue(_detectionText), FieldData).Value, StaticSetValue).AvailableValues

    End Function

    ''' <summary>
    ''' This converts a given key in form of string to its corresponding key in form of
    ''' a Detection enum.
    ''' </summary>
    ''' <param name="detectionKey">The string based datakey from the formdata.</param>
    ''' <returns>Detection enum based value which represents the detection key.</returns>
    ''' <exception>None.</exception>
    Public Shared Function ConvertDetectionKeyToDetectionEnumValue(ByVal detectionKey As String) As Detection
        Select Case detectionKey
            Case _detectionSettingSingle
                Return Detection.DetectionSingle

            Case _detectionSettingMulti
                Return Detection.DetectionMulti

            Case _detectionSettingDual
                Return Detection.DetectionDual

            ' Any other key, including an empty one, maps to None.
            Case Else
                Return Detection.None
        End Select
    End Function

    ''' <summary>
    ''' Updates detection and flow cell values based on selected flow cell.
    ''' </summary>
    ''' <param name="selectedFlowCell">Flow cell selected.</param>
    Public Shared Sub UpdateDetectionData(ByVal selectedFlowCell As String)
        ' If selected flow cell is not the one which is selected at the moment.

        If GetSelectedFlowCell() <> selectedFlowCell Then

            'gets the detection corresponding to selected flow cell.
            Dim flowCellDetection As Detection = GetDetectionForFlowCell(selectedFlowCell)

            ' Get detection adapter
            Dim _detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter()

            ' Example: with Multi selected, passing "2-1" finds DetectionDual, so "Detection"
            ' becomes "Dual" and the DetectionDual entry becomes "2-1". A flow cell found in no
            ' list gives None and nothing is changed.
            Select Case flowCellDetection

                Case Detection.DetectionMulti

                    ' Is the detection NOT multi?
                    If GetSelectedDetection() <> Detection.DetectionMulti Then
                        ' The mode is switched and then its flow cell is written.
                        ' GetSelectedFlowCell reads the flow cell of whichever mode is current, so
                        ' both writes are needed for it to return selectedFlowCell.
                        CType(_detectionAdapter.GetDetectionValue(_detectionText).Value, StaticSetValue).Value = _detectionSettingMulti
                    End If
                    ' Is the multi flowcell NOT the same as parameter?
                    If (CType(_detectionAdapter.GetDetectionValue(_detectionTextMulti).Value, StaticSetValue).Value <> selectedFlowCell) Then
                        CType(_detectionAdapter.GetDetectionValue(_detectionTextMulti).Value, StaticSetValue).Value = selectedFlowCell
                    End If

                Case Detection.DetectionDual

                    ' Is detection NOT dual?
                    If GetSelectedDetection() <> Detection.DetectionDual Then
                        CType(_detectionAdapter.GetDetectionValue(_detectionText).Value, StaticSetValue).Value = _detectionSettingDual
                    End If
                    ' Is the dual flowcell NOT the same as parameter?
                    If (CType(_detectionAdapter.GetDetectionValue(_detectionTextDual).Value, StaticSetValue).Value <> selectedFlowCell) Then
                        CType(_detectionAdapter.GetDetectionValue(_detectionTextDual).Value, StaticSetValue).Value = selectedFlowCell
                    End If

                Case Detection.DetectionSingle

                    ' Is the detection NOT single?
                    If GetSelectedDetection() <> Detection.DetectionSingle Then
                        CType(_detectionAdapter.GetDetectionValue(_detectionText).Value, StaticSetValue).Value = _detectionSettingSingle
                    End If
                    ' Is the single flowcell NOT the same as parameter?
                    If (CType(_detectionAdapter.GetDetectionValue(_detectionTextSingle).Value, StaticSetValue).Value <> selectedFlowCell) Then
                        CType(_detectionAdapter.GetDetectionValue(_detectionTextSingle).Value, StaticSetValue).Value = selectedFlowCell
                    End If

            End Select
            _detectionAdapter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets the detection setting to given value only (doesn't set any flowcell). 
    ''' Other available values for the detection are not affected.
    ''' </summary>
    ''' <param name="newDetectionSetting">The new detection setting - use one of constants _detectionSettingSingle,
    ''' _detectionSettingDual, _detectionSettingMulti.</param>
    Public Shared Sub SetDetection(ByVal newDetectionSetting As String)
        ' ==> Get Detection data container.
        Dim _detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter()
        ' The per-mode flow cell is not touched, so after a switch GetSelectedFlowCell returns
        ' whatever that mode held before (initially empty).
        Dim detectionData As FieldData = CType(_detectionAdapter.GetDetectionValue(_detectionText), FieldData)

        ' Is new detection NOT the same as current?
        If CType(detectionData.Value, StaticSetValue).Value <> newDetectionSetting Then
            ' ==> Change the detection.
            CType(detectionData.Value, StaticSetValue).Value = newDetectionSetting
            ' Written back only when the value differs, so an unchanged setting causes no update
            ' call.
            _detectionAdapter.UpdateDetectionValue(_detectionText, detectionData)
        End If
    End Sub

    ''' <summary>
    ''' Sets flow cell value for the current detection.
    ''' </summary>
    ''' <param name="selectedFlowCell">Flow cell value to set.</param>
    ''' <remarks>Also sets specified detection's flow cell field.</remarks>
    Public Shared Sub SetFlowCellForCurrentDetection(ByVal selectedFlowCell As String)
        ' With no detection selected there is no flow cell entry, so nothing is set.
        Dim currentDetection As Detection = GetSelectedDetection()
        If currentDetection <> Detection.None Then
            SetFlowCellForDetection(currentDetection, selectedFlowCell)
        End If
    End Sub

    ''' <summary>
    ''' Sets flow cell value for the specified detection.
    ''' </summary>
    ''' <param name="selectedFlowCell">Flow cell value to set.</param>
    ''' <param name="selectedDetection">Detection to set flow cell for.</param>
    ''' <remarks>Also sets specified detection's flow cell field.</remarks>
    Public Shared Sub SetFlowCellForDetection(ByVal selectedDetection As Detection, ByVal selectedFlowCell As String)
        ' The enum name is the adapter key, so selectedDetection must be one of the three modes;
        ' DetectionSettings registers no "None" entry. The value is not checked against the
        ' available flow cells.
        Dim flowCellData As DataClassifierBase = _
            MethodManager.Instance.GetDetectionAdapter.GetDetectionValue(selectedDetection.ToString)

        ' ==> Set the value in the fielddata container.
        CType(flowCellData.Value, StaticSetValue).Value = selectedFlowCell
    End Sub

    ''' <summary>
    ''' Gets the value of the selected detection.
    ''' </summary>
    ''' <returns>Selected detection value, Detection.None if no detection is selected.
    ''' </returns>
    Public Shared Function GetSelectedDetection() As Detection

        ' ==> Get the key value from the cyclefile data
        Dim detectionKey As String = GetSelectedDetectionKey()

        ' ==> Convert detection value
        Select Case detectionKey
            Case _detectionSettingMulti
                Return Detection.DetectionMulti

            Case _detectionSettingDual
                Return Detection.DetectionDual

            Case _detectionSettingSingle
                Return Detection.DetectionSingle

            ' Covers an empty or unrecognised stored key, so callers must handle None.
            Case Else
                Return Detection.None

        End Select
    End Function

    ''' <summary>
    ''' Gets the stored key of the selected detection.
    ''' </summary>
    ''' <returns>The stored key of the selected detection.</returns>
    Public Shared Function GetSelectedDetectionKey() As String
        ' ==> Get the key value from the cyclefile data
        Return CType(MethodManager.Instance.GetDetectionAdapter.GetDetectionValue(_detectionText).Value, StaticSetValue).Value
    End Function

    ''' <summary>
    ''' Gets the flow cell for the currently selected detection.
    ''' </summary>
    ''' <returns>Flow cell value of currently selected detection.</returns>
    ''' <remarks>This should be used to get flow cell value for updated detection.</remarks> 
    Public Shared Function GetSelectedFlowCell() As String
        Dim returnValue As String = ""
        ' Get left detection and update left flow cells
        Dim _detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter
        Dim currentDetection As Detection = GetSelectedDetection()
        ' With no detection selected the result stays empty instead of looking up a "None" key.
        If currentDetection <> Detection.None Then

            returnValue = CType(_detectionAdapter.GetDetectionValue(currentDetection.ToString).Value, StaticSetValue).Value
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Gets available flow cell values for the currently selected detection.
    ''' </summary>
    ''' <returns>KeyValueList containing values and display strings for available flow cells.</returns>
    Public Shared Function GetAvailableFlowCellValuesForCurrentDetection() As KeyValueList
        Return GetAvailableFlowCellValues(GetSelectedDetection())
    End Function

    ''' <summary>
    ''' Gets a shortened list of flowcell values when in GxP mode.
    ''' </summary>
    ''' <returns>KeyValueList containing values and display strings for available flow cells.</returns>
    Public Shared Function GetAvailableFlowCellValuesForCurrentDetectionInGxpMode() As KeyValueList
        Dim list As KeyValueList = Nothing
        Dim flowpathValue As String = GetSelectedFlowCell()

        ' An empty flow cell means nothing is chosen yet, so the full list for the mode is
        ' offered. This throws if detection is None.
        If flowpathValue = String.Empty Then
            list = GetAvailableFlowCellValues(GetSelectedDetection())
        Else
            Select Case GetSelectedDetection()

                Case Detection.DetectionSingle

                    list = GetAvailableFlowCellValues(GetSelectedDetection())

                Case Detection.DetectionDual

                    list = New KeyValueList()
                    ' Dual choices are split by reference subtraction. With "2-1" selected only
                    ' "2-1" and "4-3" are offered; with "1,2" selected only "1,2" and "3,4", plus
                    ' the empty choice removed below.
                    Dim isRefSub As Boolean = IsReferenceSubtractionFlowPath(flowpathValue)
                    Dim kvpair As DictionaryEntry

                    For Each kvpair In GetAvailableFlowCellValues(GetSelectedDetection())

                        ' Each value must be non-Nothing, since ToString and Contains are called
                        ' on it.
                        If IsReferenceSubtractionFlowPath(kvpair.Value.ToString()) = isRefSub Then
                            list.Add(CStr(kvpair.Key), kvpair.Value)
                        End If
                    Next

                Case Detection.DetectionMulti
                    list = New KeyValueList()
                    ' In multi mode the selected flow cell is the only choice offered.
                    list.Add(GetSelectedFlowCell(), GetSelectedFlowCell())
                Case Else
                    list = GetAvailableFlowCellValuesForCurrentDetection()

            End Select
        End If

        ' The empty "no flow cell" choice registered in each per-mode list is dropped, so a chosen
        ' flow cell cannot be cleared from this list.
        If list.Contains(String.Empty) Then
            list.Remove(String.Empty)
        End If

        Return list
    End Function

    ''' <summary>
    ''' Gets available flow cell values for specified detection.
    ''' </summary>
    ''' <returns>KeyValueList containing values and display strings for available flow cells.</returns>
    Public Shared Function GetAvailableFlowCellValues(ByVal selectedDetection As Detection) As KeyValueList

        ' None has no registered entry, so it is rejected up front.
        If selectedDetection = Detection.None Then
            Throw New ArgumentOutOfRangeException("selectedDetection", _
                                                  "The argument must not be None when calling GetAvailableFlowCellValues")
        End If

        Dim _detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter()

        Return CType(_detectionAdapter.GetDetectionValue(selectedDetection.ToString).Value, StaticSetValue).AvailableValues
    End Function

    ''' <summary>
    ''' Gets detection corresponding to given flow cell.
    ''' </summary>
    ''' <param name="selectedFlowCell">Flow cell to find detection for.</param>
    ''' <returns>Detection if found, Detection.None if not found.</returns>
    Public Shared Function GetDetectionForFlowCell(ByVal selectedFlowCell As String) As Detection
        ' Every per-mode list contains an empty choice, so without this early return an empty
        ' value would match the multi list first and return DetectionMulti.
        If String.IsNullOrEmpty(selectedFlowCell) Then
            ' No need to go through available values if flowcell value is invalid.
            Return Detection.None
        End If

        Dim _detectionAdapter As DetectionAdapter = MethodManager.Instance.GetDetectionAdapter()
        ' The lists are searched multi, dual, single, and the first match wins. With the lists
        ' registered in DetectionSettings, no non-empty value appears in two of them.
        Dim availableMultiFlowCells As KeyValueList = CType(_detectionAdapter.GetDetectionValue(_detectionTextMulti).Value, StaticSetValue).AvailableValues
        Dim availableDualFlowCells As KeyValueList = CType(_detectionAdapter.GetDetectionValue(_detectionTextDual).Value, StaticSetValue).AvailableValues
        Dim availableSingleFlowCells As KeyValueList = CType(_detectionAdapter.GetDetectionValue(_detectionTextSingle).Value, StaticSetValue).AvailableValues

        ' Is selected flow cell found in Multi detection values?
        If availableMultiFlowCells.IndexOf(selectedFlowCell) > -1 Then
            Return Detection.DetectionMulti
        End If

        ' Is selected flow cell found in Dual detection values?
        If availableDualFlowCells.IndexOf(selectedFlowCell) > -1 Then
            Return Detection.DetectionDual
        End If

        ' Is selected flow cell found in Single detection values?
        If availableSingleFlowCells.IndexOf(selectedFlowCell) > -1 Then
            Return Detection.DetectionSingle
        End If

        ' Flow cell is not found.
        Return Detection.None

    End Function

    ''' <summary>
    ''' Gets whether or not given flow path is referencing.
    ''' </summary>
    ''' <param name="flowPath">flow path, eg. "2-1"</param>
    ''' <returns>True if flowPath is for referencing.</returns>
    Public Shared Function IsReferenceSubtractionFlowPath(ByVal flowPath As String) As Boolean
        ' Example: "2-1" and "2-1,4-3" give True, "1,2" gives False. flowPath must not be Nothing.
        Return flowPath.Contains(SINGLE_DETECTION_COMMAND_FLOWPATH)
    End Function

    ''' <summary>
    ''' Updates commands' flow paths based on detection.
    ''' </summary>
    ''' <param name="cycle">Cycle to update.</param>
    ''' <remarks> Has side effect of changing values for cycle commands.</remarks>
    Public Shared Function UpdateCommandFlowPathsForCycleType(ByRef cycle As CycleAdapter) As Boolean
        Dim currentCommand As BaseCommand
        ' The detection is read once, so every command in the cycle gets a flow path for the same
        ' mode.
        Dim currentDetection As Detection = GetSelectedDetection()
        Dim captureCommand As Capture
        Dim carryOverCommand As CarryOver
        Dim enhancementCommand As Enhancement
        Dim regenerateCommand As Regeneration
        Dim sampleCommand As Sample
        Dim nickelCommand As Other

        If cycle IsNot Nothing Then

            ' Set flow path.
            For Each commandInfo As CommandInformation In cycle.GetListOfCommandInformation
                currentCommand = cycle.GetCommand(commandInfo.CommandId)

                ' Only these six command types are accepted, and each gets its flow path from
                ' GetCorrectCommandFlowPath.
                captureCommand = TryCast(currentCommand, Capture)
                If captureCommand IsNot Nothing Then
                    captureCommand.FlowPath = GetCorrectCommandFlowPath(captureCommand, currentDetection)
                Else
                    enhancementCommand = TryCast(currentCommand, Enhancement)
                    If enhancementCommand IsNot Nothing Then
                        enhancementCommand.FlowPath = GetCorrectCommandFlowPath(enhancementCommand, currentDetection)
                    Else
                        regenerateCommand = TryCast(currentCommand, Regeneration)
                        If regenerateCommand IsNot Nothing Then
                            regenerateCommand.FlowPath = GetCorrectCommandFlowPath(regenerateCommand, currentDetection)
                        Else
                            sampleCommand = TryCast(currentCommand, Sample)
                            If sampleCommand IsNot Nothing Then
                                sampleCommand.FlowPath = GetCorrectCommandFlowPath(sampleCommand, currentDetection)
                            Else
                                nickelCommand = TryCast(currentCommand, Other)
                                If nickelCommand IsNot Nothing Then
                                    nickelCommand.FlowPath = GetCorrectCommandFlowPath(nickelCommand, currentDetection)
                                Else
                                    carryOverCommand = TryCast(currentCommand, CarryOver)
                                    If carryOverCommand IsNot Nothing Then
                                        carryOverCommand.FlowPath = GetCorrectCommandFlowPath(carryOverCommand, currentDetection)
                                    Else
                                        ' Thrown mid-loop, so commands before the offending one
                                        ' have already been updated.
                                        Throw New ArgumentException("Command with id " & currentCommand.Id & " is of an invalid type")
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            Next
        Else
            Throw New ArgumentNullException("cycle", "Cycle must not be nothing")
        End If
        ' Always True when it returns; failures surface as exceptions.
        Return True
    End Function

    ''' <summary>
    ''' Updates nickel command flow path. 
    ''' </summary>
    ''' <param name="nickelCommand">Command to update.</param>
    ''' <remarks>Has side effect of changing value for the nickel command.</remarks>
    Public Shared Function UpdateCommandFlowPathForNickelCommand(ByRef nickelCommand As Other) As Boolean

        ' Check parameters.
        If nickelCommand Is Nothing Then
            ' A missing command is not treated as an error.
            Return True
        End If

        ' Set flow path.
        If GetSelectedDetection() = Detection.DetectionDual And _
           IsReferenceSubtractionFlowPath(GetSelectedFlowCell()) Then
            ' Under dual detection with a reference-subtraction flow cell such as "2-1", the
            ' command moves to Second. In every other case its flow path is left as it was,
            ' whereas UpdateCommandFlowPathsForCycleType gives an Other command Both under dual
            ' detection.
            nickelCommand.FlowPath = DUAL_DETECTION_SECOND_COMMAND_FLOWPATH
        End If

        Return True
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Gets correct flow path for given command and detection.
    ''' </summary>
    ''' <param name="commandItem">Command to get flowpath for.</param>
    ''' <param name="currentDetection">Detection to use to set flow path.</param>
    ''' <returns>Correct flow path.</returns>
    Private Shared Function GetCorrectCommandFlowPath(ByVal commandItem As BaseCommand, ByVal currentDetection As Detection) As String
        ' With Detection.None no case matches, so the single-detection path "-" is returned.
        Dim flowPath As String = SINGLE_DETECTION_COMMAND_FLOWPATH

        If TypeOf commandItem Is Capture Then ' always use selected detection for capture

            Select Case currentDetection
                Case Detection.DetectionSingle
                    flowPath = SINGLE_DETECTION_COMMAND_FLOWPATH

                Case Detection.DetectionDual ' both or second depending on selected flow cell
                    ' Example: selected flow cell "2-1" gives Second, and "1,2" gives Both.
                    flowPath = If(IsReferenceSubtractionFlowPath(GetSelectedFlowCell()), DUAL_DETECTION_SECOND_COMMAND_FLOWPATH, DUAL_DETECTION_BOTH_COMMAND_FLOWPATH)

                Case Detection.DetectionMulti
                    flowPath = MULTI_DETECTION_ALL_COMMAND_FLOWPATH

            End Select

        Else ' always use both for other command types
            Select Case currentDetection
                Case Detection.DetectionSingle
                    flowPath = SINGLE_DETECTION_COMMAND_FLOWPATH

                Case Detection.DetectionDual
                    flowPath = DUAL_DETECTION_BOTH_COMMAND_FLOWPATH

                Case Detection.DetectionMulti
                    flowPath = MULTI_DETECTION_ALL_COMMAND_FLOWPATH

            End Select
        End If
        Return flowPath
    End Function

#End Region

#Region "Enums"

    ''' <summary>
    ''' Specifies detection modes
    ''' </summary>
    Public Enum Detection
        ''' <summary>
        ''' Member names are used as adapter keys through ToString, so renaming one breaks the
        ''' lookup of its flow cell entry.
        ''' </summary>
        DetectionDual
        DetectionMulti
        DetectionSingle
        None
    End Enum

#End Region

End Class
