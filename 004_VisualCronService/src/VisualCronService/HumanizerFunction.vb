Namespace VisualCronService
''' <summary>
''' The helper that the shared field initializers call on their hidden texts.
''' </summary>
Module HumanizerFunction

    ''' <summary>
    ''' Decodes nothing: hands back the text as it is given.
    ''' </summary>
    Public Function Humanizer(ByVal text As String) As String
        Return text
    End Function

End Module
End Namespace
