' Accepts client connections and schedules and runs the jobs. SocketServerClass.Start listens and
' stores each accepted client in ConnectionAPI.Connections. clsTimePicker's thread wakes four
' times a second and, once per new whole second, gives every active job that is due its next run
' and queues it. clsTimePutter's thread takes queued jobs one by one and hands each to
' ProcessAPI.StartJob, which runs a JobProcessClass on a background thread; that run builds the
' task for the job type, runs it, records statistics, sends the mails and saves the jobs.
' FunctionsAPI's two timers move forward any next run more than a minute past, and JobAPI.JobLock
' is taken by each method here that walks or changes the job table.
#Region "Imports"
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Imports System.Runtime.InteropServices

Imports System.Net.Sockets
Imports System.Net.Security

Imports System.IO.Compression

#End Region

Namespace VisualCronService
Partial Public Class Handlers


#Region "Fields"

#End Region

#Region "Properties"

    Public Delegate Sub SendToAllDelegate(ByVal row As Byte(), ByVal hashcode As Integer)
    Public Delegate Sub SendPrivateDelegate(ByVal row As Byte(), ByVal hashcode As Integer)

    Public Shared Event SendToAllEvent As SendToAllDelegate
    Public Shared Event SendPrivateEvent As SendPrivateDelegate

    Shared _Handlers As New ArrayList

#End Region

#Region "Methods"


#End Region

End Class

Partial Public Class ConnectionAPI

#Region "Fields"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Keyed by each client object's GetHashCode, as Start stores it; Start holds SyncRoot while
    ''' adding, and an equal key replaces the earlier entry.
    ''' </summary>
    Public Shared Connections As New Hashtable
    Shared _connect As New Object

    ''' <summary>
    ''' The SocketServerClass instance that last ran Start, set before its accept loop begins.
    ''' </summary>
    Public Shared SSC As SocketServerClass

#End Region

#Region "Methods"

#End Region

#Region "Sub-Classes"

#End Region

End Class


Partial Public Class SocketServerClass

#Region "Fields"

    Private iAddress As System.Net.IPAddress
    Private iPort As Integer
    ''' <summary>
    ''' Created anew on each Start; StopServer stops it, which makes the blocking AcceptTcpClient in
    ''' Start throw a SocketException.
    ''' </summary>
    Private server As TcpListener
#End Region

#Region "Properties"

    Public Shared serverCertificate As X509Certificate = Nothing
    ''' <summary>
    ''' Cleared by StopServer from another thread; Start's loop and its exception filter read it to
    ''' tell a requested stop from a socket error.
    ''' </summary>
    Public Active As Boolean
#End Region

#Region "Methods"

    ''' <summary>
    ''' Listens on SettingsAPI.ServerPort (on the loopback address only when
    ''' AllowLocalConnectionsOnly) and takes each client into a ClientThreadClass, until StopServer.
    ''' </summary>
    Public Sub Start()
        iPort = SettingsAPI.ServerPort
        ' Read on each Start, so a change to the settings takes effect on the next Start; Loopback
        ' accepts connections from this machine only, Any from every interface.
        iAddress = If(SettingsAPI.AllowLocalConnectionsOnly, System.Net.IPAddress.Loopback, System.Net.IPAddress.Any)
        ' Users are loaded before the listener opens, so they are present before any client can be
        ' accepted.
        PermissionsAPI.LoadUsers()
        server = New TcpListener(iAddress, iPort)
        server.Start()
        ' Must be True before the loop below, which runs only while it stays set.
        Active = True
        ConnectionAPI.SSC = Me
        ConnectionAPI.StartLocal()
        LogAPI.Log(LogAPI.EventType.Info, "Server listening on " & iAddress.ToString & ":" & iPort.ToString, Nothing)
        While Active
            Dim client As TcpClient
            Try
                ' Blocks until a client connects or the listener is stopped.
                client = server.AcceptTcpClient()
            Catch ex As SocketException When Not Active
                ' The When filter catches only the exception raised after StopServer cleared
                ' Active; a socket error while still active is not caught and leaves Start.
                Exit While
            End Try
            ' The constructor runs on this accepting thread: it logs the remote end point and
            ' calls Begin before the client is stored below.
            Dim ct As New ClientThreadClass(client)
            SyncLock ConnectionAPI.Connections.SyncRoot
                ConnectionAPI.Connections(ct.GetHashCode) = ct
            End SyncLock
        End While
        ' Reached only after a stop, once the loop has ended.
        LogAPI.Log(LogAPI.EventType.Info, "Server stopped listening", Nothing)
    End Sub

    ''' <summary>
    ''' Active is cleared before the listener stops, so the exception that server.Stop causes in
    ''' AcceptTcpClient is taken as a stop and not rethrown.
    ''' </summary>
    Public Sub StopServer()
        Active = False
        ' Nothing when Start never ran on this instance.
        If server IsNot Nothing Then
            server.Stop()
        End If
        ConnectionAPI.StopLocal()
        ConnectionAPI.CloseAll()
    End Sub

#End Region

End Class

Partial Public Class ClientThreadClass

#Region "Fields"

    Dim client As System.Net.Sockets.TcpClient
    Dim SslStream As SslStream


#End Region

#Region "Properties"

    Private SSRows As Queue(Of Byte())
    Dim syncObject As New Object


    Public Active As Boolean

    Private activationcounter As Integer


    Private UseSSL As Boolean

    Property LoggedIn As Boolean
    Public UseCompression As Boolean

    Dim dirOUT As String

#End Region

#Region "Methods"

    Public Sub New(ByVal client As System.Net.Sockets.TcpClient)
        Me.client = client
        Active = True
        LogAPI.Log(LogAPI.EventType.Comm, "Client connected: " & client.Client.RemoteEndPoint.ToString, Nothing)
        ' Begin runs inside the constructor, so it finishes on the accepting thread before the
        ' next client can be accepted.
        Begin()
    End Sub

#End Region

End Class

''' <summary>
''' Base of the task classes: JobProcessClass.Run builds one for the job type, calls Run, and
''' afterwards reads Result and Output.
''' </summary>
Public Class TaskFoundationClass

#Region "Fields"

    Shared TaskProcessList As New ArrayList

#End Region

#Region "Properties"

    ''' <summary>
    ''' Starts at 0; each task sets its own meaning (exit code, HTTP status, number of processes
    ''' ended, or 1 for no window), and JobProcessClass reports and mails it as the exit code.
    ''' </summary>
    Public Result As Integer
    ''' <summary>
    ''' The job the task runs for, and the text the task gave back (its output or answer).
    ''' </summary>
    Public CurrentJob As Job
    Public Output As String = ""


