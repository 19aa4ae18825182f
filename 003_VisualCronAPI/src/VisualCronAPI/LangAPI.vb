Imports VisualCron

Namespace VisualCronAPI
''' <summary>
''' Shared helpers that turn scheduler enum values into display text. The lookup and project state
''' are Shared, so every caller in the process sees the same loaded language.
''' </summary>
Public Class LangAPI
    Private Shared _babelFunctions As New VisualCronAPI.Babel.Functions
    Friend Shared _babelProject As VisualCronAPI.Babel.Project = New VisualCronAPI.Babel.Project()

    ''' <summary>
    ''' When no langId is given, 65535 is passed to GetWord unchanged. Callers wanting a specific
    ''' language must pass its id.
    ''' </summary>
    Friend Shared Function Translate(ByVal word As String, Optional ByVal langId As Integer = 65535) As String
        Return _babelFunctions.GetWord(word, langId)
    End Function
    ''' <summary>
    ''' Both branches go through Translate, so the result follows the currently loaded language
    ''' rather than a fixed word.
    ''' </summary>
    Public Shared Function GetYesNo(ByVal bolValue As Boolean) As String
        If bolValue Then

            Dim encoded As String = "TQBTAEcAXwBZAEUAUwA="
            Return LangAPI.Translate(StringDecoder.v(encoded))
        Else

            Dim encoded As String = "TQBTAEcAXwBOAE8A"
            Return LangAPI.Translate(StringDecoder.v(encoded))
        End If
    End Function
    Public Shared Sub LoadLanguages(ByVal intLangId As Integer)
        _babelFunctions.LoadLanguages(intLangId)
    End Sub
    ''' <summary>
    ''' Replaces the Shared project object for every caller. A call made during a lookup can change
    ''' which project later lookups see.
    ''' </summary>
    Public Shared Sub LoadProject()

        Dim encoded As String = "dgBjAF8AbABhAG4AZwAuAHgAbQBsAA=="
        _babelProject = _babelFunctions.LoadProject(StringDecoder.v(encoded))
    End Sub
    ''' <summary>
    ''' Takes the language id from the server's settings, so currentServer and its Settings must not
    ''' be Nothing.
    ''' </summary>
    Friend Shared Sub ReloadLanguage(ByVal currentServer As Server)
        _babelFunctions.Reload(currentServer.Settings.ServerLanguageId)
    End Sub
    Friend Shared Function GetLang(ByVal langId As Integer) As VisualCronAPI.Babel.Lang
        Return _babelFunctions.GetLang(langId)
    End Function
    ''' <summary>
    ''' Only Running and Waiting are translated. Any other status returns a fixed, untranslated
    ''' fallback text, so new statuses show up untranslated rather than failing.
    ''' </summary>
    Friend Shared Function JobStatusText(ByVal status As VisualCron.JobStatsClass.StatusT) As String
        Select Case status
            Case JobStatsClass.StatusT.Running

                Dim encoded As String = "TABCAEwAXwBSAFUATgBOAEkATgBHAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case JobStatsClass.StatusT.Waiting

                Dim encoded As String = "UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
    End Function
    ''' <summary>
    ''' Follows the same rules as JobStatusText and shares its translation keys, so job and task
    ''' statuses read alike.
    ''' </summary>
    Friend Shared Function TaskStatusText(ByVal status As VisualCron.TaskStatsClass.TaskStatusT) As String
        Select Case status
            Case TaskStatsClass.TaskStatusT.Running

                Dim encoded As String = "TABCAEwAXwBSAFUATgBOAEkATgBHAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskStatsClass.TaskStatusT.Waiting

                Dim encoded As String = "UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
    End Function
    ''' <summary>
    ''' Only the two listed actions are translated. Anything else returns an untranslated fallback
    ''' instead of throwing.
    ''' </summary>
    Friend Shared Function ArchiveActionText(ByVal archiveAction As VisualCron.TaskArchiveClass.ArchiveActionT) As String
        Select Case archiveAction
            Case TaskArchiveClass.ArchiveActionT.CompressFiles

                Dim encoded As String = "TABCAEwAXwBDAE8ATQBQAFIARQBTAFMA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskArchiveClass.ArchiveActionT.ExtractArchive

                Dim encoded As String = "TABCAEwAXwBFAFgAVABSAEEAQwBUAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHQAYQBzAGsAbQBlAHQAaABvAGQAdAB5AHAAZQA=")
    End Function
    ''' <summary>
    ''' All four known levels are translated. Any other value falls through to the untranslated
    ''' fallback.
    ''' </summary>
    Friend Shared Function CompressionLevelText(ByVal level As VisualCron.TaskArchiveClass.CompressionLevelT) As String
        Select Case level
            Case TaskArchiveClass.CompressionLevelT.CompressionHigh

                Dim encoded As String = "TABCAEwAXwBDAE8ATQBQAFIARQBTAFMASABJAEcASAA="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskArchiveClass.CompressionLevelT.CompressionLow

                Dim encoded As String = "TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATABPAFcA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskArchiveClass.CompressionLevelT.CompressionNone

                Dim encoded As String = "TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAE4ARQA="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskArchiveClass.CompressionLevelT.CompressionNormal

                Dim encoded As String = "TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAFIATQBBAEwA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAGMAbwBtAHAAcgBlAHMAcwBpAG8AbgAgAGwAZQB2AGUAbAA=")
    End Function
    ''' <summary>
    ''' TableDirect and any unlisted value both give an empty string, so callers must accept "" as a
    ''' valid result.
    ''' </summary>
    Friend Shared Function CommandTypeText(ByVal commandType As System.Data.CommandType) As String
        Select Case commandType
            Case System.Data.CommandType.StoredProcedure

                Dim encoded As String = "TABCAEwAXwBTAFQATwBSAEUARABQAFIATwBDAEUARABVAFIARQA="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case System.Data.CommandType.Text

                Dim encoded As String = "TABCAEwAXwBTAFEATABUAEUAWABUAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case System.Data.CommandType.TableDirect
                Return ""
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Logon types other than the two listed give an empty string, not a fallback message.
    ''' </summary>
    Friend Shared Function LogonTypeText(ByVal logonType As VisualCron.TaskExecuteClass.LogonT) As String
        Select Case logonType
            Case TaskExecuteClass.LogonT.LogonNetworkCredentials

                Dim encoded As String = "TABUAF8ATgBFAFQAVwBPAFIASwBDAFIARQBEAE8ATgBMAFkA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case TaskExecuteClass.LogonT.LogonWithProfile

                Dim encoded As String = "TABUAF8AVwBJAFQASABQAFIATwBGAEkATABFAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Each known command maps to a translation key, and unlisted commands give an empty string.
    ''' </summary>
    Friend Shared Function FtpCommandText(ByVal ftpCommand As VisualCron.FTPCommandClass.FTPCommandT) As String
        Select Case ftpCommand
            Case FTPCommandClass.FTPCommandT.ChangeFolder

                Dim encoded As String = "QwBUAF8AQwBIAEEATgBHAEUARgBPAEwARABFAFIA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.CreateFolder

                Dim encoded As String = "QwBUAF8AQwBSAEUAQQBUAEUARgBPAEwARABFAFIA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.Custom

                Dim encoded As String = "QwBUAF8AQwBVAFMAVABPAE0AQwBPAE0ATQBBAE4ARAA="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.DeleteFile

                Dim encoded As String = "QwBUAF8ARABFAEwARQBUAEUARgBJAEwARQA="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.DeleteFolder

                Dim encoded As String = "QwBUAF8ARABFAEwARQBUAEUARgBPAEwARABFAFIA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.Download

                Dim encoded As String = "QwBUAF8ARABPAFcATgBMAE8AQQBEAA=="
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.RenameFile

                Dim encoded As String = "QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.RenameFolder

                Dim encoded As String = "QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
            Case FTPCommandClass.FTPCommandT.Upload

                Dim encoded As String = "QwBUAF8AVQBQAEwATwBBAEQA"
                Return LangAPI.Translate(StringDecoder.v(encoded))
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' These names are returned as decoded, without Translate, so they stay the same in every
    ''' language.
    ''' </summary>
    Friend Shared Function ArchiveTypeText(ByVal archiveType As VisualCron.TaskArchiveClass.ArchiveT) As String
        Select Case archiveType
            Case TaskArchiveClass.ArchiveT.Zip

                Dim encoded As String = "VABhAHIA"
                Return StringDecoder.v(encoded)
            Case TaskArchiveClass.ArchiveT.ZipGZip

                Dim encoded As String = "VABhAHIAKwBHAFoAaQBwAA=="
                Return StringDecoder.v(encoded)
            Case TaskArchiveClass.ArchiveT.GZip

                Dim encoded As String = "WgBpAHAA"
                Return StringDecoder.v(encoded)
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAGEAcgBjAGgAaQB2AGUAdAB5AHAAZQA=")
    End Function
End Class
End Namespace
