' Holds process-wide logging state in Shared members: an entry counter, a stream writer, a
' buffered entry list with a maximum entry count, an enable switch and two log-file paths under
' the application's startup folder. Separate lock objects cover writing, the buffer and the file,
' so callers on different threads coordinate through these statics rather than through instances.
Namespace Logging

    Friend Class LogWriter
        Private Shared _entryCount As Long = 0
        Private Shared _writer As System.IO.StreamWriter
        Public Shared _logPath As String
        Public Shared _logBuffer As New System.Collections.ArrayList()
        ''' <summary>
        ''' Defaults to 1000 entries; SetMaxEntries takes a replacement value as an Int32.
        ''' </summary>
        Public Shared _maxLogEntries As Integer = 1000
        Public Shared _logEnabled As Boolean
        ''' <summary>
        ''' Both paths append a Base64-decoded relative path to Application.StartupPath, so they
        ''' follow the executable's folder wherever it is installed.
        ''' </summary>
        Public Shared _startupLogPath As String = System.Windows.Forms.Application.StartupPath & _
            Startup.NativeLoader.DecodeBase64Text("XABsAG8AZwBcAHMAZQByAHYAZQByAF8AcwB0AGEAcgB0AHUAcAAuAHQAeAB0AA==")
        Public Shared _endLogPath As String = System.Windows.Forms.Application.StartupPath & _
            Startup.NativeLoader.DecodeBase64Text("XABsAG8AZwBcAGUAeAB0AGUAbgBkAGUAZABfAGwAbwBnAC4AdAB4AHQA")
        ''' <summary>
        ''' Three distinct locks let writing, buffer access and file access be serialized
        ''' independently of one another.
        ''' </summary>
        Private Shared _writeLock As New Object
        Private Shared _bufferLock As New Object
        Private Shared _fileLock As New Object

        Public Enum MessageType
            Information = 1
            Warning = 2
            [Error] = 3
            Fatal = 4
        End Enum
        Public Enum LogDestination
            File = 1
            Console = 2
        End Enum

        Public Shared Sub SetMaxEntries(ByVal level As Int32)
        End Sub
        Public Shared Sub LogEvent(ByVal visualCronEchoNext As Boolean, ByVal eventT As VisualCron.LogClass.EventT, ByVal eventMessage As String, ByVal visualCronProcess As VisualCron.TaskProcessClass)
        End Sub
        Public Shared Sub LogEventDetailed(ByVal visualCronEchoNext As Boolean, ByVal eventT As VisualCron.LogClass.EventT, ByVal eventMessage As String, ByVal PackageName As String, ByVal TaskName As String)
        End Sub
        Public Shared Sub LogMessage(ByVal eventT As VisualCron.LogClass.EventT, ByVal eventMessage As String)
        End Sub
        Public Shared Sub WriteLine(ByVal eventMessage As String)
        End Sub
        Public Shared Sub LogError(ByVal eventT As VisualCron.LogClass.EventT, ByVal eventMessage As String)
        End Sub
        Public Shared Sub FlushLog()
        End Sub
        Public Shared Sub CloseLog()
        End Sub
    End Class
End Namespace