#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs the task of CurrentJob to its end on the calling thread; each task class gives its own.
    ''' </summary>
    Public Overridable Sub Run()
    End Sub

    ''' <summary>
    ''' A stored user name, password or domain as text (the bytes of the model are UTF-16).
    ''' </summary>
    Protected Shared Function ByteText(ByVal b As Byte()) As String
        ' Nothing gives an empty string, so a job with no stored value still gets text.
        If b Is Nothing Then
            Return ""
        End If
        Return Global.Helpers.ByteConverter.GetString(b)
    End Function

#End Region

End Class

Public Class FunctionsAPI

#Region "Enums"

    ''' <summary>
    ''' Passing -1 for both sizes, as FlushMemory does, asks Windows to trim the working set of the
    ''' process.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" _
                      (ByVal hProcess As IntPtr, _
                       ByVal dwMinimumWorkingSetSize As Int32, _
                       ByVal dwMaximumWorkingSetSize As Int32) As Integer

#End Region

#Region "Fields"

    Shared randomTimer As New System.Timers.Timer
    Shared SortNextRunTimer As New System.Timers.Timer
    ''' <summary>
    ''' Keeps two FlushMemory calls from overlapping.
    ''' </summary>
    Shared MemoryLock As New Object
    ''' <summary>
    ''' One shared Random; it is used only inside JobLock in randomTimer_Elapsed, so its calls never
    ''' overlap.
    ''' </summary>
    Shared RandomRun As New Random

#End Region

