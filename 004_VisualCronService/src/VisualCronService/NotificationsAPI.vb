' Holds shared collections for notifications and for the security users that
' SocketServerClass.Start loads through PermissionsAPI.LoadUsers before it accepts any client.
' Notifications is a SortedDictionary, so walking it gives its entries in key order.
Namespace VisualCronService
Public Class ThreadAPI


#Region "Fields"

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#End Region

End Class

Partial Public Class NotificationsAPI
#Region "Fields"

    Shared NotificationsList As New ArrayList
    Shared NotificationFileSet As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory, Humanizer("ԌΣҪ͝ΏӁԑɇՑΜϼΔ͕ÇҕɉԼхҗͷϤִݎՌˆҊƪҗɧѕۏӚǲĉΉ"))

#End Region


#Region "Properties"

    Public Shared Notifications As New SortedDictionary(Of String, NotificationClass)

#End Region


#Region "Methods"

#End Region

End Class
Partial Public Class PermissionsAPI
#Region "Fields"

#End Region

#Region "Properties"

    Shared PermissionsList As New ArrayList
    Shared UsersFile As String = String.Concat(AppDomain.CurrentDomain.BaseDirectory, Humanizer("ḧ԰ͧǭǘ҉̄έلԪ"))
    Public Shared Users As New Dictionary(Of String, SecUserClass)

#End Region

#Region "Methods"

#End Region

End Class

End Namespace
