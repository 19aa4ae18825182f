Namespace VisualCron

<Serializable()>
Public Class SecPermissionClass

    Dim objAdd As SecSettingClass.SecSettingT
    Dim objRead As SecSettingClass.SecSettingT
    Dim objEdit As SecSettingClass.SecSettingT
    Dim objDelete As SecSettingClass.SecSettingT

    Public Property Add() As SecSettingClass.SecSettingT
        Get
            Return Me.objAdd
        End Get
        Set(ByVal Value As SecSettingClass.SecSettingT)
            Me.objAdd = Value
        End Set
    End Property
    Public Property Read() As SecSettingClass.SecSettingT
        Get
            Return Me.objRead
        End Get
        Set(ByVal Value As SecSettingClass.SecSettingT)
            Me.objRead = Value
        End Set
    End Property
    Public Property Edit() As SecSettingClass.SecSettingT
        Get
            Return Me.objEdit
        End Get
        Set(ByVal Value As SecSettingClass.SecSettingT)
            Me.objEdit = Value
        End Set
    End Property
    Public Property Delete() As SecSettingClass.SecSettingT
        Get
            Return Me.objDelete
        End Get
        Set(ByVal Value As SecSettingClass.SecSettingT)
            Me.objDelete = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
