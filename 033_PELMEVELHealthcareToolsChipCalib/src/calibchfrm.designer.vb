<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CalibChFrm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents BComLnk1 As AxBCOMLNKLib.AxBComLnk
	Public WithEvents AbortHLnk As AxBCOMLNKLib.AxBComLnk
	Public WithEvents ResetLnk As AxBCOMLNKLib.AxBComLnk
	Public WithEvents configComLnk As AxBCOMLNKLib.AxBComLnk
	Public WithEvents chipSensorComLnk As AxBCOMLNKLib.AxBComLnk
	Public WithEvents backBtn As System.Windows.Forms.Button
	Public WithEvents nextBtn As System.Windows.Forms.Button
	Public WithEvents chipSensorFrame As System.Windows.Forms.GroupBox
	Public WithEvents chipSensorBtn As System.Windows.Forms.Button
	Public WithEvents Text4 As System.Windows.Forms.TextBox
	Public WithEvents timeOutTmr As System.Windows.Forms.Timer
	Public WithEvents connCheckTmr As System.Windows.Forms.Timer
	Public WithEvents casetteSensorFrame As System.Windows.Forms.GroupBox
	Public WithEvents testBtn As System.Windows.Forms.Button
	Public WithEvents Text3 As System.Windows.Forms.TextBox
	Public WithEvents bioconfFrame As System.Windows.Forms.GroupBox
	Public WithEvents VerifyBtn As System.Windows.Forms.Button
	Public WithEvents updateBtn As System.Windows.Forms.Button
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents bioconfValueLbl As System.Windows.Forms.Label
	Public WithEvents controlFrame As System.Windows.Forms.GroupBox
	Public WithEvents Text2 As System.Windows.Forms.TextBox
	Public WithEvents microStepsCmb As System.Windows.Forms.ComboBox
	Public WithEvents InPosBtn As System.Windows.Forms.Button
	Public WithEvents OutPosBtn As System.Windows.Forms.Button
	Public WithEvents OutBtn As System.Windows.Forms.Button
	Public WithEvents homeBtn As System.Windows.Forms.Button
	Public WithEvents chipSensorStatusLbl As System.Windows.Forms.Label
	Public WithEvents chipSensorLbl As System.Windows.Forms.Label
	Public WithEvents positionLbl As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents chipPortControlFrame As System.Windows.Forms.GroupBox
	Public WithEvents OpenBtn As System.Windows.Forms.Button
	Public WithEvents ExitBtn As System.Windows.Forms.Button
	Public WithEvents HelpBtn As System.Windows.Forms.Button
	Public WithEvents Text5 As System.Windows.Forms.TextBox
	Public WithEvents DockBtn As System.Windows.Forms.Button
	Public WithEvents opticalUnitControlFrame As System.Windows.Forms.GroupBox
	Public WithEvents startTimerTmr As System.Windows.Forms.Timer
    Public WithEvents ImageList1 As System.Windows.Forms.ImageList
	Public WithEvents instructionsRchT As System.Windows.Forms.RichTextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibChFrm))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.BComLnk1 = New AxBCOMLNKLib.AxBComLnk
		Me.AbortHLnk = New AxBCOMLNKLib.AxBComLnk
		Me.ResetLnk = New AxBCOMLNKLib.AxBComLnk
		Me.configComLnk = New AxBCOMLNKLib.AxBComLnk
		Me.chipSensorComLnk = New AxBCOMLNKLib.AxBComLnk
		Me.backBtn = New System.Windows.Forms.Button
		Me.nextBtn = New System.Windows.Forms.Button
		Me.chipSensorFrame = New System.Windows.Forms.GroupBox
		Me.chipSensorBtn = New System.Windows.Forms.Button
		Me.Text4 = New System.Windows.Forms.TextBox
		Me.timeOutTmr = New System.Windows.Forms.Timer(Me.components)
		Me.connCheckTmr = New System.Windows.Forms.Timer(Me.components)
		Me.casetteSensorFrame = New System.Windows.Forms.GroupBox
		Me.testBtn = New System.Windows.Forms.Button
		Me.Text3 = New System.Windows.Forms.TextBox
		Me.bioconfFrame = New System.Windows.Forms.GroupBox
		Me.VerifyBtn = New System.Windows.Forms.Button
		Me.updateBtn = New System.Windows.Forms.Button
		Me.Text1 = New System.Windows.Forms.TextBox
		Me.bioconfValueLbl = New System.Windows.Forms.Label
		Me.controlFrame = New System.Windows.Forms.GroupBox
		Me.Text2 = New System.Windows.Forms.TextBox
		Me.microStepsCmb = New System.Windows.Forms.ComboBox
		Me.InPosBtn = New System.Windows.Forms.Button
		Me.OutPosBtn = New System.Windows.Forms.Button
		Me.OutBtn = New System.Windows.Forms.Button
		Me.homeBtn = New System.Windows.Forms.Button
		Me.chipSensorStatusLbl = New System.Windows.Forms.Label
		Me.chipSensorLbl = New System.Windows.Forms.Label
		Me.positionLbl = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.chipPortControlFrame = New System.Windows.Forms.GroupBox
		Me.OpenBtn = New System.Windows.Forms.Button
		Me.ExitBtn = New System.Windows.Forms.Button
		Me.HelpBtn = New System.Windows.Forms.Button
		Me.opticalUnitControlFrame = New System.Windows.Forms.GroupBox
		Me.Text5 = New System.Windows.Forms.TextBox
		Me.DockBtn = New System.Windows.Forms.Button
		Me.startTimerTmr = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
		Me.instructionsRchT = New System.Windows.Forms.RichTextBox
		Me.StatusBar1 = New System.Windows.Forms.StatusStrip
		Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
		CType(Me.BComLnk1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AbortHLnk, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ResetLnk, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.configComLnk, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chipSensorComLnk, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.chipSensorFrame.SuspendLayout()
		Me.casetteSensorFrame.SuspendLayout()
		Me.bioconfFrame.SuspendLayout()
		Me.controlFrame.SuspendLayout()
		Me.chipPortControlFrame.SuspendLayout()
		Me.opticalUnitControlFrame.SuspendLayout()
		Me.StatusBar1.SuspendLayout()
		Me.SuspendLayout()
		'
		'BComLnk1
		'
		Me.BComLnk1.Enabled = True
		Me.BComLnk1.Location = New System.Drawing.Point(136, 248)
		Me.BComLnk1.Name = "BComLnk1"
		Me.BComLnk1.OcxState = CType(resources.GetObject("BComLnk1.OcxState"), System.Windows.Forms.AxHost.State)
		Me.BComLnk1.Size = New System.Drawing.Size(24, 23)
		Me.BComLnk1.TabIndex = 0
		'
		'AbortHLnk
		'
		Me.AbortHLnk.Enabled = True
		Me.AbortHLnk.Location = New System.Drawing.Point(168, 248)
		Me.AbortHLnk.Name = "AbortHLnk"
		Me.AbortHLnk.OcxState = CType(resources.GetObject("AbortHLnk.OcxState"), System.Windows.Forms.AxHost.State)
		Me.AbortHLnk.Size = New System.Drawing.Size(24, 23)
		Me.AbortHLnk.TabIndex = 1
		'
		'ResetLnk
		'
		Me.ResetLnk.Enabled = True
		Me.ResetLnk.Location = New System.Drawing.Point(200, 248)
		Me.ResetLnk.Name = "ResetLnk"
		Me.ResetLnk.OcxState = CType(resources.GetObject("ResetLnk.OcxState"), System.Windows.Forms.AxHost.State)
		Me.ResetLnk.Size = New System.Drawing.Size(24, 23)
		Me.ResetLnk.TabIndex = 2
		'
		'configComLnk
		'
		Me.configComLnk.Enabled = True
		Me.configComLnk.Location = New System.Drawing.Point(168, 208)
		Me.configComLnk.Name = "configComLnk"
		Me.configComLnk.OcxState = CType(resources.GetObject("configComLnk.OcxState"), System.Windows.Forms.AxHost.State)
		Me.configComLnk.Size = New System.Drawing.Size(24, 23)
		Me.configComLnk.TabIndex = 3
		'
		'chipSensorComLnk
		'
		Me.chipSensorComLnk.Enabled = True
		Me.chipSensorComLnk.Location = New System.Drawing.Point(104, 160)
		Me.chipSensorComLnk.Name = "chipSensorComLnk"
		Me.chipSensorComLnk.OcxState = CType(resources.GetObject("chipSensorComLnk.OcxState"), System.Windows.Forms.AxHost.State)
		Me.chipSensorComLnk.Size = New System.Drawing.Size(24, 23)
		Me.chipSensorComLnk.TabIndex = 4
		'
		'backBtn
		'
		Me.backBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.backBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.backBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.backBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.backBtn.Location = New System.Drawing.Point(120, 628)
		Me.backBtn.Name = "backBtn"
		Me.backBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.backBtn.Size = New System.Drawing.Size(69, 21)
		Me.backBtn.TabIndex = 32
		Me.backBtn.Text = "&Dock"
		Me.backBtn.UseVisualStyleBackColor = False
		'
		'nextBtn
		'
		Me.nextBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.nextBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.nextBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.nextBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.nextBtn.Location = New System.Drawing.Point(192, 628)
		Me.nextBtn.Name = "nextBtn"
		Me.nextBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.nextBtn.Size = New System.Drawing.Size(69, 21)
		Me.nextBtn.TabIndex = 31
		Me.nextBtn.Text = "Se&nsor"
		Me.nextBtn.UseVisualStyleBackColor = False
		'
		'chipSensorFrame
		'
		Me.chipSensorFrame.BackColor = System.Drawing.SystemColors.Control
		Me.chipSensorFrame.Controls.Add(Me.chipSensorBtn)
		Me.chipSensorFrame.Controls.Add(Me.Text4)
		Me.chipSensorFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chipSensorFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chipSensorFrame.Location = New System.Drawing.Point(232, 524)
		Me.chipSensorFrame.Name = "chipSensorFrame"
		Me.chipSensorFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chipSensorFrame.Size = New System.Drawing.Size(113, 97)
		Me.chipSensorFrame.TabIndex = 26
		Me.chipSensorFrame.TabStop = False
		Me.chipSensorFrame.Text = "Chip Sensor"
		'
		'chipSensorBtn
		'
		Me.chipSensorBtn.BackColor = System.Drawing.SystemColors.Control
		Me.chipSensorBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.chipSensorBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chipSensorBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chipSensorBtn.Location = New System.Drawing.Point(21, 64)
		Me.chipSensorBtn.Name = "chipSensorBtn"
		Me.chipSensorBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chipSensorBtn.Size = New System.Drawing.Size(69, 21)
		Me.chipSensorBtn.TabIndex = 28
		Me.chipSensorBtn.Text = "Te&st"
		Me.chipSensorBtn.UseVisualStyleBackColor = False
		'
		'Text4
		'
		Me.Text4.AcceptsReturn = True
		Me.Text4.BackColor = System.Drawing.SystemColors.Menu
		Me.Text4.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text4.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Text4.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text4.Location = New System.Drawing.Point(16, 24)
		Me.Text4.MaxLength = 0
		Me.Text4.Name = "Text4"
		Me.Text4.ReadOnly = True
		Me.Text4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text4.Size = New System.Drawing.Size(77, 20)
		Me.Text4.TabIndex = 27
		Me.Text4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'timeOutTmr
		'
		Me.timeOutTmr.Interval = 15000
		'
		'connCheckTmr
		'
		Me.connCheckTmr.Interval = 1000
		'
		'casetteSensorFrame
		'
		Me.casetteSensorFrame.BackColor = System.Drawing.SystemColors.Control
		Me.casetteSensorFrame.Controls.Add(Me.testBtn)
		Me.casetteSensorFrame.Controls.Add(Me.Text3)
		Me.casetteSensorFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.casetteSensorFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.casetteSensorFrame.Location = New System.Drawing.Point(232, 524)
		Me.casetteSensorFrame.Name = "casetteSensorFrame"
		Me.casetteSensorFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.casetteSensorFrame.Size = New System.Drawing.Size(113, 97)
		Me.casetteSensorFrame.TabIndex = 21
		Me.casetteSensorFrame.TabStop = False
		Me.casetteSensorFrame.Text = "Cassette Sensor"
		'
		'testBtn
		'
		Me.testBtn.BackColor = System.Drawing.SystemColors.Control
		Me.testBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.testBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.testBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.testBtn.Location = New System.Drawing.Point(21, 64)
		Me.testBtn.Name = "testBtn"
		Me.testBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.testBtn.Size = New System.Drawing.Size(69, 21)
		Me.testBtn.TabIndex = 23
		Me.testBtn.Text = "&Test"
		Me.testBtn.UseVisualStyleBackColor = False
		'
		'Text3
		'
		Me.Text3.AcceptsReturn = True
		Me.Text3.BackColor = System.Drawing.SystemColors.Menu
		Me.Text3.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Text3.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text3.Location = New System.Drawing.Point(16, 24)
		Me.Text3.MaxLength = 0
		Me.Text3.Name = "Text3"
		Me.Text3.ReadOnly = True
		Me.Text3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text3.Size = New System.Drawing.Size(77, 20)
		Me.Text3.TabIndex = 22
		'
		'bioconfFrame
		'
		Me.bioconfFrame.BackColor = System.Drawing.SystemColors.Control
		Me.bioconfFrame.Controls.Add(Me.VerifyBtn)
		Me.bioconfFrame.Controls.Add(Me.updateBtn)
		Me.bioconfFrame.Controls.Add(Me.Text1)
		Me.bioconfFrame.Controls.Add(Me.bioconfValueLbl)
		Me.bioconfFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.bioconfFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.bioconfFrame.Location = New System.Drawing.Point(232, 356)
		Me.bioconfFrame.Name = "bioconfFrame"
		Me.bioconfFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.bioconfFrame.Size = New System.Drawing.Size(113, 169)
		Me.bioconfFrame.TabIndex = 17
		Me.bioconfFrame.TabStop = False
		Me.bioconfFrame.Text = "Bioconf Value"
		'
		'VerifyBtn
		'
		Me.VerifyBtn.BackColor = System.Drawing.SystemColors.Control
		Me.VerifyBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.VerifyBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.VerifyBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.VerifyBtn.Location = New System.Drawing.Point(21, 112)
		Me.VerifyBtn.Name = "VerifyBtn"
		Me.VerifyBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.VerifyBtn.Size = New System.Drawing.Size(69, 21)
		Me.VerifyBtn.TabIndex = 30
		Me.VerifyBtn.Text = "&Verify"
		Me.VerifyBtn.UseVisualStyleBackColor = False
		'
		'updateBtn
		'
		Me.updateBtn.BackColor = System.Drawing.SystemColors.Control
		Me.updateBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.updateBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.updateBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.updateBtn.Location = New System.Drawing.Point(21, 80)
		Me.updateBtn.Name = "updateBtn"
		Me.updateBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.updateBtn.Size = New System.Drawing.Size(69, 21)
		Me.updateBtn.TabIndex = 20
		Me.updateBtn.Text = "&Update"
		Me.updateBtn.UseVisualStyleBackColor = False
		'
		'Text1
		'
		Me.Text1.AcceptsReturn = True
		Me.Text1.BackColor = System.Drawing.SystemColors.Menu
		Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text1.Location = New System.Drawing.Point(16, 40)
		Me.Text1.MaxLength = 0
		Me.Text1.Name = "Text1"
		Me.Text1.ReadOnly = True
		Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text1.Size = New System.Drawing.Size(77, 20)
		Me.Text1.TabIndex = 18
		Me.Text1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'bioconfValueLbl
		'
		Me.bioconfValueLbl.BackColor = System.Drawing.SystemColors.Control
		Me.bioconfValueLbl.Cursor = System.Windows.Forms.Cursors.Default
		Me.bioconfValueLbl.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.bioconfValueLbl.ForeColor = System.Drawing.SystemColors.ControlText
		Me.bioconfValueLbl.Location = New System.Drawing.Point(16, 24)
		Me.bioconfValueLbl.Name = "bioconfValueLbl"
		Me.bioconfValueLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.bioconfValueLbl.Size = New System.Drawing.Size(91, 25)
		Me.bioconfValueLbl.TabIndex = 19
		Me.bioconfValueLbl.Text = "chipload_data:"
		'
		'controlFrame
		'
		Me.controlFrame.BackColor = System.Drawing.SystemColors.Control
		Me.controlFrame.Controls.Add(Me.Text2)
		Me.controlFrame.Controls.Add(Me.microStepsCmb)
		Me.controlFrame.Controls.Add(Me.InPosBtn)
		Me.controlFrame.Controls.Add(Me.OutPosBtn)
		Me.controlFrame.Controls.Add(Me.OutBtn)
		Me.controlFrame.Controls.Add(Me.homeBtn)
		Me.controlFrame.Controls.Add(Me.chipSensorStatusLbl)
		Me.controlFrame.Controls.Add(Me.chipSensorLbl)
		Me.controlFrame.Controls.Add(Me.positionLbl)
		Me.controlFrame.Controls.Add(Me.Label5)
		Me.controlFrame.Controls.Add(Me.Label4)
		Me.controlFrame.Controls.Add(Me.Label1)
		Me.controlFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.controlFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.controlFrame.Location = New System.Drawing.Point(8, 356)
		Me.controlFrame.Name = "controlFrame"
		Me.controlFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.controlFrame.Size = New System.Drawing.Size(217, 169)
		Me.controlFrame.TabIndex = 7
		Me.controlFrame.TabStop = False
		Me.controlFrame.Text = "Band Control"
		'
		'Text2
		'
		Me.Text2.AcceptsReturn = True
		Me.Text2.BackColor = System.Drawing.SystemColors.Menu
		Me.Text2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Text2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text2.Location = New System.Drawing.Point(136, 40)
		Me.Text2.MaxLength = 0
		Me.Text2.Name = "Text2"
		Me.Text2.ReadOnly = True
		Me.Text2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text2.Size = New System.Drawing.Size(69, 20)
		Me.Text2.TabIndex = 24
		Me.Text2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'microStepsCmb
		'
		Me.microStepsCmb.BackColor = System.Drawing.SystemColors.Window
		Me.microStepsCmb.Cursor = System.Windows.Forms.Cursors.Default
		Me.microStepsCmb.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.microStepsCmb.ForeColor = System.Drawing.SystemColors.WindowText
		Me.microStepsCmb.Location = New System.Drawing.Point(16, 40)
		Me.microStepsCmb.Name = "microStepsCmb"
		Me.microStepsCmb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.microStepsCmb.Size = New System.Drawing.Size(73, 22)
		Me.microStepsCmb.TabIndex = 12
		Me.microStepsCmb.Text = "0"
		'
		'InPosBtn
		'
		Me.InPosBtn.BackColor = System.Drawing.SystemColors.Control
		Me.InPosBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.InPosBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.InPosBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.InPosBtn.Image = CType(resources.GetObject("InPosBtn.Image"), System.Drawing.Image)
		Me.InPosBtn.Location = New System.Drawing.Point(56, 88)
		Me.InPosBtn.Name = "InPosBtn"
		Me.InPosBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.InPosBtn.Size = New System.Drawing.Size(33, 33)
		Me.InPosBtn.TabIndex = 11
		Me.InPosBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.InPosBtn.UseVisualStyleBackColor = False
		'
		'OutPosBtn
		'
		Me.OutPosBtn.BackColor = System.Drawing.SystemColors.Control
		Me.OutPosBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.OutPosBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OutPosBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OutPosBtn.Image = CType(resources.GetObject("OutPosBtn.Image"), System.Drawing.Image)
		Me.OutPosBtn.Location = New System.Drawing.Point(16, 88)
		Me.OutPosBtn.Name = "OutPosBtn"
		Me.OutPosBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OutPosBtn.Size = New System.Drawing.Size(33, 33)
		Me.OutPosBtn.TabIndex = 10
		Me.OutPosBtn.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.OutPosBtn.UseVisualStyleBackColor = False
		'
		'OutBtn
		'
		Me.OutBtn.BackColor = System.Drawing.SystemColors.Control
		Me.OutBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.OutBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OutBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OutBtn.Location = New System.Drawing.Point(16, 136)
		Me.OutBtn.Name = "OutBtn"
		Me.OutBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OutBtn.Size = New System.Drawing.Size(69, 21)
		Me.OutBtn.TabIndex = 9
		Me.OutBtn.Text = "< &Start Pos"
		Me.OutBtn.UseVisualStyleBackColor = False
		'
		'homeBtn
		'
		Me.homeBtn.BackColor = System.Drawing.SystemColors.Control
		Me.homeBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.homeBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.homeBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.homeBtn.Location = New System.Drawing.Point(136, 136)
		Me.homeBtn.Name = "homeBtn"
		Me.homeBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.homeBtn.Size = New System.Drawing.Size(69, 21)
		Me.homeBtn.TabIndex = 8
		Me.homeBtn.Text = "H&ome >"
		Me.homeBtn.UseVisualStyleBackColor = False
		'
		'chipSensorStatusLbl
		'
		Me.chipSensorStatusLbl.BackColor = System.Drawing.SystemColors.Control
		Me.chipSensorStatusLbl.Cursor = System.Windows.Forms.Cursors.Default
		Me.chipSensorStatusLbl.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chipSensorStatusLbl.ForeColor = System.Drawing.Color.Red
		Me.chipSensorStatusLbl.Location = New System.Drawing.Point(99, 104)
		Me.chipSensorStatusLbl.Name = "chipSensorStatusLbl"
		Me.chipSensorStatusLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chipSensorStatusLbl.Size = New System.Drawing.Size(102, 17)
		Me.chipSensorStatusLbl.TabIndex = 34
		Me.chipSensorStatusLbl.Text = "NOT LOADED"
		'
		'chipSensorLbl
		'
		Me.chipSensorLbl.BackColor = System.Drawing.SystemColors.Control
		Me.chipSensorLbl.Cursor = System.Windows.Forms.Cursors.Default
		Me.chipSensorLbl.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chipSensorLbl.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chipSensorLbl.Location = New System.Drawing.Point(96, 80)
		Me.chipSensorLbl.Name = "chipSensorLbl"
		Me.chipSensorLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chipSensorLbl.Size = New System.Drawing.Size(97, 17)
		Me.chipSensorLbl.TabIndex = 33
		Me.chipSensorLbl.Text = "Chip Sensor:"
		'
		'positionLbl
		'
		Me.positionLbl.BackColor = System.Drawing.SystemColors.Control
		Me.positionLbl.Cursor = System.Windows.Forms.Cursors.Default
		Me.positionLbl.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.positionLbl.ForeColor = System.Drawing.SystemColors.ControlText
		Me.positionLbl.Location = New System.Drawing.Point(136, 24)
		Me.positionLbl.Name = "positionLbl"
		Me.positionLbl.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.positionLbl.Size = New System.Drawing.Size(49, 25)
		Me.positionLbl.TabIndex = 25
		Me.positionLbl.Text = "Position:"
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(24, 72)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(25, 17)
		Me.Label5.TabIndex = 15
		Me.Label5.Text = "+X"
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(64, 72)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(17, 17)
		Me.Label4.TabIndex = 14
		Me.Label4.Text = "-X"
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(16, 24)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(73, 25)
		Me.Label1.TabIndex = 13
		Me.Label1.Text = "Micro Steps:"
		'
		'chipPortControlFrame
		'
		Me.chipPortControlFrame.BackColor = System.Drawing.SystemColors.Control
		Me.chipPortControlFrame.Controls.Add(Me.OpenBtn)
		Me.chipPortControlFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chipPortControlFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chipPortControlFrame.Location = New System.Drawing.Point(120, 524)
		Me.chipPortControlFrame.Name = "chipPortControlFrame"
		Me.chipPortControlFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chipPortControlFrame.Size = New System.Drawing.Size(105, 97)
		Me.chipPortControlFrame.TabIndex = 5
		Me.chipPortControlFrame.TabStop = False
		Me.chipPortControlFrame.Text = "Chip Port Control"
		'
		'OpenBtn
		'
		Me.OpenBtn.BackColor = System.Drawing.SystemColors.Control
		Me.OpenBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.OpenBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OpenBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OpenBtn.Location = New System.Drawing.Point(24, 64)
		Me.OpenBtn.Name = "OpenBtn"
		Me.OpenBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OpenBtn.Size = New System.Drawing.Size(69, 21)
		Me.OpenBtn.TabIndex = 6
		Me.OpenBtn.Text = "O&pen"
		Me.OpenBtn.UseVisualStyleBackColor = False
		'
		'ExitBtn
		'
		Me.ExitBtn.BackColor = System.Drawing.SystemColors.Control
		Me.ExitBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.ExitBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ExitBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ExitBtn.Location = New System.Drawing.Point(272, 628)
		Me.ExitBtn.Name = "ExitBtn"
		Me.ExitBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ExitBtn.Size = New System.Drawing.Size(69, 21)
		Me.ExitBtn.TabIndex = 4
		Me.ExitBtn.Text = "&Exit"
		Me.ExitBtn.UseVisualStyleBackColor = False
		'
		'HelpBtn
		'
		Me.HelpBtn.BackColor = System.Drawing.SystemColors.Control
		Me.HelpBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.HelpBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.HelpBtn.Location = New System.Drawing.Point(8, 628)
		Me.HelpBtn.Name = "HelpBtn"
		Me.HelpBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpBtn.Size = New System.Drawing.Size(69, 21)
		Me.HelpBtn.TabIndex = 3
		Me.HelpBtn.Text = "&Help"
		Me.HelpBtn.UseVisualStyleBackColor = False
		'
		'opticalUnitControlFrame
		'
		Me.opticalUnitControlFrame.BackColor = System.Drawing.SystemColors.Control
		Me.opticalUnitControlFrame.Controls.Add(Me.Text5)
		Me.opticalUnitControlFrame.Controls.Add(Me.DockBtn)
		Me.opticalUnitControlFrame.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opticalUnitControlFrame.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opticalUnitControlFrame.Location = New System.Drawing.Point(8, 524)
		Me.opticalUnitControlFrame.Name = "opticalUnitControlFrame"
		Me.opticalUnitControlFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.opticalUnitControlFrame.Size = New System.Drawing.Size(105, 97)
		Me.opticalUnitControlFrame.TabIndex = 1
		Me.opticalUnitControlFrame.TabStop = False
		Me.opticalUnitControlFrame.Text = "Optical Unit Control"
		'
		'Text5
		'
		Me.Text5.AcceptsReturn = True
		Me.Text5.BackColor = System.Drawing.SystemColors.Menu
		Me.Text5.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text5.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Text5.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text5.Location = New System.Drawing.Point(16, 24)
		Me.Text5.MaxLength = 0
		Me.Text5.Name = "Text5"
		Me.Text5.ReadOnly = True
		Me.Text5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text5.Size = New System.Drawing.Size(69, 20)
		Me.Text5.TabIndex = 29
		Me.Text5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'DockBtn
		'
		Me.DockBtn.BackColor = System.Drawing.SystemColors.Control
		Me.DockBtn.Cursor = System.Windows.Forms.Cursors.Default
		Me.DockBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DockBtn.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DockBtn.Location = New System.Drawing.Point(16, 64)
		Me.DockBtn.Name = "DockBtn"
		Me.DockBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DockBtn.Size = New System.Drawing.Size(69, 21)
		Me.DockBtn.TabIndex = 2
		Me.DockBtn.Text = "&Up"
		Me.DockBtn.UseVisualStyleBackColor = False
		'
		'startTimerTmr
		'
		Me.startTimerTmr.Enabled = True
		Me.startTimerTmr.Interval = 50
		'
		'ImageList1
		'
		Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList1.TransparentColor = System.Drawing.Color.Blue
		Me.ImageList1.Images.SetKeyName(0, "")
		Me.ImageList1.Images.SetKeyName(1, "")
		Me.ImageList1.Images.SetKeyName(2, "")
		'
		'instructionsRchT
		'
		Me.instructionsRchT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.instructionsRchT.Location = New System.Drawing.Point(8, 8)
		Me.instructionsRchT.Name = "instructionsRchT"
		Me.instructionsRchT.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
		Me.instructionsRchT.Size = New System.Drawing.Size(337, 342)
		Me.instructionsRchT.TabIndex = 16
		Me.instructionsRchT.Text = "RichTextBox1"
		'
		'StatusBar1
		'
		Me.StatusBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
		Me.StatusBar1.Location = New System.Drawing.Point(0, 652)
		Me.StatusBar1.Name = "StatusBar1"
		Me.StatusBar1.Size = New System.Drawing.Size(353, 22)
		Me.StatusBar1.TabIndex = 33
		'
		'ToolStripStatusLabel1
		'
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'CalibChFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(353, 674)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.BComLnk1)
        Me.Controls.Add(Me.AbortHLnk)
        Me.Controls.Add(Me.ResetLnk)
        Me.Controls.Add(Me.configComLnk)
        Me.Controls.Add(Me.chipSensorComLnk)
        Me.Controls.Add(Me.backBtn)
        Me.Controls.Add(Me.nextBtn)
        Me.Controls.Add(Me.chipSensorFrame)
        Me.Controls.Add(Me.casetteSensorFrame)
        Me.Controls.Add(Me.bioconfFrame)
        Me.Controls.Add(Me.controlFrame)
        Me.Controls.Add(Me.chipPortControlFrame)
        Me.Controls.Add(Me.ExitBtn)
        Me.Controls.Add(Me.HelpBtn)
        Me.Controls.Add(Me.opticalUnitControlFrame)
        Me.Controls.Add(Me.instructionsRchT)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(490, 147)
        Me.MaximizeBox = False
        Me.Name = "CalibChFrm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Chip Insertion Band Calibration "
        CType(Me.BComLnk1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AbortHLnk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResetLnk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.configComLnk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chipSensorComLnk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.chipSensorFrame.ResumeLayout(False)
        Me.chipSensorFrame.PerformLayout()
        Me.casetteSensorFrame.ResumeLayout(False)
        Me.casetteSensorFrame.PerformLayout()
        Me.bioconfFrame.ResumeLayout(False)
        Me.bioconfFrame.PerformLayout()
        Me.controlFrame.ResumeLayout(False)
        Me.controlFrame.PerformLayout()
        Me.chipPortControlFrame.ResumeLayout(False)
        Me.opticalUnitControlFrame.ResumeLayout(False)
        Me.opticalUnitControlFrame.PerformLayout()
        Me.StatusBar1.ResumeLayout(False)
        Me.StatusBar1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents StatusBar1 As System.Windows.Forms.StatusStrip
	Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
#End Region 
End Class
