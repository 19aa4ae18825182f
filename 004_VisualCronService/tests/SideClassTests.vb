Imports System.Xml.Serialization

' Classes of the other folders that the running service joins: the network-credential store
' (CredentialManagement/CredentialStore), which the start fills and the HTTP task reads.
Public Class SideClassTests

    Shared ReadOnly CredentialsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "settings", "networkcredentials.xml")

    Private Shared Function Credential(ByVal id As String, ByVal user As String, ByVal domain As String) As NetworkCredentialClass
        Return New NetworkCredentialClass With {.Id = id, .UserName = Text.Encoding.Unicode.GetBytes(user),
            .PassWord = Text.Encoding.Unicode.GetBytes("pw"), .Domain = Text.Encoding.Unicode.GetBytes(domain)}
    End Function

    ' Runs the service's start (no socket server) and stops its threads again; returns the new log lines.
    Private Shared Function RunStartup() As String
        Main.Translation = New VisualCronAPI.Babel.Functions
        JobAPI.Jobs.Clear()
        SettingsAPI.NetworkCredentials.Clear()
        Dim from As Integer = LogAPI.ArrLog.Count
        Main.Startup()
        Main.StopService()
        SyncLock LogAPI.ArrLog
            Return String.Join(vbLf, LogAPI.ArrLog.ToArray().Skip(from))
        End SyncLock
    End Function

    <Fact>
    Public Sub StartLoadsStoredCredentialsWhereTheTasksLookThemUp()
        Directory.CreateDirectory(Path.GetDirectoryName(CredentialsFile))
        Using w As New StreamWriter(CredentialsFile)
            Dim creds As NetworkCredentialClass() = {Credential("web", "old", "LAB"), Credential("db", "sa", "SQL"), Credential("web", "svc", "LAB")}
            Dim s As New XmlSerializer(creds.GetType)
            s.Serialize(w, creds)
        End Using
        Dim log As String = RunStartup()
        Assert.Contains("Loaded: 2 network credential(s)", log)
        ' A later entry with the same Id replaces the first.
        Assert.Equal("svc@LAB", CredentialManagement.CredentialStore.DescribeCredential("web"))
        Assert.Equal("Could not find network credential", CredentialManagement.CredentialStore.DescribeCredential("ftp"))
        Assert.Same(SettingsAPI.NetworkCredentials("db"), CredentialManagement.CredentialStore.FindCredential("db"))
        File.Delete(CredentialsFile)
    End Sub

    <Fact>
    Public Sub UnreadableCredentialsFileIsLoggedAndTheStartGoesOn()
        Directory.CreateDirectory(Path.GetDirectoryName(CredentialsFile))
        File.WriteAllText(CredentialsFile, "<ArrayOfNetworkCredentialClass><NetworkCredentialClass>")
        Dim log As String = RunStartup()
        File.Delete(CredentialsFile)
        Assert.Contains("Error loading network credentials", log)
        Assert.Empty(SettingsAPI.NetworkCredentials)
        Assert.Contains("Startup finished", log)
    End Sub

End Class
