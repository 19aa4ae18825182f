Imports System.IO

Namespace VisualCronService

Partial Public Class PermissionsAPI

    ''' <summary>
    ''' Reads the users file (UsersFile: an XML array of SecUserClass, name and password
    ''' as UTF-16 bytes). Without the file the server has one user: the API's default user name
    ''' (Connection.UserName as the API gives it) with an empty password.
    ''' </summary>
    Public Shared Sub LoadUsers()
        SyncLock Users
            Users.Clear()
            If File.Exists(UsersFile) Then
                For Each u As SecUserClass In MessageAPI.LoadFile(Of SecUserClass)(UsersFile)
                    Users(u.Id) = u
                Next
            Else
                Dim u As New SecUserClass
                u.Id = Guid.NewGuid.ToString
                u.Name = Global.Helpers.ByteConverter.GetBytes("YQBkAG0AaQBuAA==")
                u.PassWord = New Byte() {}
                Users(u.Id) = u
            End If
        End SyncLock
        LogAPI.Log(LogAPI.EventType.Info, Users.Count.ToString & " user(s) were loaded", Nothing)
    End Sub

    ''' <summary>The user with this name and password (without the password), or Nothing.</summary>
    Public Shared Function Login(ByVal userName As String, ByVal passWord As String) As SecUserClass
        SyncLock Users
            For Each u As SecUserClass In Users.Values
                If Global.Helpers.ByteConverter.GetString(u.Name) = userName AndAlso
                   Global.Helpers.ByteConverter.GetString(If(u.PassWord, New Byte() {})) = If(passWord, "") Then
                    Return WithoutPassWord(u)
                End If
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>The users as clients get them (without passwords).</summary>
    Public Shared Function GetUsers() As List(Of SecUserClass)
        Dim l As New List(Of SecUserClass)
        SyncLock Users
            For Each u As SecUserClass In Users.Values
                l.Add(WithoutPassWord(u))
            Next
        End SyncLock
        Return l
    End Function

    Private Shared Function WithoutPassWord(ByVal u As SecUserClass) As SecUserClass
        Dim c As New SecUserClass
        c.Id = u.Id
        c.Name = u.Name
        c.Sec = u.Sec
        Return c
    End Function

End Class

End Namespace
