' Keeps a local cache of condition sets keyed by set Id, and raises an event for every change to
' it. The Friend methods fill and change the cache under one lock, which is shared by every
' instance. The public methods first check the logged-in user's permission. They then either read
' the cache or send a message to the server and block until the reply with the matching id
' arrives. AddUpdate and Remove never touch the cache themselves; it changes only through the
' Friend methods.
#Region "Imports"

Imports System
Imports VisualCron
Imports System.Collections.Generic

#End Region

Namespace VisualCronAPI
<ComClass()> _
Partial Public Class Conditions

#Region "Events"

  Public Event EventOnConditionSetAdded As DelegateOnConditionSetAdded
  Public Event EventOnConditionSetRemoved As DelegateOnConditionSetRemoved
  ''' <summary>
  ''' Shared, so a handler attached here hears set updates raised by any Conditions instance, while
  ''' the other events belong to one instance.
  ''' </summary>
  Public Shared Event EventOnConditionSetUpdated As DelegateOnConditionSetUpdated
  Public Event EventOnConditionAdded As DelegateOnConditionAdded
  Public Event EventOnConditionRemoved As DelegateOnConditionRemoved
  Public Event EventOnConditionUpdated As DelegateOnConditionUpdated

#End Region

#Region "Variables"

  ''' <summary>
  ''' One lock for all instances, so cache changes in every Conditions object are serialized even
  ''' though each has its own dictionary.
  ''' </summary>
  Friend Shared _syncRoot As New Object

  Private _conditionSets As New Dictionary(Of String, VisualCron.ConditionSetClass)

  Friend _server As Server

  <DoNotObfuscate()> _
  Public Class ConditionSetNotFoundException
    Inherits Exception
    Public Sub New(ByVal id As String)
      ' The message starts with the given id, followed by a fixed text.
      MyBase.New("" + id + StringDecoder.v("IAB3AGEAcwAgAG4AbwB0ACAAZgBvAHUAbgBkAC4A"))
    End Sub
  End Class

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Public methods reach into Permissions and _loggedUser of this server, so those must be set
  ''' before any of them is called.
  ''' </summary>
  Public Sub New(ByVal s As Server)
    _server = s
  End Sub

#End Region

