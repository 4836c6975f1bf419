' Hosts one flow cell's immobilization settings on a form: which flow cell or cells it covers, the
' method, and the ligand, dilution, target level and contact time values. InitializeDialog fills
' the controls from a FlowcellSettings object. GetSettings copies the controls back without
' checks, and VerifySettings copies them back while checking each value in turn.
' UpdateUserInterface runs after every checkbox, radio button or method change. It re-enables and
' restacks the option panels, using positions worked out once in the constructor.
' ImmobilizationMode should be set before FlowCell, because only the FlowCell setter rewrites the
' captions.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' Summary description for ImmobilizeFlowcellUserControl.
''' </summary>
Friend Class ImmobilizeFlowcellUserControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Height = 165
        ' The group box is kept 4 pixels shorter than the control, so its frame fits inside the
        ' 165-pixel height.
        Me._flowcellGroupBox.Height = 161

        ' The designer captions are kept in Tag as templates containing "#". Each FlowCell
        ' assignment then replaces "#" in the original text, not in text that was already
        ' rewritten.
        Me._flowcellGroupBox.Tag = Me._flowcellGroupBox.Text
        Me._flowcellCheckBox.Tag = Me._flowcellCheckBox.Text

        ' The time-and-flow panel shares the target-level panel's position. Only the one that
        ' matches the checked radio button is visible.
        Me._specifyPanel.Location = Me._aimPanel.Location

        ' Every stacked panel is assumed to be as tall as the ligand panel. The first free slot
        ' lies directly below it.
        Me._panelHeigth = Me._ligandPanel.Size.Height
        Me._location1 = New Point(Me._ligandPanel.Location.X, Me._ligandPanel.Location.Y + Me._panelHeigth)

        ' _initializing starts as True, so the CheckedChanged events raised inside
        ' InitializeComponent skip layout while the slot positions are still unset. It must be
        ' cleared before this first layout call, or the panels would never be placed.
        Me._initializing = False

        UpdateUserInterface()

        ' Runs the setter with the defaults, flowcell1 and [SINGLE], so the captions lose their
        ' "#" placeholder right away.
        Me.FlowCell = Me._flowcell

        ' This item height is only a starting value; InitializeDialog later replaces it with a
        ' height measured from the font.
        Me._methodComboBox.ItemHeight = 18

    End Sub

#End Region

    ''' <summary>
    ''' Changing the mode does not refresh the captions or the target-level option. Assign FlowCell
    ''' afterwards for the change to show.
    ''' </summary>
    Public Property ImmobilizationMode() As Integer
        Get
            Return Me._immobMode
        End Get
        Set(ByVal Value As Integer)
            Me._immobMode = Value
        End Set
    End Property

    Public Property FlowCell() As flowCellIds
        Get
            Return Me._flowcell
        End Get
        Set(ByVal Value As flowCellIds)
            ' The id is stored before the mode checks. In DUAL mode an id other than flowcell1 or
            ' flowcell3 is still kept, but the captions and image stay as they were.
            Me._flowcell = Value
            Dim FlowCells As String
            Select Case Me.ImmobilizationMode()
                Case [SINGLE]
                    Me._aimRadioButton.Visible = True
                    ' For example, an id whose integer value is 2 puts "2" in place of "#" and
                    ' selects image 1. Images 0 onwards are the single-cell images, and 4 to 6 are
                    ' the pair and all-cell images.
                    Me._flowcellGroupBox.Text = CStr(Me._flowcellGroupBox.Tag).Replace("#", CInt(Value).ToString())
                    Me._flowcellCheckBox.Text = CStr(Me._flowcellCheckBox.Tag).Replace("#", CInt(Value).ToString())
                    Me._flowcellCheckBox.ImageIndex = CInt(Value) - 1
                    Exit Select
                Case DUAL
                    ' Target-level immobilization is offered only when the control covers a single
                    ' flow cell.
                    Me._aimRadioButton.Visible = False
                    If Value = flowCellIds.flowcell1 Then
                        FlowCells = "1,2"
                        Me._flowcellCheckBox.ImageIndex = 4
                    ElseIf Value = flowCellIds.flowcell3 Then
                        FlowCells = "3,4"
                        Me._flowcellCheckBox.ImageIndex = 5
                    Else
                        Exit Select
                    End If
                    Me._flowcellGroupBox.Text = CStr(Me._flowcellGroupBox.Tag).Replace("#", FlowCells)
                    Me._flowcellCheckBox.Text = CStr(Me._flowcellCheckBox.Tag).Replace("#", FlowCells)
                    Exit Select
                Case MULTI
                    Me._aimRadioButton.Visible = False
                    FlowCells = "1,2,3,4"
                    Me._flowcellGroupBox.Text = CStr(Me._flowcellGroupBox.Tag).Replace("#", FlowCells)
                    Me._flowcellCheckBox.Text = CStr(Me._flowcellCheckBox.Tag).Replace("#", FlowCells)
                    Me._flowcellCheckBox.ImageIndex = 6
                    Exit Select
            End Select
        End Set
    End Property

    Public Property UseChip() As Chip
        Get
            Return Me._useChip
        End Get
        Set(ByVal Value As Chip)
            Me._useChip = Value
            UpdateMethodsComboBox()
            ' The chip's default contact time and flow rate replace the text boxes unless the flow
            ' cell is in use with time-and-flow chosen. In that case the values the user typed are
            ' kept. Value must not be Nothing, because both defaults are read from it.
            If Not Me._flowcellCheckBox.Checked OrElse Not Me._specifyRadioButton.Checked Then
                Me._contactTimeTextBox.Text = Value.DefaultLigandContactTime.ToString()
                Me._flowRateTextBox.Text = Value.DefaultLigandFlow.ToString()
            End If
            UpdateUserInterface()
        End Set
    End Property

    Public Property CustomMethods() As CustomMethods
        Get
            Return Me._customMethods
        End Get
        Set(ByVal Value As CustomMethods)
            Me._customMethods = Value
            UpdateMethodsComboBox()
            UpdateUserInterface()
        End Set
    End Property

#Region " Methods "

    Private Sub UpdateUserInterface()
        If Not Me._initializing Then

            ' Slots are spaced one panel height apart. For example, with a ligand panel at Y=10
            ' and 40 high, the slots sit at Y=50, 90 and 130.
            Me._location2 = New Point(Me._location1.X, Me._location1.Y + Me._panelHeigth)

            Me._location3 = New Point(Me._location2.X, Me._location2.Y + Me._panelHeigth)


            ' Unchecking the flow cell greys out every input except the dilution and
            ' molecular-weight visibility, which follow their own checkboxes.
            Me._methodLabel.Enabled = Me._flowcellCheckBox.Checked
            Me._methodComboBox.Enabled = Me._flowcellCheckBox.Checked
            Me._aimRadioButton.Enabled = Me._flowcellCheckBox.Checked
            Me._specifyRadioButton.Enabled = Me._flowcellCheckBox.Checked
            Me._blankRadioButton.Enabled = Me._flowcellCheckBox.Checked
            Me._ligandPanel.Enabled = Me._flowcellCheckBox.Checked
            Me._molecularWeightPanel.Enabled = Me._flowcellCheckBox.Checked
            Me._molecularWeightTextBox.Visible = Me._addMolecularWeightCheckBox.Checked
            Me._molecularWeightUnitLabel.Visible = Me._addMolecularWeightCheckBox.Checked

            Me._dilutePanel.Enabled = Me._diluteCheckBox.Checked

            ' The dilution panel takes the first slot only when dilution is on and a ligand is
            ' injected. Otherwise the molecular-weight panel moves up into that slot, and the
            ' procedure panels move up one slot as well.
            If (Me._diluteCheckBox.Checked AndAlso Not Me._blankRadioButton.Checked) Then
                Me._dilutePanel.Location = Me._location1
                Me._dilutePanel.Visible = True
                Me._molecularWeightPanel.Location = Me._location2
                Me._aimPanel.Location = Me._location3
                Me._specifyPanel.Location = Me._location3
            Else
                Me._molecularWeightPanel.Location = Me._location1
                Me._dilutePanel.Visible = False
                Me._aimPanel.Location = Me._location2
                Me._specifyPanel.Location = Me._location2

            End If

            ' Blank immobilization injects no ligand, so the ligand and molecular-weight panels
            ' are hidden while the procedure choice stays visible.
            Me._ligandPanel.Visible = Not Me._blankRadioButton.Checked
            Me._molecularWeightPanel.Visible = Not Me._blankRadioButton.Checked

            Me._aimPanel.Enabled = Me._flowcellCheckBox.Checked

            Me._aimPanel.Visible = Me._aimRadioButton.Checked
            Me._specifyPanel.Enabled = Me._flowcellCheckBox.Checked
            Me._specifyPanel.Visible = Me._specifyRadioButton.Checked

            ' The regeneration solution box is shown only when the selected method reports
            ' IsPreconcPresent. With no method selected it stays hidden.
            Dim IsPreconcPresent As Boolean = False
            If Not Me._methodComboBox.SelectedItem Is Nothing Then
                If (CType(Me._methodComboBox.SelectedItem, Method).IsPreconcPresent()) Then
                    IsPreconcPresent = True
                End If
            End If

            Me._regenerationLabel.Visible = IsPreconcPresent
            Me._regenerationTextBox.Visible = IsPreconcPresent
            ' The box is brought to the front so it stays on top of any panel that overlaps it
            ' after restacking.
            Me._regenerationTextBox.BringToFront()

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the chip's methods followed by the custom methods, and tries to keep
    ''' the previous selection. BeginUpdate and EndUpdate wrap the rebuild to stop repainting, and
    ''' Finally makes sure EndUpdate runs even if an add throws.
    ''' </summary>
    Public Sub UpdateMethodsComboBox()
        Try
            Me._methodComboBox.BeginUpdate()
            ' The name and group (chip or custom) are captured before Clear, because clearing the
            ' items also clears the selection.
            Dim CurrentMethod As String = Me._methodComboBox.Text
            Dim IsCustomMethod As Boolean = False
            If Not Me._methodComboBox.SelectedItem Is Nothing Then
                Dim CurrentComboboxMethod As Method = CType(Me._methodComboBox.SelectedItem, Method)
                IsCustomMethod = CurrentComboboxMethod.IsCustomMethod
            End If
            Dim comboboxCollection As ComboBox.ObjectCollection = Me._methodComboBox.Items
            comboboxCollection.Clear()

            'Update collection
            If Me._useChip IsNot Nothing Then
                For Each tmpMethod As Method In Me._useChip.Methods
                    comboboxCollection.Add(tmpMethod)
                    ' A name matches case-insensitively, and only within the group the old
                    ' selection came from. A custom method with the same name as a chip method
                    ' therefore cannot take over the chip method's selection. If one group has
                    ' duplicate names, the last one added wins.
                    If Not IsCustomMethod AndAlso String.Compare(CurrentMethod, tmpMethod.ToString(), True) = 0 Then
                        Me._methodComboBox.SelectedItem = tmpMethod
                    End If
                Next
            End If

            If Me._customMethods IsNot Nothing Then
                For Each tmpMethod As Method In Me._customMethods
                    comboboxCollection.Add(tmpMethod)
                    If IsCustomMethod AndAlso String.Compare(CurrentMethod, tmpMethod.ToString(), True) = 0 Then
                        Me._methodComboBox.SelectedItem = tmpMethod
                    End If
                Next
            End If

            ' When no match was found and a chip is set, the chip's default method is selected.
            ' Without a chip, the list is left with nothing selected.
            comboboxCollection = Nothing

            'Set selected item
            If Me._methodComboBox.SelectedItem Is Nothing AndAlso Me._useChip IsNot Nothing Then
                Me._methodComboBox.SelectedItem = Me._useChip.DefaultMethod
            End If

        Finally
            Me._methodComboBox.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls from saved settings. The chip and custom methods are stored directly, not
    ''' through the properties, so the UseChip setter cannot overwrite contact time and flow rate
    ''' with chip defaults before the saved values are loaded.
    ''' </summary>
    Public Sub InitializeDialog(ByVal settings As FlowcellSettings, _
                                ByVal useChip As Chip, _
                                ByVal customMethods As CustomMethods)

        ' Set height of the combo box items based on the font
        Dim g As Graphics = Me.CreateGraphics()
        ' The item height is measured from the combo box font, so owner-drawn method items fit
        ' whatever font is in use.
        Me._methodComboBox.ItemHeight = Method.MeasureItemHeight(g, Me._methodComboBox.Font)
        g.Dispose()

        ' Update the combobox with the methods from the chip
        Me._useChip = useChip

        Me._customMethods = customMethods

        UpdateMethodsComboBox()

        ' Copy settings values into the controls
        Me._flowcellCheckBox.Checked = settings.UseFlowcell
        ' Any procedure other than TargetLevel or Blank is shown as time-and-flow. Each Checked
        ' assignment raises CheckedChanged, which lays out the panels again.
        Select Case settings.Procedure
            Case ImmobilizationProcedure.TargetLevel
                Me._aimRadioButton.Checked = True
            Case ImmobilizationProcedure.Blank
                Me._blankRadioButton.Checked = True
            Case Else
                Me._specifyRadioButton.Checked = True
        End Select

        ' A saved method that no longer exists leaves settingsMethod as Nothing. Assigning Nothing
        ' clears the selection that UpdateMethodsComboBox just made, so the user has to choose
        ' again. A non-custom name needs useChip, and a custom name needs _customMethods.
        Dim settingsMethod As Method = Nothing
        If settings.MethodIsCustom Then
            settingsMethod = Me._customMethods.GetMethod(settings.MethodName)
        Else
            If useChip.Methods.ContainsKey(settings.MethodName) Then
                settingsMethod = CType(useChip.Methods(settings.MethodName), Method)
            End If
        End If
        Me._methodComboBox.SelectedItem = settingsMethod
        Me._ligandTextBox.Text = settings.LigandSolution
        Me._ligandTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH

        Me._addMolecularWeightCheckBox.Checked = settings.LigandMolecularWeightIsAvailable

        If (settings.LigandMolecularWeightIsAvailable) Then
            Me._molecularWeightTextBox.Text = settings.LigandMolecularWeight.ToString()
        Else
            Me._molecularWeightTextBox.Text = String.Empty
        End If
        ' These MaxLength limits cap only the characters typed. For example, the dilution percent
        ' accepts at most two digits, so at most 99. Range checks are done later, in
        ' VerifySettings.
        Me._molecularWeightTextBox.MaxLength = 8

        Me._diluteCheckBox.Checked = settings.DiluteLigand
        Me._dilutePercentTextBox.Text = settings.DiluteWithPercent.ToString()
        Me._dilutePercentTextBox.MaxLength = 2
        Me._diluteWithTextBox.Text = settings.DiluteWithSolution
        Me._diluteWithTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH
        Me._tagetLevelTextBox.Text = settings.TargetLevel.ToString()
        Me._tagetLevelTextBox.MaxLength = 6
        Me._regenerationTextBox.Text = settings.RegenerationSolution
        Me._regenerationTextBox.MaxLength = MAX_SOLUTIONNAME_LENGTH

        Me._contactTimeTextBox.Text = settings.ContactTime.ToString()
        Me._contactTimeTextBox.MaxLength = 5
        Me._flowRateTextBox.Text = settings.FlowRate.ToString()
        Me._flowRateTextBox.MaxLength = 3
    End Sub

    ''' <summary>
    ''' Copies control values into the given object without validating them, and returns that same
    ''' object. Fields that belong to a procedure that was not chosen keep whatever the caller
    ''' passed in.
    ''' </summary>
    Public Function GetSettings(ByVal settings As FlowcellSettings) As FlowcellSettings
        settings.UseFlowcell = Me._flowcellCheckBox.Checked
        ' The method name comes from the combo box text. MethodIsCustom is changed only when an
        ' item is actually selected.
        settings.MethodName = Me._methodComboBox.Text
        If (Me._methodComboBox.SelectedItem IsNot Nothing) Then
            settings.MethodIsCustom = CType(Me._methodComboBox.SelectedItem, Method).IsCustomMethod
        End If

        If Me._aimRadioButton.Checked Then
            settings.Procedure = ImmobilizationProcedure.TargetLevel
        Else
            If Me._specifyRadioButton.Checked Then
                settings.Procedure = ImmobilizationProcedure.TimeAndFlow
            Else
                settings.Procedure = ImmobilizationProcedure.Blank
            End If
        End If

        If (settings.Procedure <> ImmobilizationProcedure.Blank) Then
            settings.LigandSolution = Me._ligandTextBox.Text.Trim()
            settings.LigandMolecularWeightIsAvailable = Me._addMolecularWeightCheckBox.Checked
            ' Starts at -1 before the optional parse of the weight text.
            settings.LigandMolecularWeight = -1
            If (settings.LigandMolecularWeightIsAvailable) Then
                [Global].TryParseInteger(Me._molecularWeightTextBox.Text, settings.LigandMolecularWeight)
            End If

            settings.DiluteLigand = Me._diluteCheckBox.Checked
            If settings.DiluteLigand Then
                [Global].TryParseInteger(Me._dilutePercentTextBox.Text, settings.DiluteWithPercent)
                settings.DiluteWithSolution = Me._diluteWithTextBox.Text.Trim()
            End If
        Else
            settings.LigandSolution = ""
            settings.LigandMolecularWeightIsAvailable = False
            settings.LigandMolecularWeight = -1
        End If

        If settings.Procedure = ImmobilizationProcedure.TargetLevel Then
            [Global].TryParseInteger(Me._tagetLevelTextBox.Text, settings.TargetLevel)
            settings.RegenerationSolution = Me._regenerationTextBox.Text.Trim()
        End If

        If settings.Procedure = ImmobilizationProcedure.TimeAndFlow Then
            [Global].TryParseInteger(Me._contactTimeTextBox.Text, settings.ContactTime)
            [Global].TryParseInteger(Me._flowRateTextBox.Text, settings.FlowRate)
        End If

        Return settings
    End Function

    ''' <summary>
    ''' Checks each input in display order and stops at the first failure. It returns False, along
    ''' with a message and the control that should receive focus. Settings are written as each check
    ''' passes, so a failure leaves the object partly updated. A settings value of Nothing is
    ''' replaced by a new object that the caller receives through ByRef.
    ''' </summary>
    Public Function VerifySettings(ByRef settings As FlowcellSettings, _
                                   ByRef errorControl As System.Windows.Forms.Control, _
                                   ByRef returnedErrorMessage As String) As Boolean
        If settings Is Nothing Then
            settings = New FlowcellSettings()
        End If

        'Write user interface values to settings object
        settings.UseFlowcell = Me._flowcellCheckBox.Checked
        ' An unused flow cell needs no further checks; only UseFlowcell is written.
        If (Not settings.UseFlowcell) Then
            Return True
        End If

        Dim SelectedMethod As Method = CType(Me._methodComboBox.SelectedItem, Method)
        If (SelectedMethod Is Nothing) Then
            ' The message depends on whether any methods exist at all. When they do, the list is
            ' dropped down so the user can pick one at once.
            If (Me._methodComboBox.Items.Count > 0) Then
                returnedErrorMessage = "Select a method from the list."
                Me._methodComboBox.DroppedDown = True
            Else
                returnedErrorMessage = "No method is available. Click the Methods button and create a method."
            End If
            errorControl = Me._methodComboBox
            Return False
        Else
            ' The selected method must still be in the current custom collection or in the chip's
            ' methods. A method that has since been removed from either one is rejected.
            If (SelectedMethod.IsCustomMethod) Then
                If (Not Me._customMethods.Methods.Contains(SelectedMethod)) Then
                    returnedErrorMessage = "The selected method is not valid."
                    errorControl = Me._methodComboBox
                    Return False
                End If
            Else
                If (Not Me._useChip.Methods.ContainsValue(SelectedMethod)) Then
                    returnedErrorMessage = "The selected method is not valid."
                    errorControl = Me._methodComboBox
                    Return False
                End If
            End If
            settings.MethodName = SelectedMethod.Name
            settings.MethodIsCustom = SelectedMethod.IsCustomMethod
        End If

        If Me._aimRadioButton.Checked Then
            settings.Procedure = ImmobilizationProcedure.TargetLevel
        Else
            If Me._specifyRadioButton.Checked Then
                settings.Procedure = ImmobilizationProcedure.TimeAndFlow
            Else
                settings.Procedure = ImmobilizationProcedure.Blank
                ' Blank immobilization skips the ligand, so a method whose only injection is the
                ' ligand would leave nothing to run.
                If SelectedMethod.ContainsOnlyLigandInjection() Then
                    returnedErrorMessage = _
                            "The selected method cannot be used for blank immobilization " & _
                            "as it contains no other injections than the ligand injection."
                    errorControl = Me._methodComboBox
                    Return False
                End If
            End If
        End If

        If (Not (settings.Procedure = ImmobilizationProcedure.Blank)) Then
            If (Not [Global].VerifySolutionName(Me._ligandTextBox.Text, "ligand name", settings.LigandSolution, returnedErrorMessage)) Then
                errorControl = Me._ligandTextBox
                Return False
            End If

            settings.LigandMolecularWeightIsAvailable = Me._addMolecularWeightCheckBox.Checked
            settings.LigandMolecularWeight = -1

            If settings.LigandMolecularWeightIsAvailable Then
                If Not LigandMolecularWeightSupport.ParseAndVerifyMolecularWeight(Me._molecularWeightTextBox.Text, settings.LigandMolecularWeight, returnedErrorMessage) Then
                    errorControl = Me._molecularWeightTextBox
                    Return False
                End If
            End If

            ' DiluteWithPercent is parsed here, before the contact time check below, because that
            ' check uses the dilution percent when dilution is on.
            settings.DiluteLigand = Me._diluteCheckBox.Checked
            If settings.DiluteLigand Then
                If Not MixSupport.ParseAndVerifyRatio(Me._dilutePercentTextBox.Text, "dilution ratio", settings.DiluteWithPercent, returnedErrorMessage) Then
                    errorControl = Me._dilutePercentTextBox
                    Return False
                End If
                If Not [Global].VerifySolutionName(Me._diluteWithTextBox.Text, "dilute with name", settings.DiluteWithSolution, returnedErrorMessage) Then
                    errorControl = Me._diluteWithTextBox
                    Return False
                End If
            End If
        End If

        If (settings.Procedure = ImmobilizationProcedure.TargetLevel) Then
            If (Not LigandInjectCommand.ParseAndVerifyTargetLevel(Me._tagetLevelTextBox.Text, settings.TargetLevel, returnedErrorMessage)) Then
                errorControl = Me._tagetLevelTextBox
                Return False
            End If

            If (Not [Global].VerifySolutionName(Me._regenerationTextBox.Text, "wash solution name", settings.RegenerationSolution, returnedErrorMessage)) Then
                errorControl = Me._regenerationTextBox
                Return False
            End If
        End If

        If (settings.Procedure = ImmobilizationProcedure.TimeAndFlow) Then
            ' The flow rate is parsed into a local first, because the allowed contact time is
            ' checked against that flow. With dilution, the mix-injection rule also takes the
            ' dilution percent into account.
            Dim flow As Integer
            If (Not FlowSupport.ParseAndVerifyFlow(Me._flowRateTextBox.Text, flow, returnedErrorMessage)) Then
                errorControl = Me._flowRateTextBox
                Return False
            End If
            If (settings.DiluteLigand) Then
                If (Not MixInjectCommand.ParseAndVerifyContactTime(Me._contactTimeTextBox.Text, flow, settings.DiluteWithPercent, settings.ContactTime, returnedErrorMessage)) Then
                    errorControl = Me._contactTimeTextBox
                    Return False
                End If
            Else
                If (Not InjectSupport.ParseAndVerifyContactTime(Me._contactTimeTextBox.Text, flow, settings.ContactTime, returnedErrorMessage)) Then
                    errorControl = Me._contactTimeTextBox
                    Return False
                End If
            End If
        End If

        Return True
    End Function

