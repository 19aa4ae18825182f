' Sends a job-run report by email through an SMTP client, using the server, credentials and
' addresses inherited from the base email class. SendReport first calls ValidateSettings, which
' logs and shows an error and stops the send when a required setting is empty, and fills in a
' default sender name. It then builds one subject and body from the job name, LastRunTime and
' Succeeded, and sends that message once per recipient. Job must be set before SendReport builds
' the message text, because its name and stats are read there.
Imports System.Windows.Forms
Imports OpenSmtp.Mail

Namespace JobNotifications
Class JobEmailNotifier
    Inherits VisualCron.EmailClass

    Public Attachments As New List(Of VisualCron.AttachmentClass)
    Private _enabled As Boolean
    Private _job As VisualCron.JobClass

    Public Property Job() As VisualCron.JobClass
        Get
            Return Me._job
        End Get
        Set(ByVal value As VisualCron.JobClass)
            Me._job = value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return Me._enabled
        End Get
        Set(ByVal value As Boolean)
            Me._enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses which report SendReport builds: True gives the executed text, False gives the
    ''' finished text plus the job's last execution time in seconds.
    ''' </summary>
    Private _succeeded As Boolean
    Public Property Succeeded() As Boolean
        Get
            Return Me._succeeded
        End Get
        Set(ByVal value As Boolean)
            Me._succeeded = value
        End Set
    End Property

    Private _lastRunTime As DateTime

    ''' <summary>
    ''' Sets the run time to the construction time, so a report has a timestamp even if the caller
    ''' never sets LastRunTime.
    ''' </summary>
    Public Sub New()
        Me.LastRunTime = Now
    End Sub

    Public Property LastRunTime() As DateTime
        Get
            Return Me._lastRunTime
        End Get
        Set(ByVal value As DateTime)
            Me._lastRunTime = value
        End Set
    End Property

    ''' <summary>
    ''' Used as the title of every error message box shown by SendReport and ValidateSettings.
    ''' </summary>
    Private _caption As String

    Public Property Caption() As String
        Get
            Return Me._caption
        End Get
        Set(ByVal value As String)
            Me._caption = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is sent when validation fails, and the user has already been told why by then.
    ''' </summary>
    Public Sub SendReport()
        If Not Me.ValidateSettings() Then
            Return
        End If
        ' Recipients arrive as one string separated by semicolons, so two addresses joined by ';'
        ' give two entries and therefore two separate sends.
        Dim separator As String = ";"
        Dim [char] As Char = Char.Parse(separator)
        Dim recipients As String() = Me.ToEmail.Split(New Char() {[char]})
        Dim smtp As New Smtp(Me.HostName, Me.Port)
        Dim mailMessage As New MailMessage()
        mailMessage.Charset = "utf-8"
        ' Credentials are set on the client only when authentication is required; otherwise it
        ' connects with the host and port alone.
        If Me.AuthReq Then
            smtp.Username = Me.UserName
            smtp.Password = Me.PassWord
            smtp.Port = Me.Port
        End If
        ' Subject and body use localized texts, and LastRunTime is formatted with the current
        ' culture's default date and time format.
        If Me.Succeeded Then
            mailMessage.Subject = [String].Concat(New String() {Me._job.Name, " ", LocalizedStrings.GetText("MSG_EXECUTED", UInt16.MaxValue), " ", Me.LastRunTime.ToString()})
            mailMessage.Body = [String].Concat(New String() {Me._job.Name, " ", LocalizedStrings.GetText("MSG_EXECUTED", UInt16.MaxValue), " ", Me.LastRunTime.ToString(), vbCr & vbLf & "" & vbCr & vbLf & "---------------------------------------------" & vbCr & vbLf & "", LocalizedStrings.GetText("LBL_VCYOURREAL", UInt16.MaxValue), "  - http://www.taskrunner.example"})
        Else
            mailMessage.Subject = [String].Concat(New String() {Me._job.Name, " ", LocalizedStrings.GetText("MSG_FINISHED", UInt16.MaxValue), " ", Me.LastRunTime.ToString()})
            mailMessage.Body = [String].Concat(New String() {Me._job.Name, " ", LocalizedStrings.GetText("MSG_FINISHED", UInt16.MaxValue), " ", Me.LastRunTime.ToString(), vbCr & vbLf & "", LocalizedStrings.GetText("LBL_LASTEXECTIME", UInt16.MaxValue), ": ", CStr(Me._job.Stats.ExecutionTime), " ", LocalizedStrings.GetText("DTE_SECONDS_SHORT", UInt16.MaxValue), vbCr & vbLf & "" & vbCr & vbLf & "--------------------------------------------" & vbCr & vbLf & "", LocalizedStrings.GetText("LBL_VCYOURREAL", UInt16.MaxValue), " - http://www.taskrunner.example"})
        End If
        ' The sender is built once and shared by every per-recipient send.
        Dim fromAddress As New EmailAddress(Me.FromEmail, Me.FromName)
        mailMessage.From = fromAddress
        ' The same message object is reused: its To list is cleared on each pass, so each
        ' recipient gets an individual copy that names only them.
        For Each item As String In recipients
            Dim toAddress As New EmailAddress(item)
            mailMessage.[To].Clear()
            mailMessage.[To].Add(toAddress)
            ' A failure for one recipient is logged with the full exception and shown to the user,
            ' then the loop carries on with the remaining recipients.
            Try
                smtp.SendMail(mailMessage)
            Catch ex As Exception
                AppLogger.EventLogger.Log(False, VisualCron.LogClass.EventT.Err, LocalizedStrings.GetText("MSG_EMAILREPORTERR", UInt16.MaxValue) & ", error: " & ex.ToString(), Nothing, Nothing)
                ClientRouter.ShowMessage(Me.Caption, LocalizedStrings.GetText("MSG_EMAILREPORTERR", UInt16.MaxValue), ex.Message.ToString(), MessageBoxIcon.Hand, MessageBoxButtons.OK)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns False for the first missing setting it finds, after logging it and showing a
    ''' message. The checks run in order: host, port, then user name, but only when authentication
    ''' is required.
    ''' </summary>
    Private Function ValidateSettings() As Boolean

        If Me.HostName = "" Then
            AppLogger.EventLogger.Log(False, VisualCron.LogClass.EventT.Err, "Email verification error: " & LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), Nothing, Nothing)
            ClientRouter.ShowMessage(Me.Caption, LocalizedStrings.GetText("MSG_EMAILREPORTERR", UInt16.MaxValue), LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), MessageBoxIcon.[Error], MessageBoxButtons.OK)
            Return False
        End If

        If Me.Port.ToString() = "" Then
            AppLogger.EventLogger.Log(False, VisualCron.LogClass.EventT.Err, "Email verification error: " & LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), Nothing, Nothing)
            ClientRouter.ShowMessage(Me.Caption, LocalizedStrings.GetText("MSG_EMAILREPORTERR", UInt16.MaxValue), LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), MessageBoxIcon.[Error], MessageBoxButtons.OK)
            Return False
        End If

        If Me.AuthReq Then
            If Me.UserName = "" Then
                AppLogger.EventLogger.Log(False, VisualCron.LogClass.EventT.Err, "Email verification error: " & LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), Nothing, Nothing)
                ClientRouter.ShowMessage(Me.Caption, LocalizedStrings.GetText("MSG_EMAILREPORTERR", UInt16.MaxValue), LocalizedStrings.GetText("MSG_SMTPSETTINGS", UInt16.MaxValue), MessageBoxIcon.[Error], MessageBoxButtons.OK)
                Return False
            End If
        End If
        ' Both Nothing and an empty sender name are replaced by the default, which is also written
        ' back to MailSettings.FromName.
        If Me.FromName Is Nothing Then
            Me.FromName = MailSettings.DefaultFromName
            MailSettings.FromName = MailSettings.DefaultFromName
        ElseIf Me.FromName = "" Then
            Me.FromName = MailSettings.DefaultFromName
            MailSettings.FromName = MailSettings.DefaultFromName
        End If
        Return True
    End Function
End Class
End Namespace
