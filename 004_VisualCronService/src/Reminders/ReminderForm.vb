' Shows a job's reminder popup. The constructor keeps the job and reminder and takes the
' reminder's message. The Load handler then fills the caption, current time, job name and message
' from translated labels, and flashes the window when the reminder asks for it.
Imports System.Globalization

Namespace Reminders
    Partial Friend Class ReminderForm

#Region "Member variable"

        Private reminderJob As VisualCronService.Job
        Private reminderTask As VisualCron.TaskClass
        Private reminderNotification As VisualCronService.ReminderThreadClass
        Private reminderMessage As String

#End Region

        ''' <summary>
        ''' The window of a job's reminder: its message and whether it flashes come with the reminder.
        ''' </summary>
        Public Sub New(ByVal job As VisualCronService.Job, ByVal reminder As VisualCronService.ReminderThreadClass)
            InitializeComponent()
            reminderJob = job
            reminderNotification = reminder
            reminderMessage = reminder.strMessage
        End Sub

#Region "Events"

        Private Sub ReminderForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Me.Text = VisualCronService.Main.Translation.GetWord("LBL_NOTIFICATIONPOPUP", 65535)
            ' The time shown is when the form loads, formatted for the current culture.
            Me.lblDateTime.Text = VisualCronService.Main.Translation.GetWord("LBL_DATETIME", 65535) + ": " + DateTime.Now.ToString(CultureInfo.CurrentCulture)
            Me.lblJobName.Text = VisualCronService.Main.Translation.GetWord("LBL_JOBNAME", 65535) + ": " + Me.reminderJob.Name
            Me.txtReminderMessage.Text = reminderMessage

            If reminderNotification.FlashWindow = True Then
                ' FLASHW_ALL flashes both the caption and the taskbar button.
                Dim flashInfo As New FlashWindowInfo(Me.Handle, VisualCronService.FlashWindowFlags.FLASHW_ALL, 7)
                FlashWindowInfo.Flash(flashInfo)
            End If
        End Sub
#End Region
    End Class
End Namespace
