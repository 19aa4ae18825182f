Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

' The service's half of the API's collections: condition sets, notifications, users, certificates,
' PGP key rings and time exceptions, each kept in its own file; the runs and kills of jobs that a
' client asks for, and the processes, statistics and changes pushed to every logged-in client.
' A change goes to every client (the asking one too, so its copies follow) before the answer.

Namespace VisualCronService

Partial Public Class MessageAPI

    ''' <summary>Answers a client's change to a collection, its run of a task and its kill of a process.</summary>
    Public Shared Sub HandleCollection(ByVal ct As ClientThreadClass, ByVal msg As MessageClass)
        Select Case msg.MessageType
            Case MessageClass.MType.UpdateConditionSet
                Reply(ct, msg, ConditionsAPI.AddUpdate(msg.ConditionSet))
            Case MessageClass.MType.RemoveConditionSet
                Reply(ct, msg, ConditionsAPI.Remove(msg.ConditionSetDelete))
            Case MessageClass.MType.NotificationAddUpdate
                Reply(ct, msg, NotificationsAPI.AddUpdate(msg.Notification))
            Case MessageClass.MType.NotificationDelete
                Reply(ct, msg, NotificationsAPI.Remove(msg.NotificationDelete))
            Case MessageClass.MType.SecUserAdd
                Reply(ct, msg, PermissionsAPI.AddUpdate(msg.SecUser))
            Case MessageClass.MType.SecUserRemove
                Reply(ct, msg, PermissionsAPI.Remove(msg.UserDelete))
            Case MessageClass.MType.CertificateAdd
                Reply(ct, msg, CertificatesAPI.AddUpdate(msg.Certificate))
            Case MessageClass.MType.CertificateDelete
                Reply(ct, msg, CertificatesAPI.Remove(msg.CertificateDelete))
            Case MessageClass.MType.PGPKeyRing_Add_Request
                Reply(ct, msg, PGPKeyRingsAPI.AddUpdate(msg.PGPKeyRing))
            Case MessageClass.MType.PGPKeyRing_Delete_Request
                Reply(ct, msg, PGPKeyRingsAPI.Remove(msg.PGPKeyRingDelete))
            Case MessageClass.MType.AddUpdateTimeExceptionCollection
                Reply(ct, msg, TimeExceptionsAPI.AddUpdate(msg.TimeExceptionCollection))
            Case MessageClass.MType.DeleteTimeException
                Reply(ct, msg, TimeExceptionsAPI.RemoveException(msg.TimeExceptionDelete))
            Case MessageClass.MType.DeleteTimeExceptionCollection
                Reply(ct, msg, TimeExceptionsAPI.RemoveCollection(msg.TimeExceptionCollectionDelete))
            Case MessageClass.MType.RunTask
                ProcessAPI.RunTask(msg.TaskRun)
            Case MessageClass.MType.VCKillProcess
                ProcessAPI.Kill(msg.KillProcess)
        End Select
    End Sub

    ''' <summary>What a client gets at its sync besides jobs, time exceptions, notifications and users.</summary>
    Private Shared Sub AddCollections(ByVal items As ArrayList)
        items.AddRange(ConditionsAPI.GetAll())
        items.AddRange(CertificatesAPI.GetAll())
        items.AddRange(PGPKeyRingsAPI.GetAll())
    End Sub

    ''' <summary>Sends data to every logged-in client.</summary>
    Public Shared Sub PushToAll(ByVal data As Object)
        Handlers.SendToAll(Push(data), 0)
    End Sub

    ''' <summary>The items of a collection file (an XML array), none when there is no file.</summary>
    Public Shared Function LoadFile(Of T)(ByVal file As String) As T()
        If Not IO.File.Exists(file) Then Return New T() {}
        Dim s As New XmlSerializer(GetType(T()))
        Using r As New StreamReader(file, Encoding.UTF8)
            Return CType(s.Deserialize(r), T())
        End Using
    End Function

    Public Shared Sub SaveFile(Of T)(ByVal file As String, ByVal items As IEnumerable(Of T))
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim s As New XmlSerializer(GetType(T()))
        Using w As New StreamWriter(file, False, Encoding.UTF8)
            s.Serialize(w, New List(Of T)(items).ToArray())
        End Using
    End Sub

End Class

