' A user control for choosing one of seven flow-cell combinations with radio buttons, plus a
' reference-subtraction combo box for each of the three multi-cell options. Each button's Tag
' holds its comma-separated cell list. A shared CheckedChanged handler records the checked button
' and calls UpdateUserInterface, which enables the matching combo and refreshes the label. Set
' EditDetectionMode before DetectionMode, because the DetectionMode setter branches on that flag.
' In view mode it disables buttons outside the given detection; in edit mode it checks the
' matching button.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports Solrato.S200.Control.ApplicationManagement

Public Class FlowpathAndDetectionUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Designer label text kept as a template whose "#" is replaced by a cell list each time the
    ''' label is refreshed.
    ''' </summary>
    Private _detectionModeTextTemplate As String

    Private Const _NONE As String = "none"

    ''' <summary>
    ''' Index 0 is always _NONE, so SelectedIndex 0 means no reference subtraction and is where the
    ''' DetectionMode setter falls back when a value is not listed.
    ''' </summary>
    Private _fc12ReferenceSettings() As String = {_NONE, "2-1"}
    Private _fc34ReferenceSettings() As String = {_NONE, "4-3"}
    Private _fc1234ReferenceSettings() As String = {_NONE, "2-1,4-3", "2-1,3-1,4-1"}

    ''' <summary>
    ''' Upper bound 6 gives the seven slots filled in the constructor.
    ''' </summary>
    Private _radioButtonArray(6) As RadioButton
    ''' <summary>
    ''' Only the three multi-cell buttons have an entry, so the DetectionMode getter falls back to
    ''' the Tag for single-cell buttons.
    ''' </summary>
    Private _radioToComboMap As New Hashtable
    Private _selectedRadioButton As RadioButton
    Private _editDetectionMode As Boolean = False
    ''' <summary>
    ''' Raw string last given to the DetectionMode setter, returned unchanged by the getter when not
    ''' editing.
    ''' </summary>
    Private _setDetection As String = ""

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        _detectionModeTextTemplate = _detectionModeLabel.Text

        _fc12ReferenceComboBox.Items.Clear()
        _fc12ReferenceComboBox.Items.AddRange(_fc12ReferenceSettings)
        _fc12ReferenceComboBox.SelectedIndex = 0

        _fc34ReferenceComboBox.Items.Clear()
        _fc34ReferenceComboBox.Items.AddRange(_fc34ReferenceSettings)
        _fc34ReferenceComboBox.SelectedIndex = 0

        _fc1234ReferenceComboBox.Items.Clear()
        _fc1234ReferenceComboBox.Items.AddRange(_fc1234ReferenceSettings)
        _fc1234ReferenceComboBox.SelectedIndex = 0

        _radioButtonArray(0) = _fc1RadioButton
        _radioButtonArray(1) = _fc2RadioButton
        _radioButtonArray(2) = _fc3RadioButton
        _radioButtonArray(3) = _fc4RadioButton
        _radioButtonArray(4) = _fc12RadioButton
        _radioButtonArray(5) = _fc34RadioButton
        _radioButtonArray(6) = _fc1234RadioButton

        _radioToComboMap.Clear()
        _radioToComboMap.Add(_fc12RadioButton, _fc12ReferenceComboBox)
        _radioToComboMap.Add(_fc34RadioButton, _fc34ReferenceComboBox)
        _radioToComboMap.Add(_fc1234RadioButton, _fc1234ReferenceComboBox)

        _fc1RadioButton.Tag = "1"
        _fc2RadioButton.Tag = "2"
        _fc3RadioButton.Tag = "3"
        _fc4RadioButton.Tag = "4"
        _fc12RadioButton.Tag = "1,2"
        _fc34RadioButton.Tag = "3,4"
        _fc1234RadioButton.Tag = "1,2,3,4"

        ' A check change raises the event on both the newly checked and the newly unchecked
        ' button.
        For Each rbt As RadioButton In _radioButtonArray
            AddHandler rbt.CheckedChanged, AddressOf AllRadioButtons_CheckedChanged
        Next
    End Sub

    Public Property EditDetectionMode() As Boolean
        Get
            Return _editDetectionMode
        End Get
        Set(ByVal value As Boolean)
            InitializeDialog(value)
        End Set
    End Property

    ''' <summary>
    ''' Example in edit mode with the "1,2" button checked: combo on "2-1" returns "2-1"; combo on
    ''' "none" returns "1,2".
    ''' </summary>
    Public Property DetectionMode() As String
        Get
            If Not _editDetectionMode Then
                Return _setDetection
            ElseIf _selectedRadioButton Is Nothing Then
                Return ""
            Else
                If _radioToComboMap.ContainsKey(_selectedRadioButton) Then
                    Dim referenceComboBox As ComboBox = CType(_radioToComboMap(_selectedRadioButton), ComboBox)
                    If CStr(referenceComboBox.SelectedItem) <> _NONE Then
                        Return CStr(referenceComboBox.SelectedItem)
                    End If
                End If
                Return CStr(_selectedRadioButton.Tag)
            End If
        End Get
        Set(ByVal value As String)
            ' this property is misnomer and should be called DetectionFlowCells!!!
            _fc12ReferenceComboBox.SelectedIndex = System.Math.Max(0, _fc12ReferenceComboBox.Items.IndexOf(value))
            _fc34ReferenceComboBox.SelectedIndex = System.Math.Max(0, _fc34ReferenceComboBox.Items.IndexOf(value))
            _fc1234ReferenceComboBox.SelectedIndex = System.Math.Max(0, _fc1234ReferenceComboBox.Items.IndexOf(value))

            ' Example: "2-1,4-3" decodes to "1,2,3,4", which drives both the button loop and the
            ' label.
            Dim inputDetectionMode As String = FlowpathAndDetectionUserControl.DecodeDetectionMode(value)

            For Each rbt As RadioButton In _radioButtonArray
                rbt.Enabled = True

                If Not _editDetectionMode Then
                    ' IndexOf is a substring test: for decoded "1,2", buttons "1", "2" and "1,2"
                    ' stay enabled while "3", "4", "3,4" and "1,2,3,4" are disabled. An empty
                    ' decoded value leaves every button enabled.
                    If inputDetectionMode.IndexOf(CStr(rbt.Tag)) < 0 _
                            AndAlso inputDetectionMode <> "" Then
                        rbt.Enabled = False
                    End If
                ElseIf CStr(rbt.Tag) = inputDetectionMode Then
                    ' Only an exact Tag match is checked. Setting Checked raises CheckedChanged,
                    ' which updates _selectedRadioButton.
                    rbt.Checked = True
                End If
            Next

            _setDetection = value
            _detectionModeLabel.Text = _detectionModeTextTemplate.Replace("#", inputDetectionMode)
            UpdateUserInterface()
        End Set
    End Property

    Public Property FlowPath() As String
        Get
            ' Returns the plain cell list, ignoring any reference combo choice.
            If _selectedRadioButton Is Nothing Then
                Return ""
            Else
                Return CStr(_selectedRadioButton.Tag)
            End If
        End Get
        Set(ByVal value As String)
            ' give value to the radiobutton representing value
            For Each rbt As RadioButton In _radioButtonArray
                ' With no matching Tag, the current selection is left as it was.
                If CStr(rbt.Tag) = value Then
                    rbt.Checked = True
                End If
            Next
            UpdateUserInterface()
        End Set
    End Property

    ''' <summary>
    ''' Example: "2-1,3-1,4-1" splits on '-', ',' and ' ' to {2,1,3,1,4,1}, sorts to {1,1,1,2,3,4},
    ''' drops repeats and joins to "1,2,3,4". Empty input splits to one empty entry and yields "".
    ''' </summary>
    Public Shared Function DecodeDetectionMode(ByVal detectionMode As String) As String
        Dim separator() As Char = "-, ".ToCharArray
        Dim inputDetectionFlowCells() As String = detectionMode.Split(separator)
        Dim uniqueFlowCells As New ArrayList

        Array.Sort(inputDetectionFlowCells)
        For Each flowCell As String In inputDetectionFlowCells
            If Not uniqueFlowCells.Contains(flowCell) Then
                uniqueFlowCells.Add(flowCell)
            End If
        Next

        ' VB array bounds are inclusive, so Count - 1 makes exactly Count elements.
        inputDetectionFlowCells = New String(uniqueFlowCells.Count - 1) {}
        uniqueFlowCells.CopyTo(inputDetectionFlowCells)
        Return String.Join(",", inputDetectionFlowCells)
    End Function

    Private Sub InitializeDialog(ByVal editDetectionMode As Boolean)
        _editDetectionMode = editDetectionMode
        If Not _editDetectionMode Then
            _referenceSubtractionPanel.Visible = False
            ' The group box widens to the hidden panel's left edge, taking the space it used.
            _flowPathGroupBox.Width = _referenceSubtractionPanel.Left
        End If
    End Sub

    ''' <summary>
    ''' In view mode the label is left alone, because the DetectionMode setter already wrote it.
    ''' </summary>
    Private Sub UpdateUserInterface()
        _fc12ReferenceComboBox.Enabled = _fc12RadioButton.Checked
        _fc34ReferenceComboBox.Enabled = _fc34RadioButton.Checked
        _fc1234ReferenceComboBox.Enabled = _fc1234RadioButton.Checked

        If _editDetectionMode Then
            Dim selectedFlowCells As String = ""
            If Not _selectedRadioButton Is Nothing Then
                selectedFlowCells = CStr(_selectedRadioButton.Tag)
            End If
            _detectionModeLabel.Text = _detectionModeTextTemplate.Replace("#", selectedFlowCells)
        End If
    End Sub

    ''' <summary>
    ''' False when nothing is selected or when the selected button was disabled by a view-mode
    ''' DetectionMode set.
    ''' </summary>
    Public Function IsSelectedSettingsValid() As Boolean
        If _selectedRadioButton Is Nothing OrElse Not _selectedRadioButton.Enabled Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub AllRadioButtons_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim rbt As RadioButton = CType(sender, RadioButton)
            If rbt.Checked Then
                _selectedRadioButton = rbt
            End If
            UpdateUserInterface()
        Catch exception As Exception
            ControlSoftware.ShowExceptionMessage(exception)
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        Try
            ' Focus goes to the selected button only when it can take it.
            If Not _selectedRadioButton Is Nothing AndAlso _selectedRadioButton.Enabled Then
                _selectedRadioButton.Focus()
            End If
        Catch exception As Exception
            ControlSoftware.ShowExceptionMessage(exception)
        End Try
    End Sub
End Class
