' Names the integer values 0 through 11 in order, one member per value, with Zero as the default.
Namespace RenderFlags
Friend Enum ObjectStatus As Integer
    Zero = 0
    One = 1
    Two = 2
    Three = 3
    Four = 4
    Five = 5
    Six = 6
    Seven = 7
    Eight = 8
    Nine = 9
    Ten = 10
    Eleven = 11
End Enum
End Namespace