Partial Public Class ConditionsAPI

    Public Shared Sub Load()
        SyncLock ConditionsLock
            ConditionSets.Clear()
            For Each cs As ConditionSetClass In MessageAPI.LoadFile(Of ConditionSetClass)(ConditionsFile)
                ConditionSets(cs.Id) = cs
            Next
            LogAPI.Log(LogAPI.EventType.Info, "Loaded: " & ConditionSets.Count.ToString & " condition set(s)", Nothing)
        End SyncLock
    End Sub

    Public Shared Function GetAll() As List(Of ConditionSetClass)
        SyncLock ConditionsLock
            Return New List(Of ConditionSetClass)(ConditionSets.Values)
        End SyncLock
    End Function

    Public Shared Function AddUpdate(ByVal cs As ConditionSetClass) As ConditionSetClass
        SyncLock ConditionsLock
            ConditionSets(cs.Id) = cs
            MessageAPI.SaveFile(ConditionsFile, ConditionSets.Values)
        End SyncLock
        MessageAPI.PushToAll(cs)
        Return cs
    End Function

    Public Shared Function Remove(ByVal d As ConditionSetDeleteClass) As Boolean
        SyncLock ConditionsLock
            If Not ConditionSets.Remove(d.Id) Then Return False
            MessageAPI.SaveFile(ConditionsFile, ConditionSets.Values)
        End SyncLock
        MessageAPI.PushToAll(d)
        Return True
    End Function

End Class

Partial Public Class NotificationsAPI

    Public Shared Sub Load()
        SyncLock Notifications
            Notifications.Clear()
            For Each n As NotificationClass In MessageAPI.LoadFile(Of NotificationClass)(NotificationFileSet)
                Notifications(n.Id) = n
            Next
            LogAPI.Log(LogAPI.EventType.Info, "Loaded: " & Notifications.Count.ToString & " notification(s)", Nothing)
        End SyncLock
    End Sub

    Public Shared Function AddUpdate(ByVal n As NotificationClass) As NotificationClass
        SyncLock Notifications
            Notifications(n.Id) = n
            MessageAPI.SaveFile(NotificationFileSet, Notifications.Values)
        End SyncLock
        MessageAPI.PushToAll(n)
        Return n
    End Function

    Public Shared Function Remove(ByVal d As NotificationDeleteClass) As Boolean
        SyncLock Notifications
            If Not Notifications.Remove(d.Id) Then Return False
            MessageAPI.SaveFile(NotificationFileSet, Notifications.Values)
        End SyncLock
        MessageAPI.PushToAll(d)
        Return True
    End Function

    ''' <summary>Shows a tray pop-up on every logged-in client.</summary>
    Public Shared Sub SendTrayPopup(ByVal tp As TrayPopupInfoClass)
        MessageAPI.PushToAll(tp)
    End Sub

End Class

Partial Public Class PermissionsAPI

    ''' <summary>
    ''' Adds or updates a user and saves the users file. A user sent without a password keeps the
    ''' one it had. Clients get the user without its password.
    ''' </summary>
    Public Shared Function AddUpdate(ByVal u As SecUserClass) As SecUserClass
        SyncLock Users
            If u.PassWord Is Nothing AndAlso Users.ContainsKey(u.Id) Then
                u.PassWord = Users(u.Id).PassWord
            End If
            Users(u.Id) = u
            MessageAPI.SaveFile(UsersFile, Users.Values)
        End SyncLock
        Dim c As SecUserClass = WithoutPassWord(u)
        MessageAPI.PushToAll(c)
        Return c
    End Function

    Public Shared Function Remove(ByVal d As UserDeleteClass) As Boolean
        SyncLock Users
            If Not Users.Remove(d.Id) Then Return False
            MessageAPI.SaveFile(UsersFile, Users.Values)
        End SyncLock
        MessageAPI.PushToAll(d)
        Return True
    End Function

End Class

''' <summary>The certificates the clients keep on the server, in settings/certificates.xml.</summary>
Public Class CertificatesAPI

    Shared CertificatesFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings", "certificates.xml")
    Shared Certificates As New Dictionary(Of String, CertificateClass)

    Public Shared Sub Load()
        SyncLock Certificates
            Certificates.Clear()
            For Each c As CertificateClass In MessageAPI.LoadFile(Of CertificateClass)(CertificatesFile)
                Certificates(c.Id) = c
            Next
            LogAPI.Log(LogAPI.EventType.Info, "Loaded: " & Certificates.Count.ToString & " certificate(s)", Nothing)
        End SyncLock
    End Sub

    Public Shared Function GetAll() As List(Of CertificateClass)
        SyncLock Certificates
            Return New List(Of CertificateClass)(Certificates.Values)
        End SyncLock
    End Function

    Public Shared Function AddUpdate(ByVal c As CertificateClass) As CertificateClass
        SyncLock Certificates
            Certificates(c.Id) = c
            MessageAPI.SaveFile(CertificatesFile, Certificates.Values)
        End SyncLock
        MessageAPI.PushToAll(c)
        Return c
    End Function

    Public Shared Function Remove(ByVal d As CertificateDeleteClass) As Boolean
        SyncLock Certificates
            If Not Certificates.Remove(d.Id) Then Return False
            MessageAPI.SaveFile(CertificatesFile, Certificates.Values)
        End SyncLock
        MessageAPI.PushToAll(d)
        Return True
    End Function

