' Declares an empty EmailAPI class and imports the OpenSmtp mail namespaces.
Imports OpenSmtp.Mail
Imports OpenSmtp.Mime
Imports OpenSmtp
Imports System.Security


Namespace VisualCronService
Public Class EmailAPI

#Region "Fields"

#End Region

End Class

End Namespace
