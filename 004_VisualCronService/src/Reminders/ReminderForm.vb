Imports System.Globalization

Namespace Reminders
    Partial Friend Class ReminderForm

#Region "Member variable"

        Private reminderJob As VisualCron.JobClass
        Private reminderTask As VisualCron.TaskClass
        Private reminderNotification As VisualCron.NotificationClass
        Private reminderMessage As String

#End Region
#Region "Events"

        Private Sub ReminderForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.Text = LocalizedStrings.acf("LBL_NOTIFICATIONPOPUP", 65535)
            ' Stamped with the load time, formatted for the user's current culture.
            Me.lblDateTime.Text = LocalizedStrings.acf("LBL_DATETIME", 65535) + ": " + DateTime.Now.ToString(CultureInfo.CurrentCulture)
            ' reminderJob must be set before the form loads, or this line throws.
            Me.lblJobName.Text = LocalizedStrings.acf("LBL_JOBNAME", 65535) + ": " + Me.reminderJob.Name
            Me.txtReminderMessage.Text = reminderMessage

            ' reminderNotification must also be set before the form loads.
            If reminderNotification.Popup.FlashWindow = True Then
                Dim flashInfo As New FlashWindowInfo(Me.Handle, VisualCronService.FlashWindowFlags.FLASHW_ALL, 7)
                FlashWindowInfo.tk(flashInfo)
            End If
        End Sub
#End Region
    End Class
End Namespace
