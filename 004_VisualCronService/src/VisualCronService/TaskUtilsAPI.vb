' Declares the notification classes, each derived from NotificationFoundationClass with a private
' Fail flag, and the binding to the Windows PlaySound call used for sound.
#Region "Imports"

Imports System.Security.Permissions


Imports System.Security.Cryptography

#End Region
Namespace VisualCronService
Partial Public Class NotificationEmailClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Private Fail As Boolean

#End Region

End Class

Partial Public Class NotificationFileClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Private Fail As Boolean

#End Region

#Region "Methods"

#End Region


End Class

Partial Public Class NotificationSQLClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Dim impModal As ImpersonationClass
    Private Fail As Boolean

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#End Region

End Class
Partial Public Class NotificationEventLogClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Private Fail As Boolean

#End Region

End Class
Partial Public Class NotificationPopupClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Private Fail As Boolean

#End Region

End Class
Partial Public Class NotificationSysLogClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    Private Fail As Boolean

#End Region

End Class
Partial Public Class NotificationPlaySoundClass
    Inherits NotificationFoundationClass
    Implements IDisposable

#Region "Fields"

    ''' <summary>
    ''' With Filename the name is a file to play; the flags combine with Or, and Async returns at
    ''' once while Sync returns only when the sound ends.
    ''' </summary>
    Private Declare Function PlaySound Lib "winmm.dll" (ByVal lpszName As String, ByVal hModule As IntPtr, _
   ByVal dwFlags As PlaySoundFlags) As Integer
    Private Enum PlaySoundFlags
        Sync = &H0
        Async = &H1
        Filename = &H20000
        Resource = &H40004
    End Enum

    Private Fail As Boolean

#End Region

#Region "Methods"
#End Region


End Class

Public Class NotificationFoundationClass

#Region "Fields"


    ''' <summary>
    ''' Matches a name of one or more word characters between colons, such as :JobName:; "::" does
    ''' not match.
    ''' </summary>
    Const NotificationVariableMatch As String = ":\w{1,}:"

#End Region

End Class

End Namespace
