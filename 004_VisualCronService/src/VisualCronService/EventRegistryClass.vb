' Event processor type deriving from the shared event-processing base and interface.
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
''' Code linking to or inheriting this class must hold full trust.
''' </summary>
<PermissionSet(SecurityAction.InheritanceDemand, Name:="FullTrust")> _
<PermissionSet(SecurityAction.LinkDemand, Name:="FullTrust")> _
Public Class EventRegistryClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess
	''' <summary>
	''' Shared by all instances.
	''' </summary>
	Private Shared registryWatchers As New ArrayList()
End Class 'EventRegistryClass
End Namespace
