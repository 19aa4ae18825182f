' Watches WMI events for service changes through the Namespace and Query options. StartWatcher
' connects the scope, builds the ManagementEventWatcher, attaches EventArrived and starts it.
' EventArrived passes each event object to CheckTrigger and logs exceptions. EndWatcher stops and
' disposes the watcher.
Imports System.Management
Imports System.Security.Permissions
Imports System.ServiceProcess
Imports VisualCron

Namespace WmiServiceTriggers

<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")>
Friend Class WmiServiceTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    Public WithEvents Watcher As ManagementEventWatcher
#Region "Functions/Subs"

    Private Sub CheckTrigger(ByVal source As ManagementBaseObject)
    End Sub

    ''' <summary>
    ''' Takes the event object and a ServiceControllerStatus, and returns Nothing for any input.
    ''' </summary>
    Private Function GetTriggerVariables(ByVal source As ManagementBaseObject, ByVal sc As ServiceControllerStatus) As TriggerResultClass
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Exceptions from CheckTrigger are logged at level 1 and not rethrown.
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

    ''' <summary>
    ''' The watcher is stopped before it is disposed, and the field is cleared in every case, so
    ''' repeated calls are harmless.
    ''' </summary>
    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
        If Watcher IsNot Nothing Then
            Watcher.Stop()
            Watcher.Dispose()
        End If
        Watcher = Nothing
    End Sub


    Public Sub Init() Implements IEventProcess.Init
    End Sub

    ''' <summary>
    ''' A missing Namespace option, a failed connect or a bad query is logged, not rethrown. A
    ''' missing Namespace goes through the same catch as the other failures.
    ''' </summary>
    Public Sub StartWatcher() Implements IEventProcess.StartWatcher
        Try
            If TriggerOptions.Contains("Namespace") Then
                Dim scope As New ManagementScope(TriggerOptions("Namespace"))
                scope.Connect()
                Dim query As New EventQuery(TriggerOptions("Query"))
                Watcher = New ManagementEventWatcher(scope, query)
                AddHandler Watcher.EventArrived, AddressOf EventArrived
                Watcher.Start()
            Else
                Throw New System.Exception("[StartWatcher]No namespace attribute found in option collection")
            End If
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[" & Me.GetType.ToString & "][StartWatcher]Exception: " & Exp.ToString, 1)
        End Try
    End Sub

End Class

End Namespace
