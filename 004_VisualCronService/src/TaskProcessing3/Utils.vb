' Runs and times out a task process with a threading timer, and sends an email notification for a
' job. TaskProcess.TimeOut is the timer callback: it checks the shared Wo7Thu8ef state and ends
' the process on abort or on timeout, and disposal stops the timer before its other cleanup calls.
' StyleRule pairs a selector string with a StyleDeclaration. EmailNotifier builds a
' JobEmailNotifier from the job's email settings and the MailSettings values, and logs any failure
' instead of throwing it.
Imports VCApi = VisualCron

Namespace TaskProcessing3
    Partial Friend Class TaskProcess
        Implements TaskProcessing4.ITimedProcess, IDisposable, VisualCron.ITaskProcess

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Cleanup runs only once and only from the public Dispose, since the flag is set
        ''' afterwards whatever the path.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._disposed AndAlso disposing Then
                If Me._timer IsNot Nothing Then
                    Me._timer.Dispose()
                End If
                ' The cast reaches this member through the ITimedProcess interface.
                DirectCast(Me, TaskProcessing4.ITimedProcess).YiKqjWk0t()
                Me.iVlLKPadn()
            End If
            Me._disposed = True
        End Sub
        ''' <summary>
        ''' Disposing the timer stops further callbacks; Active and the task stats are left
        ''' unchanged here.
        ''' </summary>
        Public Sub EndProcess() Implements VisualCron.ITaskProcess.EndProcess
            If Me._timer IsNot Nothing Then
                Me._timer.Dispose()
            End If
        End Sub
        ''' <summary>
        ''' Timer callback. After an abort it only ends the process.
        ''' </summary>
        Public Sub TimeOut(state As Object) Implements VisualCron.ITaskProcess.TimeOut
            ' The abort check comes first, so a task deactivated elsewhere is logged as a user
            ' abort and not as a timeout.
            If Not Me.Wo7Thu8ef.Active Then
                Me.EndProcess()
                AppLogger.EventLogger.FcublkLxT(False, CType(1, VisualCron.LogClass.EventT), "Task process was aborted by user.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
                Return
            End If

            ' The timeout applies only when TimeOut.Use is set; with a five minute _timeout, a
            ' tick at 4:59 does nothing and a tick at 5:00 qualifies because the test is >=.
            If Me.Wo7Thu8ef.Task.TimeOut.Use AndAlso Me.d2mMCQ7qC.Elapsed >= Me._timeout Then
                ' Only with ConsiderError are ExitCode and Result overwritten; otherwise the
                ' timeout just deactivates the task and logs.
                If Me.Wo7Thu8ef.Task.TimeOut.ConsiderError Then
                    Me.Wo7Thu8ef.Task.Stats.ExitCode = 77777
                    Me.Wo7Thu8ef.Task.Stats.Result = "Task did timeout."
                End If

                Me.Wo7Thu8ef.Active = False
                Me.EndProcess()
                AppLogger.EventLogger.FcublkLxT(False, CType(1, VisualCron.LogClass.EventT), "Task did timeout.", Me.Wo7Thu8ef.Job.Id, Me.Wo7Thu8ef.Task.Id)
            End If
        End Sub

        ''' <summary>
        ''' Compared in TimeOut against the elapsed time of d2mMCQ7qC.
        ''' </summary>
        Private _timeout As TimeSpan
        Private _timer As Threading.Timer
        Private _timerCallback As Threading.TimerCallback
        Private _disposed As Boolean
    End Class

End Namespace

Namespace StyleRules
    ''' <summary>
    ''' Holds a selector and its declaration, settable only through the constructor or by subclasses
    ''' through the protected fields.
    ''' </summary>
    Friend Class StyleRule
        Public Sub New(selector As String, style As StyleDeclaration)
            Me._selector = selector
            Me._style = style
        End Sub

        Protected _selector As String
        Public Function GetSelector() As String
            Return Me._selector
        End Function
        Protected _style As StyleDeclaration
        Public Function GetStyle() As StyleDeclaration
            Return Me._style
        End Function

    End Class
End Namespace

Namespace Notifications2
    Friend Class EmailNotifier
        Inherits JobBase
        Implements IDisposable

        ''' <summary>
        ''' The attempt is logged first, with abf's Id when abf is set and Nothing otherwise;
        ''' subject, body, addresses and attachment paths are passed through abh before use.
        ''' </summary>
        Public Sub SendEmail()
            If Me.abf Is Nothing Then
                AppLogger.EventLogger.FcublkLxT(False, CType(3, VisualCron.LogClass.EventT), "Trying run Notification (Email)", Me.LssqIQ14g.Id, Nothing)
            Else
                AppLogger.EventLogger.FcublkLxT(False, CType(3, VisualCron.LogClass.EventT), "Trying run Notification (Email)", Me.LssqIQ14g.Id, Me.abf.Id)
            End If

            Try
                Dim mail As New JobNotifications.JobEmailNotifier()

                mail.Enabled(False)

                mail.Subject = Me.abh(Me.QQALt0YjM.Email.Subject)
                mail.Body = Me.abh(Me.QQALt0YjM.Email.Body)
                mail.HostName = MailSettings.nM9nkx1vP
                mail.ToEmail = Me.abh(Me.QQALt0YjM.Email.ToEmails)
                mail.FromEmail = Me.abh(Me.QQALt0YjM.Email.FromEmail)
                mail.FromName = Me.abh(Me.QQALt0YjM.Email.FromName)
                Dim list As New List(Of VCApi.AttachmentClass)

                ' Each attachment is copied into a new object, so the abh result for the path
                ' doesn't change the stored attachment.
                For Each attachment As VisualCron.AttachmentClass In Me.QQALt0YjM.Email.Attachments
                    Dim attachmentItem As New VisualCron.AttachmentClass()
                    attachmentItem.Id = attachment.Id
                    attachmentItem.FilePath = Me.abh(attachment.FilePath)
                    attachmentItem.Credential = attachment.Credential
                    list.Add(attachmentItem)
                Next
                mail.Attachments = list
                ' If reading the configured port throws, the standard SMTP port 25 is used.
                Try
                    mail.Port = MailSettings.OJ4pGIP3S
                Catch ex As Exception
                    mail.Port = 25
                End Try

                mail.Job(Me.LssqIQ14g)
                ' Credentials are set only when NgtBUSwfq is true; otherwise the notifier keeps
                ' its own defaults.
                If MailSettings.NgtBUSwfq Then
                    mail.UserName = MailSettings.pQsj2jv4x
                    mail.PassWord = MailSettings.PIIerRVtO
                    mail.AuthReq = MailSettings.NgtBUSwfq
                End If
                mail.rs()

            Catch ex As Exception
                AppLogger.EventLogger.FcublkLxT(False, CType(2, VisualCron.LogClass.EventT), "Error sending email: " & ex.Message, Me.LssqIQ14g.Id, Nothing)
            End Try
        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' No resources are held, so only the flag changes.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                End If
            End If
            Me._disposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private _disposed As Boolean = False
    End Class
End Namespace
