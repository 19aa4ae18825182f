' Keeps a client-side cache of PGP key rings, keyed by ring name, and raises added, updated and
' removed events as that cache changes. The internal methods apply changes to the cache, and the
' public client methods read from it or send add and delete requests to the server and wait for
' the reply. Every cache access that takes SyncRoot shares one lock across all instances, because
' the lock is Shared. Reads, adds and deletes each first check the logged-in user's matching PGP
' key ring permission.
Namespace VisualCronAPI
<Microsoft.VisualBasic.ComClass()> Public Class PGPKeyRings
#Region "Exceptions"
    <VisualCron.DoNotObfuscate()> Public Class PGPKeyRingNotFoundException
        Inherits Exception
        Public Sub New(ByVal id As String)
            ' The missing ring's name is placed between two decoded text fragments to form the
            ' message.
            MyBase.New(StringDecoder.v("") & id & StringDecoder.v("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
        End Sub
    End Class
#End Region
    'API
    Friend Shared SyncRoot As New Object
    Friend ServerConnection As Server
#Region "Event Handlers"
    'Delegates
    Delegate Sub DelegateOnPGPKeyRingRemoved(ByVal pkrc As VisualCron.PGPKeyRingClass)
    Delegate Sub DelegateOnPGPKeyRingUpdated(ByVal pkrc As VisualCron.PGPKeyRingClass)
    Delegate Sub DelegateOnPGPKeyRingAdded(ByVal pkrc As VisualCron.PGPKeyRingClass)
    'Events declarations 
    Public Event EventOnPGPKeyRingAdded As DelegateOnPGPKeyRingAdded
    Public Event EventOnPGPKeyRingRemoved As DelegateOnPGPKeyRingRemoved
    Public Event EventOnPGPKeyRingUpdated As DelegateOnPGPKeyRingUpdated
#End Region
#Region "Internal"
    'Locals
    Private keyRings As Dictionary(Of String, VisualCron.PGPKeyRingClass)
    'Constructor
    Sub New(ByVal s As Server)
        ' The cache starts empty and fills only through Update, AddOrUpdateKeyRings or
        ' SetKeyRings.
        keyRings = New Dictionary(Of String, VisualCron.PGPKeyRingClass)
        ServerConnection = s
    End Sub
    Friend Function GetKeyRings() As Dictionary(Of String, VisualCron.PGPKeyRingClass)
        Return keyRings
    End Function
    Friend Sub SetKeyRings(ByVal value As Dictionary(Of String, VisualCron.PGPKeyRingClass))
        ' This replaces the whole dictionary, so every later lookup, update and removal works on
        ' the new one.
        keyRings = value
    End Sub
    Friend Function Update(ByVal c As VisualCron.PGPKeyRingClass) As Boolean
        ' Event handlers run while SyncRoot is held, so a handler on another thread waiting for
        ' this lock would block until the handler returns.
        SyncLock SyncRoot
            'Update or add to the collection of key rings
            If GetKeyRings().ContainsKey(c.Name) Then
                ' An existing name is overwritten with the new object, so a later Get returns that
                ' object.
                GetKeyRings()(c.Name) = c
                'Raise event
                RaiseEvent EventOnPGPKeyRingUpdated(c)
            Else
                GetKeyRings().Add(c.Name, c)
                'Raise event
                RaiseEvent EventOnPGPKeyRingAdded(c)
            End If
        End SyncLock
        ' In the shown code this always reports success.
        Return True
    End Function
    Friend Sub AddOrUpdateKeyRings(ByVal c As VisualCron.PGPKeyRingClass())
        For Each i In c
            ' Each ring is applied in array order, so when two rings share a name, the later one
            ' wins and the first raises an added event and the second an updated event.
            Update(i)
        Next
    End Sub
    Friend Function RemoveKeyRing(ByVal c As VisualCron.PGPKeyRingClass) As Boolean
        SyncLock SyncRoot
            If GetKeyRings().ContainsKey(c.Name) Then
                GetKeyRings().Remove(c.Name)
                RaiseEvent EventOnPGPKeyRingRemoved(c)
            Else
                ' Returning inside SyncLock still releases the lock, and no removed event is
                ' raised for an unknown name.
                Return False
            End If
        End SyncLock
        Return True
    End Function
    Friend Function ReloadKeyRings() As Boolean
        Try
            'Loop through all key rings
            For Each k As VisualCron.PGPKeyRingClass In GetAll()
                RemoveKeyRing(k)
            Next
        Catch ex As Exception
            ' Any exception is logged as a warning and reported as False, and rings removed before
            ' the failure stay removed.
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") & ex.ToString)
            Return False
        End Try
        Return True
    End Function
    Friend Function RemoveKeyRingById(ByVal strPGPKeyRingId As String) As Boolean
        ' Keys are ring names, so the id passed here must be the name.
        If GetKeyRings().ContainsKey(strPGPKeyRingId) = True Then
            Return RemoveKeyRing(GetKeyRings().Item(strPGPKeyRingId))
        Else
            Return False
        End If
    End Function
#End Region
#Region "Client"

    Public Function AddUpdate(ByVal pkrc As VisualCron.PGPKeyRingClass) As VisualCron.PGPKeyRingClass
        If ServerConnection.Permissions.HasPermission(ServerConnection._loggedUser.Sec.PGPKeyRings.Add) = True Then
            'Send request
            Dim m As New VisualCron.MessageClass
            m.MessageType = VisualCron.MessageClass.MType.PGPKeyRing_Add_Request
            m.PGPKeyRing = pkrc
            Dim ret As VisualCron.PGPKeyRingClass
            ' The id set on the message is used to match the server's reply.
            Dim strMsgId As String = m.SetId
            If ServerConnection.Send(m) Then
                Try
                    ret = ServerConnection.WaitForReply(strMsgId)
                Catch ex As Server.ReplyTimeoutException
                    ' A reply timeout yields Nothing, the same result as a missing permission or a
                    ' failed send.
                    ret = Nothing
                End Try
                Return ret
            End If
        End If
        Return Nothing

    End Function
    Public Function GetAll() As System.Collections.ArrayList
        If ServerConnection.Permissions.HasPermission(ServerConnection._loggedUser.Sec.PGPKeyRings.Read) = True Then
            Dim al As New System.Collections.ArrayList
            ' The values are copied under the lock so callers can enumerate the list without
            ' holding SyncRoot.
            SyncLock SyncRoot
                For Each i In GetKeyRings().Values
                    al.Add(i)
                Next
            End SyncLock
            Return al
        Else
            Return Nothing
        End If
    End Function
    Public Function [Get](ByVal name As String) As VisualCron.PGPKeyRingClass
        If ServerConnection.Permissions.HasPermission(ServerConnection._loggedUser.Sec.PGPKeyRings.Read) = True Then
            SyncLock SyncRoot
                If GetKeyRings().ContainsKey(name) Then
                    Return GetKeyRings().Item(name)
                Else
                    ' If RaiseException returns, control leaves the lock and reaches the final
                    ' Return Nothing.
                    ExceptionHandler.RaiseException(New PGPKeyRingNotFoundException(name))
                End If
            End SyncLock
        Else
            Return Nothing
        End If
        Return Nothing
    End Function
#End Region
#Region "CLIENT"
    Public Function Remove(ByVal pkrc As VisualCron.PGPKeyRingClass) As Boolean
        ' Deletion is keyed by the ring's name.
        Return Remove(pkrc.Name)
    End Function
    Public Function Remove(ByVal strPGPKeyRingId As String) As Boolean
        If ServerConnection.Permissions.HasPermission(ServerConnection._loggedUser.Sec.PGPKeyRings.Delete) = True Then
            'Send request
            Dim m As New VisualCron.MessageClass
            m.MessageType = VisualCron.MessageClass.MType.PGPKeyRing_Delete_Request
            m.PGPKeyRingDelete = New VisualCron.PGPKeyRingDeleteClass
            m.PGPKeyRingDelete.Id = strPGPKeyRingId
            Dim ret As Boolean
            Dim strMsgId As String = m.SetId
            If ServerConnection.Send(m) Then
                Try
                    ret = ServerConnection.WaitForReply(strMsgId)
                Catch ex As Server.ReplyTimeoutException
                    ' A timeout is reported as False, like a missing Delete permission or a failed
                    ' send.
                    ret = False
                End Try
                Return ret
            End If
        End If
        Return False
    End Function
#End Region

End Class
End Namespace
