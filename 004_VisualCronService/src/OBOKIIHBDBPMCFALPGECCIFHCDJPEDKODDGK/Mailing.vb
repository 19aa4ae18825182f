' Sends email through an SMTP server in two ways: a configured message with file attachments, and
' a notice of a job's success or failure. Both send routines first call ValidateSettings, which
' checks the server settings and fills in a default sender name. Each then splits the recipient
' list on a separator taken from the string table and sends one message per recipient. Connection
' settings, addresses, subject and body come from members not declared here, while the job,
' outcome, execution date and client id are set on this object before sending. Problems go to the
' service log and, for most failures, to a message box for the client named by ClientId.
Imports VisualCron
Imports VisualCronService
Imports VisualCronAPI

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK

    ''' <summary>
    ''' Reads HostName, Port, AuthReq, UserName, PassWord, ToEmail, FromEmail, FromName, Subject and
    ''' Body, none of which are declared in this class.
    ''' </summary>
    Friend Class Mailing
        Inherits EmailClass

#Region "Public Properties"

        ''' <summary>
        ''' Read only by SendJobNotification, which puts its Name in the subject and body and, on
        ''' failure, its execution time statistic.
        ''' </summary>
        Public Property Job As JobClass
        ''' <summary>
        ''' Chooses between the success and failure wording in SendJobNotification.
        ''' </summary>
        Public Property Succeeded As Boolean
        ''' <summary>
        ''' Appended to the subject and body through ToString, so its format follows the current
        ''' culture.
        ''' </summary>
        Public Property ExecutionDate As Date
        ''' <summary>
        ''' Identifies the client that ShowMessage targets when validation or sending fails.
        ''' </summary>
        Public Property ClientId As String
        Public Property Processed As Boolean
        ''' <summary>
        ''' Must be non-null before Send runs, because Send reads Count without a check. Each
        ''' entry's file filter is expanded into the files that get attached.
        ''' </summary>
        Public M_Attachments As List(Of AttachmentClass)
