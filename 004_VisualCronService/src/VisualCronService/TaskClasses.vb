#Region "Imports"
Imports System.IO.Compression
Imports Definitions
#End Region

Namespace VisualCronService
Public Class Email
    Inherits EmailClass


#Region "Fields"

#End Region

#Region "Properties"

    Public Property Start As Boolean
    Private SendActive, isEndWatchRunning As Boolean


    Public Property Executed As Date
    Private nextNotify As DateTime


    Public Attachments As List(Of AttachmentClass)

    Private Attempts As Integer

    Public Property HashCode As Integer
    Public Property IsTestMail As Boolean

#End Region

#Region "Methods"
#End Region

End Class

Public Class ThreadLogClass
#Region "Fields"
#End Region

#Region "Properties"

    Public Value, JobId, TaskId As String

#End Region
End Class

Public Class ThreadRunJobClass
#Region "Fields"
#End Region

#Region "Properties"
#End Region
End Class

Partial Public Class EventFoundationClass
    Implements IDisposable

#Region "Fields"

    Shared _triggerevents As New ArrayList
    Private Disposed As Boolean

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

#End Region

End Class

Public Class ZipAPI

#Region "Methods"

#End Region

End Class

<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust"), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.InheritanceDemand, Name:="FullTrust")> _
Public Class EventManagerClass

#Region "Methods"

#End Region

End Class

End Namespace