#Region "Properties"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Collects garbage and, on Windows, trims the working set of the process.
    ''' </summary>
    Public Shared Sub FlushMemory()
        SyncLock MemoryLock
            GC.Collect()
            ' Waits for the finalizers queued by the collection to finish before the working set
            ' is trimmed.
            GC.WaitForPendingFinalizers()
            ' The kernel32 call is made only on Windows NT; elsewhere only the collection runs.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the two timers. Each gives a job whose next run went by more than a minute ago
    ''' (a run left to pass) its next run: the random timer those that run at a random offset,
    ''' the other timer the rest.
    ''' </summary>
    Public Shared Sub Init()
        ' Every second; System.Timers.Timer raises Elapsed on pool threads, so handlers can
        ' overlap with the next tick, and JobLock makes them run one at a time.
        randomTimer.Interval = 1000
        AddHandler randomTimer.Elapsed, AddressOf randomTimer_Elapsed
        randomTimer.Start()
        SortNextRunTimer.Interval = 1000
        AddHandler SortNextRunTimer.Elapsed, AddressOf SortNextRunTimer_Elapsed
        SortNextRunTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the two timers that Init started.
    ''' </summary>
    Public Shared Sub StopTimers()
        ' Init adds one handler per timer on each call and StopTimers removes one, so the two are
        ' to be called in pairs.
        randomTimer.Stop()
        RemoveHandler randomTimer.Elapsed, AddressOf randomTimer_Elapsed
        SortNextRunTimer.Stop()
        RemoveHandler SortNextRunTimer.Elapsed, AddressOf SortNextRunTimer_Elapsed
    End Sub

    Private Shared Sub randomTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        SyncLock JobAPI.JobLock
            For Each j As Job In JobAPI.Jobs.Values
                ' Example: a job due at 10:00:00 seen at 10:01:30 is past the one-minute grace;
                ' with RunRandomValue 30 it gets the next run from now plus 0 to 30 seconds, the
                ' +1 being there because Next excludes its upper bound. Active is not checked, so
                ' an inactive job's past run moves forward too; Date.MinValue is left as it is.
                If j.UseRunRandomValue AndAlso j.DateNextExecution <> Date.MinValue AndAlso j.DateNextExecution < Now.AddMinutes(-1) Then
                    j.DateNextExecution = CalcNextExecution(Now, j).AddSeconds(RandomRun.Next(0, j.RunRandomValue + 1))
                End If
            Next
        End SyncLock
    End Sub

    Private Shared Sub SortNextRunTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        SyncLock JobAPI.JobLock
            For Each j As Job In JobAPI.Jobs.Values
                ' The same check for jobs without a random offset; the two handlers split the jobs
                ' on UseRunRandomValue, so no job is rescheduled by both.
                If Not j.UseRunRandomValue AndAlso j.DateNextExecution <> Date.MinValue AndAlso j.DateNextExecution < Now.AddMinutes(-1) Then
                    j.DateNextExecution = CalcNextExecution(Now, j)
                End If
            Next
        End SyncLock
    End Sub

#End Region

End Class

''' <summary>
''' The queue itself is the hand-off between threads: its producer enqueues under SyncRoot and
''' PutTime dequeues under the same lock.
''' </summary>
Public Class clsTimePutter
    Inherits Queue


#Region "Fields"
    ''' <summary>
    ''' True while PutTime's loop runs.
    ''' </summary>
    Private isRunning As Boolean
#End Region

