' Keeps a client-side cache of time exception collections keyed by collection id, and offers
' requests that ask the server to add, update or delete them. The public request methods build a
' MessageClass, send it through the Server, then block on WaitForReply using the id from SetId;
' they do not touch the cache. The Friend methods change the cache directly and raise the matching
' Added, Updated or Removed event. Cache writes take the Shared _syncRoot lock, and events raised
' inside a SyncLock run while that lock is still held.
Imports VisualCron

Namespace VisualCronAPI
    <Microsoft.VisualBasic.ComClass()> Partial Public Class TimeExceptions

#Region "Classes"
        <DoNotObfuscate()>
        Public Class TimeExceptionCollectionNotFoundException
            Inherits Exception

            'Constructor
            Sub New(ByVal id As String)
                ' The message is the collection id placed between two strings returned by
                ' StringDecoder.v.
                MyBase.New(StringDecoder.v("") & id & StringDecoder.v("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
            End Sub
        End Class
#End Region

#Region "Delegate"
        Delegate Sub DelegateOnTimeExceptionCollectionAdded(ByVal t As VisualCron.TimeExceptionCollectionClass)
        Delegate Sub DelegateOnTimeExceptionCollectionRemoved(ByVal t As VisualCron.TimeExceptionCollectionClass)
        Delegate Sub DelegateOnTimeExceptionCollectionUpdated(ByVal t As VisualCron.TimeExceptionCollectionClass)
        Delegate Sub DelegateOnTimeExceptionAdded(ByVal t As VisualCron.TimeExceptionClass)
        Delegate Sub DelegateOnTimeExceptionRemoved(ByVal t As VisualCron.TimeExceptionClass)
        Delegate Sub DelegateOnTimeExceptionUpdated(ByVal t As VisualCron.TimeExceptionClass)
#End Region

#Region "Event"
        ''' <summary>
        ''' Collection events pass the whole collection object, while exception events pass only the
        ''' single exception that changed.
        ''' </summary>
        Public Event EventOnTimeExceptionCollectionAdded As DelegateOnTimeExceptionCollectionAdded
        Public Event EventOnTimeExceptionCollectionRemoved As DelegateOnTimeExceptionCollectionRemoved
        Public Event EventOnTimeExceptionCollectionUpdated As DelegateOnTimeExceptionCollectionUpdated

        Public Event EventOnTimeExceptionAdded As DelegateOnTimeExceptionAdded
        Public Event EventOnTimeExceptionRemoved As DelegateOnTimeExceptionRemoved
        Public Event EventOnTimeExceptionUpdated As DelegateOnTimeExceptionUpdated
#End Region

#Region "Variables"
        Friend _server As Server
        ''' <summary>
        ''' Shared, so every instance of this class locks on the same object.
        ''' </summary>
        Friend Shared _syncRoot As Object = New Object()
        ''' <summary>
        ''' Keyed by collection Id; each value's TimeExceptions list is changed in place by the
        ''' methods below.
        ''' </summary>
        Private _collections As New Dictionary(Of String, VisualCron.TimeExceptionCollectionClass)
#End Region

#Region "Constructors"
        Sub New(ByVal s As Server)
            Me._server = s
        End Sub
#End Region

        ''' <summary>
        ''' Returns the live dictionary itself, so callers that change it bypass the lock and raise
        ''' no events.
        ''' </summary>
        Friend Function GetCollections() As Dictionary(Of String, VisualCron.TimeExceptionCollectionClass)
            Return _collections
        End Function

        ''' <summary>
        ''' Replaces the whole cache at once, with no lock and no events.
        ''' </summary>
        Friend Sub SetCollections(ByVal value As Dictionary(Of String, VisualCron.TimeExceptionCollectionClass))
            _collections = value
        End Sub

#Region "Internal evenets"
        ''' <summary>
        ''' If no collection has c.CollectionId, Item throws inside the Try and the empty Catch
        ''' drops it, so nothing changes and no event fires.
        ''' </summary>
        Friend Sub AddOrUpdateException(ByVal c As VisualCron.TimeExceptionClass)
            Try
                'Get collection
                Dim collection = GetCollections().Item(c.CollectionId)
                ' Existence is judged by Id only. Get then returns the cached instance so IndexOf
                ' finds its slot: with exceptions A, B, C and an incoming B2 carrying B's Id,
                ' IndexOf gives 1 and B2 takes B's place, keeping the order.
                If DoTimeExceptionExist(collection, c) Then
                    'Look for same
                    Dim t = [Get](c.Id, collection.Id)
                    If Not t Is Nothing Then
                        SyncLock (_syncRoot)
                            GetCollections()(collection.Id).TimeExceptions(collection.TimeExceptions.IndexOf(t)) = c
                        End SyncLock
                    End If
                    RaiseEvent EventOnTimeExceptionUpdated(c)
                Else
                    ' A new exception is appended to the end of its collection's list.
                    GetCollections()(collection.Id).TimeExceptions.Add(c)
                    RaiseEvent EventOnTimeExceptionAdded(c)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Friend Sub AddCollectionRange(ByVal c() As VisualCron.TimeExceptionCollectionClass)
            For Each tecc In c
                AddUpdateTimeExceptionCollection(tecc)
            Next
        End Sub

        ''' <summary>
        ''' The collection Id decides the outcome: a known Id swaps in the new object and raises
        ''' Updated, and an unknown Id adds it and raises Added.
        ''' </summary>
        Friend Sub AddUpdateTimeExceptionCollection(ByVal tecc As VisualCron.TimeExceptionCollectionClass)
            SyncLock (_syncRoot)
                If GetCollections().ContainsKey(tecc.Id) Then
                    GetCollections()(tecc.Id) = tecc
                    RaiseEvent EventOnTimeExceptionCollectionUpdated(tecc)
                Else
                    GetCollections().Add(tecc.Id, tecc)
                    RaiseEvent EventOnTimeExceptionCollectionAdded(tecc)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Contains and Remove use the list's equality check, so a different instance with the same
        ''' Id is matched only if TimeExceptionClass equality says so.
        ''' </summary>
        Friend Function DeleteException(ByVal c As VisualCron.TimeExceptionClass) As Boolean
            SyncLock (_syncRoot)
                If GetCollections().ContainsKey(c.CollectionId) Then
                    If GetCollections()(c.CollectionId).TimeExceptions.Contains(c) Then
                        GetCollections()(c.CollectionId).TimeExceptions.Remove(c)
                        RaiseEvent EventOnTimeExceptionRemoved(c)
                    End If
                End If
            End SyncLock
            Return False
        End Function

        ''' <summary>
        ''' Looking up the cached instance first gives DeleteException the very object stored in the
        ''' list, so Contains finds it even by reference.
        ''' </summary>
        Friend Function RemoveExceptionById(ByVal id As String, ByVal collectionId As String) As Boolean
            Dim te As VisualCron.TimeExceptionClass = [Get](id, collectionId)
            If te IsNot Nothing Then
                Return DeleteException(te)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns True only when the Id was present and removed; the Removed event fires inside
        ''' the lock.
        ''' </summary>
        Friend Function DropCollection(ByVal c As VisualCron.TimeExceptionCollectionClass) As Boolean
            SyncLock (_syncRoot)
                If GetCollections().ContainsKey(c.Id) Then
                    GetCollections().Remove(c.Id)
                    RaiseEvent EventOnTimeExceptionCollectionRemoved(c)
                Else
                    Return False
                End If
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Iterates the copy returned by GetAll, because removing keys while enumerating the
        ''' dictionary's Values would throw. Without Read permission GetAll returns Nothing, the For
        ''' Each throws, and the Catch logs a warning and returns False.
        ''' </summary>
        Friend Function ClearAllCollections() As Boolean
            Try
                For Each c As VisualCron.TimeExceptionCollectionClass In GetAll()
                    DropCollection(c)
                Next
            Catch ex As Exception
                LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") & ex.ToString)
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Fetches the stored object so DropCollection and the Removed event receive the cached
        ''' instance.
        ''' </summary>
        Friend Function RemoveCollectionIfExists(ByVal teccId As String) As Boolean
            If GetCollections().ContainsKey(teccId) Then
                Dim tecc As VisualCron.TimeExceptionCollectionClass = GetCollections()(teccId)
                Return DropCollection(tecc)
            End If
            Return False
        End Function
#End Region

#Region "ServerHandels"
        ''' <summary>
        ''' A missing collection makes the indexer throw; the empty Catch drops it and no event
        ''' fires.
        ''' </summary>
        Friend Sub OnTimeExceptionDeleted(ByVal teccId As String, ByVal id As String)
            Dim t As VisualCron.TimeExceptionClass = Nothing
            Dim found As Boolean = False
            Try
                Dim collection As VisualCron.TimeExceptionCollectionClass = GetCollections()(teccId)
                For i As Integer = 0 To collection.TimeExceptions.Count - 1
                    t = collection.TimeExceptions.Item(i)
                    ' Only the first exception with a matching Id is removed, and Exit For stops
                    ' the loop as soon as the list has shrunk.
                    If t.Id = id Then
                        SyncLock (_syncRoot)
                            collection.TimeExceptions.Remove(t)
                        End SyncLock
                        found = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
            ' The found flag is needed because t still holds the last item scanned even when no Id
            ' matched.
            If found AndAlso t IsNot Nothing Then
                RaiseEvent EventOnTimeExceptionRemoved(t)
            End If
        End Sub
#End Region


#Region "Add/Update"
        ''' <summary>
        ''' Returns the collection sent back by the server, or Nothing when the user lacks the Add
        ''' permission, Send fails, or the reply times out. A reply of another type makes DirectCast
        ''' throw InvalidCastException.
        ''' </summary>
        Public Function AddUpdate(ByVal tecc As VisualCron.TimeExceptionCollectionClass) As VisualCron.TimeExceptionCollectionClass
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.TEExceptions.Add) Then
                'Create internal message
                Dim m As New VisualCron.MessageClass
                m.MessageType = MessageClass.MType.AddUpdateTimeExceptionCollection
                m.TimeExceptionCollection = tecc
                ' SetId returns the id that WaitForReply uses to match the server's answer to this
                ' message.
                Dim id As String = m.SetId()
                Dim tecData As VisualCron.TimeExceptionCollectionClass
                'Send/Recive - Wait for answer
                If _server.Send(m) Then
                    Try
                        tecData = DirectCast(_server.WaitForReply(id), VisualCron.TimeExceptionCollectionClass)
                    Catch ex As Server.ReplyTimeoutException
                        tecData = Nothing
                    End Try
                    Return tecData
                End If
            End If
            Return Nothing
        End Function
#End Region

#Region "Get"
        ''' <summary>
        ''' Copies the values under the lock, so the caller can iterate the result while the cache
        ''' keeps changing. Without Read permission it returns Nothing.
        ''' </summary>
        Public Function GetAll() As System.Collections.ArrayList
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.TEExceptions.Read) Then
                Dim arr As New System.Collections.ArrayList
                SyncLock (_syncRoot)
                    For Each tecc As VisualCron.TimeExceptionCollectionClass In GetCollections().Values
                        arr.Add(tecc)
                    Next
                End SyncLock
                Return arr
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' An unknown id is passed to ExceptionHandler.RaiseException as
        ''' TimeExceptionCollectionNotFoundException; if that call returns, the caller gets Nothing.
        ''' </summary>
        Public Function [Get](ByVal timeExceptionCollectionId As String) As VisualCron.TimeExceptionCollectionClass
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.TEExceptions.Read) Then
                If GetCollections().ContainsKey(timeExceptionCollectionId) Then
                    Return GetCollections()(timeExceptionCollectionId)
                Else
                    ExceptionHandler.RaiseException(New TimeExceptionCollectionNotFoundException(timeExceptionCollectionId))
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the first exception with a matching Id, or Nothing when either the collection or
        ''' the exception is missing.
        ''' </summary>
        Public Function [Get](ByVal id As String, ByVal collectionId As String) As VisualCron.TimeExceptionClass
            SyncLock (_syncRoot)
                If GetCollections().ContainsKey(collectionId) Then
                    For Each te As VisualCron.TimeExceptionClass In GetCollections()(collectionId).TimeExceptions
                        If te.Id = id Then Return te
                    Next
                End If
            End SyncLock
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' Forwards the exception's own CollectionId and Id to the string overload.
        ''' </summary>
        Public Function RemoveException(ByVal tec As VisualCron.TimeExceptionClass) As Boolean
            Return RemoveException(tec.CollectionId, tec.Id)
        End Function

#Region "Remove Exist"
        ''' <summary>
        ''' Only asks the server to delete. The Boolean comes from the server's reply, and the
        ''' result is False when Send fails or the reply times out.
        ''' </summary>
        Public Function RemoveException(ByVal strCollectionId As String, ByVal strExceptionId As String) As Boolean
            Dim m As New VisualCron.MessageClass
            m.MessageType = MessageClass.MType.DeleteTimeException
            m.TimeExceptionDelete = New VisualCron.TimeExceptionDeleteClass
            m.TimeExceptionDelete.CollectionId = strCollectionId
            m.TimeExceptionDelete.Id = strExceptionId
            Dim id As String = m.SetId()
            Dim result As Boolean
            If _server.Send(m) Then
                Try
                    result = DirectCast(_server.WaitForReply(id), Boolean)
                Catch ex As Server.ReplyTimeoutException
                    result = False
                End Try
            Else
                Return False
            End If
            Return result
        End Function

        Public Function RemoveCollection(ByVal tecc As VisualCron.TimeExceptionCollectionClass) As Boolean
            Return RemoveCollection(tecc.Id)
        End Function

        ''' <summary>
        ''' Requires the TECollections.Delete permission. The result is False when that permission
        ''' is missing, Send fails, or the reply times out.
        ''' </summary>
        Public Function RemoveCollection(ByVal teccId As String) As Boolean
            If _server.Permissions.HasPermission(_server._loggedUser.Sec.TECollections.Delete) Then
                Dim m As New VisualCron.MessageClass
                m.MessageType = MessageClass.MType.DeleteTimeExceptionCollection
                m.TimeExceptionCollectionDelete = New VisualCron.TimeExceptionCollectionDeleteClass
                m.TimeExceptionCollectionDelete.Id = teccId
                Dim id As String = m.SetId()
                Dim result As Boolean
                If _server.Send(m) Then
                    Try
                        result = DirectCast(_server.WaitForReply(id), Boolean)
                    Catch ex As Server.ReplyTimeoutException
                        result = False
                    End Try
                    Return result
                End If
            End If
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Compares by Id only, holding the shared lock while it walks the collection's list.
        ''' </summary>
        Public Shared Function DoTimeExceptionExist(ByVal tec As VisualCron.TimeExceptionCollectionClass, ByVal te As VisualCron.TimeExceptionClass) As Boolean
            SyncLock (_syncRoot)
                For Each c As VisualCron.TimeExceptionClass In tec.TimeExceptions
                    If c.Id = te.Id Then
                        Return True
                    End If
                Next
                Return False
            End SyncLock
        End Function
    End Class
End Namespace
