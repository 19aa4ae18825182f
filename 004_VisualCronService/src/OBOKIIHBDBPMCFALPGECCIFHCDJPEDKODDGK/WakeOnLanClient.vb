Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
Friend Class WakeOnLanClient
    Inherits System.Net.Sockets.UdpClient

    Public Sub New()
        CALECBIGFAANICCLHMADIAHPHKGNMMNIDPOK.HPLPLPHMEKOEEFIGOMIFIMAKBBNPBCLBDLGF.IKDDPHHFODHPDNBHLKKPPDIEPMLFNABMOCBH()
    End Sub

    Public Sub SetBroadcastMode()
        ' The option is set only while the client is Active, so this must follow Connect, as
        ' WakeUp does.
        If Active Then Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.Broadcast, 1)
    End Sub

    Public Sub WakeUp(macAddress As String)
        Dim packet() As Byte
        Dim packetIndex As Integer
        Dim parts() As String
        Dim counter As Integer
        Dim hexOffset As Integer
        Dim byteIndex As Integer
        Dim macParts() As String

        parts = Nothing
        If macAddress.Contains(JLPCECBEDMAMKFAILNLCCIFGEKIKPODHIICB.OAIJCBBDLCBDOCHLELJBOBDNOJDJPAENIGON.KBDHNIGDKKMIECOHLCGJLCIBJOEACKHCABAA(43364)) Then
            parts = macAddress.Split(":"c)
        ElseIf macAddress.Contains(JLPCECBEDMAMKFAILNLCCIFGEKIKPODHIICB.OAIJCBBDLCBDOCHLELJBOBDNOJDJPAENIGON.KBDHNIGDKKMIECOHLCGJLCIBJOEACKHCABAA(123488)) Then
            parts = macAddress.Split("-"c)
        End If

        ' Only the first six parts are kept. Fewer than six throws IndexOutOfRangeException. An
        ' address without either separator is taken as its twelve hex digits.
        If parts IsNot Nothing Then
            macParts = New String(5) {}
            macParts(0) = parts(0)
            macParts(1) = parts(1)
            macParts(2) = parts(2)
            macParts(3) = parts(3)
            macParts(4) = parts(4)
            macParts(5) = parts(5)
            ' Joining the parts without separators gives twelve hex digits, e.g. six two-digit
            ' parts become "0A1B2C3D4E5F".
            macAddress = String.Concat(macParts)
        End If

        Connect(Net.IPAddress.Parse(JLPCECBEDMAMKFAILNLCCIFGEKIKPODHIICB.OAIJCBBDLCBDOCHLELJBOBDNOJDJPAENIGON.KBDHNIGDKKMIECOHLCGJLCIBJOEACKHCABAA(145578)), 12287)
        ' Broadcast is enabled after Connect because SetBroadcastMode does nothing before the
        ' client is active.
        SetBroadcastMode()

        packetIndex = 0
        packet = New Byte(1024) {}
        ' The packet opens with six 0xFF bytes.
        For counter = 0 To 5
            packet(packetIndex) = 255
            packetIndex += 1
        Next

        ' The six address bytes are then written sixteen times, so the data fills indices 0 to 101
        ' (6 + 16 × 6 = 102 bytes).
        For counter = 0 To 15
            hexOffset = 0
            For byteIndex = 0 To 5
                ' hexOffset restarts at 0 for each repetition. A non-hex pair throws
                ' FormatException. An address shorter than twelve characters throws
                ' ArgumentOutOfRangeException.
                packet(packetIndex) = Byte.Parse(macAddress.Substring(hexOffset, 2), Globalization.NumberStyles.HexNumber)
                packetIndex += 1
                hexOffset += 2
            Next
        Next

        ' Only the first 1024 of the 1025 bytes are sent, and everything after index 101 stays
        ' zero.
        Send(packet, 1024)
    End Sub
End Class
End Namespace
