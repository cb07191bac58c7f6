' The controls of the port dialog Comm_Setup.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Comm_Setup
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCOM_Port = New System.Windows.Forms.Label()
        Me.cbxCOM_Port = New System.Windows.Forms.ComboBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblCOM_Port
        '
        Me.lblCOM_Port.AutoSize = True
        Me.lblCOM_Port.Location = New System.Drawing.Point(12, 15)
        Me.lblCOM_Port.Name = "lblCOM_Port"
        Me.lblCOM_Port.Text = "COM Port:"
        '
        'cbxCOM_Port
        '
        Me.cbxCOM_Port.FormattingEnabled = True
        Me.cbxCOM_Port.Location = New System.Drawing.Point(90, 12)
        Me.cbxCOM_Port.Name = "cbxCOM_Port"
        Me.cbxCOM_Port.Size = New System.Drawing.Size(190, 21)
        Me.cbxCOM_Port.TabIndex = 0
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(124, 48)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(75, 23)
        Me.btnOpen.TabIndex = 1
        Me.btnOpen.Text = "&Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(205, 48)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Comm_Setup
        '
        Me.AcceptButton = Me.btnOpen
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 83)
        Me.Controls.Add(Me.lblCOM_Port)
        Me.Controls.Add(Me.cbxCOM_Port)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Comm_Setup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select COM Port"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCOM_Port As System.Windows.Forms.Label
    Friend WithEvents cbxCOM_Port As System.Windows.Forms.ComboBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
