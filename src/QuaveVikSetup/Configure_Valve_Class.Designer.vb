Partial Class Configure_Valve_Class
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Configure_Valve_Class))
        Me.gbValve_Operation = New System.Windows.Forms.GroupBox
        Me.gbxModeOverride = New System.Windows.Forms.GroupBox
        Me.tbxModeOvrdJ1939 = New System.Windows.Forms.TextBox
        Me.tbxModeOvrdDatalink = New System.Windows.Forms.TextBox
        Me.tbxCurrentMode = New System.Windows.Forms.TextBox
        Me.lblCurrentMode = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblMode = New System.Windows.Forms.Label
        Me.tbxLeverAngle = New System.Windows.Forms.TextBox
        Me.lblLeverAngle = New System.Windows.Forms.Label
        Me.gbIndicators = New System.Windows.Forms.GroupBox
        Me.tbxEnableRet2RH_Display = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblVpow = New System.Windows.Forms.Label
        Me.tbxVpow = New System.Windows.Forms.TextBox
        Me.lblFault = New System.Windows.Forms.Label
        Me.tindFault = New System.Windows.Forms.TextBox
        Me.tbxSpeed_State = New System.Windows.Forms.TextBox
        Me.lblSpeed_State = New System.Windows.Forms.Label
        Me.lblRaiseSwitch = New System.Windows.Forms.Label
        Me.tindRaiseSwitch = New System.Windows.Forms.TextBox
        Me.lblDumpSwitch = New System.Windows.Forms.Label
        Me.tindDumpSwitch = New System.Windows.Forms.TextBox
        Me.lblEngineRunning = New System.Windows.Forms.Label
        Me.tindEngineRunning = New System.Windows.Forms.TextBox
        Me.lblEnableRet2RH_Display = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblStatus_Warning = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblCOMStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.pnlMonitor = New System.Windows.Forms.Panel
        Me.ttConfigure_Valve = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbxFC_Description = New System.Windows.Forms.RichTextBox
        Me.tpFaultCodes = New System.Windows.Forms.TabPage
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblActiveFC = New System.Windows.Forms.Label
        Me.lbActive_Fault_Codes = New System.Windows.Forms.ListBox
        Me.tpOtherSettings = New System.Windows.Forms.TabPage
        Me.gbRetFromDump = New System.Windows.Forms.GroupBox
        Me.cbEnableRet2RH = New System.Windows.Forms.CheckBox
        Me.lblEnableRet2RH_Details = New System.Windows.Forms.Label
        Me.tpSettings = New System.Windows.Forms.TabPage
        Me.GroupBoxSettings = New System.Windows.Forms.GroupBox
        Me.gbVehControl = New System.Windows.Forms.GroupBox
        Me.pbCabControlImg = New System.Windows.Forms.PictureBox
        Me.gbCabControl = New System.Windows.Forms.GroupBox
        Me.rbCabControlOverride = New System.Windows.Forms.RadioButton
        Me.rbCabControlNormal = New System.Windows.Forms.RadioButton
        Me.gbMoveToPreset = New System.Windows.Forms.GroupBox
        Me.rbMoveToLowered = New System.Windows.Forms.RadioButton
        Me.rbMoveToStandard = New System.Windows.Forms.RadioButton
        Me.rbMoveToRaised = New System.Windows.Forms.RadioButton
        Me.gbHeightPresets = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.gbLoweredHeightLimit = New System.Windows.Forms.GroupBox
        Me.btnStoreLoweredHeight = New System.Windows.Forms.Button
        Me.tbxLoweredHeight = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.gbRaisedHeight = New System.Windows.Forms.GroupBox
        Me.btnStoreRaisedHeight = New System.Windows.Forms.Button
        Me.tbxRaisedHeight = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.gbStandardRideHeight = New System.Windows.Forms.GroupBox
        Me.btnStoreStandardRideHeight = New System.Windows.Forms.Button
        Me.tbxStandardRideHeight = New System.Windows.Forms.TextBox
        Me.lblDegrees = New System.Windows.Forms.Label
        Me.gbDirection = New System.Windows.Forms.GroupBox
        Me.btnStoreDirection = New System.Windows.Forms.Button
        Me.rbAngle_Direction_CC = New System.Windows.Forms.RadioButton
        Me.rbAngle_Direction_C = New System.Windows.Forms.RadioButton
        Me.tpcMain = New System.Windows.Forms.TabControl
        Me.ErrorProvider_Ok = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ErrorProvider_Warning = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ErrorProvider_Error = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.gbValve_Operation.SuspendLayout()
        Me.gbxModeOverride.SuspendLayout()
        Me.gbIndicators.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.pnlMonitor.SuspendLayout()
        Me.tpFaultCodes.SuspendLayout()
        Me.tpOtherSettings.SuspendLayout()
        Me.gbRetFromDump.SuspendLayout()
        Me.tpSettings.SuspendLayout()
        Me.GroupBoxSettings.SuspendLayout()
        Me.gbVehControl.SuspendLayout()
        CType(Me.pbCabControlImg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCabControl.SuspendLayout()
        Me.gbMoveToPreset.SuspendLayout()
        Me.gbHeightPresets.SuspendLayout()
        Me.gbLoweredHeightLimit.SuspendLayout()
        Me.gbRaisedHeight.SuspendLayout()
        Me.gbStandardRideHeight.SuspendLayout()
        Me.gbDirection.SuspendLayout()
        Me.tpcMain.SuspendLayout()
        CType(Me.ErrorProvider_Ok, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider_Warning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider_Error, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbValve_Operation
        '
        Me.gbValve_Operation.BackColor = System.Drawing.SystemColors.Info
        Me.gbValve_Operation.Controls.Add(Me.gbxModeOverride)
        Me.gbValve_Operation.Controls.Add(Me.tbxCurrentMode)
        Me.gbValve_Operation.Controls.Add(Me.lblCurrentMode)
        Me.gbValve_Operation.Controls.Add(Me.Label3)
        Me.gbValve_Operation.Controls.Add(Me.TextBox2)
        Me.gbValve_Operation.Controls.Add(Me.Label4)
        Me.gbValve_Operation.Controls.Add(Me.lblMode)
        Me.gbValve_Operation.Controls.Add(Me.tbxLeverAngle)
        Me.gbValve_Operation.Controls.Add(Me.lblLeverAngle)
        Me.gbValve_Operation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gbValve_Operation.Location = New System.Drawing.Point(0, 224)
        Me.gbValve_Operation.Margin = New System.Windows.Forms.Padding(2)
        Me.gbValve_Operation.Name = "gbValve_Operation"
        Me.gbValve_Operation.Padding = New System.Windows.Forms.Padding(2)
        Me.gbValve_Operation.Size = New System.Drawing.Size(362, 334)
        Me.gbValve_Operation.TabIndex = 25
        Me.gbValve_Operation.TabStop = False
        Me.gbValve_Operation.Text = "Valve Operation"
        '
        'gbxModeOverride
        '
        Me.gbxModeOverride.Controls.Add(Me.tbxModeOvrdJ1939)
        Me.gbxModeOverride.Controls.Add(Me.tbxModeOvrdDatalink)
        Me.gbxModeOverride.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxModeOverride.Location = New System.Drawing.Point(16, 174)
        Me.gbxModeOverride.Margin = New System.Windows.Forms.Padding(2)
        Me.gbxModeOverride.Name = "gbxModeOverride"
        Me.gbxModeOverride.Padding = New System.Windows.Forms.Padding(2)
        Me.gbxModeOverride.Size = New System.Drawing.Size(116, 71)
        Me.gbxModeOverride.TabIndex = 8
        Me.gbxModeOverride.TabStop = False
        Me.gbxModeOverride.Text = "Mode Overridden"
        '
        'tbxModeOvrdJ1939
        '
        Me.tbxModeOvrdJ1939.Location = New System.Drawing.Point(26, 44)
        Me.tbxModeOvrdJ1939.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxModeOvrdJ1939.Name = "tbxModeOvrdJ1939"
        Me.tbxModeOvrdJ1939.ReadOnly = True
        Me.tbxModeOvrdJ1939.Size = New System.Drawing.Size(66, 19)
        Me.tbxModeOvrdJ1939.TabIndex = 1
        Me.tbxModeOvrdJ1939.Text = "J1939"
        '
        'tbxModeOvrdDatalink
        '
        Me.tbxModeOvrdDatalink.Location = New System.Drawing.Point(26, 21)
        Me.tbxModeOvrdDatalink.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxModeOvrdDatalink.Name = "tbxModeOvrdDatalink"
        Me.tbxModeOvrdDatalink.ReadOnly = True
        Me.tbxModeOvrdDatalink.Size = New System.Drawing.Size(66, 19)
        Me.tbxModeOvrdDatalink.TabIndex = 0
        Me.tbxModeOvrdDatalink.Text = "Datalink"
        '
        'tbxCurrentMode
        '
        Me.tbxCurrentMode.BackColor = System.Drawing.SystemColors.Window
        Me.tbxCurrentMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxCurrentMode.Location = New System.Drawing.Point(16, 146)
        Me.tbxCurrentMode.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxCurrentMode.Multiline = True
        Me.tbxCurrentMode.Name = "tbxCurrentMode"
        Me.tbxCurrentMode.ReadOnly = True
        Me.tbxCurrentMode.Size = New System.Drawing.Size(91, 21)
        Me.tbxCurrentMode.TabIndex = 7
        '
        'lblCurrentMode
        '
        Me.lblCurrentMode.AutoSize = True
        Me.lblCurrentMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentMode.Location = New System.Drawing.Point(13, 128)
        Me.lblCurrentMode.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblCurrentMode.Name = "lblCurrentMode"
        Me.lblCurrentMode.Size = New System.Drawing.Size(94, 17)
        Me.lblCurrentMode.TabIndex = 6
        Me.lblCurrentMode.Text = "Current Mode"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(68, 96)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(30, 17)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "±1°"
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(16, 37)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(21, 23)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(40, 41)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Status"
        Me.Label4.Visible = False
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Font = New System.Drawing.Font("Courier New", 13.8!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(190, 15)
        Me.lblMode.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(54, 21)
        Me.lblMode.TabIndex = 2
        Me.lblMode.Text = "Mode"
        '
        'tbxLeverAngle
        '
        Me.tbxLeverAngle.BackColor = System.Drawing.SystemColors.Window
        Me.tbxLeverAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxLeverAngle.Location = New System.Drawing.Point(16, 93)
        Me.tbxLeverAngle.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxLeverAngle.Name = "tbxLeverAngle"
        Me.tbxLeverAngle.ReadOnly = True
        Me.tbxLeverAngle.Size = New System.Drawing.Size(49, 23)
        Me.tbxLeverAngle.TabIndex = 1
        Me.tbxLeverAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblLeverAngle
        '
        Me.lblLeverAngle.AutoSize = True
        Me.lblLeverAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLeverAngle.Location = New System.Drawing.Point(13, 75)
        Me.lblLeverAngle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLeverAngle.Name = "lblLeverAngle"
        Me.lblLeverAngle.Size = New System.Drawing.Size(135, 17)
        Me.lblLeverAngle.TabIndex = 0
        Me.lblLeverAngle.Text = "Current Lever Angle"
        '
        'gbIndicators
        '
        Me.gbIndicators.BackColor = System.Drawing.SystemColors.Info
        Me.gbIndicators.Controls.Add(Me.tbxEnableRet2RH_Display)
        Me.gbIndicators.Controls.Add(Me.Label7)
        Me.gbIndicators.Controls.Add(Me.lblVpow)
        Me.gbIndicators.Controls.Add(Me.tbxVpow)
        Me.gbIndicators.Controls.Add(Me.lblFault)
        Me.gbIndicators.Controls.Add(Me.tindFault)
        Me.gbIndicators.Controls.Add(Me.tbxSpeed_State)
        Me.gbIndicators.Controls.Add(Me.lblSpeed_State)
        Me.gbIndicators.Controls.Add(Me.lblRaiseSwitch)
        Me.gbIndicators.Controls.Add(Me.tindRaiseSwitch)
        Me.gbIndicators.Controls.Add(Me.lblDumpSwitch)
        Me.gbIndicators.Controls.Add(Me.tindDumpSwitch)
        Me.gbIndicators.Controls.Add(Me.lblEngineRunning)
        Me.gbIndicators.Controls.Add(Me.tindEngineRunning)
        Me.gbIndicators.Controls.Add(Me.lblEnableRet2RH_Display)
        Me.gbIndicators.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbIndicators.Location = New System.Drawing.Point(0, 0)
        Me.gbIndicators.Margin = New System.Windows.Forms.Padding(2)
        Me.gbIndicators.Name = "gbIndicators"
        Me.gbIndicators.Padding = New System.Windows.Forms.Padding(2)
        Me.gbIndicators.Size = New System.Drawing.Size(362, 223)
        Me.gbIndicators.TabIndex = 24
        Me.gbIndicators.TabStop = False
        '
        'tbxEnableRet2RH_Display
        '
        Me.tbxEnableRet2RH_Display.BackColor = System.Drawing.SystemColors.Window
        Me.tbxEnableRet2RH_Display.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxEnableRet2RH_Display.Location = New System.Drawing.Point(183, 182)
        Me.tbxEnableRet2RH_Display.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxEnableRet2RH_Display.Name = "tbxEnableRet2RH_Display"
        Me.tbxEnableRet2RH_Display.ReadOnly = True
        Me.tbxEnableRet2RH_Display.Size = New System.Drawing.Size(61, 23)
        Me.tbxEnableRet2RH_Display.TabIndex = 15
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(307, 70)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "volts"
        '
        'lblVpow
        '
        Me.lblVpow.AutoSize = True
        Me.lblVpow.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVpow.Location = New System.Drawing.Point(155, 67)
        Me.lblVpow.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblVpow.Name = "lblVpow"
        Me.lblVpow.Size = New System.Drawing.Size(99, 17)
        Me.lblVpow.TabIndex = 11
        Me.lblVpow.Text = "Valve Voltage:"
        '
        'tbxVpow
        '
        Me.tbxVpow.BackColor = System.Drawing.SystemColors.Window
        Me.tbxVpow.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxVpow.Location = New System.Drawing.Point(266, 65)
        Me.tbxVpow.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxVpow.Name = "tbxVpow"
        Me.tbxVpow.ReadOnly = True
        Me.tbxVpow.Size = New System.Drawing.Size(37, 23)
        Me.tbxVpow.TabIndex = 10
        Me.tbxVpow.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblFault
        '
        Me.lblFault.AutoSize = True
        Me.lblFault.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFault.Location = New System.Drawing.Point(42, 128)
        Me.lblFault.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFault.Name = "lblFault"
        Me.lblFault.Size = New System.Drawing.Size(83, 17)
        Me.lblFault.TabIndex = 9
        Me.lblFault.Text = "Fault Codes"
        '
        'tindFault
        '
        Me.tindFault.BackColor = System.Drawing.SystemColors.Window
        Me.tindFault.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tindFault.Location = New System.Drawing.Point(17, 126)
        Me.tindFault.Margin = New System.Windows.Forms.Padding(2)
        Me.tindFault.Name = "tindFault"
        Me.tindFault.ReadOnly = True
        Me.tindFault.Size = New System.Drawing.Size(21, 23)
        Me.tindFault.TabIndex = 8
        '
        'tbxSpeed_State
        '
        Me.tbxSpeed_State.BackColor = System.Drawing.SystemColors.Window
        Me.tbxSpeed_State.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxSpeed_State.Location = New System.Drawing.Point(253, 35)
        Me.tbxSpeed_State.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxSpeed_State.Name = "tbxSpeed_State"
        Me.tbxSpeed_State.ReadOnly = True
        Me.tbxSpeed_State.Size = New System.Drawing.Size(84, 23)
        Me.tbxSpeed_State.TabIndex = 7
        '
        'lblSpeed_State
        '
        Me.lblSpeed_State.AutoSize = True
        Me.lblSpeed_State.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpeed_State.Location = New System.Drawing.Point(155, 37)
        Me.lblSpeed_State.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSpeed_State.Name = "lblSpeed_State"
        Me.lblSpeed_State.Size = New System.Drawing.Size(97, 17)
        Me.lblSpeed_State.TabIndex = 6
        Me.lblSpeed_State.Text = "Speed Status:"
        '
        'lblRaiseSwitch
        '
        Me.lblRaiseSwitch.AutoSize = True
        Me.lblRaiseSwitch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRaiseSwitch.Location = New System.Drawing.Point(42, 67)
        Me.lblRaiseSwitch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblRaiseSwitch.Name = "lblRaiseSwitch"
        Me.lblRaiseSwitch.Size = New System.Drawing.Size(88, 17)
        Me.lblRaiseSwitch.TabIndex = 5
        Me.lblRaiseSwitch.Text = "Raise Switch"
        '
        'tindRaiseSwitch
        '
        Me.tindRaiseSwitch.BackColor = System.Drawing.SystemColors.Window
        Me.tindRaiseSwitch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tindRaiseSwitch.Location = New System.Drawing.Point(17, 65)
        Me.tindRaiseSwitch.Margin = New System.Windows.Forms.Padding(2)
        Me.tindRaiseSwitch.Name = "tindRaiseSwitch"
        Me.tindRaiseSwitch.ReadOnly = True
        Me.tindRaiseSwitch.Size = New System.Drawing.Size(21, 23)
        Me.tindRaiseSwitch.TabIndex = 4
        '
        'lblDumpSwitch
        '
        Me.lblDumpSwitch.AutoSize = True
        Me.lblDumpSwitch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDumpSwitch.Location = New System.Drawing.Point(42, 97)
        Me.lblDumpSwitch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDumpSwitch.Name = "lblDumpSwitch"
        Me.lblDumpSwitch.Size = New System.Drawing.Size(89, 17)
        Me.lblDumpSwitch.TabIndex = 3
        Me.lblDumpSwitch.Text = "Dump Switch"
        '
        'tindDumpSwitch
        '
        Me.tindDumpSwitch.BackColor = System.Drawing.SystemColors.Window
        Me.tindDumpSwitch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tindDumpSwitch.Location = New System.Drawing.Point(17, 94)
        Me.tindDumpSwitch.Margin = New System.Windows.Forms.Padding(2)
        Me.tindDumpSwitch.Name = "tindDumpSwitch"
        Me.tindDumpSwitch.ReadOnly = True
        Me.tindDumpSwitch.Size = New System.Drawing.Size(21, 23)
        Me.tindDumpSwitch.TabIndex = 2
        '
        'lblEngineRunning
        '
        Me.lblEngineRunning.AutoSize = True
        Me.lblEngineRunning.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEngineRunning.Location = New System.Drawing.Point(42, 37)
        Me.lblEngineRunning.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEngineRunning.Name = "lblEngineRunning"
        Me.lblEngineRunning.Size = New System.Drawing.Size(109, 17)
        Me.lblEngineRunning.TabIndex = 1
        Me.lblEngineRunning.Text = "Engine Running"
        '
        'tindEngineRunning
        '
        Me.tindEngineRunning.BackColor = System.Drawing.SystemColors.Window
        Me.tindEngineRunning.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tindEngineRunning.Location = New System.Drawing.Point(17, 35)
        Me.tindEngineRunning.Margin = New System.Windows.Forms.Padding(2)
        Me.tindEngineRunning.Name = "tindEngineRunning"
        Me.tindEngineRunning.ReadOnly = True
        Me.tindEngineRunning.Size = New System.Drawing.Size(21, 23)
        Me.tindEngineRunning.TabIndex = 0
        '
        'lblEnableRet2RH_Display
        '
        Me.lblEnableRet2RH_Display.AutoSize = True
        Me.lblEnableRet2RH_Display.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnableRet2RH_Display.Location = New System.Drawing.Point(14, 184)
        Me.lblEnableRet2RH_Display.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEnableRet2RH_Display.Name = "lblEnableRet2RH_Display"
        Me.lblEnableRet2RH_Display.Size = New System.Drawing.Size(170, 17)
        Me.lblEnableRet2RH_Display.TabIndex = 14
        Me.lblEnableRet2RH_Display.Text = "Auto return to ride height:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus_Warning, Me.lblCOMStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 558)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 10, 0)
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(671, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblStatus_Warning
        '
        Me.lblStatus_Warning.Name = "lblStatus_Warning"
        Me.lblStatus_Warning.Size = New System.Drawing.Size(0, 17)
        Me.lblStatus_Warning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCOMStatus
        '
        Me.lblCOMStatus.Name = "lblCOMStatus"
        Me.lblCOMStatus.Size = New System.Drawing.Size(660, 17)
        Me.lblCOMStatus.Spring = True
        Me.lblCOMStatus.ToolTipText = "Averaged over 1 minute"
        '
        'pnlMonitor
        '
        Me.pnlMonitor.Controls.Add(Me.gbValve_Operation)
        Me.pnlMonitor.Controls.Add(Me.gbIndicators)
        Me.pnlMonitor.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlMonitor.Location = New System.Drawing.Point(309, 0)
        Me.pnlMonitor.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlMonitor.Name = "pnlMonitor"
        Me.pnlMonitor.Size = New System.Drawing.Size(362, 558)
        Me.pnlMonitor.TabIndex = 26
        '
        'ttConfigure_Valve
        '
        Me.ttConfigure_Valve.IsBalloon = True
        '
        'tbxFC_Description
        '
        Me.tbxFC_Description.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tbxFC_Description.Location = New System.Drawing.Point(0, 262)
        Me.tbxFC_Description.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxFC_Description.Name = "tbxFC_Description"
        Me.tbxFC_Description.ReadOnly = True
        Me.tbxFC_Description.Size = New System.Drawing.Size(298, 274)
        Me.tbxFC_Description.TabIndex = 3
        Me.tbxFC_Description.Text = ""
        Me.ttConfigure_Valve.SetToolTip(Me.tbxFC_Description, "Select an active fault code at the top to get its description")
        '
        'tpFaultCodes
        '
        Me.tpFaultCodes.Controls.Add(Me.tbxFC_Description)
        Me.tpFaultCodes.Controls.Add(Me.Label6)
        Me.tpFaultCodes.Controls.Add(Me.lblActiveFC)
        Me.tpFaultCodes.Controls.Add(Me.lbActive_Fault_Codes)
        Me.tpFaultCodes.Location = New System.Drawing.Point(4, 22)
        Me.tpFaultCodes.Margin = New System.Windows.Forms.Padding(2)
        Me.tpFaultCodes.Name = "tpFaultCodes"
        Me.tpFaultCodes.Size = New System.Drawing.Size(298, 536)
        Me.tpFaultCodes.TabIndex = 2
        Me.tpFaultCodes.Text = "Fault Codes"
        Me.tpFaultCodes.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(100, 169)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 24)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Description"
        '
        'lblActiveFC
        '
        Me.lblActiveFC.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblActiveFC.AutoSize = True
        Me.lblActiveFC.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActiveFC.Location = New System.Drawing.Point(63, 16)
        Me.lblActiveFC.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblActiveFC.Name = "lblActiveFC"
        Me.lblActiveFC.Size = New System.Drawing.Size(167, 24)
        Me.lblActiveFC.TabIndex = 1
        Me.lblActiveFC.Text = "Active Fault Codes"
        '
        'lbActive_Fault_Codes
        '
        Me.lbActive_Fault_Codes.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lbActive_Fault_Codes.FormattingEnabled = True
        Me.lbActive_Fault_Codes.Location = New System.Drawing.Point(104, 42)
        Me.lbActive_Fault_Codes.Margin = New System.Windows.Forms.Padding(2)
        Me.lbActive_Fault_Codes.Name = "lbActive_Fault_Codes"
        Me.lbActive_Fault_Codes.Size = New System.Drawing.Size(78, 69)
        Me.lbActive_Fault_Codes.TabIndex = 0
        '
        'tpOtherSettings
        '
        Me.tpOtherSettings.Controls.Add(Me.gbRetFromDump)
        Me.tpOtherSettings.Location = New System.Drawing.Point(4, 22)
        Me.tpOtherSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.tpOtherSettings.Name = "tpOtherSettings"
        Me.tpOtherSettings.Size = New System.Drawing.Size(298, 536)
        Me.tpOtherSettings.TabIndex = 3
        Me.tpOtherSettings.Text = "Other Settings"
        Me.tpOtherSettings.UseVisualStyleBackColor = True
        '
        'gbRetFromDump
        '
        Me.gbRetFromDump.Controls.Add(Me.cbEnableRet2RH)
        Me.gbRetFromDump.Controls.Add(Me.lblEnableRet2RH_Details)
        Me.gbRetFromDump.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRetFromDump.Location = New System.Drawing.Point(2, 2)
        Me.gbRetFromDump.Margin = New System.Windows.Forms.Padding(2)
        Me.gbRetFromDump.Name = "gbRetFromDump"
        Me.gbRetFromDump.Padding = New System.Windows.Forms.Padding(2)
        Me.gbRetFromDump.Size = New System.Drawing.Size(292, 181)
        Me.gbRetFromDump.TabIndex = 4
        Me.gbRetFromDump.TabStop = False
        Me.gbRetFromDump.Text = "Auto return from dump mode to ride height"
        '
        'cbEnableRet2RH
        '
        Me.cbEnableRet2RH.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEnableRet2RH.Location = New System.Drawing.Point(4, 46)
        Me.cbEnableRet2RH.Margin = New System.Windows.Forms.Padding(2)
        Me.cbEnableRet2RH.Name = "cbEnableRet2RH"
        Me.cbEnableRet2RH.Size = New System.Drawing.Size(92, 36)
        Me.cbEnableRet2RH.TabIndex = 2
        Me.cbEnableRet2RH.Text = "Enable"
        Me.cbEnableRet2RH.UseVisualStyleBackColor = True
        '
        'lblEnableRet2RH_Details
        '
        Me.lblEnableRet2RH_Details.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnableRet2RH_Details.Location = New System.Drawing.Point(24, 77)
        Me.lblEnableRet2RH_Details.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEnableRet2RH_Details.Name = "lblEnableRet2RH_Details"
        Me.lblEnableRet2RH_Details.Size = New System.Drawing.Size(243, 98)
        Me.lblEnableRet2RH_Details.TabIndex = 3
        Me.lblEnableRet2RH_Details.Text = "This feature is active when vehicle is left in dump mode and vehicle speed exceed" & _
            "s xx MPH"
        '
        'tpSettings
        '
        Me.tpSettings.Controls.Add(Me.GroupBoxSettings)
        Me.tpSettings.Location = New System.Drawing.Point(4, 22)
        Me.tpSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.tpSettings.Name = "tpSettings"
        Me.tpSettings.Padding = New System.Windows.Forms.Padding(2)
        Me.tpSettings.Size = New System.Drawing.Size(298, 536)
        Me.tpSettings.TabIndex = 0
        Me.tpSettings.Text = "Main Settings"
        Me.tpSettings.UseVisualStyleBackColor = True
        '
        'GroupBoxSettings
        '
        Me.GroupBoxSettings.Controls.Add(Me.gbVehControl)
        Me.GroupBoxSettings.Controls.Add(Me.gbHeightPresets)
        Me.GroupBoxSettings.Controls.Add(Me.gbDirection)
        Me.GroupBoxSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxSettings.Location = New System.Drawing.Point(2, 2)
        Me.GroupBoxSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxSettings.Name = "GroupBoxSettings"
        Me.GroupBoxSettings.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxSettings.Size = New System.Drawing.Size(294, 532)
        Me.GroupBoxSettings.TabIndex = 23
        Me.GroupBoxSettings.TabStop = False
        '
        'gbVehControl
        '
        Me.gbVehControl.Controls.Add(Me.pbCabControlImg)
        Me.gbVehControl.Controls.Add(Me.gbCabControl)
        Me.gbVehControl.Controls.Add(Me.gbMoveToPreset)
        Me.gbVehControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbVehControl.Location = New System.Drawing.Point(12, 395)
        Me.gbVehControl.Margin = New System.Windows.Forms.Padding(2)
        Me.gbVehControl.Name = "gbVehControl"
        Me.gbVehControl.Padding = New System.Windows.Forms.Padding(2)
        Me.gbVehControl.Size = New System.Drawing.Size(277, 136)
        Me.gbVehControl.TabIndex = 29
        Me.gbVehControl.TabStop = False
        Me.gbVehControl.Text = "Vehicle Control"
        '
        'pbCabControlImg
        '
        Me.pbCabControlImg.Image = My.Resources.Resources._112_RightArrowShort_Green
        Me.pbCabControlImg.Location = New System.Drawing.Point(106, 56)
        Me.pbCabControlImg.Margin = New System.Windows.Forms.Padding(2)
        Me.pbCabControlImg.Name = "pbCabControlImg"
        Me.pbCabControlImg.Size = New System.Drawing.Size(35, 36)
        Me.pbCabControlImg.TabIndex = 30
        Me.pbCabControlImg.TabStop = False
        Me.pbCabControlImg.Visible = False
        '
        'gbCabControl
        '
        Me.gbCabControl.Controls.Add(Me.rbCabControlOverride)
        Me.gbCabControl.Controls.Add(Me.rbCabControlNormal)
        Me.gbCabControl.Enabled = False
        Me.gbCabControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCabControl.Location = New System.Drawing.Point(5, 24)
        Me.gbCabControl.Margin = New System.Windows.Forms.Padding(2)
        Me.gbCabControl.Name = "gbCabControl"
        Me.gbCabControl.Padding = New System.Windows.Forms.Padding(2)
        Me.gbCabControl.Size = New System.Drawing.Size(98, 104)
        Me.gbCabControl.TabIndex = 29
        Me.gbCabControl.TabStop = False
        Me.gbCabControl.Text = "Cab Control"
        '
        'rbCabControlOverride
        '
        Me.rbCabControlOverride.AutoSize = True
        Me.rbCabControlOverride.Location = New System.Drawing.Point(8, 65)
        Me.rbCabControlOverride.Margin = New System.Windows.Forms.Padding(2)
        Me.rbCabControlOverride.Name = "rbCabControlOverride"
        Me.rbCabControlOverride.Size = New System.Drawing.Size(78, 20)
        Me.rbCabControlOverride.TabIndex = 1
        Me.rbCabControlOverride.Text = "&Override"
        Me.rbCabControlOverride.UseVisualStyleBackColor = True
        '
        'rbCabControlNormal
        '
        Me.rbCabControlNormal.AutoSize = True
        Me.rbCabControlNormal.Checked = True
        Me.rbCabControlNormal.Location = New System.Drawing.Point(8, 27)
        Me.rbCabControlNormal.Margin = New System.Windows.Forms.Padding(2)
        Me.rbCabControlNormal.Name = "rbCabControlNormal"
        Me.rbCabControlNormal.Size = New System.Drawing.Size(70, 20)
        Me.rbCabControlNormal.TabIndex = 0
        Me.rbCabControlNormal.TabStop = True
        Me.rbCabControlNormal.Text = "&Normal"
        Me.rbCabControlNormal.UseVisualStyleBackColor = True
        '
        'gbMoveToPreset
        '
        Me.gbMoveToPreset.Controls.Add(Me.rbMoveToLowered)
        Me.gbMoveToPreset.Controls.Add(Me.rbMoveToStandard)
        Me.gbMoveToPreset.Controls.Add(Me.rbMoveToRaised)
        Me.gbMoveToPreset.Enabled = False
        Me.gbMoveToPreset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbMoveToPreset.Location = New System.Drawing.Point(143, 24)
        Me.gbMoveToPreset.Margin = New System.Windows.Forms.Padding(2)
        Me.gbMoveToPreset.Name = "gbMoveToPreset"
        Me.gbMoveToPreset.Padding = New System.Windows.Forms.Padding(2)
        Me.gbMoveToPreset.Size = New System.Drawing.Size(128, 104)
        Me.gbMoveToPreset.TabIndex = 28
        Me.gbMoveToPreset.TabStop = False
        Me.gbMoveToPreset.Text = "Move to preset..."
        Me.gbMoveToPreset.Visible = False
        '
        'rbMoveToLowered
        '
        Me.rbMoveToLowered.AutoSize = True
        Me.rbMoveToLowered.Location = New System.Drawing.Point(22, 75)
        Me.rbMoveToLowered.Margin = New System.Windows.Forms.Padding(2)
        Me.rbMoveToLowered.Name = "rbMoveToLowered"
        Me.rbMoveToLowered.Size = New System.Drawing.Size(78, 20)
        Me.rbMoveToLowered.TabIndex = 27
        Me.rbMoveToLowered.TabStop = True
        Me.rbMoveToLowered.Text = "&Lowered"
        Me.rbMoveToLowered.UseVisualStyleBackColor = True
        '
        'rbMoveToStandard
        '
        Me.rbMoveToStandard.AutoSize = True
        Me.rbMoveToStandard.Location = New System.Drawing.Point(22, 46)
        Me.rbMoveToStandard.Margin = New System.Windows.Forms.Padding(2)
        Me.rbMoveToStandard.Name = "rbMoveToStandard"
        Me.rbMoveToStandard.Size = New System.Drawing.Size(81, 20)
        Me.rbMoveToStandard.TabIndex = 26
        Me.rbMoveToStandard.TabStop = True
        Me.rbMoveToStandard.Text = "&Standard"
        Me.rbMoveToStandard.UseVisualStyleBackColor = True
        '
        'rbMoveToRaised
        '
        Me.rbMoveToRaised.AutoSize = True
        Me.rbMoveToRaised.Location = New System.Drawing.Point(22, 18)
        Me.rbMoveToRaised.Margin = New System.Windows.Forms.Padding(2)
        Me.rbMoveToRaised.Name = "rbMoveToRaised"
        Me.rbMoveToRaised.Size = New System.Drawing.Size(70, 20)
        Me.rbMoveToRaised.TabIndex = 25
        Me.rbMoveToRaised.TabStop = True
        Me.rbMoveToRaised.Text = "&Raised"
        Me.rbMoveToRaised.UseVisualStyleBackColor = True
        '
        'gbHeightPresets
        '
        Me.gbHeightPresets.Controls.Add(Me.Label5)
        Me.gbHeightPresets.Controls.Add(Me.gbLoweredHeightLimit)
        Me.gbHeightPresets.Controls.Add(Me.gbRaisedHeight)
        Me.gbHeightPresets.Controls.Add(Me.gbStandardRideHeight)
        Me.gbHeightPresets.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbHeightPresets.Location = New System.Drawing.Point(16, 102)
        Me.gbHeightPresets.Margin = New System.Windows.Forms.Padding(2)
        Me.gbHeightPresets.Name = "gbHeightPresets"
        Me.gbHeightPresets.Padding = New System.Windows.Forms.Padding(2)
        Me.gbHeightPresets.Size = New System.Drawing.Size(270, 286)
        Me.gbHeightPresets.TabIndex = 27
        Me.gbHeightPresets.TabStop = False
        Me.gbHeightPresets.Text = "Height presets in degrees*"
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 214)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.MaximumSize = New System.Drawing.Size(255, 65)
        Me.Label5.MinimumSize = New System.Drawing.Size(255, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(255, 65)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "* Note: 1 degree change in angle is equal to approximately 0.1 inches of suspensi" & _
            "on travel"
        '
        'gbLoweredHeightLimit
        '
        Me.gbLoweredHeightLimit.Controls.Add(Me.btnStoreLoweredHeight)
        Me.gbLoweredHeightLimit.Controls.Add(Me.tbxLoweredHeight)
        Me.gbLoweredHeightLimit.Controls.Add(Me.Label1)
        Me.gbLoweredHeightLimit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbLoweredHeightLimit.Location = New System.Drawing.Point(5, 155)
        Me.gbLoweredHeightLimit.Margin = New System.Windows.Forms.Padding(2)
        Me.gbLoweredHeightLimit.Name = "gbLoweredHeightLimit"
        Me.gbLoweredHeightLimit.Padding = New System.Windows.Forms.Padding(2)
        Me.gbLoweredHeightLimit.Size = New System.Drawing.Size(260, 57)
        Me.gbLoweredHeightLimit.TabIndex = 23
        Me.gbLoweredHeightLimit.TabStop = False
        Me.gbLoweredHeightLimit.Text = "Lowered height"
        '
        'btnStoreLoweredHeight
        '
        Me.btnStoreLoweredHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStoreLoweredHeight.Location = New System.Drawing.Point(200, 18)
        Me.btnStoreLoweredHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.btnStoreLoweredHeight.Name = "btnStoreLoweredHeight"
        Me.btnStoreLoweredHeight.Size = New System.Drawing.Size(56, 29)
        Me.btnStoreLoweredHeight.TabIndex = 20
        Me.btnStoreLoweredHeight.Text = "Store"
        Me.btnStoreLoweredHeight.UseVisualStyleBackColor = True
        '
        'tbxLoweredHeight
        '
        Me.tbxLoweredHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxLoweredHeight.Location = New System.Drawing.Point(4, 23)
        Me.tbxLoweredHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxLoweredHeight.Name = "tbxLoweredHeight"
        Me.tbxLoweredHeight.Size = New System.Drawing.Size(98, 28)
        Me.tbxLoweredHeight.TabIndex = 16
        Me.tbxLoweredHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(124, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 17)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "degrees"
        '
        'gbRaisedHeight
        '
        Me.gbRaisedHeight.Controls.Add(Me.btnStoreRaisedHeight)
        Me.gbRaisedHeight.Controls.Add(Me.tbxRaisedHeight)
        Me.gbRaisedHeight.Controls.Add(Me.Label8)
        Me.gbRaisedHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRaisedHeight.Location = New System.Drawing.Point(5, 93)
        Me.gbRaisedHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.gbRaisedHeight.Name = "gbRaisedHeight"
        Me.gbRaisedHeight.Padding = New System.Windows.Forms.Padding(2)
        Me.gbRaisedHeight.Size = New System.Drawing.Size(260, 57)
        Me.gbRaisedHeight.TabIndex = 22
        Me.gbRaisedHeight.TabStop = False
        Me.gbRaisedHeight.Text = "Raised height"
        '
        'btnStoreRaisedHeight
        '
        Me.btnStoreRaisedHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStoreRaisedHeight.Location = New System.Drawing.Point(200, 18)
        Me.btnStoreRaisedHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.btnStoreRaisedHeight.Name = "btnStoreRaisedHeight"
        Me.btnStoreRaisedHeight.Size = New System.Drawing.Size(56, 29)
        Me.btnStoreRaisedHeight.TabIndex = 20
        Me.btnStoreRaisedHeight.Text = "Store"
        Me.btnStoreRaisedHeight.UseVisualStyleBackColor = True
        '
        'tbxRaisedHeight
        '
        Me.tbxRaisedHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxRaisedHeight.Location = New System.Drawing.Point(4, 23)
        Me.tbxRaisedHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxRaisedHeight.Name = "tbxRaisedHeight"
        Me.tbxRaisedHeight.Size = New System.Drawing.Size(98, 28)
        Me.tbxRaisedHeight.TabIndex = 16
        Me.tbxRaisedHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(124, 31)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 17)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "degrees"
        '
        'gbStandardRideHeight
        '
        Me.gbStandardRideHeight.Controls.Add(Me.btnStoreStandardRideHeight)
        Me.gbStandardRideHeight.Controls.Add(Me.tbxStandardRideHeight)
        Me.gbStandardRideHeight.Controls.Add(Me.lblDegrees)
        Me.gbStandardRideHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbStandardRideHeight.Location = New System.Drawing.Point(5, 32)
        Me.gbStandardRideHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.gbStandardRideHeight.Name = "gbStandardRideHeight"
        Me.gbStandardRideHeight.Padding = New System.Windows.Forms.Padding(2)
        Me.gbStandardRideHeight.Size = New System.Drawing.Size(260, 57)
        Me.gbStandardRideHeight.TabIndex = 0
        Me.gbStandardRideHeight.TabStop = False
        Me.gbStandardRideHeight.Text = "Standard ride height"
        '
        'btnStoreStandardRideHeight
        '
        Me.btnStoreStandardRideHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStoreStandardRideHeight.Location = New System.Drawing.Point(200, 18)
        Me.btnStoreStandardRideHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.btnStoreStandardRideHeight.Name = "btnStoreStandardRideHeight"
        Me.btnStoreStandardRideHeight.Size = New System.Drawing.Size(56, 29)
        Me.btnStoreStandardRideHeight.TabIndex = 20
        Me.btnStoreStandardRideHeight.Text = "Store"
        Me.btnStoreStandardRideHeight.UseVisualStyleBackColor = True
        '
        'tbxStandardRideHeight
        '
        Me.tbxStandardRideHeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxStandardRideHeight.Location = New System.Drawing.Point(4, 23)
        Me.tbxStandardRideHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.tbxStandardRideHeight.Name = "tbxStandardRideHeight"
        Me.tbxStandardRideHeight.Size = New System.Drawing.Size(98, 28)
        Me.tbxStandardRideHeight.TabIndex = 16
        Me.tbxStandardRideHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDegrees
        '
        Me.lblDegrees.AutoSize = True
        Me.lblDegrees.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDegrees.Location = New System.Drawing.Point(124, 31)
        Me.lblDegrees.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDegrees.Name = "lblDegrees"
        Me.lblDegrees.Size = New System.Drawing.Size(60, 17)
        Me.lblDegrees.TabIndex = 19
        Me.lblDegrees.Text = "degrees"
        '
        'gbDirection
        '
        Me.gbDirection.Controls.Add(Me.btnStoreDirection)
        Me.gbDirection.Controls.Add(Me.rbAngle_Direction_CC)
        Me.gbDirection.Controls.Add(Me.rbAngle_Direction_C)
        Me.gbDirection.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDirection.Location = New System.Drawing.Point(16, 9)
        Me.gbDirection.Margin = New System.Windows.Forms.Padding(2)
        Me.gbDirection.Name = "gbDirection"
        Me.gbDirection.Padding = New System.Windows.Forms.Padding(2)
        Me.gbDirection.Size = New System.Drawing.Size(270, 91)
        Me.gbDirection.TabIndex = 26
        Me.gbDirection.TabStop = False
        Me.gbDirection.Text = "Lever Rotation when Raising"
        '
        'btnStoreDirection
        '
        Me.btnStoreDirection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStoreDirection.Location = New System.Drawing.Point(205, 38)
        Me.btnStoreDirection.Margin = New System.Windows.Forms.Padding(2)
        Me.btnStoreDirection.Name = "btnStoreDirection"
        Me.btnStoreDirection.Size = New System.Drawing.Size(56, 29)
        Me.btnStoreDirection.TabIndex = 25
        Me.btnStoreDirection.Text = "Store"
        Me.btnStoreDirection.UseVisualStyleBackColor = True
        '
        'rbAngle_Direction_CC
        '
        Me.rbAngle_Direction_CC.AutoSize = True
        Me.rbAngle_Direction_CC.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAngle_Direction_CC.Location = New System.Drawing.Point(28, 56)
        Me.rbAngle_Direction_CC.Margin = New System.Windows.Forms.Padding(2)
        Me.rbAngle_Direction_CC.Name = "rbAngle_Direction_CC"
        Me.rbAngle_Direction_CC.Size = New System.Drawing.Size(159, 24)
        Me.rbAngle_Direction_CC.TabIndex = 24
        Me.rbAngle_Direction_CC.TabStop = True
        Me.rbAngle_Direction_CC.Text = "Counter-Clockwise"
        Me.rbAngle_Direction_CC.UseVisualStyleBackColor = True
        '
        'rbAngle_Direction_C
        '
        Me.rbAngle_Direction_C.AutoSize = True
        Me.rbAngle_Direction_C.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAngle_Direction_C.Location = New System.Drawing.Point(28, 28)
        Me.rbAngle_Direction_C.Margin = New System.Windows.Forms.Padding(2)
        Me.rbAngle_Direction_C.Name = "rbAngle_Direction_C"
        Me.rbAngle_Direction_C.Size = New System.Drawing.Size(97, 24)
        Me.rbAngle_Direction_C.TabIndex = 23
        Me.rbAngle_Direction_C.TabStop = True
        Me.rbAngle_Direction_C.Text = "Clockwise"
        Me.rbAngle_Direction_C.UseVisualStyleBackColor = True
        '
        'tpcMain
        '
        Me.tpcMain.Controls.Add(Me.tpSettings)
        Me.tpcMain.Controls.Add(Me.tpOtherSettings)
        Me.tpcMain.Controls.Add(Me.tpFaultCodes)
        Me.tpcMain.Location = New System.Drawing.Point(0, 0)
        Me.tpcMain.Margin = New System.Windows.Forms.Padding(2)
        Me.tpcMain.Name = "tpcMain"
        Me.tpcMain.SelectedIndex = 0
        Me.tpcMain.Size = New System.Drawing.Size(306, 562)
        Me.tpcMain.TabIndex = 1
        '
        'ErrorProvider_Ok
        '
        Me.ErrorProvider_Ok.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ErrorProvider_Ok.ContainerControl = Me
        Me.ErrorProvider_Ok.Icon = CType(resources.GetObject("ErrorProvider_Ok.Icon"), System.Drawing.Icon)
        '
        'ErrorProvider_Warning
        '
        Me.ErrorProvider_Warning.ContainerControl = Me
        Me.ErrorProvider_Warning.Icon = CType(resources.GetObject("ErrorProvider_Warning.Icon"), System.Drawing.Icon)
        '
        'ErrorProvider_Error
        '
        Me.ErrorProvider_Error.ContainerControl = Me
        '
        'Configure_Valve_Class
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 580)
        Me.Controls.Add(Me.pnlMonitor)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.tpcMain)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Configure_Valve_Class"
        Me.Text = "Configure QuaveVik"
        Me.gbValve_Operation.ResumeLayout(False)
        Me.gbValve_Operation.PerformLayout()
        Me.gbxModeOverride.ResumeLayout(False)
        Me.gbxModeOverride.PerformLayout()
        Me.gbIndicators.ResumeLayout(False)
        Me.gbIndicators.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.pnlMonitor.ResumeLayout(False)
        Me.tpFaultCodes.ResumeLayout(False)
        Me.tpFaultCodes.PerformLayout()
        Me.tpOtherSettings.ResumeLayout(False)
        Me.gbRetFromDump.ResumeLayout(False)
        Me.tpSettings.ResumeLayout(False)
        Me.GroupBoxSettings.ResumeLayout(False)
        Me.gbVehControl.ResumeLayout(False)
        CType(Me.pbCabControlImg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCabControl.ResumeLayout(False)
        Me.gbCabControl.PerformLayout()
        Me.gbMoveToPreset.ResumeLayout(False)
        Me.gbMoveToPreset.PerformLayout()
        Me.gbHeightPresets.ResumeLayout(False)
        Me.gbHeightPresets.PerformLayout()
        Me.gbLoweredHeightLimit.ResumeLayout(False)
        Me.gbLoweredHeightLimit.PerformLayout()
        Me.gbRaisedHeight.ResumeLayout(False)
        Me.gbRaisedHeight.PerformLayout()
        Me.gbStandardRideHeight.ResumeLayout(False)
        Me.gbStandardRideHeight.PerformLayout()
        Me.gbDirection.ResumeLayout(False)
        Me.gbDirection.PerformLayout()
        Me.tpcMain.ResumeLayout(False)
        CType(Me.ErrorProvider_Ok, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider_Warning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider_Error, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
