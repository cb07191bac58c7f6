<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuaveVikSetupMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQuaveVikSetupMain))
        Me.btnDiscover = New System.Windows.Forms.Button()
        Me.lbxDeviceListing = New System.Windows.Forms.ListBox()
        Me.btnConfigure = New System.Windows.Forms.Button()
        Me.gbxDevice_Info = New System.Windows.Forms.GroupBox()
        Me.tbxDeviceInfo = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblCOM_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenCOMPort = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRefreshDeviceListing = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConfigureValve = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDownloadValves = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUploadValves = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRecalibrate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiLoadFirmware = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEnableStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbxDevices = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbxDevice_Info.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbxDevices.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDiscover
        '
        Me.btnDiscover.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnDiscover.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDiscover.Image = CType(resources.GetObject("btnDiscover.Image"), System.Drawing.Image)
        Me.btnDiscover.Location = New System.Drawing.Point(105, 303)
        Me.btnDiscover.Margin = New System.Windows.Forms.Padding(5)
        Me.btnDiscover.Name = "btnDiscover"
        Me.btnDiscover.Size = New System.Drawing.Size(67, 69)
        Me.btnDiscover.TabIndex = 0
        Me.btnDiscover.UseVisualStyleBackColor = True
        '
        'lbxDeviceListing
        '
        Me.lbxDeviceListing.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbxDeviceListing.FormattingEnabled = True
        Me.lbxDeviceListing.ItemHeight = 22
        Me.lbxDeviceListing.Location = New System.Drawing.Point(3, 24)
        Me.lbxDeviceListing.Name = "lbxDeviceListing"
        Me.lbxDeviceListing.Size = New System.Drawing.Size(270, 246)
        Me.lbxDeviceListing.TabIndex = 1
        '
        'btnConfigure
        '
        Me.btnConfigure.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnConfigure.Enabled = False
        Me.btnConfigure.Location = New System.Drawing.Point(125, 447)
        Me.btnConfigure.Name = "btnConfigure"
        Me.btnConfigure.Size = New System.Drawing.Size(323, 49)
        Me.btnConfigure.TabIndex = 2
        Me.btnConfigure.Text = "Configure Smart&Valve"
        Me.btnConfigure.UseVisualStyleBackColor = True
        '
        'gbxDevice_Info
        '
        Me.gbxDevice_Info.Controls.Add(Me.tbxDeviceInfo)
        Me.gbxDevice_Info.Controls.Add(Me.btnConfigure)
        Me.gbxDevice_Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxDevice_Info.Location = New System.Drawing.Point(0, 0)
        Me.gbxDevice_Info.Name = "gbxDevice_Info"
        Me.gbxDevice_Info.Size = New System.Drawing.Size(572, 502)
        Me.gbxDevice_Info.TabIndex = 4
        Me.gbxDevice_Info.TabStop = False
        Me.gbxDevice_Info.Text = "Valve Information"
        '
        'tbxDeviceInfo
        '
        Me.tbxDeviceInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.tbxDeviceInfo.Location = New System.Drawing.Point(3, 24)
        Me.tbxDeviceInfo.Multiline = True
        Me.tbxDeviceInfo.Name = "tbxDeviceInfo"
        Me.tbxDeviceInfo.ReadOnly = True
        Me.tbxDeviceInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxDeviceInfo.Size = New System.Drawing.Size(566, 403)
        Me.tbxDeviceInfo.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblCOM_Status})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 526)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(852, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "stpCOM_Status"
        '
        'lblCOM_Status
        '
        Me.lblCOM_Status.Name = "lblCOM_Status"
        Me.lblCOM_Status.Size = New System.Drawing.Size(837, 17)
        Me.lblCOM_Status.Spring = True
        Me.lblCOM_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCOM_Status.ToolTipText = "Averaged over 1 minute"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFile, Me.tsmiTools, Me.tsmiOptions, Me.tsmiHelp2})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(852, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'tsmiFile
        '
        Me.tsmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOpenCOMPort, Me.tsmiRefreshDeviceListing, Me.tsmiConfigureValve, Me.tsmiExit})
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(37, 20)
        Me.tsmiFile.Text = "&File"
        '
        'tsmiOpenCOMPort
        '
        Me.tsmiOpenCOMPort.Name = "tsmiOpenCOMPort"
        Me.tsmiOpenCOMPort.Size = New System.Drawing.Size(189, 22)
        Me.tsmiOpenCOMPort.Text = "&Release COM port..."
        '
        'tsmiRefreshDeviceListing
        '
        Me.tsmiRefreshDeviceListing.Enabled = False
        Me.tsmiRefreshDeviceListing.Name = "tsmiRefreshDeviceListing"
        Me.tsmiRefreshDeviceListing.Size = New System.Drawing.Size(189, 22)
        Me.tsmiRefreshDeviceListing.Text = "Refresh &Device Listing"
        '
        'tsmiConfigureValve
        '
        Me.tsmiConfigureValve.Enabled = False
        Me.tsmiConfigureValve.Name = "tsmiConfigureValve"
        Me.tsmiConfigureValve.Size = New System.Drawing.Size(189, 22)
        Me.tsmiConfigureValve.Text = "&Configure Valve"
        '
        'tsmiExit
        '
        Me.tsmiExit.Name = "tsmiExit"
        Me.tsmiExit.Size = New System.Drawing.Size(189, 22)
        Me.tsmiExit.Text = "E&xit"
        '
        'tsmiTools
        '
        Me.tsmiTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiDownloadValves, Me.tsmiUploadValves, Me.tsmiRecalibrate, Me.ToolStripSeparator3, Me.tsmiLoadFirmware})
        Me.tsmiTools.Name = "tsmiTools"
        Me.tsmiTools.Size = New System.Drawing.Size(46, 20)
        Me.tsmiTools.Text = "&Tools"
        '
        'tsmiDownloadValves
        '
        Me.tsmiDownloadValves.Name = "tsmiDownloadValves"
        Me.tsmiDownloadValves.Size = New System.Drawing.Size(163, 22)
        Me.tsmiDownloadValves.Text = "&Download Valves"
        '
        'tsmiUploadValves
        '
        Me.tsmiUploadValves.Name = "tsmiUploadValves"
        Me.tsmiUploadValves.Size = New System.Drawing.Size(163, 22)
        Me.tsmiUploadValves.Text = "&Upload to Valves"
        Me.tsmiUploadValves.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        '
        'tsmiRecalibrate
        '
        Me.tsmiRecalibrate.Enabled = False
        Me.tsmiRecalibrate.Name = "tsmiRecalibrate"
        Me.tsmiRecalibrate.Size = New System.Drawing.Size(163, 22)
        Me.tsmiRecalibrate.Text = "&Recalibrate"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiLoadFirmware
        '
        Me.tsmiLoadFirmware.Name = "tsmiLoadFirmware"
        Me.tsmiLoadFirmware.Size = New System.Drawing.Size(163, 22)
        Me.tsmiLoadFirmware.Text = "Load &Firmware"
        '
        'tsmiOptions
        '
        Me.tsmiOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiEnableStats})
        Me.tsmiOptions.Name = "tsmiOptions"
        Me.tsmiOptions.Size = New System.Drawing.Size(61, 20)
        Me.tsmiOptions.Text = "&Options"
        '
        'tsmiEnableStats
        '
        Me.tsmiEnableStats.CheckOnClick = True
        Me.tsmiEnableStats.Name = "tsmiEnableStats"
        Me.tsmiEnableStats.Size = New System.Drawing.Size(137, 22)
        Me.tsmiEnableStats.Text = "Enable &Stats"
        '
        'tsmiHelp2
        '
        Me.tsmiHelp2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiHelp, Me.ToolStripSeparator1, Me.tsmiManual, Me.ToolStripSeparator2, Me.tsmiAbout})
        Me.tsmiHelp2.Name = "tsmiHelp2"
        Me.tsmiHelp2.Size = New System.Drawing.Size(44, 20)
        Me.tsmiHelp2.Text = "&Help"
        '
        'tsmiHelp
        '
        Me.tsmiHelp.Name = "tsmiHelp"
        Me.tsmiHelp.Size = New System.Drawing.Size(226, 22)
        Me.tsmiHelp.Text = "&Help"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(223, 6)
        '
        'tsmiManual
        '
        Me.tsmiManual.Enabled = False
        Me.tsmiManual.Name = "tsmiManual"
        Me.tsmiManual.Size = New System.Drawing.Size(226, 22)
        Me.tsmiManual.Text = "&Manual"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(223, 6)
        '
        'tsmiAbout
        '
        Me.tsmiAbout.Name = "tsmiAbout"
        Me.tsmiAbout.Size = New System.Drawing.Size(226, 22)
        Me.tsmiAbout.Text = "&About QuaveVik Setup Tool"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbxDevices)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbxDevice_Info)
        Me.SplitContainer1.Size = New System.Drawing.Size(852, 502)
        Me.SplitContainer1.SplitterDistance = 276
        Me.SplitContainer1.TabIndex = 7
        '
        'gbxDevices
        '
        Me.gbxDevices.Controls.Add(Me.Label1)
        Me.gbxDevices.Controls.Add(Me.lbxDeviceListing)
        Me.gbxDevices.Controls.Add(Me.btnDiscover)
        Me.gbxDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxDevices.Location = New System.Drawing.Point(0, 0)
        Me.gbxDevices.Name = "gbxDevices"
        Me.gbxDevices.Size = New System.Drawing.Size(276, 502)
        Me.gbxDevices.TabIndex = 2
        Me.gbxDevices.TabStop = False
        Me.gbxDevices.Text = "QuaveViks"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(68, 377)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Refresh List"
        '
        'frmQuaveVikSetupMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 22.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(852, 548)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "frmQuaveVikSetupMain"
        Me.Text = "QuaveVik Setup Tool"
        Me.gbxDevice_Info.ResumeLayout(False)
        Me.gbxDevice_Info.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbxDevices.ResumeLayout(False)
        Me.gbxDevices.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnDiscover As System.Windows.Forms.Button
    Friend WithEvents lbxDeviceListing As System.Windows.Forms.ListBox
    Friend WithEvents btnConfigure As System.Windows.Forms.Button
    Friend WithEvents gbxDevice_Info As System.Windows.Forms.GroupBox
    Friend WithEvents tbxDeviceInfo As System.Windows.Forms.TextBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiOpenCOMPort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRefreshDeviceListing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tsmiConfigureValve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbxDevices As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tsmiHelp2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDownloadValves As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiUploadValves As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiLoadFirmware As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents lblCOM_Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsmiOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiEnableStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRecalibrate As System.Windows.Forms.ToolStripMenuItem
End Class
