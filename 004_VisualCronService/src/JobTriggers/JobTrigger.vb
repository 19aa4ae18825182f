' Reacts to a finished job: VisualCronCore_JobOnComplete passes the job to OnJobCompleted, which
' logs the job name and calls CheckTrigger. CheckTrigger creates a trigger result bound to
' FireTrigger without adding any variables from the job.
Imports VisualCron

Namespace JobTriggers

Friend Class JobTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    Private Sub OnJobCompleted(ByVal job As JobClass)
        Log.ConsoleOut(LogTypes.Information, "[OnJobCompleted][" & Me.TriggerClass.Id & "]Job complete: " & job.Name & ".", 3)
        CheckTrigger(job)
    End Sub

    ''' <summary>
    ''' The result is created and returned.
    ''' </summary>
    Private Function CheckTrigger(ByVal job As JobClass) As TriggerResultClass
        Log.ConsoleOut(LogTypes.Information, "[CheckTrigger][" & Me.TriggerClass.Id & "]Creating TriggerResult", 3)
        Dim triggerresult As New TriggerResultClass(AddressOf FireTrigger, True)
        Log.ConsoleOut(LogTypes.Information, "[CheckTrigger][" & Me.TriggerClass.Id & "]Adding trigger to collection", 3)
        Return triggerresult
    End Function

    Public Sub FireTrigger() Implements IEventProcess.FireTrigger
    End Sub


    Private Sub VisualCronCore_JobOnComplete(ByVal job As JobClass)
        OnJobCompleted(job)
    End Sub

    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
    End Sub

    Public Sub Init() Implements IEventProcess.Init
    End Sub

    Public Sub StartWatcher() Implements IEventProcess.StartWatcher
    End Sub
End Class
End Namespace
