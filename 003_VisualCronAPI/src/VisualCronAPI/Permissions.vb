' Keeps a per-instance dictionary of users keyed by Id and exposes permission-gated operations on
' it and on the server. Add and remove requests go to the server as messages and block for a reply
' matched by message id; the local dictionary changes only through the Friend methods AddUser,
' SaveUsers, RemoveUser and RemoveById, which raise the user events. Reads copy from or look up in
' that dictionary under the shared _syncRoot lock. Every public call except GetUserName first
' passes through HasPermission, which checks the trial license and the requested setting.
Imports VisualCron

Namespace VisualCronAPI
    ''' <summary>
    ''' Class for users
    ''' </summary>
    ''' <remarks></remarks>
    <ComClass()> _
    Partial Public Class Permissions

#Region " AddUpdate "

        ''' <summary>
        ''' Add or update user
        ''' </summary>
        ''' <param name="u"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function [AddUpdate](ByVal u As VisualCron.SecUserClass) As VisualCron.SecUserClass
            ' The message is sent only if HasPermission approves the Add setting; otherwise the
            ' method returns Nothing without contacting the server.
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.UserAdministration.Add) Then
                Dim m As New VisualCron.MessageClass
                m.MessageType = MessageClass.MType.SecUserAdd
                m.SecUser = u

                ' SetId stamps the message and returns the id that WaitForReply uses to pick out
                ' the matching reply.
                Dim iD As String = m.SetId()

                If _server.Send(m) Then
                    Dim _su As VisualCron.SecUserClass

                    Try
                        ' Blocks until the reply for this id arrives; a timeout is turned into a
                        ' Nothing result instead of propagating.
                        _su = CType(_server.WaitForReply(iD), VisualCron.SecUserClass)
                    Catch ex As Server.ReplyTimeoutException
                        _su = Nothing
                        Exit Try
                    End Try

                    ' The local dictionary is not changed here; it changes only through AddUser or
                    ' RemoveUser.
                    Return _su
                Else
                    Return Nothing
                End If
            End If

            Return Nothing
        End Function

#End Region

#Region " GetAll "

        ''' <summary>
        ''' Returns all users' parameters
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function [GetAll]() As ArrayList
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.UserAdministration.Read) Then
                ' Fills a new list so the caller gets a snapshot it can enumerate without holding
                ' _syncRoot.
                Dim s As New ArrayList

                SyncLock _syncRoot
                    For Each r As VisualCron.SecUserClass In GetUsers().Values
                        s.Add(r)
                    Next
                End SyncLock

                Return s
            End If

            Return Nothing
        End Function

#End Region

#Region " Get "

        ''' <summary>
        ''' Get user item by user id
        ''' </summary>
        ''' <param name="userId">User id of the user</param>
        ''' <returns></returns>
        ''' <remarks>Throws a Permissions.UserNotFoundException if user cannot be found</remarks>
        Public Function [Get](ByVal userId As String) As VisualCron.SecUserClass
            ' If the user is missing, UserNotFoundException goes to ExceptionHandler and the
            ' method then falls through to Nothing.
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.UserAdministration.Read) Then
                ' The user is looked up under _syncRoot.
                SyncLock _syncRoot
                    If GetUsers().ContainsKey(userId) Then
                        ' Returning inside SyncLock still releases the lock when the block exits.
                        Return GetUsers()(userId)
                    End If
                End SyncLock

                ExceptionHandler.RaiseException(New VisualCronAPI.Permissions.UserNotFoundException(userId))
            End If

            Return Nothing
        End Function

#End Region

