' Designer part of the recalibration dialog (frmAngCenterCal).
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAngCenterCal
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
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.lblStandardRH = New System.Windows.Forms.Label()
        Me.lblLeverAngle = New System.Windows.Forms.Label()
        Me.tbxLeverAngle = New System.Windows.Forms.TextBox()
        Me.lblCenter = New System.Windows.Forms.Label()
        Me.tbxCenter = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnFindCenter = New System.Windows.Forms.Button()
        Me.btnStore = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(12, 9)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(360, 48)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = "Find Center makes the valve move its lever to find the lever's center. Keep clear of the vehicle, then click Store to save the center in the valve."
        '
        'lblStandardRH
        '
        Me.lblStandardRH.AutoSize = True
        Me.lblStandardRH.Location = New System.Drawing.Point(12, 62)
        Me.lblStandardRH.Name = "lblStandardRH"
        Me.lblStandardRH.Size = New System.Drawing.Size(120, 13)
        Me.lblStandardRH.TabIndex = 1
        Me.lblStandardRH.Text = "Standard ride height:"
        '
        'lblLeverAngle
        '
        Me.lblLeverAngle.AutoSize = True
        Me.lblLeverAngle.Location = New System.Drawing.Point(12, 92)
        Me.lblLeverAngle.Name = "lblLeverAngle"
        Me.lblLeverAngle.Size = New System.Drawing.Size(102, 13)
        Me.lblLeverAngle.TabIndex = 2
        Me.lblLeverAngle.Text = "Current Lever Angle"
        '
        'tbxLeverAngle
        '
        Me.tbxLeverAngle.Location = New System.Drawing.Point(150, 89)
        Me.tbxLeverAngle.Name = "tbxLeverAngle"
        Me.tbxLeverAngle.ReadOnly = True
        Me.tbxLeverAngle.Size = New System.Drawing.Size(70, 20)
        Me.tbxLeverAngle.TabIndex = 3
        Me.tbxLeverAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCenter
        '
        Me.lblCenter.AutoSize = True
        Me.lblCenter.Location = New System.Drawing.Point(12, 120)
        Me.lblCenter.Name = "lblCenter"
        Me.lblCenter.Size = New System.Drawing.Size(70, 13)
        Me.lblCenter.TabIndex = 4
        Me.lblCenter.Text = "Lever Center"
        '
        'tbxCenter
        '
        Me.tbxCenter.Location = New System.Drawing.Point(150, 117)
        Me.tbxCenter.Name = "tbxCenter"
        Me.tbxCenter.ReadOnly = True
        Me.tbxCenter.Size = New System.Drawing.Size(70, 20)
        Me.tbxCenter.TabIndex = 5
        Me.tbxCenter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 148)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(360, 30)
        Me.lblStatus.TabIndex = 6
        '
        'btnFindCenter
        '
        Me.btnFindCenter.Location = New System.Drawing.Point(12, 185)
        Me.btnFindCenter.Name = "btnFindCenter"
        Me.btnFindCenter.Size = New System.Drawing.Size(100, 30)
        Me.btnFindCenter.TabIndex = 7
        Me.btnFindCenter.Text = "&Find Center"
        Me.btnFindCenter.UseVisualStyleBackColor = True
        '
        'btnStore
        '
        Me.btnStore.Enabled = False
        Me.btnStore.Location = New System.Drawing.Point(142, 185)
        Me.btnStore.Name = "btnStore"
        Me.btnStore.Size = New System.Drawing.Size(100, 30)
        Me.btnStore.TabIndex = 8
        Me.btnStore.Text = "&Store"
        Me.btnStore.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(272, 185)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 30)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmAngCenterCal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(384, 227)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.lblStandardRH)
        Me.Controls.Add(Me.lblLeverAngle)
        Me.Controls.Add(Me.tbxLeverAngle)
        Me.Controls.Add(Me.lblCenter)
        Me.Controls.Add(Me.tbxCenter)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnFindCenter)
        Me.Controls.Add(Me.btnStore)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAngCenterCal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Recalibrate Valve"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblStandardRH As System.Windows.Forms.Label
    Friend WithEvents lblLeverAngle As System.Windows.Forms.Label
    Friend WithEvents tbxLeverAngle As System.Windows.Forms.TextBox
    Friend WithEvents lblCenter As System.Windows.Forms.Label
    Friend WithEvents tbxCenter As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnFindCenter As System.Windows.Forms.Button
    Friend WithEvents btnStore As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
