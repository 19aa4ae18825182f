' Extends q.ResourceBase with an Initialize step and the IDisposable pattern, keeping a disposed
' flag that records whether release has happened.
Namespace Cleanup
Friend Class DisposableResource
    Inherits q.ResourceBase
    Implements IDisposable

    Private disposed As Boolean

    Public Sub Initialize()

    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
