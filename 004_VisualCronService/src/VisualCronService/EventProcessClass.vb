' Event processor type deriving from the shared event-processing base and interface.
Imports Definitions
Imports Babel
Imports System.ComponentModel.Design
Imports System.Net.Mail
Imports System.Security
Imports System.Management
Imports System.Security.Permissions

Namespace VisualCronService
Public Class EventProcessClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess
	''' <summary>
	''' One list shared across every instance.
	''' </summary>
	Private Shared processWatchers As New ArrayList()
End Class 'EventProcessClass
End Namespace
