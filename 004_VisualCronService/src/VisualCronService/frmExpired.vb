Namespace VisualCronService
Public Class ReminderThreadClass
    Public strMessage As String


    Public FlashWindow As Boolean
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
