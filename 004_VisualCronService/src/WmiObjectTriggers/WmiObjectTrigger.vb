' Watches a WMI namespace for events matching a configured query and passes each one to
' CheckTrigger. StartWatcher reads the Namespace and Query options, connects the scope, creates
' the ManagementEventWatcher, attaches EventArrived and starts it. EndWatcher reverses those
' steps.
Imports System.Management
Imports System.Security.Permissions
Imports VisualCron

Namespace WmiObjectTriggers

''' <summary>
''' LinkDemand and InheritanceDemand require full trust from direct callers and from derived
''' classes.
''' </summary>
<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")>
Friend Class WmiObjectTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    Public WithEvents Watcher As ManagementEventWatcher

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
    ''' Logs any exception from CheckTrigger and returns normally.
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
    ''' Detaches the handler, stops, disposes and clears the watcher; a second call finds Nothing
    ''' and does nothing.
    ''' </summary>
    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
        If Watcher IsNot Nothing Then
            RemoveHandler Watcher.EventArrived, AddressOf EventArrived
            Watcher.Stop()
            Watcher.Dispose()
            Watcher = Nothing
        End If
    End Sub


    Public Sub Init() Implements IEventProcess.Init
    End Sub

    ''' <summary>
    ''' The scope is connected before the watcher is built, so a bad namespace fails here. The
    ''' handler is attached before Start so no event is missed. Every failure, including a missing
    ''' Namespace option, is only logged, and callers cannot tell that the watcher did not start. If
    ''' Start throws, Watcher is already assigned with its handler attached.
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
                ' Throwing here sends a missing namespace through the same log path as connection
                ' errors.
                Throw New System.Exception("[StartWatcher]No namespace attribute found in option collection")
            End If
        Catch Exp As Exception
            Log.ConsoleOut(LogTypes.Error, "[" & Me.GetType.ToString & "][StartWatcher]Exception: " & Exp.ToString, 1)
        End Try
    End Sub

End Class

End Namespace
