' Turns file system changes under a configured folder into trigger results. StartWatcher builds
' one FileSystemWatcher from TriggerOptions and routes Changed and Created to OnEventChanged,
' Deleted to OnEventDeleted, Renamed to OnEventRenamed and Error to OnError. Each event handler
' screens out directories, asks CheckTrigger to pack the event into a TriggerResultClass with path
' variables, and passes that result to the inherited ThreadHandleRequests with HandleThrQueue and
' an end callback. The FileWatcher field is shared by all members: StartWatcher must run before
' any event arrives, and EndWatcher disables, disposes and clears it.
Imports System.IO
Imports VisualCron
Imports VisualCronAPI

Namespace FileTriggers

Partial Friend Class FileSystemTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    Private Sub ResetWatcher()
    End Sub

    Private Sub RefreshWatcher()
    End Sub

    Private Sub HandleEvent(ByVal e As FileSystemEventArgs)
    End Sub

    ''' <summary>
    ''' Reattaches the four change handlers when the event path is an existing directory and
    ''' subdirectory watching is on. Removing before adding keeps each handler attached once; a
    ''' RemoveHandler for a handler that is not attached has no effect, and adding without removing
    ''' would make each event run twice.
    ''' </summary>
    Private Sub OnNewSubDirectory(ByVal source As Object, ByVal e As FileSystemEventArgs)
        'A new subdirectory was created, if required, set a new watch of that directory
        Dim trigger As TriggerResultClass = Nothing

        Try
            ' The option string must equal True.ToString, which is "True"; a missing key skips the
            ' rebinding.
            If TriggerOptions.Contains("WatchSubdirectories") AndAlso TriggerOptions("WatchSubdirectories") = True.ToString Then
                If Directory.Exists(e.FullPath) Then
                    RemoveHandler FileWatcher.Changed, AddressOf OnEventChanged
                    RemoveHandler FileWatcher.Created, AddressOf OnEventChanged
                    RemoveHandler FileWatcher.Deleted, AddressOf OnEventDeleted
                    RemoveHandler FileWatcher.Renamed, AddressOf OnEventRenamed
                    AddHandler FileWatcher.Changed, AddressOf OnEventChanged
                    AddHandler FileWatcher.Created, AddressOf OnEventChanged
                    AddHandler FileWatcher.Deleted, AddressOf OnEventDeleted
                    AddHandler FileWatcher.Renamed, AddressOf OnEventRenamed
                End If
            End If
        Catch Exp As Exception
            ' The error is logged with the trigger id and swallowed, so the calling event handler
            ' keeps going.
            Log.ConsoleOut(LogTypes.Error, "[OnNewSubDirectory][" & TriggerClass.id & "]" & Exp.ToString, 0)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a trigger result bound to FireTrigger and fills its variables from the event
    ''' arguments. If a step throws, the error is logged and the method returns whatever was built
    ''' so far, or Nothing if the constructor itself failed.
    ''' </summary>
    Private Function CheckTrigger(ByVal source As FileSystemEventArgs) As TriggerResultClass
        Dim trigger As TriggerResultClass = Nothing

        Try
            Log.ConsoleOut(LogTypes.Information, "[CheckTrigger][" & TriggerClass.Id & "]Creating TriggerResult", 3)
            trigger = New TriggerResultClass(AddressOf FireTrigger, True)
            trigger.TypeState = source.ChangeType

            ' The watcher raises Renamed with RenamedEventArgs, so this cast holds, and the old
            ' path and name are added before the common variables.
            If trigger.TypeState = WatcherChangeTypes.Renamed Then
                Dim renamedargs As RenamedEventArgs
                renamedargs = CType(source, RenamedEventArgs)
                trigger.Variables.Add("OldFullPath", renamedargs.OldFullPath)
                trigger.Variables.Add("OldName", renamedargs.OldName)
            End If

            trigger.Variables.Add("ChangeType", source.ChangeType.ToString)
            trigger.Variables.Add("FullPath", source.FullPath)
            ' FullPath and FilePath carry the same value.
            trigger.Variables.Add("FilePath", source.FullPath)
            trigger.Variables.Add("Name", source.Name)
            ' The lock state is read when the event is handled, not when the change happened.
            trigger.Variables.Add("FileInLock", Misc.IsFileLockedAsBoolean(source.FullPath))
            Log.ConsoleOut(LogTypes.Information, "[CheckTrigger][" & TriggerClass.Id & "]Adding trigger to collection", 3)
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[CheckTrigger][" & TriggerClass.Id & "]" & Exp.ToString, 0)
        End Try

        Return trigger
    End Function


    ''' <summary>
    ''' Handles both Changed and Created. A new directory first goes to OnNewSubDirectory; only
    ''' existing files go on to CheckTrigger and the thread queue.
    ''' </summary>
    Private Sub OnEventChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Dim trigger As TriggerResultClass = Nothing
        Dim fw As FileSystemWatcher = Nothing

        Try
            OnNewSubDirectory(Nothing, e)
            Dim filePath As String = e.FullPath
            ' File.Exists returns False for a directory and for a file already gone, so both stop
            ' here.
            If File.Exists(filePath) Then

                Dim wi As New FileInfo(filePath)
                Dim type As String = wi.Attributes.ToString
                ' Attributes.ToString lists flag names, for example "Archive" or "ReadOnly,
                ' Archive"; any list with "Directory" is skipped.
                If Not type.Contains("Directory") Then
                    trigger = CheckTrigger(e)
                    ' The sender is the watcher that raised the event, passed on as the last
                    ' argument to ThreadHandleRequests.
                    fw = CType(source, FileSystemWatcher)
                    ThreadHandleRequests(AddressOf HandleThrQueue, trigger, New ThreadInformation.ExecutionRunningType(ThreadInformation.ExecutionRunningType.RunningType.Trigger, TriggerClass.Id, 0), AddressOf TriggerFoundationEndSubThread, TriggerClass, fw)
                End If
            End If
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[OnEventChanged][" & TriggerClass.Id & "]" & Exp.ToString, 0)
        End Try
    End Sub

    Public Sub FireTrigger() Implements IEventProcess.FireTrigger
    End Sub


    ''' <summary>
    ''' A deleted path can no longer be tested as a file, so only a path that still exists as a
    ''' directory is skipped. A deleted directory no longer exists and therefore produces a trigger
    ''' too.
    ''' </summary>
    Private Sub OnEventDeleted(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Dim trigger As TriggerResultClass = Nothing

        Try
            Dim file As String = e.FullPath
            If Not Directory.Exists(file) Then
                trigger = CheckTrigger(e)
                ' This handler passes the FileSystemWatcher Type object in the last argument,
                ' where the other handlers pass the watcher instance.
                Dim type As System.Type = GetType(System.IO.FileSystemWatcher)
                ThreadHandleRequests(AddressOf HandleThrQueue, trigger, New ThreadInformation.ExecutionRunningType(ThreadInformation.ExecutionRunningType.RunningType.Trigger, TriggerClass.Id, 0), AddressOf TriggerFoundationEndSubThread, TriggerClass, type)
            End If
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[OnEventDeleted][" & TriggerClass.Id & "]" & Exp.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Works like OnEventChanged but checks the new path; the old path and name reach the variables
    ''' through CheckTrigger.
    ''' </summary>
    Private Sub OnEventRenamed(ByVal source As Object, ByVal e As RenamedEventArgs)
        Dim trigger As TriggerResultClass = Nothing

        Try
            OnNewSubDirectory(Nothing, e)
            Dim filePath As String = e.FullPath

            If (File.Exists(filePath)) Then
                Dim wi As New FileInfo(filePath)
                Dim type As String = wi.Attributes.ToString
                If Not type.Contains("Directory") Then
                    trigger = CheckTrigger(e)
                    ThreadHandleRequests(AddressOf HandleThrQueue, trigger, New ThreadInformation.ExecutionRunningType(ThreadInformation.ExecutionRunningType.RunningType.Trigger, TriggerClass.Id, 0), AddressOf TriggerFoundationEndSubThread, TriggerClass, CType(source, FileSystemWatcher))
                End If
            End If
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[OnEventRenamed][" & TriggerClass.Id & "]" & Exp.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the internal watcher error at level 0; the watcher itself is left as it is.
    ''' </summary>
    Private Sub OnError(ByVal sender As System.Object, ByVal e As System.IO.ErrorEventArgs)
        Log.ConsoleOut(LogTypes.Error, "The file system watcher experienced an internal error: " + e.GetException.ToString, 0)
    End Sub

    ''' <summary>
    ''' Raising is switched off before Dispose, and the field is cleared in every case, so a second
    ''' call finds Nothing and does nothing more.
    ''' </summary>
    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
        If FileWatcher IsNot Nothing Then
            FileWatcher.EnableRaisingEvents = False
            FileWatcher.Dispose()
        End If
        FileWatcher = Nothing
    End Sub

    Public Sub Init() Implements IEventProcess.Init
    End Sub

    ''' <summary>
    ''' Path, Filter and subdirectory mode are set and every handler attached before
    ''' EnableRaisingEvents, so no event can arrive before its handler is in place. The
    ''' FileSystemWatcher.Path setter throws ArgumentException for a folder that does not exist;
    ''' that exception is not caught here.
    ''' </summary>
    Public Sub StartWatcher() Implements IEventProcess.StartWatcher
        Log.ConsoleOut(LogTypes.Information, "[StartWatcher][" & TriggerClass.Id & "]FileSystemTrigger.StartWatcher()", 5)
        FileWatcher = New FileSystemWatcher()

        If TriggerOptions.Contains("FileMask") Then
            FileWatcher.Filter = TriggerOptions("FileMask")
        Else
            ' With no FileMask option every file name matches.
            FileWatcher.Filter = "*.*"
        End If

        FileWatcher.Path = TriggerOptions("FilePath")

        ' The subdirectory option must equal "True" exactly; any other value or a missing key
        ' watches only the top folder.
        If TriggerOptions.Contains("WatchSubdirectories") AndAlso TriggerOptions("WatchSubdirectories") = True.ToString Then
            FileWatcher.IncludeSubdirectories = True
        Else
            FileWatcher.IncludeSubdirectories = False
        End If

        AddHandler FileWatcher.Changed, AddressOf OnEventChanged
        AddHandler FileWatcher.Created, AddressOf OnEventChanged
        AddHandler FileWatcher.Deleted, AddressOf OnEventDeleted
        AddHandler FileWatcher.Renamed, AddressOf OnEventRenamed
        AddHandler FileWatcher.Error, AddressOf OnError
        FileWatcher.EnableRaisingEvents = True
    End Sub
End Class
End Namespace
