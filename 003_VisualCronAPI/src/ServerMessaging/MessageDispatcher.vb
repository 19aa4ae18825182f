Namespace ServerMessaging

    ''' <summary>Hands a message that the server sent to the Server object it was sent to.</summary>
    Friend NotInheritable Class MessageDispatcher

        ''' <summary>
        ''' A message with an id is the reply to a request of that id: it is stored for the
        ''' request's WaitForReply.
        ''' </summary>
        Friend Shared Sub DispatchMessage(ByVal msg As VisualCron.MessageClass, ByVal s As VisualCronAPI.Server)
            If msg Is Nothing OrElse s Is Nothing Then Exit Sub
            If Not String.IsNullOrEmpty(msg.Id) Then s.StoreValue(msg.Id, msg)
        End Sub
    End Class
End Namespace
