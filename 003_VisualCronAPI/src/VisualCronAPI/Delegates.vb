Imports VisualCron

Namespace VisualCronAPI

Public Delegate Sub DelegateOnConnect()
Public Delegate Sub DelegateOnConnected(ByVal c As Client, ByVal s As Server)
Public Delegate Sub DelegateOnDisconnect(ByVal c As Client, ByVal s As Server)

Public Delegate Sub DelegateOnTaskAdded(ByVal t As TaskClass)
Public Delegate Sub DelegateOnTaskRemoved(ByVal t As TaskClass)
Public Delegate Sub DelegateOnTaskUpdated(ByVal t As TaskClass)
Public Delegate Sub TaskStatusHandler(ByVal t As TaskClass)

Public Delegate Sub DelegateOnConditionSetAdded(ByVal cs As ConditionSetClass)
Public Delegate Sub DelegateOnConditionSetRemoved(ByVal cs As ConditionSetClass)
Public Delegate Sub DelegateOnConditionSetUpdated(ByVal cs As ConditionSetClass)
Public Delegate Sub DelegateOnConditionAdded(ByVal c As ConditionClass)
Public Delegate Sub DelegateOnConditionRemoved(ByVal c As ConditionClass)
Public Delegate Sub DelegateOnConditionUpdated(ByVal c As ConditionClass)

Public Delegate Sub DelegateOnUserAdded(ByVal u As SecUserClass)
Public Delegate Sub DelegateOnUserRemoved(ByVal u As SecUserClass)
Public Delegate Sub DelegateOnUserUpdated(ByVal u As SecUserClass)

Public Delegate Sub DelegateOnJobProcessStarted(ByVal p As VCJobProcessClass)
Public Delegate Sub DelegateOnJobProcessUpdated(ByVal p As VCJobProcessClass)
Public Delegate Sub DelegateOnJobProcessEnded(ByVal p As VCJobProcessClass)
Public Delegate Sub DelegateOnTaskProcessStarted(ByVal p As VCTaskProcessClass)
Public Delegate Sub DelegateOnTaskProcessUpdated(ByVal p As VCTaskProcessClass)
Public Delegate Sub DelegateOnTaskProcessEnded(ByVal p As VCTaskProcessClass)

End Namespace
