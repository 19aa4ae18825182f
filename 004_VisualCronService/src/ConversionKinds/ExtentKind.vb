' Numbers four extent kinds from 0 to 3, with [Default] as the zero value.
Namespace ConversionKinds
Friend Enum ExtentKind As Integer
    [Default] = 0
    Secondary = 1
    Tertiary = 2
    Quaternary = 3
End Enum
End Namespace
