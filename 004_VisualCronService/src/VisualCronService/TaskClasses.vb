' Sends the server's mails and declares a few classes that support jobs. Email.SendJobMail, which
' JobProcessClass calls for the start, done, output, exit-code and reminder mails, fills a new
' Email from the SMTP settings of SettingsAPI and calls Send. Send opens one SMTP client and sends
' a separate message to each address, logging each result, so a failed mail never throws to the
' job.
#Region "Imports"
Imports System.IO.Compression
#End Region

Namespace VisualCronService
Public Class Email
    Inherits EmailClass


#Region "Fields"

#End Region

#Region "Properties"

    Public Property Start As Boolean
    Private SendActive, isEndWatchRunning As Boolean


    Public Property Executed As Date
    Private nextNotify As DateTime


    Public Attachments As List(Of AttachmentClass)

    Private Attempts As Integer

    Public Property HashCode As Integer
    Public Property IsTestMail As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' A mail of the server to the addresses in toEmail, through the SMTP settings of SettingsAPI.
    ''' </summary>
    Public Shared Sub SendJobMail(ByVal toEmail As String, ByVal subject As String, ByVal body As String)
        ' A new Email for each mail, so nothing carries over from one mail to the next.
        Dim m As New Email
        m.HostName = SettingsAPI.SMTPHost
        m.Port = SettingsAPI.SMTPPort
        m.AuthReq = SettingsAPI.SMTPUseAuthentication
        m.UserName = SettingsAPI.SMTPUserName
        m.PassWord = SettingsAPI.SMTPPassWord
        m.FromEmail = SettingsAPI.SMTPFromEmail
        m.FromName = SettingsAPI.SMTPFromName
        m.ToEmail = toEmail
        m.Subject = subject
        m.Body = body
        m.Send()
    End Sub

    ''' <summary>
    ''' Sends one message per address in ToEmail (separated by ";"); with no FromEmail the recipient
    ''' is also the sender. A failed send is logged and the next address is tried.
    ''' </summary>
    Public Sub Send()
        ' An empty host or recipient is logged and the mail dropped.
        If HostName = "" Then
            LogAPI.Log(LogAPI.EventType.Err, "Email not sent, no SMTP host set: " & Subject, Nothing)
            Return
        End If
        If ToEmail = "" Then
            LogAPI.Log(LogAPI.EventType.Err, "Email not sent, no recipient: " & Subject, Nothing)
            Return
        End If
        ' One client serves all the addresses and is disposed after the last one.
        Using smtp As New System.Net.Mail.SmtpClient(HostName, Port)
            If AuthReq Then
                smtp.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
            End If
            ' A trailing ";" gives an empty entry, which fails when the address is made and is
            ' logged like any failed send.
            For Each address As String In ToEmail.Split(";"c)
                Try
                    Using msg As New System.Net.Mail.MailMessage()
                        msg.From = If(FromEmail <> "", New System.Net.Mail.MailAddress(FromEmail, FromName), New System.Net.Mail.MailAddress(address))
                        msg.To.Add(address)
                        msg.Subject = Subject
                        msg.Body = Body
                        smtp.Send(msg)
                    End Using
                    LogAPI.Log(LogAPI.EventType.Info, "Email sent to " & address & ": " & Subject, Nothing)
                Catch ex As Exception
                    ' The failure stays with this address; the remaining addresses are still
                    ' tried.
                    LogAPI.Log(LogAPI.EventType.Err, "Error sending email to " & address & ": " & ex.Message, Nothing)
                End Try
            Next
        End Using
    End Sub

#End Region

End Class

Public Class ThreadLogClass
#Region "Fields"
#End Region

#Region "Properties"

    Public Value, JobId, TaskId As String

#End Region
End Class

Public Class ThreadRunJobClass
#Region "Fields"
#End Region

#Region "Properties"
#End Region
End Class

Partial Public Class EventFoundationClass
    Implements IDisposable

#Region "Fields"

    Shared _triggerevents As New ArrayList
    Private Disposed As Boolean

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

End Class

Public Class ZipAPI

#Region "Methods"

#End Region

End Class

''' <summary>
''' Under code access security, code that links to this class or derives from it must be fully
''' trusted.
''' </summary>
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust"), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.InheritanceDemand, Name:="FullTrust")> _
Public Class EventManagerClass

#Region "Methods"

#End Region

End Class

End Namespace
