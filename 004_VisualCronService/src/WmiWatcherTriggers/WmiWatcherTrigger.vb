' Declares a WMI trigger with a private WithEvents watcher and full-trust demands on callers and
' subclasses. CheckTrigger takes a property collection. EventArrived and the IEventProcess members
' sit in the same region.
Imports System.Management
Imports System.Security.Permissions
Imports VisualCron

Namespace WmiWatcherTriggers

<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")>
Friend Class WmiWatcherTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    ''' <summary>
    ''' Declared WithEvents, so Handles clauses on this class could bind to its events.
    ''' </summary>
    Private WithEvents Watcher As ManagementEventWatcher

#Region "Functions/Subs"

    Private Sub CheckTrigger(ByVal prop As PropertyDataCollection)
    End Sub

    Private Sub EventArrived(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
    End Sub

    Public Sub FireTrigger() Implements IEventProcess.FireTrigger
    End Sub

    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
    End Sub

    Public Sub Init() Implements IEventProcess.Init
    End Sub

    Public Sub StartWatcher() Implements IEventProcess.StartWatcher
    End Sub
#End Region

End Class

End Namespace
