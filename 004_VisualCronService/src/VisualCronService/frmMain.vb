' Declares frmMain's shared Reminders list, one list for all instances of the form.
Namespace VisualCronService
Partial Public Class frmMain

#Region "Fields"

#End Region

#Region "Properties"

    Shared Reminders As New System.Collections.ArrayList

#End Region

#Region "Methods"

#End Region

End Class
End Namespace
