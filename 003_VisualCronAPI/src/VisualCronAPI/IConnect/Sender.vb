' Identifies a remoting endpoint by Id and Address inside envelopes.
Imports System

Namespace VisualCronAPI.IConnect
''' <summary>
''' Serializable, so it is sent by value across the remoting boundary.
''' </summary>
<Serializable()>
Public Class Sender
    Public Property Id() As String
        Get
            Return m_Id
        End Get
        Set(value As String)
            m_Id = Value
        End Set
    End Property
    Private m_Id As String
    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(value As String)
            m_Address = Value
        End Set
    End Property
    Private m_Address As String
End Class
End Namespace
