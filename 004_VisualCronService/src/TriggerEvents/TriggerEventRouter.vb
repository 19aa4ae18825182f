' Connects one job trigger to the watcher that matches its event type. Callers set Job and
' Trigger, then call RouteEvent, which creates one handle of that type, gives it the job and
' trigger, and starts it. Dispose later reads the same event type to switch that handle off and
' raise TriggerChanged. The trigger's event type must therefore stay the same between the two
' calls, and only one handle field is filled per routing.
Namespace TriggerEvents
Class TriggerEventRouter
    Implements IDisposable
    Public Delegate Sub TriggerFiredHandler(ByVal Trigger As VisualCron.TriggerClass)
    Public Delegate Sub TriggerChangedHandler(ByVal Trigger As VisualCron.TriggerClass)
    ''' <summary>
    ''' Must be assigned before RouteEvent, which copies both references into the new handle.
    ''' </summary>
    Public Job As VisualCron.JobClass
    Public Trigger As VisualCron.TriggerClass
    ''' <summary>
    ''' RouteEvent fills only the one of these handle fields that matches the trigger's event type.
    ''' The others stay Nothing.
    ''' </summary>
    Friend Service As ServiceEventHandle
    Friend File As FileEventHandle
    Friend Network As NetworkEventHandle
    Friend Mail As MailEventHandle
    Friend Ftp As FtpEventHandle
    Friend Scheduler As SchedulerEventHandle
    Friend Process As ProcessEventHandle
    Friend Script As ScriptEventHandle
    Public Event TriggerFired As TriggerFiredHandler
    Public Event TriggerChanged As TriggerChangedHandler
    Public Sub New()
        RaiseEvent TriggerFired(Trigger)
    End Sub
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Guarded by disposedValue, so repeated calls do nothing. Deactivation and the TriggerChanged
    ''' notification happen only when disposing is True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Deactivates the handle that RouteEvent created, so RouteEvent must have run
                ' first. An event type that matches no case skips deactivation but still raises
                ' TriggerChanged.
                Select Case Trigger.TEvent.EventType
                    Case VisualCron.EventClass.EventTy.Scheduler
                        Scheduler.Active = False
                    Case VisualCron.EventClass.EventTy.File
                        File.Active = False
                    Case VisualCron.EventClass.EventTy.Process
                        Process.Active = False
                    Case VisualCron.EventClass.EventTy.Mail
                        Mail.Active = False
                    Case VisualCron.EventClass.EventTy.Network
                        Network.Active = False
                    Case VisualCron.EventClass.EventTy.Service
                        Service.Active = False
                    Case VisualCron.EventClass.EventTy.Ftp
                        Ftp.Active = False
                    Case VisualCron.EventClass.EventTy.Script
                        Script.Active = False
                End Select
                RaiseEvent TriggerChanged(Trigger)
            End If
            disposedValue = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' For an event type outside the eight listed cases, nothing is created or started. Calling
    ''' this again replaces the earlier handle reference without deactivating the old handle.
    ''' </summary>
    Public Sub RouteEvent()
        Select Case Trigger.TEvent.EventType
            Case VisualCron.EventClass.EventTy.Scheduler
                Scheduler = New SchedulerEventHandle
                Scheduler.Job = Job
                Scheduler.Trigger = Trigger
                ' Start runs only after Job and Trigger are set, so the handle begins with both in
                ' place.
                Scheduler.Start()
            Case VisualCron.EventClass.EventTy.File
                File = New FileEventHandle
                File.Job = Job
                File.Trigger = Trigger
                File.Start()
            Case VisualCron.EventClass.EventTy.Process
                Process = New ProcessEventHandle
                Process.Job = Job
                Process.Trigger = Trigger
                Process.Start()
            Case VisualCron.EventClass.EventTy.Mail
                Mail = New MailEventHandle
                Mail.Job = Job
                Mail.Trigger = Trigger
                Mail.Start()
            Case VisualCron.EventClass.EventTy.Network
                Network = New NetworkEventHandle
                Network.Job = Job
                Network.Trigger = Trigger
                Network.Start()
            Case VisualCron.EventClass.EventTy.Service
                Service = New ServiceEventHandle
                Service.Job = Job
                Service.Trigger = Trigger
                Service.Start()
            Case VisualCron.EventClass.EventTy.Ftp
                Ftp = New FtpEventHandle
                Ftp.Job = Job
                Ftp.Trigger = Trigger
                Ftp.Start()
            Case VisualCron.EventClass.EventTy.Script
                Script = New ScriptEventHandle
                Script.Job = Job
                Script.Trigger = Trigger
                Script.Start()
        End Select
    End Sub
End Class
End Namespace