#Region "Properties"

    ''' <summary>
    ''' Time of the latest pass of PutTime's loop.
    ''' </summary>
    Private LastCheck As DateTime
    Public Property Alive As Boolean
    Private CountDown As Boolean
    Private Zero As Integer
#End Region

#Region "Methods"

    ''' <summary>
    ''' Thread body: takes each job the picker queued and runs it on a thread of its own, until Alive
    ''' is cleared. A job with CheckIfRunning whose last run still goes on is skipped.
    ''' </summary>
    Public Sub PutTime()
        isRunning = True
        While Alive
            LastCheck = Now
            Dim j As Job = Nothing
            ' Count and Dequeue happen under one lock, so an Enqueue from the picker can't come
            ' between them.
            SyncLock SyncRoot
                If Count > 0 Then
                    j = CType(Dequeue(), Job)
                End If
            End SyncLock
            If j Is Nothing Then
                ' Polls every 250 ms while the queue is empty, so a queued job waits at most about
                ' that long.
                Thread.Sleep(250)
            ElseIf j.CheckIfRunning AndAlso ProcessAPI.IsRunning(j) Then
                ' The job's last run still goes on: this run is left out.
                LogAPI.Log(LogAPI.EventType.Info, "Job still running, run skipped: " & j.Name, j.Id)
            Else
                ' StartJob returns at once with the run on its own thread, so a long job does not
                ' hold up the rest of the queue.
                ProcessAPI.StartJob(j)
            End If
        End While
        isRunning = False
    End Sub

#End Region

End Class

Public Class clsTimePicker

#Region "Fields"

#End Region

#Region "Properties"
    Public Property Alive As Boolean
    Private ZeroCount As Boolean

    ''' <summary>
    ''' Now at the start of the pass; PickJobs takes it as the limit for what is due.
    ''' </summary>
    Private lastTick As DateTime
    ''' <summary>
    ''' The last second handled, so no second is picked twice; Nothing before the first pass.
    ''' </summary>
    Private TimeTickProcessed As TimeTick
    Private zero As Integer
    Private Tasks_StartsAt As New Hashtable

    Private Decending As Boolean
    Shared Lock As New Object
    ''' <summary>
    ''' Shared across instances, so the picks of every picker run one at a time.
    ''' </summary>
    Shared TickLock As New Object

#End Region

#Region "Methods"

    ''' <summary>
    ''' Thread body: once each second (each new TimeTick), queues on the time putter every active job
    ''' whose next run has come and gives it its next run, until Alive is cleared.
    ''' </summary>
    Public Sub PickTime()
        While Alive
            lastTick = Now
            Dim t As New TimeTick
            ' Drops the milliseconds: 10:00:05.730 becomes 10:00:05.000, so the four passes in
            ' that second share one tick.
            t.DateTime = lastTick.AddMilliseconds(-lastTick.Millisecond)
            If TimeTickProcessed Is Nothing OrElse t.DateTime <> TimeTickProcessed.DateTime Then
                SyncLock TickLock
                    PickJobs(t)
                    TimeTickProcessed = t
                End SyncLock
            End If
            ' Even when a pass runs long and a tick is passed over, no job is lost, as PickJobs
            ' takes every job due up to lastTick.
            Thread.Sleep(250)
        End While
    End Sub

    Private Sub PickJobs(ByVal t As TimeTick)
        SyncLock JobAPI.JobLock
            For Each j As Job In JobAPI.Jobs.Values
                ' Compared with lastTick, milliseconds included, so a job due earlier in this
                ' second, or overdue since any earlier time, is taken.
                If j.Active AndAlso j.DateNextExecution <> Date.MinValue AndAlso j.DateNextExecution <= lastTick Then
                    ' The next run is worked out from the whole second of the tick and set before
                    ' the job is queued, so the next pass does not pick it again.
                    j.DateNextExecution = CalcNextExecution(t.DateTime, j)
                    ' A job that runs once is not picked again while that run still goes on.
                    If j.RunOnce OrElse j.RemoveAfterExecution Then j.Active = False
                    ' Lock order is JobLock, then the queue's SyncRoot; PutTime takes SyncRoot
                    ' alone and never JobLock inside it, so the two threads can't deadlock.
                    SyncLock Main.TimePutter.SyncRoot
                        Main.TimePutter.Enqueue(j)
                    End SyncLock
                End If
            Next
        End SyncLock
    End Sub

#End Region

End Class

Partial Public Class MessageAPI

#Region "Fields"

#End Region

#Region "Properties"


#End Region

#Region "Methods"

#End Region

#Region "Classes, Enums"


#End Region

End Class

Public Class TriggerAPI

#Region "Fields"

#End Region

#Region "Properties"
    Shared _triggerevents As New ArrayList
    Shared Triggers As New Dictionary(Of String, EventFoundationClass)

#End Region

#Region "Methods"


#End Region

End Class

Public Class TimeAPI

#Region "Fields"

