''' <summary>
''' The library's hidden-string helper. It decodes nothing: each call hands back the text it is
''' given.
''' </summary>
Friend NotInheritable Class StringDecoder

    Friend Shared Function v(ByVal s As String) As String
        Return s
    End Function

    Friend Shared Function Decode(ByVal s As String) As String
        Return s
    End Function
End Class