#Region "Functions"

  Friend Function GetConditionSets() As Dictionary(Of String, VisualCron.ConditionSetClass)
    Return _conditionSets
  End Function

  ''' <summary>
  ''' Stores the reference without copying or locking, so the passed dictionary becomes the live
  ''' cache.
  ''' </summary>
  Friend Sub SetConditionSets(ByVal value As Dictionary(Of String, VisualCron.ConditionSetClass))
    _conditionSets = value
  End Sub

  ''' <summary>
  ''' Updates a condition in place when its Id already exists in its set, and appends it otherwise.
  ''' For example, if set A holds Ids 1 and 2, saving Id 2 replaces index 1 and raises an update,
  ''' while saving Id 3 appends it and raises an add. A condition whose set is not cached is only
  ''' logged.
  ''' </summary>
  Friend Sub SaveCondition(ByVal c As VisualCron.ConditionClass)
    SyncLock _syncRoot
      If GetConditionSets().ContainsKey(c.SetId) Then
        If CheckIfExistsById(GetConditionSets()(c.SetId), c) Then
          ' The loop does not stop at a match, so each entry with that Id is replaced and raises
          ' its own update.
          For i As Integer = 0 To GetConditionSets()(c.SetId).Conditions.Count - 1 Step 1
            If GetConditionSets()(c.SetId).Conditions(i).Id = c.Id Then
              GetConditionSets()(c.SetId).Conditions(i) = c
              RaiseEvent EventOnConditionUpdated(c)
            End If
          Next
        Else
          GetConditionSets()(c.SetId).Conditions.Add(c)
          RaiseEvent EventOnConditionAdded(c)
        End If
      Else
        LogAPI.WriteLogEntry(LogAPI.LogEventType.Information, StringDecoder.v("QwBhAG4AIABuAG8AdAAgAGYAaQBuAGQAIABDAG8AbgBkAGkAdABpAG8AbgAgAFMAZQB0AA=="))
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Returns False whenever the set's Id is not a cache key, even if the condition is in its list;
  ''' it runs inside the lock held by SaveCondition.
  ''' </summary>
  Private Function CheckIfExistsById(ByVal c As VisualCron.ConditionSetClass, ByVal h As VisualCron.ConditionClass) As Boolean
    If GetConditionSets().ContainsKey(c.Id) Then
      For Each cc As ConditionClass In c.Conditions
        If cc.Id = h.Id Then
          Return True
        End If
      Next
    End If
    Return False
  End Function

  ''' <summary>
  ''' Each set is locked separately, so a set already cached is replaced and reported as updated
  ''' rather than added twice.
  ''' </summary>
  Friend Sub LoadConditionSets(ByVal c As List(Of VisualCron.ConditionSetClass))
    For Each cs As VisualCron.ConditionSetClass In c
      Trigger_OnConditionSetAdded(cs)
    Next
  End Sub

  ''' <summary>
  ''' The check avoids the exception Dictionary.Add throws on a duplicate key.
  ''' </summary>
  Friend Sub Trigger_OnConditionSetAdded(ByVal cs As VisualCron.ConditionSetClass)
    SyncLock _syncRoot
      If GetConditionSets().ContainsKey(cs.Id) Then
        GetConditionSets()(cs.Id) = cs
        RaiseEvent EventOnConditionSetUpdated(cs)
      Else
        GetConditionSets().Add(cs.Id, cs)
        RaiseEvent EventOnConditionSetAdded(cs)
      End If
    End SyncLock
  End Sub

  Friend Function Trigger_OnConditionRemoved(ByVal c As VisualCron.ConditionDeleteClass) As Boolean
    SyncLock _syncRoot
      If GetConditionSets().ContainsKey(c.ConditionSetId) Then
        ' Returning right after RemoveAt keeps the loop from indexing past the shortened list;
        ' leaving SyncLock early still releases the lock.
        For i As Integer = 0 To GetConditionSets()(c.ConditionSetId).Conditions.Count - 1 Step 1
          If GetConditionSets()(c.ConditionSetId).Conditions(i).Id = c.Id Then
            Dim cc As VisualCron.ConditionClass = GetConditionSets()(c.ConditionSetId).Conditions(i)
            GetConditionSets()(c.ConditionSetId).Conditions.RemoveAt(i)
            RaiseEvent EventOnConditionRemoved(cc)
            Return True
          End If
        Next
      End If
    End SyncLock
    Return False
  End Function

  ''' <summary>
  ''' Returns True only when the set was cached and removed; handlers run while the lock is held.
  ''' </summary>
  Friend Function RemoveConditionSetInternal(ByVal c As VisualCron.ConditionSetClass) As Boolean
    SyncLock _syncRoot
      If GetConditionSets().ContainsKey(c.Id) Then
        GetConditionSets().Remove(c.Id)
        RaiseEvent EventOnConditionSetRemoved(c)
      Else
        Return False
      End If
    End SyncLock
    Return True
  End Function

  Friend Function RefreshFromServer() As Boolean
    Try
      ' Iterating the GetAll snapshot lets removal change the dictionary mid-loop. Without Read
      ' permission GetAll gives Nothing, the loop throws, and the catch logs and returns False.
      For Each c As ConditionSetClass In GetAll()
        RemoveConditionSetInternal(c)
      Next
    Catch ex As Exception
      LogAPI.WriteLogEntry(LogAPI.LogEventType.Warning, StringDecoder.v("RQByAHIAbwByACAAaQBuACAAXwBSAGUAbQBvAHYAZQBBAGwAbAAsACAAZQB4ADoAIAA=") + ex.ToString())
      Return False
    End Try

    Return True
  End Function

  Friend Function RemoveLocalConditionSet(ByVal c As String) As Boolean
    If GetConditionSets().ContainsKey(c) Then
      Dim cs As VisualCron.ConditionSetClass = GetConditionSets()(c)
      Return RemoveConditionSetInternal(cs)
    End If
    Return False
  End Function

  ''' <summary>
  ''' Returns the set from the server's reply, or Nothing when permission is missing, the send fails
  ''' or the reply times out.
  ''' </summary>
  Public Function AddUpdate(ByVal cs As VisualCron.ConditionSetClass) As VisualCron.ConditionSetClass
    If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Conditions.Add) Then
      Return Nothing
    End If
    Dim m As New VisualCron.MessageClass()
    m.MessageType = MessageClass.MType.UpdateConditionSet
    m.ConditionSet = cs
    ' WaitForReply matches the reply by this id.
    Dim id As String = m.SetId()
    Dim rcs As VisualCron.ConditionSetClass
    If _server.Send(m) Then
      Try
        rcs = DirectCast(_server.WaitForReply(id), VisualCron.ConditionSetClass)
      Catch ex As Server.ReplyTimeoutException
        rcs = Nothing
      End Try
      Return rcs
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' The ArrayList is a snapshot taken under the lock: changing it leaves the cache alone, though
  ''' it holds the same set objects.
  ''' </summary>
  Public Function GetAll() As System.Collections.ArrayList
    If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Conditions.Read) Then
      Return Nothing
    End If
    Dim ch As New System.Collections.ArrayList
    SyncLock _syncRoot
      For Each cs As VisualCron.ConditionSetClass In GetConditionSets().Values
        ch.Add(cs)
      Next
    End SyncLock
    Return ch
  End Function

  Public Function [Get](ByVal id As String) As VisualCron.ConditionSetClass
    If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Conditions.Read) Then
      Return Nothing
    End If
    SyncLock _syncRoot
      If GetConditionSets().ContainsKey(id) Then
        Return GetConditionSets()(id)
      End If
    End SyncLock
    ' A missing id goes to ExceptionHandler as ConditionSetNotFoundException instead of returning
    ' a set.
    ExceptionHandler.RaiseException(New ConditionSetNotFoundException( _
                                      id))
  End Function

  Public Function Remove(ByVal cs As VisualCron.ConditionSetClass) As Boolean
    Return Remove(cs.Id)
  End Function

  ''' <summary>
  ''' Sends only the Id. Returns the server's Boolean reply, or False on missing permission, a
  ''' failed send or a timeout.
  ''' </summary>
  Public Function Remove(ByVal conditionSetId As String) As Boolean
    If Not _server.Permissions.HasPermission(_server._loggedUser.Sec.Conditions.Delete) Then
      Return False
    End If
    Dim m As VisualCron.MessageClass
    m = New MessageClass()
    Dim ce As VisualCron.ConditionSetDeleteClass
    ce = New ConditionSetDeleteClass()
    ce.Id = conditionSetId
    m.MessageType = MessageClass.MType.RemoveConditionSet
    m.ConditionSetDelete = ce
    Dim id As String = m.SetId()
    Dim r As Boolean
    If _server.Send(m) Then
      Try
        r = DirectCast(_server.WaitForReply(id), Boolean)
      Catch ex As Server.ReplyTimeoutException
        r = False
      End Try
      Return r
    End If
    Return False
  End Function

#End Region

End Class
End Namespace
