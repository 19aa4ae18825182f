Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher

Namespace VisualCronService
''' <summary>
''' Specifies that a given operation should only be
''' called by an authorized service consumer
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class AuthorizationAttribute
    Inherits Attribute
    Implements IOperationBehavior

  
    Public Sub Validate(
      operationDescription As OperationDescription) _
      Implements IOperationBehavior.Validate
        ' no validation performed here
    End Sub

    ''' <summary>
    ''' ApplyDispatchBehavior wires the dispatch method
    ''' </summary>
    ''' <param name="operationDescription"></param>
    ''' <param name="dispatchOperation"></param>
    ''' <remarks>
    ''' We pass in the dispatch method to the constructor for
    ''' the UserAuthorizationController, telling the
    ''' UserAuthorizationController what method it is
    ''' responsible for validating the security of
    ''' </remarks>
    Public Sub ApplyDispatchBehavior(
     operationDescription As OperationDescription,
     dispatchOperation As DispatchOperation) _
     Implements IOperationBehavior.ApplyDispatchBehavior
        ' The existing formatter is wrapped, so the token check runs before the call's parameters
        ' are built.
        dispatchOperation.Formatter = 
          New UserAuthorizationController(
            dispatchOperation.Formatter)
    End Sub

    Public Sub ApplyClientBehavior(
     operationDescription As OperationDescription,
     clientOperation As ClientOperation) _
     Implements IOperationBehavior.ApplyClientBehavior
        ' Client behavior not affected
    End Sub

    Public Sub AddBindingParameters(
     operationDescription As OperationDescription,
     bindingParameters As BindingParameterCollection) _
     Implements IOperationBehavior.AddBindingParameters
        ' No binding parameters added
    End Sub
End Class

''' <summary>
''' The UserAuthorizationController handles the security
''' for the operation for a single method to which
''' is attached.
''' </summary>
Partial Public Class UserAuthorizationController
    Implements IDispatchMessageFormatter

    Private ReadOnly _innerFormatter As IDispatchMessageFormatter

    ''' <summary>
    ''' Returns the signed-in user that matches the request's token
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Authorization() As User
        Dim id = System.ServiceModel.Web.WebOperationContext.Current.IncomingRequest.UriTemplateMatch.QueryParameters(Global.EncryptedStrings.StringTable.Decode(222976))
        Dim user = Authorization(id)
        If IsNothing(user) Then
            Return Nothing
        End If
        Return user

    End Function

    ''' <summary>
    ''' Returns Nothing when no user has this token or the match has expired. With duplicate tokens,
    ''' the first unexpired match wins.
    ''' </summary>
    Private Shared Function Authorization(ByVal token As String) As User
        Dim Justdeleted As User = Nothing

        For Each usr As User In apiWebService.Users
            If usr.Token = token Then
                ' A token match whose last activity is more than 24 hours old counts as expired,
                ' e.g. last active 09:00 and called at 09:01 the next day. It is remembered here,
                ' not returned.
                If Now > usr.LastModified.AddHours(24) Then
                    Justdeleted = usr
                Else
                    ' Each successful match restarts the 24-hour window.
                    usr.LastModified = Date.Now
                    Return usr
                End If
            End If
        Next
        If Not IsNothing(Justdeleted) Then
            ' Removal waits until the loop ends so the collection is not changed while it is being
            ' enumerated. Only the last expired match is dropped.
            apiWebService.Users.Remove(Justdeleted)
        End If

        Return Nothing
    End Function

    Public Sub DeserializeRequest(ByVal message As System.ServiceModel.Channels.Message, ByVal parameters() As Object) Implements System.ServiceModel.Dispatcher.IDispatchMessageFormatter.DeserializeRequest
        If IsNothing(Authorization()) Then
            Throw New UnauthorizedAccessException(Global.EncryptedStrings.StringTable.Decode(222990))
        End If
        ' Deserialization is reached only after authorization succeeds.
        _innerFormatter.DeserializeRequest(message, parameters)
    End Sub

    Public Function SerializeReply(ByVal messageVersion As System.ServiceModel.Channels.MessageVersion, ByVal parameters() As Object, ByVal result As Object) As System.ServiceModel.Channels.Message Implements System.ServiceModel.Dispatcher.IDispatchMessageFormatter.SerializeReply
        ' The token is checked again before the reply is built, which also refreshes the user's
        ' activity time.
        If Not IsNothing(Authorization) Then
            Return _innerFormatter.SerializeReply(messageVersion, parameters, result)
        Else
            Throw New UnauthorizedAccessException(Global.EncryptedStrings.StringTable.Decode(222990))
        End If
    End Function

End Class

End Namespace
