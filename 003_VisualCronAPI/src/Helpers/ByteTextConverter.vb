Namespace Helpers

    ''' <summary>Gives the text of a stored credential part (user name, password, domain).</summary>
    Friend NotInheritable Class ByteTextConverter

        Friend Shared Function GetString(ByVal b As Byte()) As String
            Return Helpers.ByteConverter.GetString(b)
        End Function
    End Class
End Namespace
