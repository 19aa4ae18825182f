' Declares a WMI trigger whose CheckTrigger and GetTriggerVariables take a property collection
' rather than an event object. It keeps a public WithEvents watcher, and GetTriggerVariables
' returns Nothing for any input.
Imports System.Management
Imports System.Security.Permissions
Imports VisualCron

Namespace WmiPropertyTriggers

<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")>
Friend Class WmiPropertyTrigger
    Inherits EventProcessFoundationClass

    Implements IEventProcess

    Public WithEvents Watcher As ManagementEventWatcher

#Region "Functions/Subs"

    Private Sub CheckTrigger(ByVal prop As PropertyDataCollection)
    End Sub

    ''' <summary>
    ''' Returns Nothing for any collection.
    ''' </summary>
    Private Function GetTriggerVariables(ByVal prop As PropertyDataCollection) As TriggerResultClass
        Return Nothing
    End Function

#End Region

    Private Sub EventArrived(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
    End Sub

    Public Sub EndWatcher() Implements IEventProcess.EndWatcher
    End Sub

    Public Sub FireTrigger() Implements IEventProcess.FireTrigger
    End Sub

    Public Sub Init() Implements IEventProcess.Init
    End Sub

    Public Sub StartWatcher() Implements IEventProcess.StartWatcher
    End Sub

End Class

End Namespace
