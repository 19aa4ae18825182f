Namespace VisualCronAPI.IConnect.IPC

Public Delegate Sub DelegateOnNewClientMessage(ByVal s As Sender, ByVal msg As Object)
Public Delegate Sub DelegateOnClientDisconnected(ByVal c As Client)
Public Delegate Sub DelegateOnNewServerMessage(ByVal s As Sender, ByVal msg As Object)
Public Delegate Sub DelegateOnClientConnected(ByVal c As Client)

End Namespace
