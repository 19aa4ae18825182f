' Event processor type built on the shared event-processing base class and interface, with one
' list held for the whole process.
Imports Definitions
Imports Babel
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Security
Imports System.Security.Permissions

Namespace VisualCronService

''' <summary>
''' Both demands require full trust from any code that links to or inherits this class.
''' </summary>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")> _
<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")> _
Public Class EventEventLogClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess
	Private Shared eventLogWatchers As New ArrayList()
End Class 'EventEventLogClass
End Namespace
