Namespace ServerMessaging

    ''' <summary>Hands a message that the server sent to the Server object it was sent to.</summary>
    Friend NotInheritable Class MessageDispatcher

        ''' <summary>
        ''' A message with an id is the reply to the request of that id: its Data is stored for the
        ''' request's WaitForReply. A message without one is a push: its Data goes to the collection
        ''' (or setting) it belongs to.
        ''' </summary>
        Friend Shared Sub DispatchMessage(ByVal msg As VisualCron.MessageClass, ByVal s As VisualCronAPI.Server)
            If msg Is Nothing OrElse s Is Nothing Then Exit Sub
            If Not String.IsNullOrEmpty(msg.Id) Then
                s.StoreValue(msg.Id, msg.Data)
                Exit Sub
            End If
            Select Case True
                Case TypeOf msg.Data Is VisualCron.JobClass
                    s.Jobs.StoreJob(DirectCast(msg.Data, VisualCron.JobClass))
                Case TypeOf msg.Data Is VisualCron.TimeExceptionCollectionClass
                    s.TimeExceptions.AddUpdateTimeExceptionCollection(DirectCast(msg.Data, VisualCron.TimeExceptionCollectionClass))
                Case TypeOf msg.Data Is VisualCron.NotificationClass
                    s.Notifications.CacheNotification(DirectCast(msg.Data, VisualCron.NotificationClass))
                Case TypeOf msg.Data Is VisualCron.SecUserClass
                    s.Permissions.AddUser(DirectCast(msg.Data, VisualCron.SecUserClass))
                Case TypeOf msg.Data Is VisualCron.UserDeleteClass
                    s.Permissions.RemoveById(DirectCast(msg.Data, VisualCron.UserDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.ConditionSetClass
                    s.Conditions.Trigger_OnConditionSetAdded(DirectCast(msg.Data, VisualCron.ConditionSetClass))
                Case TypeOf msg.Data Is VisualCron.ConditionSetDeleteClass
                    s.Conditions.RemoveLocalConditionSet(DirectCast(msg.Data, VisualCron.ConditionSetDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.NotificationDeleteClass
                    s.Notifications.RemoveCachedById(DirectCast(msg.Data, VisualCron.NotificationDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.TrayPopupInfoClass
                    s.Notifications.RaiseTrayPopup(DirectCast(msg.Data, VisualCron.TrayPopupInfoClass))
                Case TypeOf msg.Data Is VisualCron.CertificateClass
                    s.Certificates.StoreCertificate(DirectCast(msg.Data, VisualCron.CertificateClass))
                Case TypeOf msg.Data Is VisualCron.CertificateDeleteClass
                    s.Certificates.RemoveCachedById(DirectCast(msg.Data, VisualCron.CertificateDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.PGPKeyRingClass
                    s.PGPKeyRings.Update(DirectCast(msg.Data, VisualCron.PGPKeyRingClass))
                Case TypeOf msg.Data Is VisualCron.PGPKeyRingDeleteClass
                    s.PGPKeyRings.RemoveKeyRingById(DirectCast(msg.Data, VisualCron.PGPKeyRingDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.TimeExceptionDeleteClass
                    Dim ted As VisualCron.TimeExceptionDeleteClass = DirectCast(msg.Data, VisualCron.TimeExceptionDeleteClass)
                    s.TimeExceptions.OnTimeExceptionDeleted(ted.CollectionId, ted.Id)
                Case TypeOf msg.Data Is VisualCron.TimeExceptionCollectionDeleteClass
                    s.TimeExceptions.RemoveCollectionIfExists(DirectCast(msg.Data, VisualCron.TimeExceptionCollectionDeleteClass).Id)
                Case TypeOf msg.Data Is VisualCron.TaskStatsClass
                    s.Jobs.Tasks.UpdateTaskStats(DirectCast(msg.Data, VisualCron.TaskStatsClass))
                Case TypeOf msg.Data Is VisualCron.VCJobProcessClass
                    s.Processes.HandleJobProcessStatus(DirectCast(msg.Data, VisualCron.VCJobProcessClass))
                Case TypeOf msg.Data Is VisualCron.VCTaskProcessClass
                    s.Processes.HandleTaskProcessStatus(DirectCast(msg.Data, VisualCron.VCTaskProcessClass))
                Case TypeOf msg.Data Is VisualCron.ServerSettingsClass
                    s.SetSettings(DirectCast(msg.Data, VisualCron.ServerSettingsClass))
            End Select
        End Sub
    End Class
End Namespace
