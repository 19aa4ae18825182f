' Names the integer values 0 through 7 in order, with Unset as the zero, default value.
Namespace ViewOptions
Friend Enum DrawAspectMode As Integer
    Unset = 0
    First = 1
    Second = 2
    Third = 3
    Fourth = 4
    Fifth = 5
    Sixth = 6
    Seventh = 7
End Enum
End Namespace
