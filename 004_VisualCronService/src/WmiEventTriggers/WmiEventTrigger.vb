' Handles WMI event notices for a trigger. EventArrived passes the arrived event object to
' CheckTrigger and logs any exception with the class name at level 1, so the error does not
' propagate back into the watcher. The watcher field is private and declared WithEvents.
Imports System.Management
Imports VisualCron

Namespace WmiEventTriggers


Friend Class WmiEventTrigger
	Inherits EventProcessFoundationClass
    Implements IEventProcess

    Private WithEvents Watcher As ManagementEventWatcher

#Region "Functions/Subs"

    Public Sub ApplyFilter(ByRef query As String)
    End Sub

    Private Sub CheckTrigger(ByVal source As ManagementBaseObject)

    End Sub


    Private Function GetTriggerVariables(ByVal source As ManagementBaseObject) As TriggerResultClass

        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Runs on the watcher's notification; every exception from CheckTrigger ends here.
    ''' </summary>
    Private Sub EventArrived(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
        Try
            CheckTrigger(e.NewEvent)
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[" & Me.GetType.ToString & "][EventArrived]Exception: " & Exp.ToString, 1)
        End Try
    End Sub

    Public Sub FireTrigger() Implements IEventProcess.FireTrigger
    End Sub

    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
    End Sub


    Public Sub Init() Implements IEventProcess.Init
    End Sub

    Public Sub StartWatcher() Implements IEventProcess.StartWatcher

    End Sub


End Class

End Namespace