End Class

''' <summary>The PGP key rings the clients keep on the server (by name), in settings/pgpkeyrings.xml.</summary>
Public Class PGPKeyRingsAPI

    Shared KeyRingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings", "pgpkeyrings.xml")
    Shared KeyRings As New Dictionary(Of String, PGPKeyRingClass)

    Public Shared Sub Load()
        SyncLock KeyRings
            KeyRings.Clear()
            For Each k As PGPKeyRingClass In MessageAPI.LoadFile(Of PGPKeyRingClass)(KeyRingsFile)
                KeyRings(k.Name) = k
            Next
            LogAPI.Log(LogAPI.EventType.Info, "Loaded: " & KeyRings.Count.ToString & " PGP key ring(s)", Nothing)
        End SyncLock
    End Sub

    Public Shared Function GetAll() As List(Of PGPKeyRingClass)
        SyncLock KeyRings
            Return New List(Of PGPKeyRingClass)(KeyRings.Values)
        End SyncLock
    End Function

    Public Shared Function AddUpdate(ByVal k As PGPKeyRingClass) As PGPKeyRingClass
        SyncLock KeyRings
            KeyRings(k.Name) = k
            MessageAPI.SaveFile(KeyRingsFile, KeyRings.Values)
        End SyncLock
        MessageAPI.PushToAll(k)
        Return k
    End Function

    Public Shared Function Remove(ByVal d As PGPKeyRingDeleteClass) As Boolean
        SyncLock KeyRings
            If Not KeyRings.Remove(d.Id) Then Return False
            MessageAPI.SaveFile(KeyRingsFile, KeyRings.Values)
        End SyncLock
        MessageAPI.PushToAll(d)
        Return True
    End Function

End Class

Partial Public Class TimeExceptionsAPI

    ''' <summary>Adds or updates a collection, saves the set and raises EventAdd/EventUpdateTimeException.</summary>
    Public Shared Function AddUpdate(ByVal tec As TimeExceptionCollectionClass) As TimeExceptionCollectionClass
        Dim added As Boolean
        SyncLock TimeExceptionSet.SyncRoot
            added = Not TimeExceptionSet.ContainsKey(tec.Id)
            TimeExceptionSet(tec.Id) = tec
            XML.SaveTimeExceptions()
        End SyncLock
        If added Then
            RaiseEvent EventAddTimeException(tec)
        Else
            RaiseEvent EventUpdateTimeException(tec)
        End If
        MessageAPI.PushToAll(tec)
        Return tec
    End Function

    ''' <summary>Takes one time exception out of its collection (an update of the collection).</summary>
    Public Shared Function RemoveException(ByVal d As TimeExceptionDeleteClass) As Boolean
        Dim tec As TimeExceptionCollectionClass
        SyncLock TimeExceptionSet.SyncRoot
            tec = CType(TimeExceptionSet(d.CollectionId), TimeExceptionCollectionClass)
            If tec Is Nothing OrElse tec.TimeExceptions.RemoveAll(Function(te) te.Id = d.Id) = 0 Then Return False
            XML.SaveTimeExceptions()
        End SyncLock
        RaiseEvent EventUpdateTimeException(tec)
        MessageAPI.PushToAll(d)
        Return True
    End Function

    Public Shared Function RemoveCollection(ByVal d As TimeExceptionCollectionDeleteClass) As Boolean
        Dim tec As TimeExceptionCollectionClass
        SyncLock TimeExceptionSet.SyncRoot
            tec = CType(TimeExceptionSet(d.Id), TimeExceptionCollectionClass)
            If tec Is Nothing Then Return False
            TimeExceptionSet.Remove(d.Id)
            XML.SaveTimeExceptions()
        End SyncLock
        RaiseEvent EventRemoveTimeException(tec)
        MessageAPI.PushToAll(d)
        Return True
    End Function

End Class

Partial Public Class JobProcessClass

    ''' <summary>Its id in ProcessAPI.JobProcesses; the task it runs, and that task's process id while it runs (0 after).</summary>
    Public Id As Integer
    Public CurrentTask As TaskFoundationClass
    Public TaskPId As Integer