#Region " Remove "

        ''' <summary>
        ''' Remove user by user object
        ''' </summary>
        ''' <param name="u">User to remove</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' DO NOT try to remove the SHAREDLOCK user since it is 
        ''' used for client/server communication. This will cause
        ''' serious malfunctions of the server.
        ''' </remarks>
        Public Function [Remove](ByVal u As VisualCron.SecUserClass) As Boolean
            ' Delegates to the id overload, so only u.Id is used and u must not be Nothing.
            Return Me.Remove(u.Id)
        End Function

        ''' <summary>
        ''' Remove by user id
        ''' </summary>
        ''' <param name="userId">User to remove</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' DO NOT try to remove the SHAREDLOCK user since it is 
        ''' used for client/server communication. This will cause
        ''' serious malfunctions of the server.
        ''' </remarks>
        Public Function [Remove](ByVal userId As String) As Boolean
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.UserAdministration.Delete) Then
                Dim m As New VisualCron.MessageClass()
                m.MessageType = MessageClass.MType.SecUserRemove
                ' The server receives only the id, wrapped in a UserDeleteClass.
                m.UserDelete = New VisualCron.UserDeleteClass()
                m.UserDelete.Id = userId

                Dim iD As String = m.SetId()

                If _server.Send(m) Then
                    Dim _b As Boolean

                    Try
                        ' The reply is expected to be a boxed Boolean; a reply timeout yields
                        ' False, as does a failed Send or a denied Delete permission.
                        _b = DirectCast(_server.WaitForReply(iD), Boolean)
                    Catch ex As Server.ReplyTimeoutException
                        _b = False
                        Exit Try
                    End Try

                    Return _b
                Else
                    Return False
                End If
            End If

            Return False
        End Function

#End Region

#Region " GetUserName "

        ''' <summary>
        ''' Get user name
        ''' </summary>
        ''' <param name="userId">User id</param>
        ''' <returns>User name</returns>
        ''' <remarks></remarks>
        Public Function [GetUserName](ByVal userId As String) As String
            ' Unlike the other public lookups, this path has no permission check.
            SyncLock _syncRoot
                If GetUsers().ContainsKey(userId) Then
                    ' Name is held as bytes and converted to text with ByteConverter.
                    Return Helpers.ByteConverter.GetString(GetUsers()(userId).Name)
                End If
            End SyncLock

            ' An unknown id yields a fixed message string rather than Nothing.
            Return StringDecoder.Decode("VQBzAGUAcgAgAG4AYQBtAGUAIABuAG8AdAAgAGYAbwB1AG4AZAA=")
        End Function

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised when a user is added
        ''' </summary>
        ''' <remarks></remarks>
        Public Event EventOnUserAdded As DelegateOnUserAdded

        ''' <summary>
        ''' Raised when a user is removed
        ''' </summary>
        ''' <remarks></remarks>
        Public Event EventOnUserRemoved As DelegateOnUserRemoved

        ''' <summary>
        ''' Raised when user data is updated
        ''' </summary>
        ''' <remarks></remarks>
        Public Event EventOnUserUpdated As DelegateOnUserUpdated

#End Region

