' Drives one remote session for a connection: it picks a teardown routine by protocol value, wires
' terminal session events, copies the remote screen to the console, sends text lines with the
' configured line ending, and runs SSH commands to collect output and exit status. The pieces
' share state through fields. GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN is the terminal session and
' DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP holds the tools object stored on OpenSuccess, which screen
' reading and writing depend on. NNJOOHBJIMBBJMPLJEFKAKBPFFEFNLCPOELC is a wait handle signaled on
' failure or close. EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF and MMLEHPFMLMEEPJICGLEGLLOMGBCBADEGLFAB
' are output builders. PBCBPLGGHLJDFPHAPOCGHIEJIICKCACLGMHD clears the handle and builders, so the
' append helpers drop text from then on.
#Region " Definition Usage "
#Region " Imports "

Imports Communications

Imports System.Web

#End Region
#End Region

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
#Region " Structures "

Partial Friend Class OBNIPPAGHDDHPOBHOGBJLEANJJPFMKFFKJEF

    Implements IDisposable

#Region " Private Members "

#End Region

#Region " Connection "

    ''' <summary>
    ''' Does nothing if no connection is given, if no id is stored, or if the given connection has
    ''' the stored id. Otherwise it picks a routine by protocol value: 5 goes to
    ''' PIMJILICKLFKCPOBLFFGDOMJGCPEGCBBJOCI, and every other value, for example 0, goes to
    ''' HJKNBLOJJKNKNEAEEMMHEJJICCFPJDCMNIAE.
    ''' </summary>
    Public Sub LEFAOANOFHINMIPEKCJEALJJFIDNMFDJHODB(ByVal connection As VisualCron.ConnectionClass)

        If connection Is Nothing Then Return
        If Me.FDHMCABNGAAAHMCEDHIIDHAAGBPFMKNHCMCM = "" Then Return

        If Me.FDHMCABNGAAAHMCEDHIIDHAAGBPFMKNHCMCM = connection.Id Then Return

        Select Case connection.ProtocolType

            Case CType(5, VisualCron.ConnectionClass.ProtocolT)

                Me.PIMJILICKLFKCPOBLFFGDOMJGCPEGCBBJOCI()

            Case Else

                Me.HJKNBLOJJKNKNEAEEMMHEJJICCFPJDCMNIAE()

        End Select

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Shuts down whatever the current connection uses, chosen by its protocol value. It then
    ''' clears shared state whichever branch ran, unless there is no connection, in which case
    ''' nothing at all is cleared.
    ''' </summary>
    Public Sub PBCBPLGGHLJDFPHAPOCGHIEJIICKCACLGMHD()

        If CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN Is Nothing Then Return

        Select Case CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN.ProtocolType

            Case CType(6, VisualCron.ConnectionClass.ProtocolT)

                Me.APLOLJMCIOJIHLFIDOIEHNFHCDJICMHHMJDI()

            Case CType(0, VisualCron.ConnectionClass.ProtocolT), CType(1, VisualCron.ConnectionClass.ProtocolT), CType(2, VisualCron.ConnectionClass.ProtocolT), CType(3, VisualCron.ConnectionClass.ProtocolT), CType(4, VisualCron.ConnectionClass.ProtocolT)

                Me.HJKNBLOJJKNKNEAEEMMHEJJICCFPJDCMNIAE()

            ' Values 7 through 11 fall through with no action, the same as any value not listed.
            Case CType(7, VisualCron.ConnectionClass.ProtocolT),
            CType(8, VisualCron.ConnectionClass.ProtocolT),
            CType(9, VisualCron.ConnectionClass.ProtocolT),
            CType(10, VisualCron.ConnectionClass.ProtocolT),
            CType(11, VisualCron.ConnectionClass.ProtocolT)

            Case CType(5, VisualCron.ConnectionClass.ProtocolT)

                Me.PIMJILICKLFKCPOBLFFGDOMJGCPEGCBBJOCI()

            ' For values 12 to 15 the terminal session is closed only if one exists; the session
            ' field itself is not cleared here.
            Case CType(12, VisualCron.ConnectionClass.ProtocolT), CType(13, VisualCron.ConnectionClass.ProtocolT), CType(14, VisualCron.ConnectionClass.ProtocolT), CType(15, VisualCron.ConnectionClass.ProtocolT)

                If Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN IsNot Nothing Then

                    Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.CloseConnection()

                End If

            Case Else

        End Select

        ' After these three fields are cleared, the append helpers below see Nothing and silently
        ' discard further text.
        Me.NNJOOHBJIMBBJMPLJEFKAKBPFFEFNLCPOELC = Nothing
        Me.EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF = Nothing

        Me.MMLEHPFMLMEEPJICGLEGLLOMGBCBADEGLFAB = Nothing

    End Sub

    ''' <summary>
    ''' Appends only while the builder exists, so calls after teardown are harmless no-ops.
    ''' </summary>
    Private Sub NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD(ByVal text As String)

        If Me.MMLEHPFMLMEEPJICGLEGLLOMGBCBADEGLFAB IsNot Nothing Then Me.MMLEHPFMLMEEPJICGLEGLLOMGBCBADEGLFAB.Append(text)

    End Sub

    Private Sub CGFKBEIAMNCPEOAMGIIIKLAECLIECHEHCAPE(ByVal text As String)

        If Me.EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF IsNot Nothing Then Me.EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF.Append(text)

    End Sub

    ''' <summary>
    ''' Writes to the same builder as the helper above but adds a line terminator after the text.
    ''' </summary>
    Private Sub DIOAMMEIPPAPJIAOHFFKJCEHLMJDGNEHNMND(ByVal text As String)

        If Me.EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF IsNot Nothing Then Me.EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF.AppendLine(text)

    End Sub

#End Region

#Region " Communications "

    ''' <summary>
    ''' Each call adds another subscription, so calling it more than once makes every handler run
    ''' once per registration.
    ''' </summary>
    Private Sub ABCEGAPOLHHFKFJBNMDBDGMLFGBMFLGBACOJ()

        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.OpenSuccess, AddressOf Me.HJBJBCFNJLEJCEHKDKPPOBPJKONMFBJNCBKC
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.OpenFailure, AddressOf Me.DJGIGFFAABOBGBDCDOBLGDMJPALBMMNPBNHK
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.ConnectionClosed, AddressOf Me.NEBELKLAAFHEPJHANNFLBJKIOHJLKHJIFDAJ
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.TerminalChange, AddressOf Me.FDCDJOKIEIMJAKCEDJEKMHCJFEHHOKKJDCHP
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.ScreenFlush, AddressOf Me.LJIJABDBGOFGGLBJHPEAPCLGADGGEECEDPEC
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.Message, AddressOf Me.EGFFHHMIOOFODEIFOMDDMBEBHDLDHJKHOKMF
        AddHandler Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.Query, AddressOf Me.AAFGDPKGKPGNJAIKIICNOICBKJHGHEKAGAMK

    End Sub

    ''' <summary>
    ''' Stores the tools object. Screen rendering returns early until this is set, and line writing
    ''' uses it directly.
    ''' </summary>
    Private Sub HJBJBCFNJLEJCEHKDKPPOBPJKONMFBJNCBKC(ByVal sender As Object, ByVal e As Communications.Events.OpenSuccessEventArgs)

        Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP = e.Tools
        Console.WriteLine("Connection has been established.")

    End Sub

    ''' <summary>
    ''' Signals the wait handle so a caller blocked on the session can continue after a failed open.
    ''' </summary>
    Private Sub DJGIGFFAABOBGBDCDOBLGDMJPALBMMNPBNHK(ByVal sender As Object, ByVal e As Communications.Events.OpenFailureEventArgs)

        Console.WriteLine("Failed to connect: " & e.Reason)
        Me.NNJOOHBJIMBBJMPLJEFKAKBPFFEFNLCPOELC.Set()

    End Sub

    ''' <summary>
    ''' Signals the same wait handle as a failed open, so a waiter cannot tell a close from a
    ''' failure by the signal alone.
    ''' </summary>
    Private Sub NEBELKLAAFHEPJHANNFLBJKIOHJLKHJIFDAJ(ByVal sender As Object, ByVal e As Communications.Events.ConnectionClosedEventArgs)

        Console.WriteLine("Connection is closed.")
        Me.NNJOOHBJIMBBJMPLJEFKAKBPFFEFNLCPOELC.Set()

    End Sub

    ''' <summary>
    ''' Records the local time of the latest terminal change.
    ''' </summary>
    Private Sub FDCDJOKIEIMJAKCEDJEKMHCJFEHHOKKJDCHP(ByVal sender As Object, ByVal e As Communications.Events.TerminalChangeEventArgs)

        Me.JEGAADCOKILFJDFAGCIFKANFAJPFDMPJALCC = Now

    End Sub


    Private Sub LJIJABDBGOFGGLBJHPEAPCLGADGGEECEDPEC(ByVal sender As Object, ByVal e As Communications.Events.ScreenFlushEventArgs)

        'Apply changes to the local screen.
        Me.GHKMNJGNLAPGPIMNDBNKOOABGDKHNIHBKCKK.Apply(e.Change)

    End Sub

    Private Sub EGFFHHMIOOFODEIFOMDDMBEBHDLDHJKHOKMF(ByVal sender As Object, ByVal e As Communications.Events.MessageEventArgs)
    End Sub

    Private Sub AAFGDPKGKPGNJAIKIICNOICBKJHGHEKAGAMK(ByVal sender As Object, ByVal e As Communications.Events.QueryEventArgs)
    End Sub

    ''' <summary>
    ''' Prints the remote screen one row at a time. Each cell's glyph is appended, and a null or
    ''' empty glyph becomes a space so columns stay aligned; for example, glyphs "A", "", "B" give
    ''' "A B".
    ''' </summary>
    Friend Sub EOGELKNABFDOFKKNIELPIHMPIENJCNFHDOPO()

        If Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP Is Nothing Then Return

        Dim _Content As System.Text.StringBuilder

        Dim _TextLine As String

        Dim _RowIndex As Integer
        Dim _ColumnIndex As Integer

        _Content = New System.Text.StringBuilder()

        For _RowIndex = 0 To Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP.Screen.Rows - 1

            ' One builder is reused for every row, so it is emptied before each row starts.
            _Content.Length = 0

            For _ColumnIndex = 0 To Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP.Screen.Columns - 1

                If String.IsNullOrEmpty(Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP.Screen(_RowIndex, _ColumnIndex).Glyph) Then

                    _Content.Append(" ")

                Else

                    _Content.Append(Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP.Screen(_RowIndex, _ColumnIndex).Glyph)

                End If

            Next

            _TextLine = _Content.ToString()

            ' The console width is compared with the session's column count, not the screen's. A
            ' WriteLine is used only when the window is wider. Otherwise Write is used, so a row
            ' that fills the window wraps on its own instead of adding a blank line.
            If Console.WindowWidth > Me.GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN.Columns Then

                Console.WriteLine(_TextLine)

            Else

                Console.Write(_TextLine)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Closes the SSH channel only if it exists and is active, passing False. Any exception is
    ''' caught and ignored, so a failed close never reaches the caller.
    ''' </summary>
    Private Sub CPFFHNNLAPGIBEPPCOCHHGFIGFHGJLNBNDLG()

        Try

            If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK IsNot Nothing Then

                If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Active Then

                    Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Close(False)

                End If

            End If

        Catch _e As Exception



        End Try

    End Sub

    ''' <summary>
    ''' Sends the text plus a line ending. NewLineType 2 gives LF, and 1 or any other value gives
    ''' CRLF; for example, "ls" with type 2 sends "ls" followed by LF. It always returns an empty
    ''' string.
    ''' </summary>
    Friend Function ICPFNKFDBJLGGHNJDGKAHINNGDOPPBMPMGFB(ByVal text As String) As String

        Dim _NewLine As String

        Select Case CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN.NewLineType

            Case CType(2, VisualCron.ConnectionClass.NewLineT)

                _NewLine = vbLf

            Case CType(1, VisualCron.ConnectionClass.NewLineT)

                _NewLine = vbCrLf

            Case Else

                _NewLine = vbCrLf

        End Select

        Me.DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP.Writer.WriteString(text & _NewLine)

        Return String.Empty

    End Function

    Friend Function BJCDACICGFJPPAMINGGCBMFJIHKKGBMNDPHE(ByVal text As String) As String

        Return String.Empty

    End Function

#End Region

#Region " SSH "

    ''' <summary>
    ''' Runs one SSH command and returns a new result object, also kept in
    ''' MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC. The result starts at 0 with an empty message and is
    ''' returned that way if there is no SSH channel.
    ''' </summary>
    Friend Function DGMKLCPICFMJOPCEJNDBHCHAJKEKAACOGAEE(ByVal command As String, ByVal variables As String) As OAGJIJMEJIKKBGCCKHBAAJKFKBEDACLLFLDJ

        Dim _Output As Byte()
        Dim _Variables As String()

        Dim _Variable As String

        Dim _VariableIndex As Integer

        Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC = New OAGJIJMEJIKKBGCCKHBAAJKFKBEDACLLFLDJ()

        Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP = 0
        Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = String.Empty

        If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then Return Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC

        ' Variables are separated by carriage return; for example, "A=1" CR "B=2" adds two
        ' environment entries before the command runs.
        If variables.Length > 0 Then

            _Variables = variables.Split(CChar(vbCr))

            For _VariableIndex = 0 To _Variables.Length - 1

                _Variable = _Variables(_VariableIndex)

                Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.Environment.Add(_Variable)

            Next

        End If

        ' Output bytes are decoded with the task's code page and appended to the output builder;
        ' if teardown has cleared that builder, the text is dropped.
        _Output = Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExecuteCommand(command)

        Me.CGFKBEIAMNCPEOAMGIIIKLAECLIECHEHCAPE(System.Text.Encoding.GetEncoding(Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Task.CodePage).GetString(_Output))

        ' If the channel field is Nothing once the command returns, the result keeps 0 and an
        ' empty message even though output was captured.
        If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK Is Nothing Then Return Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC

        Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP = Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitStatus

        ' With an exit message the result text is that message followed by the status; for
        ' example, "done" with status 2 gives "done2". The empty strings add nothing.
        If Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitMessage IsNot Nothing Then

            Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = _
            Me.MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH.PHOIKNKPGLECDABMBJCFACMHIELHPAJCOGNK.ExitMessage & _
            "" & CStr(Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP) & _
            ""

        Else

            ' Without an exit message the result text is just the status number, for example "1".
            Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.KALGHDHGCPKCBAKBHIHAAHACFJOLPIINPNEN = _
            "" & CStr(Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC.IMLFGALDOFHGLENKGGELGBHPOJKMDBBKPDEP) & _
            ""

        End If

        Return Me.MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC

    End Function

#End Region

End Class

#End Region
End Namespace
