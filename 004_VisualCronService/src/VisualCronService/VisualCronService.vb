' Hosts the program as a Windows service: the constructor names it, a start request hands
' StartService to a new thread through a private event, and a stop request calls StopService
' directly.
Imports Babel
Imports System.ComponentModel.Design
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.ServiceProcess
Imports System.Web.Mail


Namespace VisualCronService
Public Class VisualCronService
	Inherits ServiceBase
	Private Shared handlerList As ArrayList = New ArrayList()
	Private components As System.ComponentModel.IContainer
	Private Event EventStartup As StartupDelegate

	Public Sub New()
		' ServiceBase uses this name to identify the service to the service control manager.
		ServiceName = "VisualCronService"
	End Sub

	''' <summary>
	''' Starts the service on its own thread, so that the host gets its answer at once.
	''' </summary>
	Protected Overrides Sub OnStart(ByVal args() As String)
		' The handler is attached before the thread starts, so the event has a subscriber when it
		' is raised.
		AddHandler EventStartup, AddressOf StartService
		' A new thread is a foreground thread by default, so it keeps the process alive until
		' StartService returns.
		Dim startup As New System.Threading.Thread(Sub() RaiseEvent EventStartup())
		startup.Start()
	End Sub

	Protected Overrides Sub OnStop()
		' Runs on the calling thread, so it finishes before OnStop returns.
		StopService()
	End Sub

End Class 'VisualCronService
End Namespace
