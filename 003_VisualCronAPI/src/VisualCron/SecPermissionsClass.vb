Namespace VisualCron

<Serializable()>
Public Class SecPermissionsClass

    Dim objServerSettings As New SecPermissionClass
    Dim objConditions As New SecPermissionClass
    Dim objNotifications As New SecPermissionClass
    Dim objCertificates As New SecPermissionClass
    Dim objPGPKeyRings As New SecPermissionClass
    Dim objTEExceptions As New SecPermissionClass
    Dim objTECollections As New SecPermissionClass
    Dim objUserAdministration As New SecPermissionClass

    Public Property ServerSettings() As SecPermissionClass
        Get
            Return Me.objServerSettings
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objServerSettings = Value
        End Set
    End Property
    Public Property Conditions() As SecPermissionClass
        Get
            Return Me.objConditions
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objConditions = Value
        End Set
    End Property
    Public Property Notifications() As SecPermissionClass
        Get
            Return Me.objNotifications
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objNotifications = Value
        End Set
    End Property
    Public Property Certificates() As SecPermissionClass
        Get
            Return Me.objCertificates
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objCertificates = Value
        End Set
    End Property
    Public Property PGPKeyRings() As SecPermissionClass
        Get
            Return Me.objPGPKeyRings
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objPGPKeyRings = Value
        End Set
    End Property
    Public Property TEExceptions() As SecPermissionClass
        Get
            Return Me.objTEExceptions
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objTEExceptions = Value
        End Set
    End Property
    Public Property TECollections() As SecPermissionClass
        Get
            Return Me.objTECollections
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objTECollections = Value
        End Set
    End Property
    Public Property UserAdministration() As SecPermissionClass
        Get
            Return Me.objUserAdministration
        End Get
        Set(ByVal Value As SecPermissionClass)
            Me.objUserAdministration = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
