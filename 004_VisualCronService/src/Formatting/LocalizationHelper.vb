' Turns scheduler and data enum values into display text through one shared
' VisualCronAPI.Babel.Functions instance, and passes language, project and reload calls through to
' that same instance. Every member is Shared, so all callers use the single instance and the
' single CurrentProject that the shared constructor creates. Most mapping methods send a key built
' by TextDecoder.ep to LookupWord. For values a method does not match, it returns either a fixed
' fallback string or an empty string instead.
Namespace Formatting
Class LocalizationHelper
	''' <summary>
	''' This is the only Babel instance in the class. LookupWord, LoadLanguages, LoadDefaultProject,
	''' ReloadConfiguration and GetLanguage all go through it.
	''' </summary>
	Private Shared babel As VisualCronAPI.Babel.Functions
    ''' <summary>
    ''' This field is public and writable. It starts as a freshly constructed Project and keeps that
    ''' value until LoadDefaultProject or an outside caller replaces it.
    ''' </summary>
    Public Shared CurrentProject As VisualCronAPI.Babel.Project

	''' <summary>
	''' The shared constructor runs once, before any shared member is first used. That is why babel
	''' is already assigned when any method below calls it.
	''' </summary>
	Shared Sub New()
		babel = New VisualCronAPI.Babel.Functions
		CurrentProject = New VisualCronAPI.Babel.Project
    End Sub

	''' <summary>
	''' The default of 65535 is passed unchanged to GetWord. A caller can supply a different value
	''' in its place.
	''' </summary>
	Public Shared Function LookupWord(ByVal name As String, Optional ByVal default_language As Integer = 65535) As String
		Return babel.GetWord(name, default_language)
	End Function

	Public Shared Sub LoadLanguages(ByVal language_id As Integer)
		babel.LoadLanguages(language_id)
	End Sub

	Public Shared Sub LoadDefaultProject()
        ' The project returned by LoadProject replaces the one from the constructor and is stored
        ' as-is.
        CurrentProject = babel.LoadProject(TextDecoder.ep("dgBjAF8AbABhAG4AZwAuAHgAbQBsAA=="))
	End Sub

	Public Shared Sub ReloadConfiguration()
		' The language id is read from AppSettings at the moment of the call. A later change to
		' that setting has no effect here until this method runs again.
		babel.Reload(AppSettings.AppSettings.LanguageId)
	End Sub

	Public Shared Function GetLanguage(ByVal language As Integer) As VisualCronAPI.Babel.Lang
		Return babel.GetLang(language)
	End Function

	''' <summary>
	''' Running and Waiting are translated through LookupWord. Any other status skips LookupWord and
	''' returns the fixed fallback string.
	''' </summary>
	Public Shared Function GetJobStatusText(ByVal status As VisualCron.JobStatsClass.StatusT) As String
		Select Case status
            Case VisualCron.JobStatsClass.StatusT.Running
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBSAFUATgBOAEkATgBHAA=="))
            Case VisualCron.JobStatsClass.StatusT.Waiting
                Return LookupWord(TextDecoder.ep("UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="))
        End Select

        Return TextDecoder.ep("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
	End Function

	''' <summary>
	''' The keys for Running and Waiting are the same strings GetJobStatusText uses, so jobs and
	''' tasks look up the same words for these two states.
	''' </summary>
	Public Shared Function GetTaskStatusText(ByVal status As VisualCron.TaskStatsClass.TaskStatusT) As String
		Select Case status
            Case VisualCron.TaskStatsClass.TaskStatusT.Running
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBSAFUATgBOAEkATgBHAA=="))
            Case VisualCron.TaskStatsClass.TaskStatusT.Waiting
                Return LookupWord(TextDecoder.ep("UwBUAFMAXwBXAEEASQBUAEkATgBHAA=="))
        End Select

        Return TextDecoder.ep("VQBuAGsAbgBvAHcAbgAgAHMAdABhAHQAdQBzAHQAeQBwAGUA")
	End Function

	''' <summary>
	''' Only Compress and Extract are translated. Any other action gets the fixed fallback, which is
	''' not passed through LookupWord.
	''' </summary>
	Public Shared Function GetArchiveActionText(ByVal status As VisualCron.TaskArchiveClass.ArchiveActionT) As String
		Select Case status
            Case VisualCron.TaskArchiveClass.ArchiveActionT.Compress
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMA"))
            Case VisualCron.TaskArchiveClass.ArchiveActionT.Extract
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBFAFgAVABSAEEAQwBUAA=="))
        End Select

        Return TextDecoder.ep("VQBuAGsAbgBvAHcAbgAgAHQAYQBzAGsAbQBlAHQAaABvAGQAdAB5AHAAZQA=")
	End Function

	''' <summary>
	''' Each of the four named levels has its own key. A value outside them returns the fallback
	''' string.
	''' </summary>
	Public Shared Function GetCompressionLevelText(ByVal status As VisualCron.TaskArchiveClass.CompressionLevelT) As String
		Select Case status
            Case VisualCron.TaskArchiveClass.CompressionLevelT.Highest
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMASABJAEcASAA="))
            Case VisualCron.TaskArchiveClass.CompressionLevelT.Low
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATABPAFcA"))
            Case VisualCron.TaskArchiveClass.CompressionLevelT.None
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAE4ARQA="))
            Case VisualCron.TaskArchiveClass.CompressionLevelT.Normal
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBDAE8ATQBQAFIARQBTAFMATgBPAFIATQBBAEwA"))
        End Select

        Return TextDecoder.ep("VQBuAGsAbgBvAHcAbgAgAGMAbwBtAHAAcgBlAHMAcwBpAG8AbgAgAGwAZQB2AGUAbAA=")
	End Function

	''' <summary>
	''' TableDirect is listed separately but returns the same empty string as Case Else. Callers
	''' must therefore be able to handle an empty result.
	''' </summary>
	Public Shared Function GetCommandTypeText(ByVal commandtype As System.Data.CommandType) As String
		Select Case commandtype
            Case System.Data.CommandType.StoredProcedure
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBTAFQATwBSAEUARABQAFIATwBDAEUARABVAFIARQA="))
            Case System.Data.CommandType.Text
                Return LookupWord(TextDecoder.ep("TABCAEwAXwBTAFEATABUAEUAWABUAA=="))
            Case System.Data.CommandType.TableDirect
                Return ""
            Case Else
                Return ""
        End Select
	End Function

	''' <summary>
	''' Only the interactive and user-profile logon types are translated. Every other logon type
	''' returns an empty string.
	''' </summary>
	Public Shared Function GetLogonTypeText(ByVal logontype As VisualCron.TaskExecuteClass.LogonT) As String
		Select Case logontype
            Case VisualCron.TaskExecuteClass.LogonT.LOGON_INTERACTIVE
                Return LookupWord(TextDecoder.ep("TABUAF8ATgBFAFQAVwBPAFIASwBDAFIARQBEAE8ATgBMAFkA"))
            Case VisualCron.TaskExecuteClass.LogonT.LOGON_USER_PROFILE
                Return LookupWord(TextDecoder.ep("TABUAF8AVwBJAFQASABQAFIATwBGAEkATABFAA=="))
            Case Else
                Return ""
        End Select
	End Function

    ''' <summary>
    ''' There is no Case Else here. An unmatched command leaves the Select and reaches the
    ''' empty-string return at the end of the method.
    ''' </summary>
    Public Shared Function GetFtpCommandText(ByVal com As VisualCron.FTPCommandClass.FTPCommandT) As String
        Select Case com
            Case VisualCron.FTPCommandClass.FTPCommandT.CD
                Return LookupWord(TextDecoder.ep("QwBUAF8AQwBIAEEATgBHAEUARgBPAEwARABFAFIA"))
            Case VisualCron.FTPCommandClass.FTPCommandT.CREATE
                Return LookupWord(TextDecoder.ep("QwBUAF8AQwBSAEUAQQBUAEUARgBPAEwARABFAFIA"))
            Case VisualCron.FTPCommandClass.FTPCommandT.CUSTOM
                Return LookupWord(TextDecoder.ep("QwBUAF8AQwBVAFMAVABPAE0AQwBPAE0ATQBBAE4ARAA="))
            Case VisualCron.FTPCommandClass.FTPCommandT.DELETE_FILE
                Return LookupWord(TextDecoder.ep("QwBUAF8ARABFAEwARQBUAEUARgBJAEwARQA="))
            Case VisualCron.FTPCommandClass.FTPCommandT.DELETE_FOLDER
                Return LookupWord(TextDecoder.ep("QwBUAF8ARABFAEwARQBUAEUARgBPAEwARABFAFIA"))
            Case VisualCron.FTPCommandClass.FTPCommandT.DOWNLOAD
                Return LookupWord(TextDecoder.ep("QwBUAF8ARABPAFcATgBMAE8AQQBEAA=="))
            Case VisualCron.FTPCommandClass.FTPCommandT.RENAME_FILE
                Return LookupWord(TextDecoder.ep("QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"))
            Case VisualCron.FTPCommandClass.FTPCommandT.RENAME_FOLDER
                Return LookupWord(TextDecoder.ep("QwBUAF8AUgBFAE4AQQBNAEUARgBPAEwARABFAFIA"))
            Case VisualCron.FTPCommandClass.FTPCommandT.UPLOAD
                Return LookupWord(TextDecoder.ep("QwBUAF8AVQBQAEwATwBBAEQA"))
        End Select

        Return ""
    End Function

	''' <summary>
	''' The archive type names come straight from TextDecoder.ep and are never passed to LookupWord.
	''' </summary>
	Public Shared Function GetArchiveTypeText(ByVal action As VisualCron.TaskArchiveClass.ArchiveT) As String
		Select Case action
            Case VisualCron.TaskArchiveClass.ArchiveT.Tar
                Return TextDecoder.ep("VABhAHIA")
            Case VisualCron.TaskArchiveClass.ArchiveT.TarGZip
                Return TextDecoder.ep("VABhAHIAKwBHAFoAaQBwAA==")
            Case VisualCron.TaskArchiveClass.ArchiveT.Zip
                Return TextDecoder.ep("WgBpAHAA")
        End Select

        Return TextDecoder.ep("VQBuAGsAbgBvAHcAbgAgAGEAcgBjAGgAaQB2AGUAdAB5AHAAZQA=")
	End Function
End Class
End Namespace
