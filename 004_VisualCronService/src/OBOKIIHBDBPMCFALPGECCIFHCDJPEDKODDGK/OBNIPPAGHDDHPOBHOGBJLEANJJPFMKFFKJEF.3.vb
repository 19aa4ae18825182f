' Runs shell commands over an SSH client kept in a shared field, keeps that connection alive with
' a periodic timer, and tears it down. One method wires the client's events and the cleanup method
' unwires the same events and disposes the keep-alive timer, so the two lists must stay in step. A
' command call opens the client, sends the text, polls for output for a fixed time, hands the
' collected text on, and fills a result object with the exit status and message. The close routine
' runs cleanup even when closing throws, and the tunnel handlers log traffic counts and hook the
' data events of each new tunnel connection under a shared lock.
#Region " Imports "

Imports System.Text
Imports System.Threading

Imports VisualCron

#End Region

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
Partial Class OBNIPPAGHDDHPOBHOGBJLEANJJPFMKFFKJEF
    Implements IDisposable

#Region " Private variables "

#End Region

#Region " Manual "

    ''' <summary>
    ''' Sends one command and collects its output by timed polling. The result object lives in a
    ''' class field, so each call replaces it with a new one, and that object is what gets returned.
    ''' </summary>
    Friend Function DCGPDINMMCGMLLHPJIJBNOBIBHLKDIJBLOID(ByVal command As String, ByVal timeout As Integer) As OAGJIJMEJIKKBGCCKHBAAJKFKBEDACLLFLDJ

        MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC = New OAGJIJMEJIKKBGCCKHBAAJKFKBEDACLLFLDJ
        MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP = 0
        MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = String.Empty

        ' Open is called on every command before sending, and the command text always ends with CR
        ' LF.
        MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Open()

        ' Send request
        MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.SendText(command + vbCrLf)

        ' Set new wait time
        timeout = timeout * 100

        ' Apart from a failed read, the loop only ends on the counter, so it lasts the full timeout even if
        ' output finished early. With timeout 5, that is 500 ticks of 10 ms, about 5 seconds plus
        ' receive time.
        Dim c As Integer = 0
        Dim buffer As New System.Text.StringBuilder()
        Dim receive As Boolean = True

        While receive
            ' Checked with a zero argument on each tick; when nothing is waiting, the tick only
            ' counts and sleeps.
            If MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.CanReceive(0) Then
                ' A failed read is logged and polling stops.
                Try
                    Dim tempBuf As String = MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ReceiveText()
                    ' Empty reads add nothing, so the buffer holds only real output.
                    If tempBuf.Length > 0 Then
                        buffer.Append(tempBuf)
                    End If
                Catch ex As Exception
                    IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, CType(2, LogClass.EventT), "Error on SSH receive: " + ex.Message, ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
                    Exit While
                End Try
            End If

            ' The counter is tested before the sleep, so a timeout of 0 gives one receive check
            ' and no sleep: c becomes 1, which is greater than 0.
            c = c + 1
            If c > timeout Then
                Exit While
            End If
            System.Threading.Thread.Sleep(10)
        End While

        ' Return data
        CGFKBEIAMNCPEOAMGIIIKLAECLIECHEHCAPE(buffer.ToString())

        ' Status and message are read only while the client field is set. The text is built
        ' whatever the status is, so status 0 with no exit message gives "Runtime error 0: .".
        If Not MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then
            MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP = MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitStatus
            If MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitMessage Is Nothing Then
                MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = "Runtime error " + CType(MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP, String) + ": " + "."
            Else
                ' The exit message follows the colon, e.g. "Runtime error 1: denied.".
                MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = "Runtime error " + CType(MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP, String) + ": " + MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitMessage + "."
            End If
        End If

        Return MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC
    End Function

    ''' <summary>
    ''' Event handlers that log a byte count as one line; for example, count 512 writes "Received:
    ''' 512" followed by CR LF.
    ''' </summary>
    Private Sub MEEBEEJDIBEHFEAOHMMMNIEBMDFDCCPGEEKM(ByVal sender As Object, ByVal count As Integer)
        NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD("Received: " + count.ToString() + vbCrLf)
    End Sub

    Private Sub HIMMALJIAKPGJLPAFFJOBIANCEIOEJNBFMKE(ByVal sender As Object, ByVal count As Integer)
        NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD("Sent: " + count.ToString() + vbCrLf)
    End Sub

    ''' <summary>
    ''' Shuts the client down. It takes a state argument like a timer callback.
    ''' </summary>
    Private Sub MCCKJDHCBOGBOINELJFFKLOPCPGCHFBJFOOJ(ByVal state As Object)
        Dim closeFtp As New Boolean
        Try
            ' Close connection
            If Not MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then
                If MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Active Then
                    ' Close is called only on an active client; an inactive one still has its
                    ' handlers removed and is released below.
                    MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Close(False)
                End If
                NHHBHILAKBBIMCFMMKPFNJKIFDJEKJPMJEDJ()
                ' Set only after cleanup has run, so the Finally block repeats cleanup only when
                ' something before this point threw.
                closeFtp = True

                ' Clearing the field makes the keep-alive callback and the command method's status
                ' read skip the client from now on.
                MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK = Nothing
            End If

        Catch exc As Exception
            ' On failure, the flag is raised, the object in ENOI is marked inactive when present,
            ' and the message goes to the output stream and the event log.
            EDODNBEMADPHCCNDCFHFIKIPPKDFPLMHNAOJ = True

            If Not ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO Is Nothing Then
                ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Active = False
            End If

            NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD(exc.Message + vbCrLf)

            IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, CType(2, LogClass.EventT), _
            "Rename error: " + exc.Message, _
            ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)

        Finally
            If closeFtp = False Then
                ' If not closed properly
                NHHBHILAKBBIMCFMMKPFNJKIFDJEKJPMJEDJ()
            End If
        End Try
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Subscribes eight client events. Each subscription here must have a matching RemoveHandler in
    ''' the cleanup method, or handlers stay attached to the client.
    ''' </summary>
    Private Sub LFPDLHIPMNHDDPMEDLHJMGCIBPALHLBHFIJI()
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnError, AddressOf LKNACPHJMGHOAHKAFAMLMNANCCABBNLIALHP
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationSuccess, AddressOf HNMACJFIGDOFHILELKBMPHPFMMIFLOGLOGLH
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationKeyboard, AddressOf ILINPAHNMODIHIOEMHBCFFIFFJJDKGNELPBK
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationStart, AddressOf EBJJDNJPIFFPGDFNNCKKAMFHFHLFJCECKEGJ
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnCloseConnection, AddressOf OGCMNKDJLIGOEJABFFEKDFLIAAGFMBIAJFBB
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationAttempt, AddressOf DDJMAHEICMODDCPGCMEFCNCDJBNBEGLMAIID
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationFailed, AddressOf NEDIEDIPODPBMCPAMFKCIHIGGBONGADIMLAF
        AddHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnKeyValidate, AddressOf ACHFMACOACCDHOILMLCNEIDLLPNBNBOPHKMF
    End Sub

    ''' <summary>
    ''' Both due time and period are in seconds and converted to milliseconds; interval 30 gives a
    ''' first tick after 30000 ms and then one every 30000 ms.
    ''' </summary>
    Friend Sub BCCIHLOBDPBBGHGKBPCBGAFANGIPJJIJDOKI(ByVal interval As Integer)
        DHHDMOGMIBHJILHGPFFELFCDAENENPEOAFMC = New System.Threading.TimerCallback(AddressOf ECCIECJMJDALEEBMFKENNJDOENELAFIIGMDP)
        IOMNFKFHHFCPJIIILOOKJKEDFPBLLAGBOGOM = New System.Threading.Timer(DHHDMOGMIBHJILHGPFFELFCDAENENPEOAFMC, Nothing, interval * 1000, interval * 1000)
    End Sub

    ''' <summary>
    ''' Timer callback, run on a thread-pool thread. It sends a keep-alive only while the client
    ''' exists and is active.
    ''' </summary>
    Public Sub ECCIECJMJDALEEBMFKENNJDOENELAFIIGMDP(ByVal state As Object)
        If Not MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then
            If MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Active = True Then
                Try
                    MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.SendKeepAlive()
                    ' Pinged, done
                Catch ex As Exception
                    ' A failed keep-alive is logged and the timer keeps running, so the next tick
                    ' tries again.
                    IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, CType(2, LogClass.EventT), "Error on SFTP checkup: " + ex.Message, ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
                End Try
            Else
                ' When the client is missing or inactive, the timer is disposed and keep-alives
                ' stop until the timer is created again.
                JMEJHBKAEHHIIAOPOGCJLFJIGAIDDALMIBDL()
            End If
        Else
            JMEJHBKAEHHIIAOPOGCJLFJIGAIDDALMIBDL()
        End If
    End Sub

    Private Sub JMEJHBKAEHHIIAOPOGCJLFJIGAIDDALMIBDL()
        ' The timer field is not cleared after Dispose, so the check passes again on later calls.
        If Not IOMNFKFHHFCPJIIILOOKJKEDFPBLLAGBOGOM Is Nothing Then
            IOMNFKFHHFCPJIIILOOKJKEDFPBLLAGBOGOM.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Removes the eight handlers added by the wiring method. Errors during removal are ignored,
    ''' and the timer is stopped in every case.
    ''' </summary>
    Private Sub NHHBHILAKBBIMCFMMKPFNJKIFDJEKJPMJEDJ()
        Try
            ' Remove connection handlers
            If Not MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationFailed, AddressOf NEDIEDIPODPBMCPAMFKCIHIGGBONGADIMLAF
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnKeyValidate, AddressOf ACHFMACOACCDHOILMLCNEIDLLPNBNBOPHKMF
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationKeyboard, AddressOf ILINPAHNMODIHIOEMHBCFFIFFJJDKGNELPBK
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationStart, AddressOf EBJJDNJPIFFPGDFNNCKKAMFHFHLFJCECKEGJ
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnCloseConnection, AddressOf OGCMNKDJLIGOEJABFFEKDFLIAAGFMBIAJFBB
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnError, AddressOf LKNACPHJMGHOAHKAFAMLMNANCCABBNLIALHP
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationSuccess, AddressOf HNMACJFIGDOFHILELKBMPHPFMMIFLOGLOGLH
                RemoveHandler MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.OnAuthenticationAttempt, AddressOf DDJMAHEICMODDCPGCMEFCNCDJBNBEGLMAIID
            End If

        Catch ex As Exception

        End Try

        JMEJHBKAEHHIIAOPOGCJLFJIGAIDDALMIBDL()

    End Sub

#End Region

#Region " Tunnel "

    Private Sub HKPGIGBPLKDGDBKPOIBJGNCPHPKLACEIOBNG(ByVal sender As Object, ByVal connection As SBSSHCommon.TElSSHTunnelConnection)

    End Sub

    Private Sub HGMFKKNCNANJGAFNJKDAJNEMNKGMJPHNENJM(ByVal sender As Object, ByVal count As Integer, ByVal state As Object)
        ' Read counts are logged only when the LogReceived setting is on.
        If CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN.LogReceived Then
            DIOAMMEIPPAPJIAOHFFKJCEHLMJDGNEHNMND("Read: " + count.ToString())
        End If
    End Sub

    Private Sub HCMJIKOIHOOMLDNPJGMKHADINGFPIJCPLCEK(ByVal sender As Object, ByVal count As Integer, ByVal state As Object)
        ' Takes the same lock as the tunnel-open handler, so writing log lines and attaching
        ' handlers never run at the same time.
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG
            NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD("Wrote: " + count.ToString() + vbCrLf)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs for each new tunnel connection and hooks its data, extended data, error and close
    ''' events to this class's handlers.
    ''' </summary>
    Private Sub ENGELEOFHLBHEJPEKHJDAHCKKLBBOMJECEOK(ByVal sender As Object, ByVal connection As SBSSHCommon.TElSSHTunnelConnection)
        SyncLock PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG
            ' Pass to SSH connection that is being tunelled to
            AddHandler connection.OnData, AddressOf CDIPEOELAPDKKNNFHAJFLFIPCCHBHALFDNPC
            AddHandler connection.OnExtendedData, AddressOf BHPNPDCILDBMLBANGMIBJPCAPFFINHBBAMHB
            AddHandler connection.OnError, AddressOf DEPMBMOHMNBMCDHGMPPKJMHGPFAHKKGMFJEJ
            AddHandler connection.OnClose, AddressOf ADILHAFDHGKKFFKNFFNBPPGJMOADDCCGPFAD
        End SyncLock
    End Sub

#End Region

End Class
End Namespace
