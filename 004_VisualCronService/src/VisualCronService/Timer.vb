Namespace VisualCronService
Module Timer
    ''' <summary>
    ''' The counter value is written into X by reference; the Short result is the API's success
    ''' flag, which these wrappers ignore.
    ''' </summary>
    Public Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short

    Public Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short

    Public Function StartTimer() As Long
        Dim x As Long
        QueryPerformanceCounter(x)
        StartTimer = x
    End Function

    ''' <summary>
    ''' Identical to StartTimer: each reads the current counter, and only the argument position in
    ''' CalcTimer gives the reading its role.
    ''' </summary>
    Public Function StopTimer() As Long
        Dim x As Long
        QueryPerformanceCounter(x)
        StopTimer = x
    End Function

    Public Function Frequency() As Long
        Dim x As Long
        QueryPerformanceFrequency(x)
        Frequency = x
    End Function

    ''' <summary>
    ''' Seconds elapsed are counter ticks divided by ticks per second: 30,000 ticks at 10,000,000 Hz
    ''' give 0.003 s.
    ''' </summary>
    Public Function CalcTimer(starttime As Long, stoptime As Long) As Double
        Dim x As Long = Frequency()
        ' The / operator on Long operands yields Double, so fractional seconds are kept rather
        ' than truncated.
        CalcTimer = (stoptime - starttime) / x
    End Function
End Module
End Namespace
