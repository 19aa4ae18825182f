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

    Public Sub ReadStream()

    End Sub
End Class
End Namespace
