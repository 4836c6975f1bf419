' Shows a read-only summary of a method's settings. The general panel is filled once from the
' MethodManager singleton, plus optional detection text passed in by the caller. The assay-step
' panel and the cycle-type tree follow the block selected in the block layout control. Both
' constructors call Initialize after InitializeComponent. The selection handler stores the block
' in _selectedBlock, which the update methods read and require to be non-null. Errors in handlers
' and in tree building are shown through the ExceptionManager dialog, owned by the parent form.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports System.Text
Imports Solrato.MethodRun.Model
Imports Solrato.ExceptionManagement

Public Class Overview
    Inherits System.Windows.Forms.UserControl

#Region " Code for managing the control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Initialize()
    End Sub

    ''' <summary>
    ''' The detection text is stored before Initialize runs, because UpdateGeneralSettings reads it.
    ''' The parameterless constructor leaves it Nothing, so no detection line appears.
    ''' </summary>
    Public Sub New(ByVal generalSettingsDetectionText As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        _generalSettingsDetectionText = generalSettingsDetectionText

        Initialize()
    End Sub

#End Region

#Region " Member variables "
    Private Const _COL_WHAT As Integer = 1
    Private Const _COL_WHEN As Integer = 2
    Private Const _COL_HOW As Integer = 3
    Private Const _COL_DETAILS As Integer = 4

    ''' <summary>
    ''' Block whose settings are displayed. Only the selection handler sets it, and the assay-step
    ''' and cycle-type updates read it.
    ''' </summary>
    Private _selectedBlock As Model.BlockAdapter

    Private _generalSettingsDetectionText As String
#End Region

#Region " Private methods "

    ''' <summary>
    ''' The layout control must be initialized and refreshed before its SelectedBlock is read at the
    ''' end. The selection handler is then called directly so the panels match the block selected at
    ''' startup. If that block is Nothing, the panels keep their default text.
    ''' </summary>
    Private Sub Initialize()
        _blockLayoutControl.Initialize()
        _blockLayoutControl.RefreshAll()

        _blockLayoutControl.LeftMarginWidht = 10
        _blockLayoutControl.RightMarginWidht = 10

        ' The panels only summarize settings, so the user cannot edit them here.
        _assayStepSettingsTextBox.ReadOnly = True
        _generalSettingsTextBox.ReadOnly = True

        _cycleTypeSettingsLabel.Text = "Cycle type settings"
        _assayStepSettingsLabel.Text = "Assay step settings"

        ' update text in region "General settings"
        UpdateGeneralSettings()

        ' update text in regions "Assay step settings" and "Cycle type settings"
        _blockLayoutControl_SelectedBlockChanged(_blockLayoutControl.SelectedBlock)
    End Sub

    ''' <summary>
    ''' Update text in region "General settings"
    ''' </summary>
    Private Sub UpdateGeneralSettings()
        Dim s As New StringBuilder

        ' Each line is appended only when its matching "use" flag is True, so settings not in use
        ' leave no line. For example, if only the collection rate is used with value 10, the text
        ' is "Data collection rate = 10Hz" and a newline.
        If MethodManager.Instance.useMethodSettingConcentrationUnit = True Then
            s.Append("Concentration unit = " & _
                     MethodManager.Instance.MethodSettingConcentrationUnitValue & Environment.NewLine)
        End If

        If MethodManager.Instance.useMethodSettingDataCollectionRate = True Then
            s.Append("Data collection rate = " & _
                     MethodManager.Instance.MethodSettingDataCollectionRate & "Hz" & Environment.NewLine)
        End If


        ' Temperature settings

        If MethodManager.Instance.useMethodSettingRackTemperature = True Then

            ' The rack temperature is shown whenever the temperature setting is in use; it varies
            ' only when the varies setting is also in use and set.
            If MethodManager.Instance.useMethodSettingRackTemperatureVaries = True AndAlso _
               MethodManager.Instance.MethodSettingsRackTemperatureVaries = True Then

                ' Sample compartment vary with analysis temperature
                s.Append("Sample compartment temperature vary with analysis temperature" & Environment.NewLine)
            Else

                ' Fixed sample compartment temperature
                s.Append("Sample compartment temperature = " & _
                         MethodManager.Instance.MethodSettingsRackTemperature.ToString & " °C" & Environment.NewLine)
            End If
        End If

        ' Two flag families decide this line. If useMethodSettingTemperatureAfterRunUsed is True,
        ' the line appears only when MethodSettingsTemperatureAfterRunUsed is also True. Otherwise
        ' useMethodSettingTemperatureAfterRun alone decides. Both branches print the same value
        ' and text.
        If MethodManager.Instance.useMethodSettingTemperatureAfterRunUsed = True Then
            If MethodManager.Instance.MethodSettingsTemperatureAfterRunUsed = True Then
                s.Append("Analysis temperature after run = " & _
                         MethodManager.Instance.MethodSettingTemperatureAfterRunValue.ToString & " °C" & Environment.NewLine)
            End If
        Else
            If MethodManager.Instance.useMethodSettingTemperatureAfterRun = True Then
                s.Append("Analysis temperature after run = " & _
                         MethodManager.Instance.MethodSettingTemperatureAfterRunValue.ToString & " °C" & Environment.NewLine)
            End If
        End If

        ' detection settings

        Dim detectionSettingsText As String = _generalSettingsDetectionText

        ' A Nothing detection text, as from the parameterless constructor, is skipped.
        If Not detectionSettingsText Is Nothing Then
            s.Append(detectionSettingsText & Environment.NewLine)
        End If

        ' Replaces the whole panel text, which ends with the newline of the last appended line.
        _generalSettingsTextBox.Text = s.ToString
    End Sub

    ''' <summary>
    ''' Update text in region "Assay step settings"
    ''' </summary>
    Private Sub UpdateAssayStepSettings()
        ' Precondition: _selectedBlock is not Nothing. The selection handler checks this before
        ' calling.
        _assayStepSettingsLabel.Text = "Settings for assay step """ & _selectedBlock.BlockName & """"

        Dim s As New StringBuilder

        ' add text in region "Assay step settings"
        If _selectedBlock.useTemperature Then
            s.Append("Temperature = " & _
                     _selectedBlock.TemperatureValue.ToString & " °C" & Environment.NewLine)
        End If

        ' Boolean settings are shown as Yes or No, and only when their use flag is set.
        If _selectedBlock.useNormalizeOnTemperatureChange Then
            If _selectedBlock.NormalizeOnTemperatureChangeValue Then
                s.Append("Normalize on temperature change = Yes" & Environment.NewLine)
            Else
                s.Append("Normalize on temperature change = No" & Environment.NewLine)
            End If
        End If

        If _selectedBlock.useRefresh Then
            If _selectedBlock.RefreshValue Then
                s.Append("Refresh = Yes" & Environment.NewLine)
            Else
                s.Append("Refresh = No" & Environment.NewLine)
            End If
        End If

        If _selectedBlock.useBufferChange Then
            s.Append("Buffer = " & _
                     _selectedBlock.BufferChangeVAlue & Environment.NewLine)
        End If

        _assayStepSettingsTextBox.Text = s.ToString
    End Sub

    ''' <summary>
    ''' Update text in region "Cycle type settings"
    ''' </summary>
    Private Sub UpdateCycleTypeSettings()
        ' The tree is cleared first so a previous block's commands do not stay when the method
        ' returns early. The label tells apart a missing cycle reference and a reference the
        ' manager cannot resolve.
        _cycleTypeSettingsTreeView.Nodes.Clear()

        If _selectedBlock.CycleReference Is Nothing Then
            _cycleTypeSettingsLabel.Text = "Not connected to a cycle type"
            Return
        End If

        ' fetch cycle type
        Dim cycle As CycleAdapter = MethodManager.Instance.FetchCycleAdapter(_selectedBlock.CycleReference)

        If cycle Is Nothing Then
            _cycleTypeSettingsLabel.Text = "Not connected to a valid cycle type"
            Return
        End If

        ' set text in the "Cycle type settings" header label
        _cycleTypeSettingsLabel.Text = "Settings for cycle type """ & cycle.Name & """"

        PopulateCycleTypesTreeView(cycle)

    End Sub

    ''' <summary>
    ''' Builds a nested tree from a flat command list in which each entry carries a depth.
    ''' nodeCollection keeps the most recent node at each depth, and an entry at depth d is added
    ''' under the slot at d-1. For example, depths 0,1,2,1 give A, B under A, C under B, then D
    ''' under A, with D replacing B in slot 1.
    ''' </summary>
    Private Sub PopulateCycleTypesTreeView(ByVal cycleItem As CycleAdapter)
        Try

            _cycleTypeSettingsTreeView.Nodes.Clear()

            If Not cycleItem Is Nothing Then

                Dim commandSummaryList As ArrayList = cycleItem.GetListOfCommandInformation
                Dim commandInfo As CommandInformation
                Dim commandNode As SelectedCommandsTreeNode
                Dim i As Integer
                Dim insertedNodeIndex As Integer
                Dim nodeCollection As New ArrayList
                For i = 0 To commandSummaryList.Count - 1
                    commandInfo = CType(commandSummaryList.Item(i), CommandInformation)
                    commandNode = New SelectedCommandsTreeNode(commandInfo)

                    Dim newNode As TreeNode
                    If commandInfo.Depth = 0 Then

                        ' Nodes.Add returns the index of the new node, and that index is used to
                        ' fetch the node for the depth stack.
                        insertedNodeIndex = _cycleTypeSettingsTreeView.Nodes.Add(commandNode)
                        newNode = _cycleTypeSettingsTreeView.Nodes(insertedNodeIndex)

                        If nodeCollection.Count > 0 Then
                            nodeCollection.Item(0) = newNode
                        Else
                            nodeCollection.Add(newNode)
                        End If

                    Else

                        Dim parentNode As TreeNode = CType(nodeCollection.Item(commandInfo.Depth - 1), TreeNode)

                        insertedNodeIndex = parentNode.Nodes.Add(commandNode)
                        newNode = parentNode.Nodes(insertedNodeIndex)

                        ' The slot for this depth is overwritten when it exists; otherwise the
                        ' stack grows by one.
                        If nodeCollection.Count > commandInfo.Depth Then
                            nodeCollection.Item(commandInfo.Depth) = newNode
                        Else
                            nodeCollection.Add(newNode)
                        End If

                    End If

                    ' Appends the command summary after whatever text the node was constructed
                    ' with.
                    newNode.Text = newNode.Text & ": " & commandInfo.Summary

                    ' Do not show the details for conditions and jumps
                    If Not commandInfo.CommandId Is Nothing AndAlso _
                       Not TypeOf cycleItem.GetCommand(commandInfo.CommandId) Is Model.ConditionCommand Then

                        ' anything to add
                        Dim detailInfo As String
                        ' Each detail string becomes a leaf under the command node. Entries with
                        ' no CommandId, or whose command is a ConditionCommand, get no detail
                        ' leaves.
                        With commandInfo.Details.GetEnumerator
                            Do While .MoveNext
                                detailInfo = .Current
                                newNode.Nodes.Add(detailInfo)
                            Loop
                        End With

                    End If

                Next

                ' set report point data
                If MethodManager.Instance.GetReportPointModel = ReportPointModel.RelateToPreviousBaseLine Then
                    Dim reportPointSummaryList As ArrayList = cycleItem.GetReportPointsInformation
                    ' Report points are grouped under one top-level node after the commands. This
                    ' happens only when the report point model is RelateToPreviousBaseLine.
                    insertedNodeIndex = _cycleTypeSettingsTreeView.Nodes.Add("Report points").Index
                    For i = 0 To reportPointSummaryList.Count - 1
                        _cycleTypeSettingsTreeView.Nodes(insertedNodeIndex).Nodes.Add(CType(reportPointSummaryList.Item(i), String))
                    Next
                End If

            End If

        Catch ex As Exception

            ' If an exception occurs, the tree keeps whatever nodes were added before it.
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try
    End Sub

#End Region


#Region " Control event handlers "
    Private Sub _blockLayoutControl_SelectedBlockChanged(ByVal blockAdapterItem As Model.BlockAdapter) Handles _blockLayoutControl.SelectedBlockChanged
        Try
            ' The block is stored even when it is Nothing. In that case both updates are skipped
            ' and the panels keep their previous content.
            _selectedBlock = blockAdapterItem

            If Not _selectedBlock Is Nothing Then
                ' display the general setting properties defined for the selected block
                UpdateAssayStepSettings()

                ' display the general setting properties defined for the cycle
                UpdateCycleTypeSettings()
            End If

        Catch ex As Exception

            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Expands every node, including detail leaves and report points.
    ''' </summary>
    Private Sub _expandAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _expandAllButton.Click
        Try
            _cycleTypeSettingsTreeView.ExpandAll()
        Catch ex As Exception

            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Collapses every node, leaving only the top-level commands and the report point group
    ''' visible.
    ''' </summary>
    Private Sub _collapseAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _collapseAllButton.Click
        Try
            _cycleTypeSettingsTreeView.CollapseAll()
        Catch ex As Exception

            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)

        End Try
    End Sub

#End Region

End Class
