' Keeps one shared, name-keyed collection of notification objects, together with a lock object for
' serializing access and a settings file path under the application's base directory. Shared
' events announce additions, removals and activation changes, so listeners can react without
' holding a reference to the registry.
Namespace Notifications
Friend Class NotificationRegistry
    ''' <summary>
    ''' A SortedDictionary keeps its string keys unique and enumerates the entries in key order.
    ''' </summary>
    Private Shared _notifications As New System.Collections.Generic.SortedDictionary(Of String, VisualCron.NotificationClass)
    Private Shared _lock As New Object
    Private Shared _settingsPath As String = System.AppDomain.CurrentDomain.BaseDirectory.ToString() & Startup.NativeLoader.DecodeBase64Text("XABzAGUAdAB0AGkAbgBnAHMAXABuAG8AdABpAGYAaQBjAGEAdABpAG8AbgBzAC4AeABtAGwA")
    Public Shared Event NotificationAdded(ByVal notification As VisualCron.NotificationClass)
    Public Shared Event NotificationRemoved(ByVal notification As VisualCron.NotificationClass)
    ''' <summary>
    ''' Writing activated? declares a nullable Boolean, so handlers can receive no value as well as
    ''' True or False; notificationName is typed Integer as it stands.
    ''' </summary>
    Public Shared Event NotificationChanged(ByVal notificationName As Integer, ByVal activated? As Boolean)

    Public Shared Sub AddNotification(ByVal Notification As VisualCron.NotificationClass, Optional ByVal Save As Boolean = True)
    End Sub
    Public Shared Sub RemoveNotification(ByVal Notification As VisualCron.NotificationClass)
    End Sub
    Public Shared Sub UpdateNotification(ByVal Notification As VisualCron.NotificationClass, ByVal activated As Boolean)
    End Sub
    Friend Shared Sub SetNotificationsEnabled(ByVal makeAllSettingsXMLLoggersReady As Boolean)
    End Sub
    Friend Shared Function GetNotifications() As System.Collections.Generic.List(Of VisualCron.NotificationClass)
        Return Nothing
    End Function
    Public Shared Sub RemoveAt(ByVal notificationRef As Integer)
    End Sub
    Public Shared Sub SendNotification(ByVal Notification As VisualCron.NotificationClass)
    End Sub
    Public Shared Sub ClearNotifications(ByVal notificationRef As Integer)
    End Sub
    Public Shared Sub QueueNotification(ByVal Notification As VisualCron.NotificationClass)
    End Sub
    Public Shared Sub NotifyByName(ByVal Sender As String, ByVal activated As Boolean, ByVal IsCrashError As Boolean)
    End Sub
    Public Shared Sub RemoveByName(ByVal notificationName As String)
    End Sub
End Class
End Namespace
