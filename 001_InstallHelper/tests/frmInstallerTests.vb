Imports System.Reflection

' Needs DISPLAY (Xvfb) and MONO_IOMAP=all: the form builds its folders with backslashes.
' The form shows a message box where a Windows step fails; Answer presses OK on each, as a user would,
' and counts them.
Public Class frmInstallerTests
    Private Shared Function Answer(f As frmInstaller, act As Action) As Integer
        Dim boxes As Integer = 0
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each o As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If o IsNot f Then boxes += 1 : o.Close()
                               Next
                           End Sub
        t.Start()
        act()
        t.Dispose()
        Return boxes
    End Function

    Private Shared Sub CallStep(f As frmInstaller, name As String)
        GetType(frmInstaller).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
    End Sub

    Private Shared Function Folders(v4HasFile As Boolean) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "v3", "settings"))
        Directory.CreateDirectory(Path.Combine(root, "v4", "settings"))
        File.WriteAllText(Path.Combine(root, "v3", "settings", "jobs.xml"), "<jobs/>")
        If v4HasFile Then File.WriteAllText(Path.Combine(root, "v4", "settings", "own.xml"), "<own/>")
        Return root
    End Function

    <Fact>
    Public Sub ScreenOpensWithNoticeAndIcon()
        Dim f As New frmInstaller()
        ' Looking up the version 3 service by WMI fails here, and Load shows its message.
        Assert.Equal(1, Answer(f, AddressOf f.Show))
        Assert.True(f.Visible)
        Assert.StartsWith("The settings of version 3", f.Controls("grpMove").Controls("lblInfo").Text)
        Assert.NotNull(f.Icon)
        f.Close()
    End Sub

    <Fact>
    Public Sub ProceedRunsTheStepsTerminatesClientsAndCloses()
        Dim client As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "VisualCronClient")
        Directory.CreateDirectory(Path.GetDirectoryName(client))
        File.Copy("/bin/sleep", client)
        Dim p As Process = Process.Start(client, "60")
        Dim f As New frmInstaller()
        Answer(f, AddressOf f.Show)
        Dim bar = CType(f.Controls("grpMove").Controls("progMove"), ProgressBar)
        ' Stopping, disabling, uninstalling and starting are Windows host calls: each fails here with its own message.
        Assert.Equal(4, Answer(f, AddressOf CType(f.Controls("grpMove").Controls("btnProceed"), Button).PerformClick))
        Assert.True(p.WaitForExit(5000))
        Assert.Equal(100, bar.Value)
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub CopySettingsFillsAnEmptyVersion4Folder()
        Dim root As String = Folders(False)
        Dim f As New frmInstaller With {.PathToService3Exe = Path.Combine(root, "v3", "svc.exe"), .PathToService4Exe = Path.Combine(root, "v4", "svc.exe")}
        CallStep(f, "SetFolders")
        CallStep(f, "CopySettings")
        Assert.Equal("<jobs/>", File.ReadAllText(Path.Combine(root, "v4", "settings", "jobs.xml")))
    End Sub

    <Fact>
    Public Sub CopySettingsLeavesAFilledVersion4FolderAlone()
        Dim root As String = Folders(True)
        Dim f As New frmInstaller With {.PathToService3Exe = Path.Combine(root, "v3", "svc.exe"), .PathToService4Exe = Path.Combine(root, "v4", "svc.exe")}
        CallStep(f, "SetFolders")
        CallStep(f, "CopySettings")
        Assert.Equal({"own.xml"}, Directory.GetFiles(Path.Combine(root, "v4", "settings")).Select(AddressOf Path.GetFileName))
    End Sub
End Class