#End Region

#Region " Private  methods "

    ''' <summary>
    ''' Any checkbox or radio button change can move, show or hide panels, so each of them triggers
    ''' a full layout. Exceptions are shown to the user and do not propagate out of the event
    ''' handler.
    ''' </summary>
    Private Sub Common_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _flowcellCheckBox.CheckedChanged, _blankRadioButton.CheckedChanged, _specifyRadioButton.CheckedChanged, _aimRadioButton.CheckedChanged, _diluteCheckBox.CheckedChanged
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _methodComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _methodComboBox.SelectedIndexChanged
        Try
            UpdateUserInterface()
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The method list is owner-drawn. Background and focus are painted for every call, including
    ''' index -1, which is the edit area with nothing selected. After that, the Method object draws
    ''' itself, greyed out when the item is disabled.
    ''' </summary>
    Private Sub _methodComboBox_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles _methodComboBox.DrawItem
        Try
            e.DrawBackground()

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.DrawFocusRectangle()
            End If

            If e.Index < 0 Then
                Return
            End If

            Dim itemEnabled As Boolean = Not (e.State And DrawItemState.Disabled) = DrawItemState.Disabled
            Dim itemMethod As Method = CType(Me._methodComboBox.Items(e.Index), Method)
            itemMethod.DrawItem(e.Graphics, Me._methodComboBox.Font, e.ForeColor, e.Bounds, itemEnabled)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _addMolecularWeightCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _addMolecularWeightCheckBox.CheckedChanged
        Try
            Dim showWeight As Boolean = Me._addMolecularWeightCheckBox.Checked
            ' Every colon is removed first and then one is added back only when the box is
            ' checked. Toggling therefore switches between, for example, "Molecular weight" and
            ' "Molecular weight:" without adding extra colons.
            Me._addMolecularWeightCheckBox.Text = Me._addMolecularWeightCheckBox.Text.Replace(":", "") & _
                If(showWeight, ":", "")
            Me._molecularWeightTextBox.Visible = showWeight
            Me._molecularWeightUnitLabel.Visible = showWeight
            ' Focus moves to the newly shown weight box so the user can type the value right away.
            If (Me._molecularWeightTextBox.Visible) Then
                Me._molecularWeightTextBox.Focus()
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#Region " Private Variables "

    Private _flowcell As flowCellIds = flowCellIds.flowcell1
    Private _immobMode As Integer = [SINGLE]
    Private _useChip As Chip
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' True until the end of the constructor. While it is True, UpdateUserInterface does nothing.
    ''' </summary>
    Private _initializing As Boolean = True

    ''' <summary>
    ''' _location1 is fixed in the constructor. _location2 and _location3 are derived from it and
    ''' from _panelHeigth on every layout pass.
    ''' </summary>
    Private _location1 As Point
    Private _location2 As Point
    Private _location3 As Point
    Private _panelHeigth As Integer

#End Region

End Class
