' Declares an empty public class inside the service namespace.
Namespace VisualCronService
Public Class StartupClass
End Class 'StartupClass
End Namespace
