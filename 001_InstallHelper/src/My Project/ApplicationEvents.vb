Namespace My
    Partial Friend Class MyApplication
        ' The installer passes the path of the version 4 service program as the first argument.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            frmInstaller.PathToService4Exe = e.CommandLine(0)
        End Sub
    End Class
End Namespace
