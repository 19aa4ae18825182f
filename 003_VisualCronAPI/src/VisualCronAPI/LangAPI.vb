' Maps job, task, archive, database command, logon and FTP enum values to display text, and loads
' or reloads the language data used for that text. Every lookup key goes through StringDecoder.v
' before Translate sends it to GetWord on one shared Functions instance. The text returned
' therefore depends on whichever language LoadLanguages or ReloadLanguage loaded last. Values
' outside each mapped set fall back to an empty string or to a decoded fallback text that skips
' Translate.
Imports VisualCron

Namespace VisualCronAPI
Public Class LangAPI
    ''' <summary>
    ''' Shared by all callers in the process. LoadLanguages, ReloadLanguage, GetLang and every
    ''' Translate call act on this one instance, so loading a language changes the text that every
    ''' later lookup returns.
    ''' </summary>
    Private Shared _babelFunctions As New VisualCronAPI.Babel.Functions
    ''' <summary>
    ''' Starts as a freshly constructed Project and is replaced whole by LoadProject. It is Friend
    ''' so other code in the assembly can read the loaded project.
    ''' </summary>
    Friend Shared _babelProject As VisualCronAPI.Babel.Project = New VisualCronAPI.Babel.Project()

    ''' <summary>
    ''' Passes the key and language id straight to GetWord. When the caller gives no id, 65535 is
    ''' forwarded unchanged, and how that id is handled is decided inside GetWord.
    ''' </summary>
    Friend Shared Function Translate(ByVal word As String, Optional ByVal langId As Integer = 65535) As String
        Return _babelFunctions.GetWord(word, langId)
    End Function
    ''' <summary>
    ''' Picks one of two fixed keys from the flag and translates it with Translate's default
    ''' language id.
    ''' </summary>
    Public Shared Function GetYesNo(ByVal bolValue As Boolean) As String
        If bolValue Then
            Return LangAPI.Translate(StringDecoder.v("TQBTAEcAXwBZAEUAUwA="))
        Else
            Return LangAPI.Translate(StringDecoder.v("TQBTAEcAXwBOAE8A"))
        End If
    End Function
    Public Shared Sub LoadLanguages(ByVal intLangId As Integer)
        _babelFunctions.LoadLanguages(intLangId)
    End Sub
    ''' <summary>
    ''' Loads from a fixed decoded file name and overwrites _babelProject. A reference taken from
    ''' the old field value keeps pointing at the previous project.
    ''' </summary>
    Public Shared Sub LoadProject()
        _babelProject = _babelFunctions.LoadProject(StringDecoder.v("dgBjAF8AbABhAG4AZwAuAHgAbQBsAA=="))
    End Sub
    ''' <summary>
    ''' Reads the language id from the server's settings, so currentServer and its Settings must not
    ''' be Nothing or this throws a NullReferenceException.
    ''' </summary>
    Friend Shared Sub ReloadLanguage(ByVal currentServer As Server)
        _babelFunctions.Reload(currentServer.Settings.ServerLanguageId)
    End Sub
    Friend Shared Function GetLang(ByVal langId As Integer) As VisualCronAPI.Babel.Lang
        Return _babelFunctions.GetLang(langId)
    End Function
    ''' <summary>
    ''' Only Running and Waiting are translated. Any other status returns a decoded fallback string
    ''' that bypasses Translate, so it stays the same whatever language is loaded.
    ''' </summary>
    Friend Shared Function JobStatusText(ByVal status As VisualCron.JobStatsClass.StatusT) As String
        Select Case status
            Case JobStatsClass.StatusT.Running
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBSAFUATgBOAEkATgBHAA=="))
            Case JobStatsClass.StatusT.Waiting
                Return LangAPI.Translate(StringDecoder.v("UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
    End Function
    ''' <summary>
    ''' Uses the same translation keys and fallback as JobStatusText as separate literals, so
    ''' changing the wording for one means editing both to keep job and task text consistent.
    ''' </summary>
    Friend Shared Function TaskStatusText(ByVal status As VisualCron.TaskStatsClass.TaskStatusT) As String
        Select Case status
            Case TaskStatsClass.TaskStatusT.Running
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBSAFUATgBOAEkATgBHAA=="))
            Case TaskStatsClass.TaskStatusT.Waiting
                Return LangAPI.Translate(StringDecoder.v("UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
    End Function
    ''' <summary>
    ''' CompressFiles and ExtractArchive are translated. Any other action gets an untranslated
    ''' fallback string.
    ''' </summary>
    Friend Shared Function ArchiveActionText(ByVal archiveAction As VisualCron.TaskArchiveClass.ArchiveActionT) As String
        Select Case archiveAction
            Case TaskArchiveClass.ArchiveActionT.CompressFiles
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMA"))
            Case TaskArchiveClass.ArchiveActionT.ExtractArchive
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBFAFgAVABSAEEAQwBUAA=="))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAHQAYQBzAGsAbQBlAHQAaABvAGQAdAB5AHAAZQA=")
    End Function
    ''' <summary>
    ''' Covers the four compression levels shown. Any other value returns an untranslated fallback.
    ''' </summary>
    Friend Shared Function CompressionLevelText(ByVal level As VisualCron.TaskArchiveClass.CompressionLevelT) As String
        Select Case level
            Case TaskArchiveClass.CompressionLevelT.CompressionHigh
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMASABJAEcASAA="))
            Case TaskArchiveClass.CompressionLevelT.CompressionLow
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATABPAFcA"))
            Case TaskArchiveClass.CompressionLevelT.CompressionNone
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAE4ARQA="))
            Case TaskArchiveClass.CompressionLevelT.CompressionNormal
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAFIATQBBAEwA"))
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAGMAbwBtAHAAcgBlAHMAcwBpAG8AbgAgAGwAZQB2AGUAbAA=")
    End Function
    ''' <summary>
    ''' TableDirect and any unlisted command type both return an empty string, so a caller cannot
    ''' tell them apart by the result.
    ''' </summary>
    Friend Shared Function CommandTypeText(ByVal commandType As System.Data.CommandType) As String
        Select Case commandType
            Case System.Data.CommandType.StoredProcedure
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBTAFQATwBSAEUARABQAFIATwBDAEUARABVAFIARQA="))
            Case System.Data.CommandType.Text
                Return LangAPI.Translate(StringDecoder.v("TABCAEwAXwBTAFEATABUAEUAWABUAA=="))
            Case System.Data.CommandType.TableDirect
                Return ""
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Only the two listed logon types have text. Other logon types return an empty string rather
    ''' than a fallback message.
    ''' </summary>
    Friend Shared Function LogonTypeText(ByVal logonType As VisualCron.TaskExecuteClass.LogonT) As String
        Select Case logonType
            Case TaskExecuteClass.LogonT.LogonNetworkCredentials
                Return LangAPI.Translate(StringDecoder.v("TABUAF8ATgBFAFQAVwBPAFIASwBDAFIARQBEAE8ATgBMAFkA"))
            Case TaskExecuteClass.LogonT.LogonWithProfile
                Return LangAPI.Translate(StringDecoder.v("TABUAF8AVwBJAFQASABQAFIATwBGAEkATABFAA=="))
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' The listed FTP commands map to keys passed through Translate. An unlisted command returns an
    ''' empty string.
    ''' </summary>
    Friend Shared Function FtpCommandText(ByVal ftpCommand As VisualCron.FTPCommandClass.FTPCommandT) As String
        Select Case ftpCommand
            Case FTPCommandClass.FTPCommandT.ChangeFolder
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AQwBIAEEATgBHAEUARgBPAEwARABFAFIA"))
            Case FTPCommandClass.FTPCommandT.CreateFolder
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AQwBSAEUAQQBUAEUARgBPAEwARABFAFIA"))
            Case FTPCommandClass.FTPCommandT.Custom
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AQwBVAFMAVABPAE0AQwBPAE0ATQBBAE4ARAA="))
            Case FTPCommandClass.FTPCommandT.DeleteFile
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8ARABFAEwARQBUAEUARgBJAEwARQA="))
            Case FTPCommandClass.FTPCommandT.DeleteFolder
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8ARABFAEwARQBUAEUARgBPAEwARABFAFIA"))
            Case FTPCommandClass.FTPCommandT.Download
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8ARABPAFcATgBMAE8AQQBEAA=="))
            Case FTPCommandClass.FTPCommandT.RenameFile
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"))
            Case FTPCommandClass.FTPCommandT.RenameFolder
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"))
            Case FTPCommandClass.FTPCommandT.Upload
                Return LangAPI.Translate(StringDecoder.v("QwBUAF8AVQBQAEwATwBBAEQA"))
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Unlike the other mappers, these results are decoded literals that never go through
    ''' Translate, so they do not change with the loaded language. An unlisted type returns a
    ''' decoded fallback.
    ''' </summary>
    Friend Shared Function ArchiveTypeText(ByVal archiveType As VisualCron.TaskArchiveClass.ArchiveT) As String
        Select Case archiveType
            Case TaskArchiveClass.ArchiveT.Zip
                Return StringDecoder.v("VABhAHIA")
            Case TaskArchiveClass.ArchiveT.ZipGZip
                Return StringDecoder.v("VABhAHIAKwBHAFoAaQBwAA==")
            Case TaskArchiveClass.ArchiveT.GZip
                Return StringDecoder.v("WgBpAHAA")
        End Select
        Return StringDecoder.v("VQBuAGsAbgBvAHcAbgAgAGEAcgBjAGgAaQB2AGUAdAB5AHAAZQA=")
    End Function
End Class
End Namespace
