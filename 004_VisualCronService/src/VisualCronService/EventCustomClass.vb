' Event processor type built on the shared event-processing base class and interface.
Imports Definitions
Imports System.Runtime.InteropServices
Imports System.Collections
Imports System.Net.Mail
Imports System.Security
Imports System.Security.Permissions

Namespace VisualCronService

<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")> _
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")> _
Public Class EventCustomClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess
	''' <summary>
	''' Shared, so one list serves every instance in the process.
	''' </summary>
	Private Shared customWatchers As New ArrayList()


End Class
End Namespace
