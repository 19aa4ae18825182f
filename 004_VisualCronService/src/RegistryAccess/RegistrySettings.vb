Imports Microsoft.Win32

Namespace RegistryAccess
    ''' <summary>
    ''' Reads and writes the application's settings in the registry.
    ''' </summary>
    Class RegistrySettings
        ''' <summary>
        ''' Writes the value to the registry.
        ''' </summary>
        ''' <param name="key">
        ''' Key.
        ''' </param>
        ''' <param name="value">
        ''' Value.
        ''' </param>
        Public Sub WriteRegistryValue(ByVal key As String, ByVal value As Object)
            Try
                ' OpenSubKey returns Nothing when the subkey does not exist, so it is created
                ' before the value is written.
                Dim settingsKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\V-C", True)
                If IsNothing(settingsKey) Then
                    settingsKey = Registry.LocalMachine.CreateSubKey("Software\V-C")
                    settingsKey.SetValue(key, value)
                Else
                    settingsKey.SetValue(key, value)
                End If
                settingsKey.Close()
            Catch ex As Exception
                ' Errors are logged and swallowed, so callers get no sign that the write failed.
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Err, "Error at WriteRegistry: " + ex.ToString(), Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the value from the registry.
        ''' </summary>
        ''' <param name="Key">
        ''' Key.
        ''' </param>
        ''' <param name="RegValue">
        ''' Default value.
        ''' </param>
        ''' <returns>
        ''' Value.
        ''' </returns>
        Public Function ReadRegistryValue(ByVal Key As String, ByVal RegValue As Object) As Object
            Try
                Dim settingsKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\V-C", False)
                If Not IsNothing(settingsKey) Then
                    ' GetValue returns RegValue only when the subkey exists but the named value is
                    ' missing.
                    Try
                        Return settingsKey.GetValue(Key, RegValue)
                    Finally
                        settingsKey.Close()
                    End Try
                End If
            Catch ex As Exception
                VisualCronService.LogAPI.Log(VisualCronService.LogAPI.EventType.Err, "Error at ReadRegistry: " + ex.ToString(), Nothing)
            End Try
            ' Reached when the subkey is missing or reading failed, so callers get their default
            ' in those cases.
            Return RegValue
        End Function
    End Class
End Namespace
