' Event processor type deriving from the shared event-processing base and interface.
Imports Definitions

Namespace VisualCronService
Public Class EventVisualCron
	Inherits EventProcessFoundationClass
	Implements IEventProcess
End Class 'EventVisualCron
End Namespace
