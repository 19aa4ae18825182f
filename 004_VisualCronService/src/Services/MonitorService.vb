' Starts the process either as a Windows service or as a console window. Main registers the
' unhandled-exception handler, then runs MonitorService through ServiceBase.Run when the first
' argument matches a decoded marker. With no arguments it runs a ConsoleHost window under Windows
' Forms. The service lifecycle hands off to AppState: OnStart starts it, while both OnStop and
' OnShutdown call RestartServices.
Imports System.ServiceProcess
Imports StartupState
Imports Startup
Imports SessionState

Namespace Services

    Friend Class MonitorService
        Inherits ServiceBase

        Private components As System.ComponentModel.IContainer

        Private Event OnServiceRunning As AppState.ServiceRunningHandler

        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Stops the active session only on an explicit dispose, before the container and the base
        ''' class.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                SessionRegistry.ActiveSession.Stop()
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' The main entry point for the process
        <MTAThread()>
        Public Shared Sub Main(ByVal args As String())
            ' Registered first, so failures during startup are also reported.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppState.OnUnhandledException

            ' When arguments are present but the first one does not match, Main returns without
            ' starting anything.
            If args.Length > 0 Then
                If args(0) = NativeLoader.DecodeBase64Text("UwA=") Then
                    Dim ServicesToRun() As System.ServiceProcess.ServiceBase
                    ServicesToRun = New System.ServiceProcess.ServiceBase() {New MonitorService}
                    System.ServiceProcess.ServiceBase.Run(ServicesToRun)
                End If
            Else
                Dim monitorWindow As New ConsoleHost.ConsoleWindow()
                ' Blocks until the window closes.
                System.Windows.Forms.Application.Run(monitorWindow)
            End If
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.ServiceName = NativeLoader.DecodeBase64Text("VgBpAHMAdQBhAGwAQwByAG8AbgAzAA==")
        End Sub

        Protected Overrides Sub OnStart(ByVal args() As String)
            AppState.Start()
        End Sub

        Protected Overrides Sub OnStop()
            AppState.RestartServices()
        End Sub

        Protected Overrides Sub OnShutdown()
            AppState.RestartServices()
        End Sub

    End Class

End Namespace
