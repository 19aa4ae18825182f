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
                Case TypeOf msg.Data Is VisualCron.ServerSettingsClass
                    s.SetSettings(DirectCast(msg.Data, VisualCron.ServerSettingsClass))
            End Select
        End Sub
    End Class
End Namespace
