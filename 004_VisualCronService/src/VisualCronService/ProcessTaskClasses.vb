#Region "Imports"
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO.Compression
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Definitions

#End Region

Namespace VisualCronService
Partial Public Class ProcessTaskExecuteClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private ExecuteProcess As System.Diagnostics.Process
    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

#End Region

End Class
Partial Public Class ProcessTaskHTTPClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Dim WebReq As System.Net.HttpWebRequest
    Private Disposed As Boolean

#End Region

#Region "Methods"
#End Region

End Class
Partial Public Class ProcessTaskKillClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

#End Region

#Region "Methods"
#End Region

End Class

Partial Public Class ProcessTaskSendKeysClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private Disposed As Boolean

    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

#End Region

#Region "Methods"
#End Region

#Region "Classes, Enums"
#End Region

End Class

Partial Public Class ProcessTaskSQLClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

#End Region

#Region "Properties"

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private stpWatch As System.Diagnostics.Stopwatch
    Private RunSQLComm As OdbcCommand
    Private RunSQLOleDbComm As OleDbCommand

    Private Disposed As Boolean

#End Region

#Region "Methods"

#End Region


End Class

Partial Public Class ProcessTaskCopyFilesClass
    Inherits TaskFoundationClass
    Implements ITaskProcess
    Implements IDisposable

#Region "Fields"

    Shared ProcessTaskList As New ArrayList

    Private TaskTimer As System.Threading.Timer
    Private TimeOutCallBack As System.Threading.TimerCallback
    Private _timeout As System.TimeSpan
    Private impModal As ImpersonationClass
    Private CurrentFile As String
    Private stpWatch As System.Diagnostics.Stopwatch
    Private OutputLog As System.Text.StringBuilder
    Private ErrorLog As System.Text.StringBuilder
    Private Disposed As Boolean

#End Region

#Region "Methods"

#End Region

End Class
End Namespace
