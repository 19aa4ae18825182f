' Resolves a connection by name from a shared dictionary and passes it to an overload of the same
' method that takes the connection object itself. A known name is accepted only if a guard call
' returns True. An unknown name raises the public flag, writes a fixed exit code and a looked-up
' result text into the current task process's stats, and logs the event. Both paths use instance
' state held by the class, mainly the task process field and the public flag.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports Communications
Imports VisualCronService

Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
    Partial Friend Class OBNIPPAGHDDHPOBHOGBJLEANJJPFMKFFKJEF
        Implements IDisposable

        Private FDHMCABNGAAAHMCEDHIIDHAAGBPFMKNHCMCM As String
        Private CLBJGGCGBABMHGKGGDJJLOALJLKBNBFKJPBN As VisualCron.ConnectionClass
        Private MNCDGJEODEICEAHGJDKDHCNMDJAJCMJGPCAH As OEOMLHPMDNEAAHCJNKMFIADAOPBLEEAFCKMH
        Friend JEGAADCOKILFJDFAGCIFKANFAJPFDMPJALCC As DateTime
        Private MDGBNMCNGHGINBIGFMCDALBFHCJNFFEOAGAC As OAGJIJMEJIKKBGCCKHBAAJKFKBEDACLLFLDJ
        Private ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO As VisualCron.TaskProcessClass
        Private GMCPHNMBAHMIBIIPMLOJECLLBGLLODACJBAD As VisualCron.TriggerClass
        Private DPCMPPHFDKAOAOMAHEFAGHCJHGLAJNAAHGAC As VisualCron.JobClass
        Friend EGBNOJBKAIEOBPBMBFOHPMDFAMAELOHBCLOF As StringBuilder
        Friend MMLEHPFMLMEEPJICGLEGLLOMGBCBADEGLFAB As StringBuilder
        Private OEDKEMEIKFBHCHPDDPDOKPGFLIFJBHDCGJED As Boolean
        Private FEDKOLHHENNAGDLDLCFJHNKKGNKKPNDJFPJP As Boolean
        ''' <summary>
        ''' Set to True on the unknown-name path below, and public so that callers can read it.
        ''' </summary>
        Public EDODNBEMADPHCCNDCFHFIKIPPKDFPLMHNAOJ As Boolean
        Private GNENEFOIHIOILBNFLNMPHKDIGKNNGJDECLKN As ITerminalSession
        Private DHGFLJGKKLFNKJBIGIBICBAEEGGMPLEGPAGP As ITerminalTools
        Private GHKMNJGNLAPGPIMNDBNKOOABGDKHNIHBKCKK As TReader
        Private NNJOOHBJIMBBJMPLJEFKAKBPFFEFNLCPOELC As ManualResetEvent
        Friend LMABMMMFEJCOMPIMDGAMAHGHJLJIKHEOOGLE As Encoding
        Private ICLDBMHMJBCPBNONELFDHEMLLCMMEOEBLPLO As VariableReplacerClass
        Private IOMNFKFHHFCPJIIILOOKJKEDFPBLLAGBOGOM As System.Threading.Timer
        Private DHHDMOGMIBHJILHGPFFELFCDAENENPEOAFMC As TimerCallback
        Private PCMMLGJNAIHFNMMANOBOFMJAPNOLAHCAAJIG As Object
        Private POMCKFJEJJDBNEGNCHEKPPLKDEELDEFIIINJ As Boolean

        ''' <summary>
        ''' Returns Nothing when the name exists but the guard fails, or when the name is absent.
        ''' The openFlag, variableReplacer and logFlag arguments are only forwarded, and logFlag
        ''' defaults to True.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function JDBIEFJDGLPICBBAHNBGLAMEELCOMLELLFNE( _
                           ByVal connectionName As String, _
                           ByVal openFlag As Boolean, _
                           ByVal variableReplacer As VariableReplacerClass, _
                           Optional ByVal logFlag As Boolean = True) As OEOMLHPMDNEAAHCJNKMFIADAOPBLEEAFCKMH

            Dim connection As VisualCron.ConnectionClass = Nothing

            ' Get connection from repository
            If PPGLIIOHPOACFBHJLLCLJPIDIFFIDEBFBNOI.INJPPAOMBNALLGGFPLKFCFEGALBMJOCFHDFK.ContainsKey(connectionName) Then
                ' The guard runs only for a known name, and a False result abandons the lookup
                ' before the dictionary is read.
                If Not DHDDMPMBFOFEOFJJDLELKJNIFNHJPJLKDAFM() Then
                    Return Nothing
                End If
                connection = PPGLIIOHPOACFBHJLLCLJPIDIFFIDEBFBNOI.INJPPAOMBNALLGGFPLKFCFEGALBMJOCFHDFK(connectionName)
            Else
                Me.EDODNBEMADPHCCNDCFHFIKIPPKDFPLMHNAOJ = True
                ' Called for its side effects here, since its Boolean result is ignored on this
                ' path.
                DHDDMPMBFOFEOFJJDLELKJNIFNHJPJLKDAFM()
                ' If this check passes, only the exit code and result are written and the task
                ' stays active. Otherwise an existing task process is also deactivated, and with
                ' no task process the stats are left alone.
                If HMDPOEFDIBJKGAIIKODAJBEOOKPIKBLDDPLL() Then
                    Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Task.Stats.ExitCode = 77777
                    Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Task.Stats.Result = HMFJCKBNIJKLMEKAFCBBIPCOPAICOOAMDMBC.KFCKCHLELBKNNGDDMNEDOACOCDOCCCBJAMCP.HNHNGNCELJDBELNECCHDBGPDNLBGFJJOMABG(72368)
                ElseIf Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO IsNot Nothing Then
                    Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Active = False
                    Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Task.Stats.ExitCode = 77777
                    Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO.Task.Stats.Result = HMFJCKBNIJKLMEKAFCBBIPCOPAICOOAMDMBC.KFCKCHLELBKNNGDDMNEDOACOCDOCCCBJAMCP.HNHNGNCELJDBELNECCHDBGPDNLBGFJJOMABG(72368)
                End If
                NLPHAPFMODKGBCMONAHGBKHJAPCLLAKHIIHD(HMFJCKBNIJKLMEKAFCBBIPCOPAICOOAMDMBC.KFCKCHLELBKNNGDDMNEDOACOCDOCCCBJAMCP.HNHNGNCELJDBELNECCHDBGPDNLBGFJJOMABG(72432))
                ' Logs with event type 2, using the same message id as the stored result, and
                ' attaches the current task process.
                IALHLDIMABENJNOAAMKEJFEMOLJLBFKPBMPF.EOADOOFKLGPEGGPADMHJFGJBANDBOGKPGCHA(False, CType(2, VisualCron.LogClass.EventT), HMFJCKBNIJKLMEKAFCBBIPCOPAICOOAMDMBC.KFCKCHLELBKNNGDDMNEDOACOCDOCCCBJAMCP.HNHNGNCELJDBELNECCHDBGPDNLBGFJJOMABG(72368), Me.ENOIEKJKAFBFKOPIHCOGMOELAJNAPDKEGLGO)
            End If

            ' The unknown-name branch never assigns connection, so that path always ends here
            ' before reaching the overload.
            If connection Is Nothing Then
                Return Nothing
            End If

            ' Delegates to the overload taking the connection object, forwarding every argument
            ' unchanged.
            Return Me.JDBIEFJDGLPICBBAHNBGLAMEELCOMLELLFNE(connection, openFlag, variableReplacer, logFlag)
        End Function

    End Class
End Namespace