#Region " PermissionDeniedException "

        ''' <summary>
        ''' Raised through ExceptionHandler when HasPermission rejects a setting.
        ''' </summary>
        <DoNotObfuscate()> Public Class PermissionDeniedException
            Inherits Exception

            Public Sub New()
                ' The message is a fixed decoded string with no details of the request.
                MyBase.New(StringDecoder.Decode("WQBvAHUAIABkAG8AbgAnAHQAIABoAGEAdgBlACAAdABoAGUAIABhAHAAcAByAG8AcAByAGkAYQB0AGUAIABwAGUAcgBtAGkAcwBzAGkAbwBuAHMAIAB0AG8AIABwAGUAcgBmAG8AcgBtACAAdABoAGUAIABzAHAAZQBjAGkAZgBpAGUAZAAgAGEAYwB0AGkAbwBuAC4A"))
            End Sub

        End Class

        <DoNotObfuscate()> Public Class UserNotFoundException
            Inherits Exception

            Public Sub New(ByVal strUserId As String)
                ' The decoded text is followed by the requested id, so the message names the
                ' missing user.
                MyBase.New(StringDecoder.Decode("VABoAGUAIABzAHAAZQBjAGkAZgBpAGUAZAAgAFUAcwBlAHIAIAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4AIABJAGQAOgAgAA==") & strUserId)
            End Sub

        End Class

#End Region

#Region " Fields "

        Friend _server As Server

        ''' <summary>
        ''' Shared, so one lock covers the users of every Permissions instance, even though _users
        ''' belongs to each instance.
        ''' </summary>
        Friend Shared _syncRoot As New Object
        Private _users As New Dictionary(Of String, VisualCron.SecUserClass)

#End Region

#Region " Constructor "

        Friend Sub New(ByVal s As Server)
            ' The Server supplies the login, license, clock and message transport used by every
            ' operation here.
            _server = s
        End Sub

#End Region

#Region " Internal Methods "

        Friend Function GetUsers() As Dictionary(Of String, VisualCron.SecUserClass)
            Return _users
        End Function

        ''' <summary>
        ''' Swaps the whole dictionary reference without taking _syncRoot.
        ''' </summary>
        Friend Sub SetUsers(ByVal value As Dictionary(Of String, VisualCron.SecUserClass))
            _users = value
        End Sub

        Friend Function AddUser(ByVal c As VisualCron.SecUserClass) As Boolean
            SyncLock _syncRoot
                ' Upsert by Id: an existing entry is replaced and fires EventOnUserUpdated, and a
                ' new one fires EventOnUserAdded. Handlers run while _syncRoot is held. The result
                ' is True in both cases.
                If GetUsers().ContainsKey(c.Id) Then
                    GetUsers()(c.Id) = c
                    RaiseEvent EventOnUserUpdated(c)
                Else
                    GetUsers().Add(c.Id, c)
                    RaiseEvent EventOnUserAdded(c)
                End If
            End SyncLock

            Return True
        End Function

        Friend Sub SaveUsers(ByVal c() As VisualCron.SecUserClass)
            ' Each user passes through AddUser, so each raises its own added or updated event.
            For Each r As VisualCron.SecUserClass In c
                AddUser(r)
            Next
        End Sub

        Friend Function RemoveUser(ByVal c As VisualCron.SecUserClass) As Boolean
            SyncLock _syncRoot
                ' An Id that is absent returns False and raises no event.
                If GetUsers().ContainsKey(c.Id) Then
                    GetUsers().Remove(c.Id)
                    RaiseEvent EventOnUserRemoved(c)
                Else
                    Return False
                End If
            End SyncLock

            Return True
        End Function

        Friend Function LoadUsers() As Boolean
            Try
                ' Removes every user reported by GetAll from the local dictionary, raising
                ' EventOnUserRemoved for each. It iterates GetAll's copy, so the removals don't
                ' disturb the enumeration. Any exception is logged as a warning and gives False.
                For Each r As VisualCron.SecUserClass In GetAll()
                    RemoveUser(r)
                Next
            Catch ex As Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.Decode("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") & ex.ToString())
                Return False
            End Try

            Return True
        End Function

        Friend Function RemoveById(ByVal userId As String) As Boolean
            ' RemoveUser takes _syncRoot again while it is already held here; Monitor locks are
            ' re-entrant for the same thread, so this does not block.
            SyncLock _syncRoot
                If GetUsers().ContainsKey(userId) Then
                    Dim u As VisualCron.SecUserClass = GetUsers()(userId)
                    Return RemoveUser(u)
                Else
                    Return False
                End If
            End SyncLock
        End Function

        ''' <summary>
        ''' Check if license and permissions allow an action
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function HasPermission(ByVal s As VisualCron.SecSettingClass.SecSettingT) As Boolean
            ' During a trial, an end time earlier than the server clock is reported as
            ' TrialTimeExpired and denies every setting, Read included.
            If _server.License.LicenseStatus = VisualCron.LicenseClass.LicStatus.Trial Then
                If DateTime.Compare(_server.License.TrialEndTime, _server.ServerTime) < 0 Then
                    ExceptionHandler.RaiseException(New License.TrialTimeExpired)
                    Return False
                End If
            End If

            ' Only Read and None are granted. Any other setting, such as Add or Delete, raises
            ' PermissionDeniedException whatever the logged-in user's configuration.
            Select Case s
                Case SecSettingClass.SecSettingT.Read, SecSettingClass.SecSettingT.None
                    Return True
            End Select

            ExceptionHandler.RaiseException(New PermissionDeniedException())
            Return False
        End Function

#End Region

    End Class
End Namespace