#End Region

#Region "Properties"

#End Region

#Region "Methods"


#End Region

End Class

''' <summary>
''' One second of the clock as the picker sees it; PickTime sets only DateTime, and the other parts
''' keep their 0.
''' </summary>
Public Class TimeTick
    Private _DateTime As System.DateTime
    Private _Year, _Month, _Day, _WeekDay, _Hour, _Minute, _Second As Integer

    Public Property DateTime As System.DateTime
        Get
            Return _DateTime
        End Get
        Set(ByVal value As System.DateTime)
            _DateTime = value
        End Set
    End Property

    Public Property Year As Integer
        Get
            Return _Year
        End Get
        Set(ByVal value As Integer)
            _Year = value
        End Set
    End Property

    Public Property Month As Integer
        Get
            Return _Month
        End Get
        Set(ByVal value As Integer)
            _Month = value
        End Set
    End Property

    Public Property Day As Integer
        Get
            Return _Day
        End Get
        Set(ByVal value As Integer)
            _Day = value
        End Set
    End Property

    Public Property WeekDay As Integer
        Get
            Return _WeekDay
        End Get
        Set(ByVal value As Integer)
            _WeekDay = value
        End Set
    End Property

    Public Property Hour As Integer
        Get
            Return _Hour
        End Get
        Set(ByVal value As Integer)
            _Hour = value
        End Set
    End Property

    Public Property Minute As Integer
        Get
            Return _Minute
        End Get
        Set(ByVal value As Integer)
            _Minute = value
        End Set
    End Property

    Public Property Second As Integer
        Get
            Return _Second
        End Get
        Set(ByVal value As Integer)
            _Second = value
        End Set
    End Property
End Class

Partial Public Class TimeExceptionsAPI

#Region "Fields"

#End Region

#Region "Properties"

    Shared ExceptionEvents As New ArrayList
    Public Shared TimeExceptionSet As New Hashtable
    Public Delegate Sub DelegateAddTimeException(ByVal tec As TimeExceptionCollectionClass)
    Public Delegate Sub DelegateUpdateTimeException(ByVal tec As TimeExceptionCollectionClass)
    Public Delegate Sub DelegateRemoveTimeException(ByVal tec As TimeExceptionCollectionClass)
    Public Shared Event EventAddTimeException As DelegateAddTimeException
    Public Shared Event EventUpdateTimeException As DelegateUpdateTimeException
    Public Shared Event EventRemoveTimeException As DelegateRemoveTimeException
    Public Shared ExceptionLock As New Object

#End Region

#Region "Methods"


#End Region

End Class

Partial Public Class JobProcessClass
    Implements IDisposable

#Region "Fields"

    Shared JobProcessesList As New ArrayList

#End Region

