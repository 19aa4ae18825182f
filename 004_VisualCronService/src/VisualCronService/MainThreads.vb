Imports System.Threading
Namespace VisualCronService
''' <summary>
''' The rest of Module Main: the timer threads that Startup starts, and the stop of the service.
''' </summary>
Partial Module Main

    Public Sub StartTimePickerThread()
        TimePicker.Alive = True
        ThreadTimePicker = New Thread(AddressOf TimePicker.PickTime)
        ThreadTimePicker.Name = "TimePicker"
        ThreadTimePicker.IsBackground = True
        ThreadTimePicker.Start()
    End Sub

    Public Sub StartTimePutterThread()
        TimePutter.Alive = True
        ThreadTimePutter = New Thread(AddressOf TimePutter.PutTime)
        ThreadTimePutter.Name = "TimePutter"
        ThreadTimePutter.IsBackground = True
        ThreadTimePutter.Start()
    End Sub

    ''' <summary>
    ''' Ends the socket listener and the timer threads.
    ''' </summary>
    Public Sub StopService()
        LogAPI.Log(LogAPI.EventType.Info, "Stopping service", Nothing)
        ssc.StopServer()
        TimePicker.Alive = False
        TimePutter.Alive = False
        FunctionsAPI.StopTimers()
        If ThreadTimePicker IsNot Nothing Then ThreadTimePicker.Join()
        If ThreadTimePutter IsNot Nothing Then ThreadTimePutter.Join()
        LogAPI.Log(LogAPI.EventType.Info, "Service stopped", Nothing)
    End Sub

End Module
End Namespace
