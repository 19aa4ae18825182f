Imports System

Namespace VisualCronAPI
    ''' <summary>
    ''' Provides the RaiseException function which is used to provide exception
    ''' information to any components that want to receive it. The exception
    ''' message is also written to the log.
    ''' </summary>
    Public Class ExceptionHandler
        ''' <summary>
        ''' A subscriber receives a notification that an exception has occurred.  
        ''' </summary>
        ''' <param name="ex">The exception</param>
        ''' <remarks>Use RaiseException to send events to subscribers</remarks>
        Public Delegate Sub DelegateThrowException(ByVal ex As Exception)

        ''' <summary>
        ''' Notifies subscribers that an exception has occurred and provides
        ''' exception information.
        ''' </summary>
        ''' <param name="ex">The exception</param>
        ''' <remarks>Use DelegateThrowException to receive events from RaiseException</remarks>
        Public Shared Sub RaiseException(ByVal ex As Exception)
            ' Handlers run first; if one throws, the log entry below is not written.
            RaiseEvent EventThrowException(ex)
            ' A Nothing ex throws here.
            LogAPI.WriteLogEntry(LogAPI.LogEventType.Error, ex.Message)
        End Sub

        ''' <summary>
        ''' Shared, so handlers stay attached for the life of the application domain unless they are
        ''' removed.
        ''' </summary>
        Public Shared Event EventThrowException As DelegateThrowException

    End Class
End Namespace