#Region "Properties"

    ''' <summary>
    ''' True for the length of Run.
    ''' </summary>
    Public Active As Boolean

    Private Jobrunning As Integer


    Private InitLock As Object
    Private CompletionLock As Object
    Private TimeOutNext As Boolean

    Private JobTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private JobProcessLog_Disposed As Boolean
    Public CurrentJob As Job

#End Region

#Region "Methods"

    Public Sub New(ByVal j As Job)
        CurrentJob = j
    End Sub

    ''' <summary>
    ''' Runs the job once on the calling thread: the mail on start, its task by Type, its statistics
    ''' (last run, number of runs, execution time), the mails on done, of the output and of the exit
    ''' code, its log when LogToFile; then RunOnce and RemoveAfterExecution, and the jobs are saved.
    ''' </summary>
    Public Sub Run()
        Dim j As Job = CurrentJob
        ' Taken before the task runs, so DateLastExecution records the start of the run and not
        ' its end.
        Dim started As Date = Now
        Dim task As TaskFoundationClass = Nothing
        Active = True
        stpWatch = Stopwatch.StartNew
        ' Status is 2 while the run goes on; afterwards it becomes 1 when the job stays active and
        ' 0 otherwise.
        j.Status = 2
        LogAPI.Log(LogAPI.EventType.Info, "Running job: " & j.Name, j.Id)
        WriteJobLog("Job started")
        If j.SendEmailStart Then
            Email.SendJobMail(j.ToEmail, j.Name & " started", j.Name & " started at " & started.ToString)
        End If
        Try
            ' Reminder builds no task: RunReminder runs right here, and TaskStarted, TaskEnded and
            ' Dispose are left out for it.
            Select Case j.Type
                Case JobAPI.Types.Execute
                    task = New ProcessTaskExecuteClass(j)
                Case JobAPI.Types.HTTP
                    task = New ProcessTaskHTTPClass(j)
                Case JobAPI.Types.Kill
                    task = New ProcessTaskKillClass(j)
                Case JobAPI.Types.SendKeys
                    task = New ProcessTaskSendKeysClass(j)
                Case JobAPI.Types.Reminder
                    RunReminder()
            End Select
            If task IsNot Nothing Then
                ProcessAPI.TaskStarted(Me, task)
                task.Run()
            End If
        Catch ex As Exception
            ' A failing task is only logged, so the statistics, mails and save below still happen
            ' for that run.
            LogAPI.Log(LogAPI.EventType.Err, "Error running job " & j.Name & ": " & ex.ToString, j.Id)
        Finally
            ' Runs even after an exception; the cast holds because each task class built above
            ' implements IDisposable.
            If task IsNot Nothing Then
                ProcessAPI.TaskEnded(Me)
                CType(task, IDisposable).Dispose()
            End If
        End Try
        stpWatch.Stop()
        ' A reminder, a Type with no case, or a task whose constructor threw leaves task Nothing:
        ' the exit code is then 0 and the output empty.
        Dim exitCode As Integer = If(task Is Nothing, 0, task.Result)
        Dim output As String = If(task Is Nothing, "", task.Output)
        ' Under JobLock, like every other change to jobs in this document.
        SyncLock JobAPI.JobLock
            j.DateLastExecution = started
            j.NoExecutes = j.NoExecutes + 1
            ' Seconds with fraction: a run of 1500 ms is stored as 1.5.
            j.ExecutionTime = stpWatch.Elapsed.TotalSeconds
        End SyncLock
        LogAPI.Log(LogAPI.EventType.Info, "Job done: " & j.Name & ", result: " & exitCode.ToString & ", execution time: " & j.ExecutionTime.ToString & " s", j.Id)
        WriteJobLog("Job done, result: " & exitCode.ToString & ", execution time: " & j.ExecutionTime.ToString & " s")
        If j.SendEmailDone Then
            Email.SendJobMail(j.ToEmail, j.Name & " done", j.Name & " done at " & Now.ToString & ", execution time: " & j.ExecutionTime.ToString & " s")
        End If
        If j.UseSendOutputToEmail Then
            ' Sent even when the output is empty.
            Email.SendJobMail(j.SendOutputToEmail, j.Name & " output", output)
        End If
        If j.UseSendExitCodeEmail Then
            Email.SendJobMail(j.SendExitCodeEmail, j.Name & " exit code", "Exit code: " & exitCode.ToString)
        End If
        ' Under JobLock, so the removal can't happen while a timer or the picker walks
        ' Jobs.Values, which would make that enumeration throw.
        SyncLock JobAPI.JobLock
            If j.RunOnce Then
                j.Active = False
            End If
            ' A RunOnce job was already made inactive when it was picked; here Status follows the
            ' final Active value.
            j.Status = If(j.Active, 1, 0)
            If j.RemoveAfterExecution Then
                ' Removed by Id; the object j stays usable for the rest of this method.
                JobAPI.Jobs.Remove(j.Id)
            End If
            XML.SaveJobs()
        End SyncLock
        Active = False
    End Sub

    ''' <summary>
    ''' A reminder: the window with the job's name, the time and PopupMessage, the sound, and the
    ''' mail to ReminderEmails, each as the job says.
    ''' </summary>
    Private Sub RunReminder()
        Dim j As Job = CurrentJob
        If j.UsePopupMessage Then
            ' Show returns at once; the window lives on a thread of its own.
            Dim r As New ReminderThreadClass
            r.strMessage = j.PopupMessage
            r.Show(j)
        End If
        If j.PlayReminderSound Then
            ' Using disposes the sound object once PlayNotification returns.
            Using s As New SoundNotificationClass(j)
                s.PlayNotification()
            End Using
        End If
        If j.SendReminderEmail Then
            Email.SendJobMail(j.ReminderEmails, j.Name, j.PopupMessage)
        End If
    End Sub

    ''' <summary>
    ''' With LogToFile, appends a line about this run to the job's log, log/job_(Id).log beside the program.
    ''' </summary>
    Private Sub WriteJobLog(ByVal text As String)
        If Not CurrentJob.LogToFile Then
            Return
        End If
        ' CreateDirectory does nothing when the folder exists, so it is safe to call on each line;
        ' for Id 42 the file is log/job_42.log.
        Dim folder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log")
        IO.Directory.CreateDirectory(folder)
        ' Each line holds the time, the job name and the text, separated by tabs; the file is
        ' opened and closed for each line.
        IO.File.AppendAllText(IO.Path.Combine(folder, "job_" & CurrentJob.Id & ".log"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & CurrentJob.Name & vbTab & text & Environment.NewLine)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If JobTimer IsNot Nothing Then
            JobTimer.Dispose()
        End If
    End Sub

#End Region

End Class

Partial Public Class ProcessAPI

#Region "Fields"

    Public Shared ProcessSleepTime As Integer = 500
    Shared JobProcessLock As New Object
    Shared TaskExecuteLock As New Object
    Shared TaskProcessIncrement As Integer = 0
    Public Shared TaskProcesses As New Dictionary(Of Integer, TaskProcessClass)
#End Region

#Region "Properties"

    ''' <summary>
    ''' Keyed by the run id StartJob hands out; StartJob and IsRunning use it only under
    ''' JobProcessesLock.
    ''' </summary>
    Public Shared JobProcesses As New Dictionary(Of Integer, JobProcessClass)

    Shared JobProcessesLock As New Object
    Shared AccessProcessesLock As New Object
    ''' <summary>
    ''' Last run id handed out; the first run gets 1.
    ''' </summary>
    Shared JobProcessIncrement As Integer = 0

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs the job once on a thread of its own; its JobProcessClass stays in JobProcesses while it runs.
    ''' </summary>
    Public Shared Sub StartJob(ByVal j As Job)
        Dim jp As New JobProcessClass(j)
        Dim id As Integer
        SyncLock JobProcessesLock
            ' The id is taken and the entry added in one lock, so two StartJob calls can't get the
            ' same id.
            JobProcessIncrement = JobProcessIncrement + 1
            id = JobProcessIncrement
            JobProcesses.Add(id, jp)
            jp.Id = id
        End SyncLock
        JobStarted(jp)
        ' The lambda captures id and jp, so its Finally removes this run's own entry.
        Dim t As New Thread(Sub()
                                Try
                                    jp.Run()
                                Catch ex As Exception
                                    LogAPI.Log(LogAPI.EventType.Err, "Error in job process: " & ex.ToString, j.Id)
                                Finally
                                    SyncLock JobProcessesLock
                                        ' Removed in Finally, so a run that threw no longer counts
                                        ' as running for IsRunning.
                                        JobProcesses.Remove(id)
                                    End SyncLock
                                    JobEnded(jp)
                                    jp.Dispose()
                                End Try
                            End Sub)
        ' A background thread does not keep the process alive, so a run still going on is cut off
        ' when the service exits.
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Whether a run of the job still goes on: a JobProcessClass of it is in JobProcesses, or a
    ''' process named JobProcessName runs.
    ''' </summary>
    Public Shared Function IsRunning(ByVal j As Job) As Boolean
        SyncLock JobProcessesLock
            For Each jp As JobProcessClass In JobProcesses.Values
                If jp.CurrentJob.Id = j.Id Then
                    ' Returning inside SyncLock releases the lock.
                    Return True
                End If
            Next
        End SyncLock
        ' An empty JobProcessName skips this check; otherwise any process of that name counts as
        ' running, whether this job started it or not.
        Return j.JobProcessName <> "" AndAlso Process.GetProcessesByName(j.JobProcessName).Length > 0
    End Function

#End Region

End Class

End Namespace
