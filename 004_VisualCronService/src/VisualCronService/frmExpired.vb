Namespace VisualCronService
Public Class ReminderThreadClass
    Public strMessage As String


    Public FlashWindow As Boolean

    ''' <summary>
    ''' Shows the reminder window of the job on a thread of its own, which ends when the window is closed.
    ''' </summary>
    Public Sub Show(ByVal j As Job)
        Dim t As New System.Threading.Thread(Sub()
                                                 Try
                                                     Application.Run(New Reminders.ReminderForm(j, Me))
                                                 Catch ex As Exception
                                                     LogAPI.Log(LogAPI.EventType.Err, "Could not show reminder: " & ex.ToString, j.Id)
                                                 End Try
                                             End Sub)
        t.SetApartmentState(System.Threading.ApartmentState.STA)
        t.IsBackground = True
        t.Start()
    End Sub
End Class

Public Class frmReminder

#Region "Fields"

    Shared IdleReminders As New ArrayList
    Dim ReminderMessage As String

#End Region

#Region "Methods"

#End Region

End Class
End Namespace
