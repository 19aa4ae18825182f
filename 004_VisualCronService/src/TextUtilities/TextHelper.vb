' Declares TextHelper, a friend class with no members.
Namespace TextUtilities

    Friend Class TextHelper
    End Class

End Namespace
