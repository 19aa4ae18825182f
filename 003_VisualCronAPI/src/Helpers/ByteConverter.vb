Namespace Helpers

    ''' <summary>Turns text into the bytes that the model stores (user names, credentials) and back.</summary>
    Friend NotInheritable Class ByteConverter

        Friend Shared Function GetBytes(ByVal s As String) As Byte()
            Return System.Text.Encoding.Unicode.GetBytes(s)
        End Function

        Friend Shared Function GetString(ByVal b As Byte()) As String
            Return System.Text.Encoding.Unicode.GetString(b)
        End Function
    End Class
End Namespace
