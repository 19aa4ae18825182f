' Event processor type deriving from the shared event-processing base and interface.
Imports Definitions

Namespace VisualCronService
Public Class EventFileClass
	Inherits EventProcessFoundationClass
	Implements IEventProcess
End Class 'EventFileClass
End Namespace
