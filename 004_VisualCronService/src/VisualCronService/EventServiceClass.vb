' Event processor type deriving from the shared event-processing base and interface.
Imports Definitions
Imports Babel
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.Permissions
Imports System.ServiceProcess

Namespace VisualCronService
''' <summary>
''' Linking and inheriting code must both hold full trust for these demands to pass.
''' </summary>
<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")> _
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")> _
Public Class EventServiceClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess

	''' <summary>
	''' Shared across instances.
	''' </summary>
	Private Shared serviceWatchers As New ArrayList()
End Class 'EventServiceClass
End Namespace
