' Maps one regular-expression match to its replacement text by comparing the matched value with a
' set of decoded token constants. Time tokens read the current clock and culture, system tokens
' read Environment, and the rest read the _job and _task fields, either of which may be Nothing.
' Unknown tokens, and job tokens while _job is Nothing, come back as the matched text itself, so
' they stay in place. Task tokens while _task is Nothing instead return the matched text wrapped
' between two decoded strings.
Imports System.Text.RegularExpressions

Namespace App.Placeholders
Partial Friend Class PlaceholderExpander

    ''' <summary>
    ''' The Match-to-String signature fits the MatchEvaluator shape that Regex.Replace takes. VB
    ''' cases never fall through, so a job branch skipped for a null _job goes straight to the final
    ''' Return.
    ''' </summary>
    Private Function ExpandToken(ByVal c As Match) As String
        Select Case c.Value
            Case StringDecoder.v("OgBEAEEAVABFADoA")
                ' Now is read separately in each time branch, and the pattern comes from the
                ' current culture, so the same token can render differently on machines with other
                ' regional settings.
                Return Now.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
            Case StringDecoder.v("OgBEAEEAVABFAFQASQBNAEUAOgA=")
                ' Unlike the short patterns, the sortable pattern has the same ISO-style layout in
                ' every culture, so this output orders correctly as plain text.
                Return Now.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.SortableDateTimePattern)
            Case StringDecoder.v("OgBUAEkATQBFADoA")
                Return Now.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
            Case StringDecoder.v("OgBNAE8ATgBUAEgAUwBUAFIASQBOAEcAOgA=")
                ' Month runs from 1 to 12 while the array is zero-based, hence the minus one; in
                ' March, Month is 3 and the lookup reads index 2.
                Return VisualCronAPI.TimeAPI.MONTHS(Now.Month - 1).Name
            Case StringDecoder.v("OgBEAE8ATQBBAEkATgA6AA==")
                Return Environment.UserDomainName
            Case StringDecoder.v("OgBDAE8ATQBQAFUAVABFAFIATgBBAE0ARQA6AA==")
                Return Environment.MachineName
            Case StringDecoder.v("OgBXAEkATgBQAEwAQQBUAEYATwBSAE0AOgA=")
                ' Platform is an enum, so ToString gives its member name rather than a number.
                Return Environment.OSVersion.Platform.ToString
            Case StringDecoder.v("OgBXAEkATgBTAEUAUgBWAEkAQwBFAFAAQQBDAEsAOgA=")
                Return Environment.OSVersion.ServicePack.ToString
            Case StringDecoder.v("OgBPAFMAVgBFAFIAUwBJAE8ATgA6AA==")
                Return Environment.OSVersion.VersionString
            Case StringDecoder.v("OgBDAFUAUgBSAEUATgBUAEQASQBSAEUAQwBUAE8AUgBZADoA")
                Return Environment.CurrentDirectory
            Case StringDecoder.v("OgBVAFMARQBSAE4AQQBNAEUAOgA=")
                Return Environment.UserName
            Case StringDecoder.v("OgBKAE8AQgBJAEQAOgA=")
                ' The job branches have no Else, so with _job Nothing the token text is left
                ' unchanged rather than replaced by a message.
                If _job IsNot Nothing Then Return _job.Id
            Case StringDecoder.v("OgBKAE8AQgBOAEEATQBFADoA")
                If _job IsNot Nothing Then Return _job.Name
            Case StringDecoder.v("OgBKAE8AQgBEAEUAUwBDAFIASQBQAFQASQBPAE4AOgA=")
                If _job IsNot Nothing Then Return _job.Description
            Case StringDecoder.v("OgBKAE8AQgBDAFIARQBBAFQARQBEAEQAQQBUAEUAOgA=")
                ' The job dates are formatted with the current culture's general pattern, so like
                ' the time tokens they vary with regional settings.
                If _job IsNot Nothing Then Return _job.Stats.DateCreated.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Case StringDecoder.v("OgBKAE8AQgBNAE8ARABJAEYASQBFAEQARABBAFQARQA6AA==")
                If _job IsNot Nothing Then Return _job.Stats.DateModified.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Case StringDecoder.v("OgBKAE8AQgBOAEUAWABUAEUAWABFAEMAVQBUAEkATwBOADoA")
                If _job IsNot Nothing Then Return _job.Stats.DateNextExecution.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Case StringDecoder.v("OgBKAE8AQgBFAFgARQBDAFUAVABJAE8ATgBUAEkATQBFADoA")
                If _job IsNot Nothing Then Return _job.Stats.ExecutionTime.ToString
            Case StringDecoder.v("OgBKAE8AQgBOAE8ARQBYAEUAQwBVAFQARQBTADoA")
                If _job IsNot Nothing Then Return _job.Stats.NoExecutes.ToString
            Case StringDecoder.v("OgBUAEEAUwBLAEkARAA6AA==")
                If _task IsNot Nothing Then
                    Return _task.Id
                Else
                    ' With no task, the result is the token text placed between two decoded
                    ' strings, so the output still shows which token could not be filled.
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAE8AUgBEAEUAUgA6AA==")
                If _task IsNot Nothing Then
                    Return _task.Order.ToString
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAFQAWQBQAEUAOgA=")
                If _task IsNot Nothing Then
                    Return _task.TaskType.ToString
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAE4AQQBNAEUAOgA=")
                If _task IsNot Nothing Then
                    Return _task.Name
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAEUAWABFAEMAVQBUAEkATwBOAFQASQBNAEUAOgA=")
                If _task IsNot Nothing Then
                    Return _task.Stats.ExecutionTime.ToString
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAEUAWABJAFQAQwBPAEQARQA6AA==")
                If _task IsNot Nothing Then
                    Return _task.Stats.ExitCode.ToString
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAEUAWABJAFQAQwBPAEQARQBEAEUAUwBDAFIASQBQAFQASQBPAE4AOgA=")
                If _task IsNot Nothing Then
                    ' The same stored exit code as the branch above is passed to
                    ' ExitCodes.GetDescription, which gives text in place of the number.
                    Return VisualCronAPI.ExitCodes.GetDescription(_task.Stats.ExitCode)
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAE4ATwBFAFgARQBDAFUAVABFAFMAOgA=")
                If _task IsNot Nothing Then
                    Return _task.Stats.NoExecutes.ToString
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAFMAVABEAEUAUgBSADoA")
                If _task IsNot Nothing Then
                    ' Captured output is held as bytes and decoded as UTF-8; a null buffer yields
                    ' an empty string, so the token is removed rather than left as typed.
                    If _task.Stats.StandardError IsNot Nothing Then Return System.Text.Encoding.UTF8.GetString(_task.Stats.StandardError)
                    Return ""
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
            Case StringDecoder.v("OgBUAEEAUwBLAFMAVABEAE8AVQBUADoA")
                If _task IsNot Nothing Then
                    If _task.Stats.StandardOutput IsNot Nothing Then Return System.Text.Encoding.UTF8.GetString(_task.Stats.StandardOutput)
                    Return ""
                Else
                    Return StringDecoder.v("KABWAGEAbAB1AGUAIAA=") & c.Value & StringDecoder.v("IABpAHMAIABOAEEAKQA=")
                End If
        End Select
        ' Any value that matched no case reaches this line, as does a job token while _job is
        ' Nothing; returning the match unchanged means a replace leaves that text exactly as it
        ' was.
        Return c.Value
    End Function
End Class
End Namespace
