Namespace VisualCron

<Serializable()>
Public Class MessageClass

    Public Enum MType
        AddUpdateTimeExceptionCollection
        CertificateAdd
        CertificateDelete
        DeleteTimeException
        DeleteTimeExceptionCollection
        DistributedTaskStatus
        Login
        NotificationAddUpdate
        NotificationDelete
        PGPKeyRing_Add_Request
        Ping
        RemoveConditionSet
        Request
        RunTask
        SecUserAdd
        SecUserRemove
        Sync
        UpdateConditionSet
        VCKillProcess
        XmlEncodedMessage
        PGPKeyRing_Delete_Request
    End Enum

    Dim objMessageType As MessageClass.MType
    Dim strId As String
    Dim objXMLCommand As XMLCommandClass
    Dim objPing As PingClass
    Dim objLogin As LoginClass
    Dim objSync As SyncClass
    Dim objMessageRequest As MessageRequestClass
    Dim objTaskRun As TaskRunClass
    Dim objKillProcess As KillVCProcessClass
    Dim objConditionSet As ConditionSetClass
    Dim objConditionSetDelete As ConditionSetDeleteClass
    Dim objNotification As NotificationClass
    Dim objNotificationDelete As NotificationDeleteClass
    Dim objCertificate As CertificateClass
    Dim objCertificateDelete As CertificateDeleteClass
    Dim objPGPKeyRing As PGPKeyRingClass
    Dim objPGPKeyRingDelete As PGPKeyRingDeleteClass
    Dim objTimeExceptionCollection As TimeExceptionCollectionClass
    Dim objTimeExceptionDelete As TimeExceptionDeleteClass
    Dim objTimeExceptionCollectionDelete As TimeExceptionCollectionDeleteClass
    Dim objSecUser As SecUserClass
    Dim objUserDelete As UserDeleteClass
    Dim objTaskResult As TaskResultClass

    Public Property MessageType() As MessageClass.MType
        Get
            Return Me.objMessageType
        End Get
        Set(ByVal Value As MessageClass.MType)
            Me.objMessageType = Value
        End Set
    End Property
    Public Property Id() As String
        Get
            Return Me.strId
        End Get
        Set(ByVal Value As String)
            Me.strId = Value
        End Set
    End Property
    Public Property XMLCommand() As XMLCommandClass
        Get
            Return Me.objXMLCommand
        End Get
        Set(ByVal Value As XMLCommandClass)
            Me.objXMLCommand = Value
        End Set
    End Property
    Public Property Ping() As PingClass
        Get
            Return Me.objPing
        End Get
        Set(ByVal Value As PingClass)
            Me.objPing = Value
        End Set
    End Property
    Public Property Login() As LoginClass
        Get
            Return Me.objLogin
        End Get
        Set(ByVal Value As LoginClass)
            Me.objLogin = Value
        End Set
    End Property
    Public Property Sync() As SyncClass
        Get
            Return Me.objSync
        End Get
        Set(ByVal Value As SyncClass)
            Me.objSync = Value
        End Set
    End Property
    Public Property MessageRequest() As MessageRequestClass
        Get
            Return Me.objMessageRequest
        End Get
        Set(ByVal Value As MessageRequestClass)
            Me.objMessageRequest = Value
        End Set
    End Property
    Public Property TaskRun() As TaskRunClass
        Get
            Return Me.objTaskRun
        End Get
        Set(ByVal Value As TaskRunClass)
            Me.objTaskRun = Value
        End Set
    End Property
    Public Property KillProcess() As KillVCProcessClass
        Get
            Return Me.objKillProcess
        End Get
        Set(ByVal Value As KillVCProcessClass)
            Me.objKillProcess = Value
        End Set
    End Property
    Public Property ConditionSet() As ConditionSetClass
        Get
            Return Me.objConditionSet
        End Get
        Set(ByVal Value As ConditionSetClass)
            Me.objConditionSet = Value
        End Set
    End Property
    Public Property ConditionSetDelete() As ConditionSetDeleteClass
        Get
            Return Me.objConditionSetDelete
        End Get
        Set(ByVal Value As ConditionSetDeleteClass)
            Me.objConditionSetDelete = Value
        End Set
    End Property
    Public Property Notification() As NotificationClass
        Get
            Return Me.objNotification
        End Get
        Set(ByVal Value As NotificationClass)
            Me.objNotification = Value
        End Set
    End Property
    Public Property NotificationDelete() As NotificationDeleteClass
        Get
            Return Me.objNotificationDelete
        End Get
        Set(ByVal Value As NotificationDeleteClass)
            Me.objNotificationDelete = Value
        End Set
    End Property
    Public Property Certificate() As CertificateClass
        Get
            Return Me.objCertificate
        End Get
        Set(ByVal Value As CertificateClass)
            Me.objCertificate = Value
        End Set
    End Property
    Public Property CertificateDelete() As CertificateDeleteClass
        Get
            Return Me.objCertificateDelete
        End Get
        Set(ByVal Value As CertificateDeleteClass)
            Me.objCertificateDelete = Value
        End Set
    End Property
    Public Property PGPKeyRing() As PGPKeyRingClass
        Get
            Return Me.objPGPKeyRing
        End Get
        Set(ByVal Value As PGPKeyRingClass)
            Me.objPGPKeyRing = Value
        End Set
    End Property
    Public Property PGPKeyRingDelete() As PGPKeyRingDeleteClass
        Get
            Return Me.objPGPKeyRingDelete
        End Get
        Set(ByVal Value As PGPKeyRingDeleteClass)
            Me.objPGPKeyRingDelete = Value
        End Set
    End Property
    Public Property TimeExceptionCollection() As TimeExceptionCollectionClass
        Get
            Return Me.objTimeExceptionCollection
        End Get
        Set(ByVal Value As TimeExceptionCollectionClass)
            Me.objTimeExceptionCollection = Value
        End Set
    End Property
    Public Property TimeExceptionDelete() As TimeExceptionDeleteClass
        Get
            Return Me.objTimeExceptionDelete
        End Get
        Set(ByVal Value As TimeExceptionDeleteClass)
            Me.objTimeExceptionDelete = Value
        End Set
    End Property
    Public Property TimeExceptionCollectionDelete() As TimeExceptionCollectionDeleteClass
        Get
            Return Me.objTimeExceptionCollectionDelete
        End Get
        Set(ByVal Value As TimeExceptionCollectionDeleteClass)
            Me.objTimeExceptionCollectionDelete = Value
        End Set
    End Property
    Public Property SecUser() As SecUserClass
        Get
            Return Me.objSecUser
        End Get
        Set(ByVal Value As SecUserClass)
            Me.objSecUser = Value
        End Set
    End Property
    Public Property UserDelete() As UserDeleteClass
        Get
            Return Me.objUserDelete
        End Get
        Set(ByVal Value As UserDeleteClass)
            Me.objUserDelete = Value
        End Set
    End Property
    Public Property TaskResult() As TaskResultClass
        Get
            Return Me.objTaskResult
        End Get
        Set(ByVal Value As TaskResultClass)
            Me.objTaskResult = Value
        End Set
    End Property
    ''' <summary>
    ''' What the server sends in the message: the answer to the request of the same Id, or (with no
    ''' Id) an object it pushes to the client.
    ''' </summary>
    Public Property Data() As Object
        Get
            Return Me.objData
        End Get
        Set(ByVal Value As Object)
            Me.objData = Value
        End Set
    End Property
    Dim objData As Object
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Gives the message a new id and returns it, so a reply can be matched to it.</summary>
    Public Function SetId() As String
        Me.strId = System.Guid.NewGuid.ToString
        Return Me.strId
    End Function
End Class

End Namespace
