Namespace WmOU8tPSKloY0j3ENt

    ''' <summary>Gives the text of a stored credential part (user name, password, domain).</summary>
    Friend NotInheritable Class ByteTextConverter

        Friend Shared Function Qd5X6iwHs(ByVal b As Byte()) As String
            Return Helpers.ByteConverter.GetString(b)
        End Function
    End Class
End Namespace
