Namespace VisualCronService
Partial Class frmReminder
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtReminderMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblJobName As System.Windows.Forms.Label
    Friend WithEvents lblDateTime As System.Windows.Forms.Label

End Class
End Namespace
