' Keeps a per-server, in-memory cache of notification objects keyed by Id, and lets callers read
' it or ask the server to change it, subject to permission checks. Internal callers fill the cache
' through CacheNotification, CacheNotifications and the removal methods, which raise the matching
' added, updated or removed events. AddUpdate and Remove send a message tagged with a fresh id,
' then block in WaitForReply for the answer. A reply timeout becomes Nothing or False. The
' logged-in user's Read, Add and Delete permissions gate the public methods, which return Nothing
' or False when the permission is denied.
Imports System.Runtime.InteropServices

Namespace VisualCronAPI

    ''' <summary>
    ''' The class is exposed to COM clients through ComClass, so its public members form the COM
    ''' interface.
    ''' </summary>
    <ComClass()>
    Public Class Notifications

        <VisualCron.DoNotObfuscate()>
        Public Class NotificationNotFoundException
            Inherits System.Exception
            ''' <summary>
            ''' The message is the id placed between two decoded text fragments.
            ''' </summary>
            Public Sub New(ByVal id As String)
                MyBase.New(StringDecoder.Decode("") & id & StringDecoder.Decode("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
            End Sub

        End Class

        Public Sub New(ByVal s As Server)
            Me._server = s
        End Sub
        Friend _server As Server
        ''' <summary>
        ''' The lock is Shared, so every Notifications instance serializes on the same object even
        ''' though each instance has its own dictionary.
        ''' </summary>
        Friend Shared _syncLock As New Object
        Private _notificationsById As New Dictionary(Of String, VisualCron.NotificationClass)

        Public Delegate Sub DelegateOnNotificationAdded(ByVal n As VisualCron.NotificationClass)
        Public Delegate Sub DelegateOnNotificationRemoved(ByVal n As VisualCron.NotificationClass)
        Public Delegate Sub DelegateOnNotificationUpdated(ByVal n As VisualCron.NotificationClass)
        Public Delegate Sub DelegateOnTrayPopup(ByVal s As Server, ByVal tp As VisualCron.TrayPopupInfoClass)

        Public Event EventOnNotificationAdded As DelegateOnNotificationAdded
        Public Event EventOnNotificationRemoved As DelegateOnNotificationRemoved
        Public Event EventOnNotificationUpdated As DelegateOnNotificationUpdated
        ''' <summary>
        ''' The event is Shared, so one subscription receives popups from every server, and the
        ''' Server argument identifies which server sent each popup.
        ''' </summary>
        Public Shared Event OnTrayPopup As DelegateOnTrayPopup

        Friend Function GetNotificationsById() As Dictionary(Of String, VisualCron.NotificationClass)
            Return Me._notificationsById
        End Function

        ''' <summary>
        ''' The whole dictionary is swapped without taking the lock and without raising any added or
        ''' removed events.
        ''' </summary>
        Friend Sub SetNotificationsById(ByVal value As Dictionary(Of String, VisualCron.NotificationClass))
            Me._notificationsById = value
        End Sub

        Friend Sub RaiseTrayPopup(ByVal c As VisualCron.TrayPopupInfoClass)
            RaiseEvent OnTrayPopup(Me._server, c)
        End Sub
        ''' <summary>
        ''' This works as an upsert: an existing Id is overwritten and raises the updated event, and
        ''' a new Id raises the added event. Handlers run while the shared lock is held. The result
        ''' is True on every path.
        ''' </summary>
        Friend Function CacheNotification(ByVal c As VisualCron.NotificationClass) As Boolean
            SyncLock _syncLock
                If Me.GetNotificationsById().ContainsKey(c.Id) Then
                    Me.GetNotificationsById()(c.Id) = c
                    RaiseEvent EventOnNotificationUpdated(c)
                Else
                    Me.GetNotificationsById().Add(c.Id, c)
                    RaiseEvent EventOnNotificationAdded(c)
                End If
            End SyncLock

            Return True
        End Function


        ''' <summary>
        ''' The lock is taken once per item, so other threads can see a partly cached list.
        ''' </summary>
        Friend Sub CacheNotifications(ByVal c As List(Of VisualCron.NotificationClass))
            For Each _n As VisualCron.NotificationClass In c
                Me.CacheNotification(_n)
            Next
        End Sub


        ''' <summary>
        ''' An unknown Id returns False and raises no event.
        ''' </summary>
        Friend Function RemoveFromCache(ByVal c As VisualCron.NotificationClass) As Boolean
            SyncLock _syncLock
                If Me.GetNotificationsById().ContainsKey(c.Id) Then
                    Me.GetNotificationsById().Remove(c.Id)
                    RaiseEvent EventOnNotificationRemoved(c)
                Else
                    Return False
                End If
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' This iterates the snapshot list from GetAll, so removing entries does not change the
        ''' collection being enumerated. Without Read permission GetAll returns Nothing, the loop
        ''' then throws, and the Catch logs a warning and returns False.
        ''' </summary>
        Friend Function ClearCache() As Boolean

            Try
                For Each n As VisualCron.NotificationClass In Me.GetAll()
                    Me.RemoveFromCache(n)
                Next

            Catch ex As Exception

                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.Decode("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") & ex.ToString)

                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' RemoveFromCache checks the key again under the lock and supplies the final result.
        ''' </summary>
        Friend Function RemoveCachedById(ByVal notificationId As String) As Boolean
            If Me.GetNotificationsById().ContainsKey(notificationId) Then
                Return Me.RemoveFromCache(Me.GetNotificationsById()(notificationId))
            End If
            Return False
        End Function

        ''' <summary>
        ''' This needs Add permission. SetId supplies the correlation id that WaitForReply matches.
        ''' The server's reply is returned as is, and a failed Send, a denied permission or a
        ''' timeout each yield Nothing. The local cache is not changed here.
        ''' </summary>
        Public Function AddUpdate(ByVal n As VisualCron.NotificationClass) As VisualCron.NotificationClass
            If Me._server.Permissions.HasPermission(Me._server._loggedUser.Sec.Notifications.Add) Then
                Dim m As New VisualCron.MessageClass()
                m.MessageType = VisualCron.MessageClass.MType.NotificationAddUpdate
                m.Notification = n
                Dim id As String = m.SetId()
                Dim c As VisualCron.NotificationClass
                If Me._server.Send(m) Then
                    Try
                        c = Me._server.WaitForReply(id)

                    Catch ex As Server.ReplyTimeoutException
                        c = Nothing
                    End Try
                    Return c
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The result is a copy taken under the lock, so callers may iterate it while the cache
        ''' changes.
        ''' </summary>
        Public Function GetAll() As ArrayList
            If Me._server.Permissions.HasPermission(Me._server._loggedUser.Sec.Notifications.Read) Then
                Dim list As New ArrayList
                SyncLock _syncLock
                    For Each c As VisualCron.NotificationClass In Me.GetNotificationsById().Values
                        list.Add(c)
                    Next
                End SyncLock
                Return list
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' When the Id is not cached, a not-found exception is passed to ExceptionHandler. If that
        ''' call returns, the method returns Nothing.
        ''' </summary>
        Public Function [Get](ByVal id As String) As VisualCron.NotificationClass
            If Me._server.Permissions.HasPermission(Me._server._loggedUser.Sec.Notifications.Read) Then
                SyncLock _syncLock
                    If Me.GetNotificationsById().ContainsKey(id) Then
                        Return Me.GetNotificationsById()(id)

                    End If
                End SyncLock

                ExceptionHandler.RaiseException(New NotificationNotFoundException(id))

            End If
            Return Nothing
        End Function

        Public Function Remove(ByVal n As VisualCron.NotificationClass) As Boolean
            Return Me.Remove(n.Id)
        End Function

        ''' <summary>
        ''' The delete message carries only the Id. The reply is taken as a Boolean, and a timeout,
        ''' a failed Send or a denied Delete permission each give False.
        ''' </summary>
        Public Function Remove(ByVal NotificationId As String) As Boolean
            If Me._server.Permissions.HasPermission(Me._server._loggedUser.Sec.Notifications.Delete) Then
                Dim m As New VisualCron.MessageClass()
                m.MessageType = VisualCron.MessageClass.MType.NotificationDelete

                m.NotificationDelete = New VisualCron.NotificationDeleteClass()
                m.NotificationDelete.Id = NotificationId

                Dim id As String = m.SetId()
                Dim b As Boolean
                If Me._server.Send(m) Then
                    Try
                        b = Me._server.WaitForReply(id)
                    Catch ex As Server.ReplyTimeoutException
                        b = False
                    End Try
                    Return b
                End If
            End If

            Return False
        End Function
    End Class
End Namespace
