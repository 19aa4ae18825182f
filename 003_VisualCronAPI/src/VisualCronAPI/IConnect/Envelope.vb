' Envelope pairs a Sender with an untyped message object. EnvelopeHandler, being a
' MarshalByRefObject, can be called by reference, and its Dispatch forwards each envelope to the
' subscribers of one shared event.
Imports System

Namespace VisualCronAPI.IConnect
  <Serializable()> _
  <VisualCron.DoNotObfuscate()> _
  Public Class Envelope
    Private _Sender As Sender
    Private _Message As Object

    Public Property Sender() As Sender
      Get
        Return _Sender
      End Get
      Set(ByVal Value As Sender)
        _Sender = Value
      End Set
    End Property

    Public Property Message() As Object
      Get
       Return _Message
      End Get
      Set(ByVal Value As Object)
       _Message = Value
      End Set
    End Property

  End Class

  <Serializable()> _
  <VisualCron.DoNotObfuscate()> _
  Friend Class EnvelopeHandler
    Inherits MarshalByRefObject

    Public Delegate Sub EnvelopeCallback(ByVal Envelope As Envelope)
    Public Shared Event EnvelopeReceived As EnvelopeCallback

    ''' <summary>
    ''' The event is Shared, so every handler instance reaches the same subscribers. With none
    ''' attached, the envelope is dropped.
    ''' </summary>
    Public Sub Dispatch(ByVal Envelope As Envelope)
      RaiseEvent EnvelopeReceived(Envelope)
    End Sub
  End Class

End Namespace
