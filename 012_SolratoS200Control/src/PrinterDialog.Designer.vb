Partial Class PrinterDialog
    Inherits Solrato.Windows.Forms.CloseableBaseForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If Not (components Is Nothing) Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private WithEvents _printerStatusTimer As System.Windows.Forms.Timer
    Private WithEvents _printerGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _printerComboBox As System.Windows.Forms.ComboBox
    Private WithEvents _printerCaptionLabel As System.Windows.Forms.Label
    Private WithEvents _helpButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _filePropertiesCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _auditTrailCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _templateCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _wizardResultsCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _mdlCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _eventLogCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _methodCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents _sensorgramGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents _currentSensorgramRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _rangeRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _cyclesRangeTextBox As System.Windows.Forms.TextBox
    Private WithEvents _noneRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _allCyclesRadioButton As System.Windows.Forms.RadioButton

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._printerGroupBox = New System.Windows.Forms.GroupBox
        Me._printerComboBox = New System.Windows.Forms.ComboBox
        Me._printerCaptionLabel = New System.Windows.Forms.Label
        Me._printerStatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me._helpButton = New System.Windows.Forms.Button
        Me._okButton = New System.Windows.Forms.Button
        Me._cancelButton = New System.Windows.Forms.Button
        Me._filePropertiesCheckBox = New System.Windows.Forms.CheckBox
        Me._auditTrailCheckBox = New System.Windows.Forms.CheckBox
        Me._mdlCheckBox = New System.Windows.Forms.CheckBox
        Me._templateCheckBox = New System.Windows.Forms.CheckBox
        Me._wizardResultsCheckBox = New System.Windows.Forms.CheckBox
        Me._sensorgramGroupBox = New System.Windows.Forms.GroupBox
        Me._noneRadioButton = New System.Windows.Forms.RadioButton
        Me._allCyclesRadioButton = New System.Windows.Forms.RadioButton
        Me._cyclesRangeTextBox = New System.Windows.Forms.TextBox
        Me._rangeRadioButton = New System.Windows.Forms.RadioButton
        Me._currentSensorgramRadioButton = New System.Windows.Forms.RadioButton
        Me._eventLogCheckBox = New System.Windows.Forms.CheckBox
        Me._methodCheckBox = New System.Windows.Forms.CheckBox
        Me._printerGroupBox.SuspendLayout()
        Me._sensorgramGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_printerGroupBox
        '
        Me._printerGroupBox.Controls.Add(Me._printerComboBox)
        Me._printerGroupBox.Controls.Add(Me._printerCaptionLabel)
        Me._printerGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._printerGroupBox.Location = New System.Drawing.Point(8, 8)
        Me._printerGroupBox.Name = "_printerGroupBox"
        Me._printerGroupBox.Size = New System.Drawing.Size(432, 64)
        Me._printerGroupBox.TabIndex = 0
        Me._printerGroupBox.TabStop = False
        Me._printerGroupBox.Text = "Printer"
        '
        '_printerComboBox
        '
        Me._printerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._printerComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._printerComboBox.Location = New System.Drawing.Point(56, 24)
        Me._printerComboBox.Name = "_printerComboBox"
        Me._printerComboBox.Size = New System.Drawing.Size(368, 21)
        Me._printerComboBox.TabIndex = 1
        '
        '_printerCaptionLabel
        '
        Me._printerCaptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._printerCaptionLabel.Location = New System.Drawing.Point(8, 24)
        Me._printerCaptionLabel.Name = "_printerCaptionLabel"
        Me._printerCaptionLabel.Size = New System.Drawing.Size(48, 16)
        Me._printerCaptionLabel.TabIndex = 0
        Me._printerCaptionLabel.Text = "&Printer:"
        '
        '_printerStatusTimer
        '
        Me._printerStatusTimer.Interval = 500
        '
        '_helpButton
        '
        Me._helpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._helpButton.Location = New System.Drawing.Point(8, 242)
        Me._helpButton.Name = "_helpButton"
        Me._helpButton.Size = New System.Drawing.Size(75, 23)
        Me._helpButton.TabIndex = 8
        Me._helpButton.Text = "&Help"
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(288, 242)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 9
        Me._okButton.Text = "OK"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(368, 242)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 10
        Me._cancelButton.Text = "Cancel"
        '
        '_filePropertiesCheckBox
        '
        Me._filePropertiesCheckBox.Location = New System.Drawing.Point(8, 88)
        Me._filePropertiesCheckBox.Name = "_filePropertiesCheckBox"
        Me._filePropertiesCheckBox.Size = New System.Drawing.Size(136, 17)
        Me._filePropertiesCheckBox.TabIndex = 1
        Me._filePropertiesCheckBox.Text = "&File Properties"
        '
        '_auditTrailCheckBox
        '
        Me._auditTrailCheckBox.Location = New System.Drawing.Point(8, 112)
        Me._auditTrailCheckBox.Name = "_auditTrailCheckBox"
        Me._auditTrailCheckBox.Size = New System.Drawing.Size(136, 17)
        Me._auditTrailCheckBox.TabIndex = 2
        Me._auditTrailCheckBox.Text = "&Audit Trail"
        '
        '_mdlCheckBox
        '
        Me._mdlCheckBox.Location = New System.Drawing.Point(8, 200)
        Me._mdlCheckBox.Name = "_mdlCheckBox"
        Me._mdlCheckBox.Size = New System.Drawing.Size(112, 17)
        Me._mdlCheckBox.TabIndex = 6
        Me._mdlCheckBox.Text = "M&DL Method"
        '
        '_templateCheckBox
        '
        Me._templateCheckBox.Location = New System.Drawing.Point(8, 144)
        Me._templateCheckBox.Name = "_templateCheckBox"
        Me._templateCheckBox.Size = New System.Drawing.Size(120, 17)
        Me._templateCheckBox.TabIndex = 4
        Me._templateCheckBox.Text = "&Method"
        '
        '_wizardResultsCheckBox
        '
        Me._wizardResultsCheckBox.Location = New System.Drawing.Point(8, 168)
        Me._wizardResultsCheckBox.Name = "_wizardResultsCheckBox"
        Me._wizardResultsCheckBox.Size = New System.Drawing.Size(112, 17)
        Me._wizardResultsCheckBox.TabIndex = 5
        Me._wizardResultsCheckBox.Text = "R&esults"
        '
        '_sensorgramGroupBox
        '
        Me._sensorgramGroupBox.Controls.Add(Me._noneRadioButton)
        Me._sensorgramGroupBox.Controls.Add(Me._allCyclesRadioButton)
        Me._sensorgramGroupBox.Controls.Add(Me._cyclesRangeTextBox)
        Me._sensorgramGroupBox.Controls.Add(Me._rangeRadioButton)
        Me._sensorgramGroupBox.Controls.Add(Me._currentSensorgramRadioButton)
        Me._sensorgramGroupBox.Controls.Add(Me._eventLogCheckBox)
        Me._sensorgramGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold)
        Me._sensorgramGroupBox.Location = New System.Drawing.Point(152, 80)
        Me._sensorgramGroupBox.Name = "_sensorgramGroupBox"
        Me._sensorgramGroupBox.Size = New System.Drawing.Size(288, 152)
        Me._sensorgramGroupBox.TabIndex = 7
        Me._sensorgramGroupBox.TabStop = False
        Me._sensorgramGroupBox.Text = "Sensorgram"
        '
        '_noneRadioButton
        '
        Me._noneRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._noneRadioButton.Location = New System.Drawing.Point(16, 24)
        Me._noneRadioButton.Name = "_noneRadioButton"
        Me._noneRadioButton.Size = New System.Drawing.Size(51, 17)
        Me._noneRadioButton.TabIndex = 0
        Me._noneRadioButton.Text = "&None"
        '
        '_allCyclesRadioButton
        '
        Me._allCyclesRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._allCyclesRadioButton.Location = New System.Drawing.Point(16, 96)
        Me._allCyclesRadioButton.Name = "_allCyclesRadioButton"
        Me._allCyclesRadioButton.Size = New System.Drawing.Size(69, 17)
        Me._allCyclesRadioButton.TabIndex = 4
        Me._allCyclesRadioButton.Text = "&All cycles"
        '
        '_cyclesRangeTextBox
        '
        Me._cyclesRangeTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._cyclesRangeTextBox.Location = New System.Drawing.Point(88, 72)
        Me._cyclesRangeTextBox.Name = "_cyclesRangeTextBox"
        Me._cyclesRangeTextBox.Size = New System.Drawing.Size(184, 20)
        Me._cyclesRangeTextBox.TabIndex = 3
        '
        '_rangeRadioButton
        '
        Me._rangeRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._rangeRadioButton.Location = New System.Drawing.Point(16, 72)
        Me._rangeRadioButton.Name = "_rangeRadioButton"
        Me._rangeRadioButton.Size = New System.Drawing.Size(60, 17)
        Me._rangeRadioButton.TabIndex = 2
        Me._rangeRadioButton.Text = "&Range:"
        '
        '_currentSensorgramRadioButton
        '
        Me._currentSensorgramRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._currentSensorgramRadioButton.Location = New System.Drawing.Point(16, 48)
        Me._currentSensorgramRadioButton.Name = "_currentSensorgramRadioButton"
        Me._currentSensorgramRadioButton.Size = New System.Drawing.Size(88, 17)
        Me._currentSensorgramRadioButton.TabIndex = 1
        Me._currentSensorgramRadioButton.Text = "&Current Cycle"
        '
        '_eventLogCheckBox
        '
        Me._eventLogCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.249!)
        Me._eventLogCheckBox.Location = New System.Drawing.Point(16, 128)
        Me._eventLogCheckBox.Name = "_eventLogCheckBox"
        Me._eventLogCheckBox.Size = New System.Drawing.Size(156, 17)
        Me._eventLogCheckBox.TabIndex = 5
        Me._eventLogCheckBox.Text = "&Include event log for cycles"
        '
        '_methodCheckBox
        '
        Me._methodCheckBox.Location = New System.Drawing.Point(40, 136)
        Me._methodCheckBox.Name = "_methodCheckBox"
        Me._methodCheckBox.Size = New System.Drawing.Size(112, 17)
        Me._methodCheckBox.TabIndex = 3
        Me._methodCheckBox.Text = "&Method"
        '
        'PrinterDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(448, 272)
        Me.Controls.Add(Me._methodCheckBox)
        Me.Controls.Add(Me._sensorgramGroupBox)
        Me.Controls.Add(Me._wizardResultsCheckBox)
        Me.Controls.Add(Me._templateCheckBox)
        Me.Controls.Add(Me._mdlCheckBox)
        Me.Controls.Add(Me._auditTrailCheckBox)
        Me.Controls.Add(Me._filePropertiesCheckBox)
        Me.Controls.Add(Me._helpButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._printerGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrinterDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Print"
        Me._printerGroupBox.ResumeLayout(False)
        Me._sensorgramGroupBox.ResumeLayout(False)
        Me._sensorgramGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
