Namespace VisualCronService
Public Class OutPutReaderClass
    Public sbOutput As System.Text.StringBuilder
    Public Done As Boolean
    Public CurrentProcess As Process
    ''' <summary>
    ''' OutputStandard is 0, so a new reader with OutputType left unset reads standard output.
    ''' </summary>
    Public Enum OutputT
        OutputStandard = 0
        OutputError = 1
    End Enum
    Public OutputType As OutPutReaderClass.OutputT

    ''' <summary>
    ''' Reads the chosen stream of CurrentProcess to its end into sbOutput, then sets Done.
    ''' </summary>
    Public Sub ReadStream()
        Dim r As IO.StreamReader = If(OutputType = OutputT.OutputError, CurrentProcess.StandardError, CurrentProcess.StandardOutput)
        sbOutput.Append(r.ReadToEnd())
        Done = True
    End Sub
End Class
End Namespace
