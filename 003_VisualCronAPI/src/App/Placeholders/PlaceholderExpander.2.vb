Imports System.Text.RegularExpressions
Imports VisualCron
Imports VisualCronAPI

Namespace App.Placeholders
    Partial Friend Class PlaceholderExpander
        ''' <summary>
        ''' Maps one regex match to its replacement text. The whole match value is compared against
        ''' each label, top to bottom, until one matches.
        ''' </summary>
        Private Function ResolveMatchReplacement(placeholder As Match) As String
            Dim key As String = placeholder.Value
            Select Case key
                ' The labels are not constants, so each one is decoded again on every call until a
                ' match is found. Tokens further down cost more decodes.
                Case StringDecoder.v("OgBEAEEAVABFADoA")
                    ' Dates and times follow the current culture, so the same token expands
                    ' differently on machines with different regional settings.
                    Return Now.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                Case StringDecoder.v("OgBEAEEAVABFAFQASQBNAEUAOgA=")
                    ' The sortable pattern has the same layout in every culture, so this token
                    ' suits file names and ordering.
                    Return Now.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.SortableDateTimePattern)
                Case StringDecoder.v("OgBUAEkATQBFADoA")
                    Return Now.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
                Case StringDecoder.v("OgBNAE8ATgBUAEgAUwBUAFIASQBOAEcAOgA=")
                    ' Now.Month runs from 1 to 12 and the array is zero-based. March (3), for
                    ' example, reads index 2.
                    Return VisualCronAPI.TimeAPI.MONTHS(Now.Month - 1).Name
                Case StringDecoder.v("OgBEAE8ATQBBAEkATgA6AA==")
                    Return Environment.UserDomainName
                Case StringDecoder.v("OgBDAE8ATQBQAFUAVABFAFIATgBBAE0ARQA6AA==")
                    Return Environment.MachineName
                Case StringDecoder.v("OgBXAEkATgBQAEwAQQBUAEYATwBSAE0AOgA=")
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
                    Return _job.Id
                Case StringDecoder.v("OgBKAE8AQgBOAEEATQBFADoA")
                    Return _job.Name
                Case StringDecoder.v("OgBKAE8AQgBEAEUAUwBDAFIASQBQAFQASQBPAE4AOgA=")
                    Return _job.Description
                Case StringDecoder.v("OgBKAE8AQgBDAFIARQBBAFQARQBEAEQAQQBUAEUAOgA=")
                    Return _job.Stats.DateCreated.ToString(System.Globalization.CultureInfo.CurrentCulture)
                Case StringDecoder.v("OgBKAE8AQgBNAE8ARABJAEYASQBFAEQARABBAFQARQA6AA==")
                    Return _job.Stats.DateModified.ToString(System.Globalization.CultureInfo.CurrentCulture)
                Case StringDecoder.v("OgBKAE8AQgBOAEUAWABUAEUAWABFAEMAVQBUAEkATwBOADoA")
                    Return _job.Stats.DateNextExecution.ToString(System.Globalization.CultureInfo.CurrentCulture)
                Case StringDecoder.v("OgBKAE8AQgBFAFgARQBDAFUAVABJAE8ATgBUAEkATQBFADoA")
                    Return _job.Stats.ExecutionTime.ToString
                Case StringDecoder.v("OgBKAE8AQgBOAE8ARQBYAEUAQwBVAFQARQBTADoA")
                    Return _job.Stats.NoExecutes.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAEkARAA6AA==")
                    ' A task token can be expanded when there is no current task. It then returns
                    ' a note containing the token instead of throwing, and every task case below
                    ' repeats this guard.
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Id
                Case StringDecoder.v("OgBUAEEAUwBLAE8AUgBEAEUAUgA6AA==")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Order.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAFQAWQBQAEUAOgA=")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.TaskType.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAE4AQQBNAEUAOgA=")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Name
                Case StringDecoder.v("OgBUAEEAUwBLAEUAWABFAEMAVQBUAEkATwBOAFQASQBNAEUAOgA=")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Stats.ExecutionTime.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAEUAWABJAFQAQwBPAEQARQA6AA==")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Stats.ExitCode.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAEUAWABJAFQAQwBPAEQARQBEAEUAUwBDAFIASQBQAFQASQBPAE4AOgA=")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return VisualCronAPI.ExitCodes.GetDescription(_task.Stats.ExitCode)
                Case StringDecoder.v("OgBUAEEAUwBLAE4ATwBFAFgARQBDAFUAVABFAFMAOgA=")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    Return _task.Stats.NoExecutes.ToString
                Case StringDecoder.v("OgBUAEEAUwBLAFMAVABEAEUAUgBSADoA")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    ' Output that was never captured becomes empty text, so the token still
                    ' disappears from the result.
                    If _task.Stats.StandardError Is Nothing Then Return ""
                    ' The captured bytes are always read as UTF-8, whatever encoding the task
                    ' wrote them in.
                    Return System.Text.Encoding.UTF8.GetString(_task.Stats.StandardError)
                Case StringDecoder.v("OgBUAEEAUwBLAFMAVABEAE8AVQBUADoA")
                    If _task Is Nothing Then
                        Return String.Concat(StringDecoder.v("KABWAGEAbAB1AGUAIAA="), placeholder.Value, StringDecoder.v("IABpAHMAIABOAEEAKQA="))
                    End If
                    If _task.Stats.StandardOutput Is Nothing Then Return ""
                    Return System.Text.Encoding.UTF8.GetString(_task.Stats.StandardOutput)
                Case Else
                    ' An unknown token is never left in place as it is. It is wrapped in a note so
                    ' the mismatch shows up in the expanded text.
                    Return StringDecoder.v("KABOAG8AIABtAGEAdABjAGgAIABvAG4AIAA=") & placeholder.Value & StringDecoder.v("KQA=")
            End Select
        End Function
    End Class
End Namespace
