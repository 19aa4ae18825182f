Namespace VisualCron

<Serializable()>
Public Class TaskClass

    Public Enum TaskT
        PSTASK_EXECUTE
        PSTASK_TYPE_ARCHIVE
        PSTASK_TYPE_COPYFILES
        PSTASK_TYPE_FTP
        PSTASK_TYPE_HTTP
        PSTASK_TYPE_KILL
        PSTASK_TYPE_SENDKILL
        PSTASK_TYPE_SQL
        PSTASK_TYPE_PGP
        PSTASK_TYPE_WAIT
        PSTASK_TYPE_CREATEFOLDER
        PSTASK_TYPE_RENAMEFILE
        PSTASK_TYPE_FILEREAD
        PSTASK_TYPE_FILEWRITE
        PSTASK_TYPE_FILETOUCH
        PSTASK_TYPE_CREATEFILE
        PSTASK_TYPE_DELETEFILE
        PSTASK_TYPE_RENAMEFOLDER
        PSTASK_TYPE_EXCEPTIONSRESETTIMINGS
        PSTASK_TYPE_PING
        PSTASK_TYPE_GRP_EMAIL
        PSTASK_TYPE_SSH
        PSTASK_TYPE_HIBERNATE
        PSTASK_TYPE_LBL_LOCKWORKSTATION
        PSTASK_TYPE_LOGOFF
        PSTASK_TYPE_LBL_RESTART
        PSTASK_TYPE_SHUTDOWN
        PSTASK_TYPE_STANDBY
        PSTASK_TYPE_UNLOCK
        PSTASK_TYPE_LBL_WAKEUP
        PSTASK_TYPE_WAKEUPONLAN
        PSTASK_TYPE_CONTROLMONITOR
        PSTASK_TYPE_STARTSERVICE
        PSTASK_TYPE_RESTARTSERVICE
        PSTASK_TYPE_STOPSERVICE
        PSTASK_TYPE_EXECUTESSISPACKAGE
        PSTASK_TYPE_EXECUTEDTSPACKAGE
        PSTASK_TYPE_REMOTECALL
        PSTASK_TYPE_REMOTECHECK
        PSTASK_TYPE_PRINTDOCUMENT
        PSTASK_TYPE_JOBSKCONTROL
        PSTASK_TYPE_DESKTOPMACRO
        PSTASK_TYPE_PLAYSOUND
        PSTASK_TYPE_EDITREGISTRY
        PSTASK_TYPE_DESKTOP_NOTIFIER
        PSTASK_TYPE_LBL_REMOVEVARIABLE
        PSTASK_TYPE_LBL_SETVARIABLE
    End Enum

    Dim strId As String
    Dim strJobId As String
    Dim strName As String
    Dim intOrder As Integer
    Dim objTaskType As TaskClass.TaskT
    Dim objStats As New TaskStatsClass
    Dim bolStoreSTDOut As Boolean
    Dim bolStoreSTDErr As Boolean
    Dim objExecute As New TaskExecuteClass
    Dim intCodePage As Integer

    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property JobId() As String
        Get
            Return Me.strJobId
        End Get
        Set(ByVal Value As String)
            Me.strJobId = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal Value As String)
            Me.strName = Value
        End Set
    End Property
    Public Property Order() As Integer
        Get
            Return Me.intOrder
        End Get
        Set(ByVal Value As Integer)
            Me.intOrder = Value
        End Set
    End Property
    Public Property TaskType() As TaskClass.TaskT
        Get
            Return Me.objTaskType
        End Get
        Set(ByVal Value As TaskClass.TaskT)
            Me.objTaskType = Value
        End Set
    End Property
    Public Property Stats() As TaskStatsClass
        Get
            Return Me.objStats
        End Get
        Set(ByVal Value As TaskStatsClass)
            Me.objStats = Value
        End Set
    End Property
    Public Property StoreSTDOut() As Boolean
        Get
            Return Me.bolStoreSTDOut
        End Get
        Set(ByVal Value As Boolean)
            Me.bolStoreSTDOut = Value
        End Set
    End Property
    Public Property StoreSTDErr() As Boolean
        Get
            Return Me.bolStoreSTDErr
        End Get
        Set(ByVal Value As Boolean)
            Me.bolStoreSTDErr = Value
        End Set
    End Property
    Public Property Execute() As TaskExecuteClass
        Get
            Return Me.objExecute
        End Get
        Set(ByVal Value As TaskExecuteClass)
            Me.objExecute = Value
        End Set
    End Property
    Public Property CodePage() As Integer
        Get
            Return Me.intCodePage
        End Get
        Set(ByVal Value As Integer)
            Me.intCodePage = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
