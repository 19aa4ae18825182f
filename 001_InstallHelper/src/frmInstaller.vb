' Prepares a migration from the VisualCron3 Windows service to VisualCron4 and runs it when the
' user presses Proceed. On load, the form reads the VisualCron3 executable path from WMI and
' derives both settings folders from the two service paths. The Proceed handler runs the steps the
' user has checked in a fixed order: stop VC3, disable it, kill clients, copy settings, uninstall
' VC3, and start VC4. Each step has its own error handler, so a failing step is logged and
' reported and the remaining steps still run.
Imports System.Management
Imports System.ServiceProcess
Imports Microsoft.Win32

Public Class frmInstaller
    Public PathToService3Exe As String
    ''' <summary>
    ''' SetFolders reads this field during Load, so it has to hold the VisualCron4 executable path
    ''' before the form is shown.
    ''' </summary>
    Public PathToService4Exe As String

    ''' <summary>
    ''' These are derived in SetFolders; for example, an exe path of "C:\A\svc.exe" gives the folder
    ''' "C:\A" and the settings folder "C:\A\settings".
    ''' </summary>
    Dim vc4folder, vc3folder, vc3settingsfolder, vc4settingsfolder As String
    ''' <summary>
    ''' SetPath must run before SetFolders because the folders are derived from the path it sets; an
    ''' error in either is only shown to the user, leaving the folders unset.
    ''' </summary>
    Private Sub frmInstaller_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True
        Try
            SetPath()
            SetFolders()
        Catch ex As Exception
            MsgBox("Unhandled error: " + ex.ToString)
        End Try
    End Sub

    Private Sub SetPath()
        Dim options As New ConnectionOptions()
        options.Impersonation = ImpersonationLevel.Impersonate

        Dim scope As New ManagementScope("root\CIMV2", options)
        scope.Connect()

        'Query the service exe file
        Dim service As New ManagementObject("Win32_Service.Name='VisualCron3'")
        Dim methodParameters As ManagementBaseObject = service.GetMethodParameters("Change")
        ' PathName may be quoted when the path contains spaces, so every double quote is stripped
        ' to leave a plain path for Path.GetDirectoryName.
        Me.PathToService3Exe = service("PathName").ToString.Replace("""", "")
    End Sub

    Private Sub SetFolders()
        Try
            vc3folder = IO.Path.GetDirectoryName(PathToService3Exe)
            vc4folder = IO.Path.GetDirectoryName(PathToService4Exe)
            vc3settingsfolder = vc3folder + "\settings"
            vc4settingsfolder = vc4folder + "\settings"
        Catch ex As Exception
            MsgBox("Could not copy VC3 settings to VC4 directory! " + ex.ToString)
        End Try
    End Sub

    Private Sub CopySettings()
        'Only copy files if vc4\settings is empty
        If (IO.Directory.Exists(vc4settingsfolder) AndAlso IO.Directory.GetFiles(vc4settingsfolder).Length = 0) Then
            For Each tmpFileName As String In IO.Directory.GetFiles(vc3settingsfolder)
                ' Only top-level files are copied, not subfolders, and each keeps its file name,
                ' with overwrite enabled.
                IO.File.Copy(tmpFileName, vc4settingsfolder + "\" + IO.Path.GetFileName(tmpFileName), True)
            Next
        End If
    End Sub

    Private Sub btnProceed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProceed.Click
        btnProceed.Enabled = False

        Try
            If (chkStopVisualCron3Service.Checked) Then
                Dim sc As New ServiceController("VisualCron3", ".")
                If (sc.Status = ServiceControllerStatus.Running) Then
                    sc.Stop()
                    ' This blocks until the service reports Stopped, with no timeout, so the later
                    ' steps do not work on files of a running VC3 service.
                    sc.WaitForStatus(ServiceControllerStatus.Stopped)
                End If
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in StopVisualCron3Service, err: " + ex.ToString)
            MsgBox("An error occured while trying to stop the VisualCron 3 service. Please try to do this manually before pressing OK.", , "Error")
        End Try
        ' The progress bar moves after each step and reaches 100 after the last.
        progMove.Value = 20

        Try
            If (chkDisableVisualCron3Service.Checked) Then
                DisableVC3Service()
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in DisableVisualCron3Service, err: " + ex.ToString)
            MsgBox("An error occured while trying to disable the VisualCron 3 service. Please try to do this manually before pressing OK.", , "Error")
        End Try
        progMove.Value = 40

        Try
            If (chkKillClient.Checked) Then
                KillAllClients()
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in KillClient, err: " + ex.ToString)
            MsgBox("An error occured while trying to terminate clients. Please try to do this manually before pressing OK.", , "Error")
        End Try
        progMove.Value = 60

        Try
            If (chkCopySettings.Checked) Then
                CopySettings()
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in CopySettings, err: " + ex.ToString)
            MsgBox("An error occured while trying to copy settings. Please try to do this manually before pressing OK.", , "Error")
        End Try

        progMove.Value = 80

        Try
            If (chkUninstallVisualCron3.Checked) Then
                UninstallVisualCron3()
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in UninstallVisualCron3, err: " + ex.ToString)
            MsgBox("An error occured while trying to uninstall VisualCron 3. Please try to do this manually before pressing OK.", , "Error")
        End Try
        progMove.Value = 90

        Try
            If (chkStartVC4Service.Checked) Then
                Dim sc As New ServiceController("VisualCron4", ".")
                ' Start returns without waiting for the service to reach Running.
                sc.Start()
            End If
        Catch ex As Exception
            EventLog.WriteEntry("Application", "Error in StartVC4Services, err: " + ex.ToString)
            MsgBox("An error occured while trying to start VC4 service. Please try to do this manually before pressing OK.", , "Error")
        End Try
        progMove.Value = 100
        Me.Close()
    End Sub

    Private Sub UninstallVisualCron3()
        Dim sUninstallString As String = String.Empty
        Dim hklm As RegistryKey = Registry.LocalMachine
        Dim uninstallKeys As RegistryKey = hklm.OpenSubKey( _
            "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall", False)
        Dim myApp As RegistryKey

        ' The subkeys are scanned in registry order and the first one whose DisplayName contains
        ' "VisualCron 3" wins. A missing DisplayName becomes an empty string, which never matches.
        For Each subKeyName As String In uninstallKeys.GetSubKeyNames
            myApp = uninstallKeys.OpenSubKey(subKeyName, False)
            Dim sName As String = CType(myApp.GetValue("DisplayName", _
                String.Empty), String)
            If sName.Contains("VisualCron 3") Then
                sUninstallString = CType(myApp.GetValue( _
                    "UninstallString", String.Empty), String)
                ' The product code is taken from the first "{" to the end, so "MsiExec.exe /I{X}"
                ' becomes "{X}" and the command becomes "/x {X}". With no brace, IndexOf returns
                ' -1 and Substring throws, which the Proceed handler reports.
                Dim productCodeStart As Integer = sUninstallString.IndexOf("{")
                sUninstallString = sUninstallString.Substring(productCodeStart, _
                    sUninstallString.Length - productCodeStart)
                myApp.Close()
                Exit For
            End If
            myApp.Close()
        Next
        uninstallKeys.Close()
        If Not sUninstallString = String.Empty Then
            Dim procInfo As New ProcessStartInfo()
            procInfo.FileName = "msiexec.exe"
            procInfo.Arguments = "/x " + sUninstallString
            procInfo.UseShellExecute = False

            ' msiexec runs asynchronously, so the VC4 service may start before the uninstall
            ' finishes.
            Process.Start(procInfo)
        End If
    End Sub

    Private Sub KillAllClients()
        ' The name is matched without the ".exe" extension, and every matching process is killed
        ' immediately.
        For Each p As Process In Process.GetProcessesByName("VisualCronClient")
            p.Kill()
        Next
    End Sub

    Private Sub DisableVC3Service()
        Dim outParams As ManagementBaseObject
        Dim options As New ConnectionOptions()
        options.Impersonation = ImpersonationLevel.Impersonate

        Dim scope As New ManagementScope("root\CIMV2", options)
        scope.Connect()
        Dim service As New ManagementObject("Win32_Service.Name='VisualCron3'")
        Dim methodParameters As ManagementBaseObject = service.GetMethodParameters("Change")

        ' Only StartMode is set; the Change method leaves parameters that are left null unchanged
        ' on the service.
        methodParameters("StartMode") = "Disabled"
        outParams = service.InvokeMethod("Change", methodParameters, Nothing)
        ' A nonzero ReturnValue from Win32_Service.Change means failure. It is turned into an
        ' exception so the Proceed handler logs it and shows it to the user.
        If CInt(outParams("ReturnValue")) <> 0 Then
            Throw New Exception("Win32_Service.Change returned " + outParams("ReturnValue").ToString)
        End If

    End Sub
End Class
