<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstaller
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstaller))
        Me.chkCopySettings = New System.Windows.Forms.CheckBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.grpMove = New System.Windows.Forms.GroupBox()
        Me.chkStopVisualCron3Service = New System.Windows.Forms.CheckBox()
        Me.progMove = New System.Windows.Forms.ProgressBar()
        Me.chkStartVC4Service = New System.Windows.Forms.CheckBox()
        Me.chkDisableVisualCron3Service = New System.Windows.Forms.CheckBox()
        Me.btnProceed = New System.Windows.Forms.Button()
        Me.chkKillClient = New System.Windows.Forms.CheckBox()
        Me.chkUninstallVisualCron3 = New System.Windows.Forms.CheckBox()
        Me.grpMove.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkCopySettings
        '
        Me.chkCopySettings.AutoSize = True
        Me.chkCopySettings.Checked = True
        Me.chkCopySettings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopySettings.Enabled = False
        Me.chkCopySettings.Location = New System.Drawing.Point(9, 188)
        Me.chkCopySettings.Name = "chkCopySettings"
        Me.chkCopySettings.Size = New System.Drawing.Size(278, 17)
        Me.chkCopySettings.TabIndex = 0
        Me.chkCopySettings.Text = "Copy settings from VisualCron 3 directory (jobs etc.)"
        Me.chkCopySettings.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(6, 30)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(332, 76)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = resources.GetString("lblInfo.Text")
        '
        'grpMove
        '
        Me.grpMove.Controls.Add(Me.chkUninstallVisualCron3)
        Me.grpMove.Controls.Add(Me.chkKillClient)
        Me.grpMove.Controls.Add(Me.chkStopVisualCron3Service)
        Me.grpMove.Controls.Add(Me.progMove)
        Me.grpMove.Controls.Add(Me.chkStartVC4Service)
        Me.grpMove.Controls.Add(Me.chkDisableVisualCron3Service)
        Me.grpMove.Controls.Add(Me.btnProceed)
        Me.grpMove.Controls.Add(Me.lblInfo)
        Me.grpMove.Controls.Add(Me.chkCopySettings)
        Me.grpMove.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpMove.Location = New System.Drawing.Point(5, 5)
        Me.grpMove.Name = "grpMove"
        Me.grpMove.Size = New System.Drawing.Size(344, 303)
        Me.grpMove.TabIndex = 4
        Me.grpMove.TabStop = False
        Me.grpMove.Text = "Moving to VisualCron 4 from VisualCron 3"
        '
        'chkStopVisualCron3Service
        '
        Me.chkStopVisualCron3Service.AutoSize = True
        Me.chkStopVisualCron3Service.Checked = True
        Me.chkStopVisualCron3Service.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopVisualCron3Service.Enabled = False
        Me.chkStopVisualCron3Service.Location = New System.Drawing.Point(9, 119)
        Me.chkStopVisualCron3Service.Name = "chkStopVisualCron3Service"
        Me.chkStopVisualCron3Service.Size = New System.Drawing.Size(147, 17)
        Me.chkStopVisualCron3Service.TabIndex = 9
        Me.chkStopVisualCron3Service.Text = "Stop VisualCron 3 service"
        Me.chkStopVisualCron3Service.UseVisualStyleBackColor = True
        '
        'progMove
        '
        Me.progMove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progMove.Location = New System.Drawing.Point(9, 276)
        Me.progMove.Name = "progMove"
        Me.progMove.Size = New System.Drawing.Size(188, 21)
        Me.progMove.TabIndex = 8
        '
        'chkStartVC4Service
        '
        Me.chkStartVC4Service.AutoSize = True
        Me.chkStartVC4Service.Checked = True
        Me.chkStartVC4Service.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStartVC4Service.Enabled = False
        Me.chkStartVC4Service.Location = New System.Drawing.Point(9, 211)
        Me.chkStartVC4Service.Name = "chkStartVC4Service"
        Me.chkStartVC4Service.Size = New System.Drawing.Size(149, 17)
        Me.chkStartVC4Service.TabIndex = 7
        Me.chkStartVC4Service.Text = "Start VisualCron 4 service"
        Me.chkStartVC4Service.UseVisualStyleBackColor = True
        '
        'chkDisableVisualCron3Service
        '
        Me.chkDisableVisualCron3Service.AutoSize = True
        Me.chkDisableVisualCron3Service.Checked = True
        Me.chkDisableVisualCron3Service.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisableVisualCron3Service.Enabled = False
        Me.chkDisableVisualCron3Service.Location = New System.Drawing.Point(9, 142)
        Me.chkDisableVisualCron3Service.Name = "chkDisableVisualCron3Service"
        Me.chkDisableVisualCron3Service.Size = New System.Drawing.Size(159, 17)
        Me.chkDisableVisualCron3Service.TabIndex = 6
        Me.chkDisableVisualCron3Service.Text = "Disable VisualCron 3 service"
        Me.chkDisableVisualCron3Service.UseVisualStyleBackColor = True
        '
        'btnProceed
        '
        Me.btnProceed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProceed.Location = New System.Drawing.Point(203, 275)
        Me.btnProceed.Name = "btnProceed"
        Me.btnProceed.Size = New System.Drawing.Size(135, 23)
        Me.btnProceed.TabIndex = 4
        Me.btnProceed.Text = "Proceed"
        Me.btnProceed.UseVisualStyleBackColor = True
        '
        'chkKillClient
        '
        Me.chkKillClient.AutoSize = True
        Me.chkKillClient.Checked = True
        Me.chkKillClient.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKillClient.Enabled = False
        Me.chkKillClient.Location = New System.Drawing.Point(9, 165)
        Me.chkKillClient.Name = "chkKillClient"
        Me.chkKillClient.Size = New System.Drawing.Size(202, 17)
        Me.chkKillClient.TabIndex = 10
        Me.chkKillClient.Text = "Terminate all running client instances"
        Me.chkKillClient.UseVisualStyleBackColor = True
        '
        'chkUninstallVisualCron3
        '
        Me.chkUninstallVisualCron3.AutoSize = True
        Me.chkUninstallVisualCron3.Checked = True
        Me.chkUninstallVisualCron3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUninstallVisualCron3.Enabled = False
        Me.chkUninstallVisualCron3.Location = New System.Drawing.Point(9, 234)
        Me.chkUninstallVisualCron3.Name = "chkUninstallVisualCron3"
        Me.chkUninstallVisualCron3.Size = New System.Drawing.Size(128, 17)
        Me.chkUninstallVisualCron3.TabIndex = 11
        Me.chkUninstallVisualCron3.Text = "Uninstall VisualCron 3"
        Me.chkUninstallVisualCron3.UseVisualStyleBackColor = True
        '
        'frmInstaller
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 313)
        Me.Controls.Add(Me.grpMove)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmInstaller"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Text = "Move VisualCron settings"
        Me.grpMove.ResumeLayout(False)
        Me.grpMove.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkCopySettings As System.Windows.Forms.CheckBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents grpMove As System.Windows.Forms.GroupBox
    Friend WithEvents btnProceed As System.Windows.Forms.Button
    Friend WithEvents chkStartVC4Service As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisableVisualCron3Service As System.Windows.Forms.CheckBox
    Friend WithEvents progMove As System.Windows.Forms.ProgressBar
    Friend WithEvents chkStopVisualCron3Service As System.Windows.Forms.CheckBox
    Friend WithEvents chkKillClient As System.Windows.Forms.CheckBox
    Friend WithEvents chkUninstallVisualCron3 As System.Windows.Forms.CheckBox
End Class
