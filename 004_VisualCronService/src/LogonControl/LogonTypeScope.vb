Imports Microsoft.Win32
Imports System.Management

Namespace LogonControl
    ''' <summary>
    ''' Temporarily clears the Windows logon type setting and restores it when disposed.
    ''' </summary>
    Class LogonTypeScope
        Implements IDisposable

#Region "Fields"

        ''' <summary>
        ''' Determines whether the saved logon type has to be written back.
        ''' </summary>
        Protected RestoreNeeded As Boolean
        Private disposed As Boolean

        ''' <summary>
        ''' Only written back when RestoreNeeded is set, so this initial 0 is never restored on its
        ''' own.
        ''' </summary>
        Protected SavedLogonType As Object = 0

#End Region

#Region "Public functions"

        ''' <summary>
        ''' Returns the current logon type and clears it if it is set.
        ''' </summary>
        Public Shared Function GetLogonType() As Object
            Dim logonType As Object = ReadLogonType()
            If logonType IsNot Nothing Then
                ' Unlike LoadSavedLogonType, this clears any present value, including zero or
                ' non-integer ones, and leaves restoring to the caller through SetLogonType.
                WriteLogonType(0)
            End If
            Return logonType
        End Function

        ''' <summary>
        ''' Sets the logon type.
        ''' </summary>
        Public Shared Sub SetLogonType(ByVal value As Object)
            WriteLogonType(value)
        End Sub

        ''' <summary>
        ''' Saves the current logon type and clears it if it is a non-zero number.
        ''' </summary>
        Public Sub LoadSavedLogonType()
            SavedLogonType = ReadLogonType()
            If SavedLogonType Is Nothing Then
                Return
            End If
            ' A DWORD value reads back as Integer; any other type is left untouched and never
            ' restored.
            If Not TypeOf SavedLogonType Is Integer Then
                Return
            End If
            If CInt(SavedLogonType) = 0 Then
                Return
            End If
            ' The flag is set only after the write, so if clearing throws, nothing is written back
            ' on dispose.
            WriteLogonType(0)
            RestoreNeeded = True
        End Sub

        ''' <summary>
        ''' Writes the saved logon type back.
        ''' </summary>
        Public Sub RestoreLogonType()
            If RestoreNeeded Then
                WriteLogonType(SavedLogonType)
                ' Resetting the flag makes the restore run at most once, whether it is called
                ' directly or through Dispose.
                RestoreNeeded = False
            End If
        End Sub

#End Region

#Region "Private operations"

        'Reads the logon type.
        Protected Shared Function ReadLogonType() As Object
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon")
                Dim myObj As Object = regKey.GetValue("LogonType")

                Return myObj
            End Using
        End Function

        'Writes the logon type, or removes it when no value is given.
        Protected Shared Sub WriteLogonType(ByVal value As Object)
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", True)
                If value IsNot Nothing Then
                    regKey.SetValue("LogonType", value)
                    InteractiveLogonComponent.Logger.LogMessage("XP Logon Type is set to: " & value)
                Else
                    ' Nothing removes the value instead; passing False means no exception is
                    ' thrown if it is already absent.
                    regKey.DeleteValue("LogonType", False)
                    InteractiveLogonComponent.Logger.LogMessage("XP Logon Type is set to: 0")
                End If
            End Using
        End Sub

#End Region

#Region "IDisposable Members"

        ''' <summary>
        ''' Restores the saved logon type.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        Private Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                ' Also runs from the finalizer, so an undisposed scope still writes the value back
                ' when it is collected.
                RestoreLogonType()
            End If

            ' Note disposing has been done.
            disposed = True
        End Sub

        ' This finalizer will run only if the Dispose method
        ' does not get called.
        Protected Overrides Sub Finalize()
            Dispose(False)
        End Sub

    End Class
End Namespace
