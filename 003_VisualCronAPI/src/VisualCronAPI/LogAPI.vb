Imports System.IO
Imports VisualCron

Namespace VisualCronAPI
Public Class LogAPI
    Public Delegate Sub DelegateOnLog(ByVal type As LogEventType, ByVal description As String)

    Public Shared Event EventOnLog As DelegateOnLog

    ''' <summary>
    ''' Fixed once at type initialization, relative to the program's base directory.
    ''' </summary>
    Private Shared logFolder As String = AppDomain.CurrentDomain.BaseDirectory & StringDecoder.v("LwBsAG8AZwAvAA==")
    Private Shared isLogCreated As Boolean = False
    Private Shared WriteLock As Object = New Object()

    ''' <summary>
    ''' Create log directory if it doesnt exist.
    ''' </summary>
    Private Shared Sub createLogFolder()
        'Create log dir if not excists
        If Not System.IO.Directory.Exists(logFolder) Then
            Try
                System.IO.Directory.CreateDirectory(logFolder)
                isLogCreated = True
            Catch ex As Exception

                isLogCreated = False
            End Try
        Else
            isLogCreated = True
        End If
    End Sub

    ''' <summary>
    ''' Write internal log events
    ''' </summary>
    Friend Shared Sub WriteLogEntry(ByVal type As LogEventType, ByVal message As String)
        'Log to subscribed
        RaiseEvent EventOnLog(type, message)

        ' The flag stays false after a failed create, so every later call retries the folder and
        ' skips file output until one create succeeds.
        If Not isLogCreated Then
            'Dir not exists, lets create it
            createLogFolder()
        End If

        'Log event to console
        System.Console.WriteLine(message)

        ' The lock lets only one thread open and append to the file at a time, so concurrent
        ' messages do not clash on the same file.
        If Client._logToFile = True AndAlso isLogCreated Then
            SyncLock (WriteLock)
                ' A failed write is reported on the console and swallowed. Subscribers and the
                ' console have already received the message.
                Try
                    'Open the file to write
                    Dim fi As New System.IO.FileInfo(logFolder & GetLogFilename())

                    'Create a new file if it does not exists otherwise append

                    Using file As StreamWriter = fi.AppendText()

                    'Write to log
                    file.WriteLine(Now.ToString(System.Globalization.CultureInfo.CurrentCulture) & StringDecoder.v("CQAJAA==") & message)

                    'Make sure to make changes to the filesystem
                    file.Flush()

                    'Close file
                    file.Close()
                    End Using
                Catch ex As Exception
                    'Console out on error
                    Console.WriteLine(StringDecoder.v("QwBvAHUAbABkACAAbgBvAHQAIAB3AHIAaQB0AGUAIABsAG8AZwAgAGYAaQBsAGUALAAgAGUAcgByAG8AcgA6ACAA") & ex.ToString)
                End Try
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' The name is rebuilt from the current date on each write, so entries after midnight go to the
    ''' next day's file.
    ''' </summary>
    Private Shared Function GetLogFilename() As String
        Return StringDecoder.v("bABvAGcAXwBhAHAAaQA=") & Now.Year.ToString() & Now.Month.ToString(StringDecoder.v("MAAwAA==")) & Now.Day.ToString(StringDecoder.v("MAAwAA==")) & StringDecoder.v("LgB0AHgAdAA=")
    End Function

    Friend Shared Sub Log(ByVal eventType As LogEventType, ByVal desc As String, ByVal job As JobClass, ByVal t As TaskClass)
        WriteLogEntry(eventType, desc)
    End Sub

    Friend Shared Sub Log(ByVal eventType As LogEventType, ByVal desc As String, ByVal taskName As String, ByVal jobName As String)
        WriteLogEntry(eventType, desc)
    End Sub


    Public Enum LogEventType
        Comm = 0
        Debug = 1
        Warning = 2
        Critical = 3
        Info = 4
        Err = 5
        Information = Info
        [Error] = Err
        Notice = 6
    End Enum

    Public Enum LogLevelType
        None = 0
        Normal = 1
        Extended = 2
    End Enum

 
End Class
End Namespace