#End Region

        ''' <summary>
        ''' Builds the attachment list once, then sends a separate message to each recipient
        ''' carrying every collected attachment. VR is passed to the file search so the attachment
        ''' filters are resolved before matching. A failed validation or an empty recipient list
        ''' ends the call before any SMTP object is created.
        ''' </summary>
        Public Sub Send(ByVal VR As VariableReplacerClass)
            If Not ValidateSettings() Then
                Exit Sub
            End If

            ' The separator comes from the string table. Char.Parse throws if that entry is not
            ' exactly one character long.
            Dim cSeparator As Char = Char.Parse(StringTable.Instance.GetString(239208))
            Dim sToUsers() As String
            If ToEmail <> "" Then
                sToUsers = ToEmail.Split(cSeparator)
            Else
                ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(239214), 65535), LangAPI.GetWord(StringTable.Instance.GetString(239254), 65535), MessageBoxIcon.Hand, MessageBoxButtons.OK)
                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(239304), Nothing, Nothing)
                Exit Sub
            End If

            ' The port goes to the constructor and is set again when authentication is on.
            ' Credentials are assigned only when AuthReq is set.
            Dim oSmtp As New OpenSmtp.Mail.Smtp(HostName, Port)
            If AuthReq Then
                oSmtp.Username = UserName
                oSmtp.Password = PassWord
                oSmtp.Port = Port
            End If

            Dim MailAttachments As New List(Of OpenSmtp.Mail.Attachment)
            Dim LstAttach As New List(Of String)
            Dim sCredential As String = ""
            If M_Attachments.Count > 0 Then
                Dim oImpersonation As VisualCronAPI.ImpersonationClass = Nothing
                For Each oAttachment As AttachmentClass In M_Attachments
                    ' Expands this attachment's filter into concrete file paths, using VR for
                    ' variable replacement.
                    Dim lstFiles As List(Of String) = SearchAPI.GetFiles(oAttachment.FileFilter, VR)
                    ' Impersonation is set up again only when the credential differs from the
                    ' one still in effect. An attachment whose credential is still in effect skips
                    ' this block.
                    If oAttachment.Credential <> String.Empty AndAlso sCredential <> oAttachment.Credential Then
                        sCredential = oAttachment.Credential
                        If CredentialStore.Credentials.ContainsKey(oAttachment.FileFilter.Credential) Then
                            Dim oCredential As NetworkCredentialClass = CredentialStore.Credentials(oAttachment.FileFilter.Credential)
                            ' Logs on with the decrypted user name, password and domain as new
                            ' credentials, a logon type that applies the identity to outbound
                            ' network access.
                            oImpersonation = New VisualCronAPI.ImpersonationClass()
                            Dim oResult As ImpersonationResultClass = oImpersonation.Impersonate(CredentialCrypto.Decrypt(oCredential.UserName), CredentialCrypto.Decrypt(oCredential.PassWord), CredentialCrypto.Decrypt(oCredential.Domain), True, False, False, False, False, False, NetworkCredentialClass.LOGON_TYPE.LOGON32_LOGON_NEW_CREDENTIALS, NetworkCredentialClass.LOGON_PROVIDER.LOGON32_PROVIDER_DEFAULT)
                            ' A failed logon is only logged, and this attachment's files are still
                            ' processed afterwards.
                            If Not oResult.LoggedOn Then
                                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(239422), Nothing, Nothing)
                            End If
                        Else
                            ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(239506), Nothing, Nothing)
                        End If
                    End If

                    ' A path that cannot become an attachment is logged and skipped, so one bad
                    ' file does not stop the others.
                    For Each sFound As String In lstFiles
                        Dim sFile As String = sFound
                        If sFile <> String.Empty Then
                            Try
                                MailAttachments.Add(New OpenSmtp.Mail.Attachment(sFound))
                            Catch ex As Exception
                                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(239644) + ex.Message, Nothing, Nothing)
                            End Try
                        End If
                    Next

                    ' Impersonation is undone after each attachment's files are read, and the
                    ' remembered credential is cleared. The next attachment that has a credential
                    ' therefore logs on again.
                    If oImpersonation IsNot Nothing Then
                        oImpersonation.UndoImpersonation(True, True)
                        oImpersonation = Nothing
                        sCredential = ""
                    End If
                Next
            End If

            ' Sends one message per recipient. A failed send to one address is handled in the
            ' catch blocks and the loop continues with the next address.
            For iIndex As Integer = 0 To sToUsers.Length - 1
                Dim MailMsg As New OpenSmtp.Mail.MailMessage

                MailMsg.Subject = Subject

                Dim ToEmailAdress As New OpenSmtp.Mail.EmailAddress(sToUsers(iIndex))
                MailMsg.To.Add(ToEmailAdress)
                MailMsg.Body = Body

                MailMsg.Charset = StringTable.Instance.GetString(239696)

                For Each _attachment As OpenSmtp.Mail.Attachment In MailAttachments
                    MailMsg.AddAttachment(_attachment)
                Next
                ' When FromEmail is empty, the recipient's own address is used as the sender
                ' instead. By this point ValidateSettings has already replaced an empty FromName
                ' with the default.
                Dim _from As New OpenSmtp.Mail.EmailAddress(FromEmail, FromName)

                If FromEmail <> "" Then
                    MailMsg.From = _from
                Else
                    MailMsg.From = ToEmailAdress
                End If

                ' IO errors are only logged. Any other error is logged and also shown to the
                ' client.
                Try
                    oSmtp.SendMail(MailMsg)

                Catch ioEx As System.IO.IOException

                    ServiceLog.Write(False, LogClass.EventT.Rule, LangAPI.GetWord(StringTable.Instance.GetString(239710), 65535) + StringTable.Instance.GetString(239750) + ioEx.ToString, Nothing, Nothing)
                Catch ex As Exception

                    ServiceLog.Write(False, LogClass.EventT.Rule, LangAPI.GetWord(StringTable.Instance.GetString(239772), 65535) + StringTable.Instance.GetString(239812) + ex.ToString, Nothing, Nothing)

                    ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(239834), 65535), ex.Message.ToString, MessageBoxIcon.Hand, MessageBoxButtons.OK)

                Finally
                    For Each _file As String In LstAttach
                        Try
                            IO.File.Delete(_file)
                        Catch ioEx As System.IO.IOException
                            ServiceLog.Write(False, LogClass.EventT.Rule, LangAPI.GetWord(StringTable.Instance.GetString(239874), 65535) + StringTable.Instance.GetString(239914) + ioEx.ToString, Nothing, Nothing)
                        Catch ex As Exception
                            ServiceLog.Write(False, LogClass.EventT.Rule, LangAPI.GetWord(StringTable.Instance.GetString(239936), 65535) + StringTable.Instance.GetString(239976) + ex.ToString, Nothing, Nothing)
                        End Try
                    Next
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Builds one message and reuses it for every recipient. Unlike Send, an empty ToEmail
        ''' returns without logging, there are no attachments, and the sender is always FromEmail
        ''' with FromName.
        ''' </summary>
        Public Sub SendJobNotification()
            If Not ValidateSettings() Then
                Return
            End If

            Dim cSeparator As Char = Char.Parse(StringTable.Instance.GetString(239998))
            If ToEmail = "" Then
                Return
            End If
            Dim sToUsers() As String = ToEmail.Split(cSeparator)

            Dim oSmtp As New OpenSmtp.Mail.Smtp(HostName, Port)
            Dim MailMsg As New OpenSmtp.Mail.MailMessage

            MailMsg.Charset = StringTable.Instance.GetString(240004)

            If AuthReq Then
                oSmtp.Username = UserName
                oSmtp.Password = PassWord
                oSmtp.Port = Port
            End If

            ' The subject and body are built from the job name, localized words, string-table
            ' fragments and the execution date. The failure body also includes the job's execution
            ' time statistic, converted with CStr.
            If Succeeded Then
                MailMsg.Subject = Job.Name + StringTable.Instance.GetString(240018) + LangAPI.GetWord(StringTable.Instance.GetString(240024), 65535) + StringTable.Instance.GetString(240052) + ExecutionDate.ToString
                MailMsg.Body = Job.Name + StringTable.Instance.GetString(240058) + LangAPI.GetWord(StringTable.Instance.GetString(240064), 65535) + StringTable.Instance.GetString(240092) + ExecutionDate.ToString + StringTable.Instance.GetString(240098) + LangAPI.GetWord(StringTable.Instance.GetString(240204), 65535) + StringTable.Instance.GetString(240236)

            Else
                MailMsg.Subject = Job.Name + StringTable.Instance.GetString(240298) + LangAPI.GetWord(StringTable.Instance.GetString(240304), 65535) + StringTable.Instance.GetString(240332) + ExecutionDate.ToString
                MailMsg.Body = Job.Name + StringTable.Instance.GetString(240338) + LangAPI.GetWord(StringTable.Instance.GetString(240344), 65535) + StringTable.Instance.GetString(240372) + ExecutionDate.ToString + StringTable.Instance.GetString(240378) + LangAPI.GetWord(StringTable.Instance.GetString(240386), 65535) + StringTable.Instance.GetString(240422) + CStr(Job.Stats.ExecutionTime) + StringTable.Instance.GetString(240430) + LangAPI.GetWord(StringTable.Instance.GetString(240436), 65535) + StringTable.Instance.GetString(240474) + LangAPI.GetWord(StringTable.Instance.GetString(240578), 65535) + StringTable.Instance.GetString(240610)

            End If

            Dim FROMMAIL As New OpenSmtp.Mail.EmailAddress(FromEmail, FromName)
            MailMsg.From = FROMMAIL

            For iIndex As Integer = 0 To sToUsers.Length - 1
                Dim ToMail As New OpenSmtp.Mail.EmailAddress(sToUsers(iIndex))
                ' The To list must be cleared because the message object is reused. Without this,
                ' each send would also go to every earlier recipient.
                MailMsg.To.Clear()
                MailMsg.To.Add(ToMail)

                ' An error is logged and shown to the client, and the remaining recipients are
                ' still tried.
                Try
                    oSmtp.SendMail(MailMsg)
                Catch ex As Exception

                    ServiceLog.Write(False, LogClass.EventT.Rule, LangAPI.GetWord(StringTable.Instance.GetString(240670), 65535) + StringTable.Instance.GetString(240710) + ex.ToString, Nothing, Nothing)
                    ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(240732), 65535), ex.Message.ToString, MessageBoxIcon.Hand, MessageBoxButtons.OK)

                End Try
            Next
        End Sub

        ''' <summary>
        ''' Checks the host, the port and, when authentication is required, the user name, in that
        ''' order. The first missing value is logged, shown to the client and makes the function
        ''' return False. On success it also replaces a null or empty FromName with the default and
        ''' records that default as the current sender name.
        ''' </summary>
        Private Function ValidateSettings() As Boolean
            If HostName = "" Then
                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(240772) + LangAPI.GetWord(StringTable.Instance.GetString(240828), 65535), Nothing, Nothing)
                ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(240864), 65535), LangAPI.GetWord(StringTable.Instance.GetString(240904), 65535), MessageBoxIcon.Hand, MessageBoxButtons.OK)
                Return False
            End If

            If Port.ToString = "" Then
                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(240940) + LangAPI.GetWord(StringTable.Instance.GetString(240996), 65535), Nothing, Nothing)
                ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(241032), 65535), LangAPI.GetWord(StringTable.Instance.GetString(241072), 65535), MessageBoxIcon.Hand, MessageBoxButtons.OK)
                Return False
            End If

            If AuthReq AndAlso UserName = "" Then
                ServiceLog.Write(False, LogClass.EventT.Rule, StringTable.Instance.GetString(241108) + LangAPI.GetWord(StringTable.Instance.GetString(241164), 65535), Nothing, Nothing)
                ClientMessenger.ShowMessage(ClientId, LangAPI.GetWord(StringTable.Instance.GetString(241200), 65535), LangAPI.GetWord(StringTable.Instance.GetString(241240), 65535), MessageBoxIcon.Hand, MessageBoxButtons.OK)
                Return False
            End If

            ' Nothing and an empty string are handled the same way: both are replaced by the
            ' default sender name.
            If FromName Is Nothing Then
                FromName = MailDefaults.DefaultFromName
                MailDefaults.CurrentFromName = MailDefaults.DefaultFromName
            ElseIf FromName = "" Then
                FromName = MailDefaults.DefaultFromName
                MailDefaults.CurrentFromName = MailDefaults.DefaultFromName
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns True unconditionally and consults no state.
        ''' </summary>
        Friend Shared Function IsReady() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Returns False unconditionally and consults no state.
        ''' </summary>
        Friend Shared Function IsPending() As Boolean
            Return False
        End Function
    End Class
End Namespace
