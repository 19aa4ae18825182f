' Stand-in for the licensed third-party "run as another user" component that the service
' initialises at start with its licence key (Main.Startup: RunAs.Init(key)). The component
' itself can't be had; this keeps the key it was handed and nothing more.
Public Class RunAs

    Private Shared _licenseKey As String

    Public Shared Sub Init(ByVal licenseKey As String)
        _licenseKey = licenseKey
    End Sub

End Class
