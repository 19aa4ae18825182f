Namespace VisualCronAPI

    ''' <summary>Facts about the computer this library runs on.</summary>
    Public Class ComputerInfoAPI

        ''' <summary>The host's operating system, as the server's OS enum names it.</summary>
        Public Shared ReadOnly Property OperativeSystem() As VisualCron.ServerSettingsClass.OperativeSystemT
            Get
                Return Client.GetOperatingSystem()
            End Get
        End Property
    End Class
End Namespace