End Class

Partial Public Class ProcessAPI

    ''' <summary>A client's Tasks.Run: the job of the task runs now.</summary>
    Public Shared Sub RunTask(ByVal tr As TaskRunClass)
        Dim j As Job
        SyncLock JobAPI.JobLock
            j = CType(JobAPI.Jobs(tr.JobId), Job)
        End SyncLock
        If j Is Nothing Then
            LogAPI.Log(LogAPI.EventType.Err, "Run asked for an unknown job: " & tr.JobId, Nothing)
            Exit Sub
        End If
        LogAPI.Log(LogAPI.EventType.Info, "Job run by a client: " & j.Name, j.Id)
        StartJob(j)
    End Sub

    ''' <summary>
    ''' A client's kill: ends the running task of each job process the kill names (by job process
    ''' id, job id, task process id or task id; a job's one task has the job's id).
    ''' </summary>
    Public Shared Sub Kill(ByVal k As KillVCProcessClass)
        SyncLock JobProcessesLock
            For Each jp As JobProcessClass In JobProcesses.Values
                Dim hit As Boolean = False
                Select Case k.KillType
                    Case KillVCProcessClass.VCKillT.JobProcessId : hit = jp.Id = k.VCPId
                    Case KillVCProcessClass.VCKillT.JobId : hit = jp.CurrentJob.Id = k.JobId
                    Case KillVCProcessClass.VCKillT.TaskProcessId : hit = jp.TaskPId = k.VCPId
                    Case KillVCProcessClass.VCKillT.TaskId : hit = jp.CurrentJob.Id = k.TaskId
                End Select
                If hit AndAlso jp.TaskPId <> 0 Then
                    LogAPI.Log(LogAPI.EventType.Info, "Ending job process " & jp.Id.ToString & " by a client", jp.CurrentJob.Id)
                    CType(jp.CurrentTask, ITaskProcess).EndProcess()
                End If
            Next
        End SyncLock
    End Sub

    Public Shared Sub JobStarted(ByVal jp As JobProcessClass)
        MessageAPI.PushToAll(New VCJobProcessClass With {.Id = jp.Id, .JobId = jp.CurrentJob.Id, .Status = VCJobProcessClass.JobStatusType.Running})
    End Sub

    ''' <summary>The job's statistics and its task's, then its end, to every client.</summary>
    Public Shared Sub JobEnded(ByVal jp As JobProcessClass)
        Dim j As Job = jp.CurrentJob
        If JobAPI.Jobs.ContainsKey(j.Id) Then
            MessageAPI.PushToAll(MessageAPI.ToJobClass(j))
        End If
        If jp.CurrentTask IsNot Nothing Then
            Dim ts As New TaskStatsClass
            ts.TaskId = j.Id
            ts.NoExecutes = CInt(j.NoExecutes)
            ts.ExitCode = jp.CurrentTask.Result
            ts.DateLastExecution = j.DateLastExecution
            ts.DateLastExited = Now
            ts.ExecutionTime = j.ExecutionTime
            ts.Status = TaskStatsClass.TaskStatusT.Completed
            MessageAPI.PushToAll(ts)
        End If
        MessageAPI.PushToAll(New VCJobProcessClass With {.Id = jp.Id, .JobId = j.Id, .Status = VCJobProcessClass.JobStatusType.Ended})
    End Sub

    Public Shared Sub TaskStarted(ByVal jp As JobProcessClass, ByVal task As TaskFoundationClass)
        SyncLock JobProcessesLock
            TaskProcessIncrement = TaskProcessIncrement + 1
            jp.TaskPId = TaskProcessIncrement
            jp.CurrentTask = task
        End SyncLock
        MessageAPI.PushToAll(New VCTaskProcessClass With {.TaskPId = jp.TaskPId, .TaskId = jp.CurrentJob.Id, .Status = VCTaskProcessClass.TaskStatusType.Running})
    End Sub

    Public Shared Sub TaskEnded(ByVal jp As JobProcessClass)
        Dim pid As Integer
        SyncLock JobProcessesLock
            pid = jp.TaskPId
            jp.TaskPId = 0
        End SyncLock
        MessageAPI.PushToAll(New VCTaskProcessClass With {.TaskPId = pid, .TaskId = jp.CurrentJob.Id, .Status = VCTaskProcessClass.TaskStatusType.Ended})
    End Sub

End Class

End Namespace
