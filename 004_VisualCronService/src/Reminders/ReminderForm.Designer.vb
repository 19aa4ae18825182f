Namespace Reminders
    Partial Friend Class ReminderForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents txtReminderMessage As System.Windows.Forms.TextBox
        Friend WithEvents lblJobName As System.Windows.Forms.Label
        Friend WithEvents lblDateTime As System.Windows.Forms.Label
        <DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReminderForm))
            Me.txtReminderMessage = New System.Windows.Forms.TextBox()
            Me.lblJobName = New System.Windows.Forms.Label()
            Me.lblDateTime = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'txtReminderMessage
            '
            Me.txtReminderMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtReminderMessage.Location = New System.Drawing.Point(8, 64)
            Me.txtReminderMessage.Multiline = True
            Me.txtReminderMessage.Name = "txtReminderMessage"
            Me.txtReminderMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.txtReminderMessage.Size = New System.Drawing.Size(280, 192)
            Me.txtReminderMessage.TabIndex = 0
            '
            'lblJobName
            '
            Me.lblJobName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblJobName.Location = New System.Drawing.Point(8, 8)
            Me.lblJobName.Name = "lblJobName"
            Me.lblJobName.Size = New System.Drawing.Size(280, 20)
            Me.lblJobName.TabIndex = 1
            Me.lblJobName.Text = "Job name:"
            '
            'lblDateTime
            '
            Me.lblDateTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblDateTime.Location = New System.Drawing.Point(8, 36)
            Me.lblDateTime.Name = "lblDateTime"
            Me.lblDateTime.Size = New System.Drawing.Size(280, 20)
            Me.lblDateTime.TabIndex = 2
            Me.lblDateTime.Text = "Datetime:"
            '
            'ReminderForm
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.ClientSize = New System.Drawing.Size(296, 266)
            Me.Controls.Add(Me.lblDateTime)
            Me.Controls.Add(Me.lblJobName)
            Me.Controls.Add(Me.txtReminderMessage)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "frmReminder"
            Me.Text = "Notification"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
