' Plays back a list of recorded player instructions. Before each one it waits until that
' instruction's delay has passed since the previous one finished, then runs it with the shared
' variable dictionary. The keyboard hook callback counts Escape key messages and sets the stop
' flag, which the playback loop checks between wait slices. When playback ends for any reason,
' closing keystrokes are sent, errors are collected, state is cleared, the hook is removed and
' Completed is raised.
Imports System.Threading
Imports VisualCron
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Macros.Playback
    Class MacroRunner
        Public Event Completed As System.EventHandler

        Private instructions As System.Collections.Generic.List(Of VisualCron.PlayerInstruction)

        Private lastTick As Integer
        Private errors As New System.Collections.Generic.List(Of System.Exception)()
        Private variables As System.Collections.IDictionary
        Private stopRequested As Boolean
        Private hookHandle As System.IntPtr
        Private hookProc As VisualCron.WinAPI.HookProc
        ''' <summary>
        ''' Net count of Escape key-down minus key-up messages seen by the hook; once it exceeds 1,
        ''' playback is asked to stop.
        ''' </summary>
        Private escapeCount As Integer = 0
        Private throwOnWindowNotFound As Boolean
        Public Sub RequestStop()
            Me.stopRequested = True
        End Sub
        Public ReadOnly Property GetErrors As System.Collections.Generic.List(Of System.Exception)
            Get
                Return Me.errors
            End Get
        End Property
        ''' <summary>
        ''' Does nothing when no handle is held. The handle is zeroed after a successful unhook, so
        ''' a second call is harmless. With ignoreErrors False, a failed unhook throws the last
        ''' Win32 error and keeps the handle.
        ''' </summary>
        Private Sub Unhook(ByVal ignoreErrors As Boolean)
            If Me.hookHandle <> System.IntPtr.Zero Then
                Dim lResult As Long = CLng(VisualCron.WinAPI.UnhookWindowsHookEx(New System.Runtime.InteropServices.HandleRef(Nothing, Me.hookHandle)))
                If lResult = &H0 And Not ignoreErrors Then
                    Throw New Win32Exception(Marshal.GetLastWin32Error())
                End If
                Me.hookHandle = System.IntPtr.Zero
            End If
        End Sub

        Private Function KeyboardHookCallback(ByVal nCode As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
            If nCode >= 0 Then
                Dim hookData As KeyboardHookStruct = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(lParam, GetType(KeyboardHookStruct)), KeyboardHookStruct)
                ' These are the Windows key-down and system-key-down messages; the ElseIf branch
                ' handles the matching key-up messages.
                If wParam.ToInt32() = &H100 Or wParam.ToInt32() = &H104 Then
                    If hookData.vkCode = System.Windows.Forms.Keys.Escape Then
                        Me.escapeCount += 1
                    End If
                ElseIf wParam.ToInt32() = &H101 Or wParam.ToInt32() = &H105 Then
                    If hookData.vkCode = System.Windows.Forms.Keys.Escape Then
                        Me.escapeCount -= 1
                    End If
                End If
                ' For example, two Escape key-downs with no key-up between them give a count of 2,
                ' which requests a stop.
                If Me.escapeCount > 1 Then
                    Me.RequestStop()
                End If
            End If
            ' The message is always passed on, so other hooks and the focused application still
            ' receive every key.
            Return VisualCron.WinAPI.CallNextHookEx(New System.Runtime.InteropServices.HandleRef(Nothing, Me.hookHandle), nCode, wParam, lParam)
        End Function
        Private Sub Play(ByVal state As Object)
            Try
                For Each instruction As VisualCron.PlayerInstruction In Me.instructions
                    ' Sleeps in slices of at most 500 ms, so a stop request is noticed within
                    ' about half a second. For example, with lastTick 1000, Delay 1200 and a
                    ' current tick of 1500, the loop sleeps 500, then 200, then finds 0 and
                    ' executes.
                    Do
                        If Me.stopRequested Then
                            ' Leaves the whole instruction loop, skipping the remaining
                            ' instructions, but cleanup below still runs.
                            Exit For
                        End If
                        Dim delay As Integer = Me.lastTick + instruction.Delay - VisualCron.WinAPI.GetTickCount()
                        If delay < 0 Then
                            delay = 0
                        End If
                        If delay > 500 Then
                            delay = 500
                        End If
                        If delay = 0 Then
                            Exit Do
                        End If
                        System.Threading.Thread.Sleep(delay)
                    Loop
                    Try
                        instruction.Execute(Me.variables)
                    Catch notFound As VisualCron.WindowNotFoundException
                        ' A rethrown error reaches the outer catch, where it is recorded once and
                        ' playback ends.
                        If Me.throwOnWindowNotFound Then
                            Throw
                        End If
                        Me.errors.Add(notFound)
                    End Try
                    ' The tick is taken after execution, so each delay is measured from the end of
                    ' the previous instruction.
                    Me.lastTick = VisualCron.WinAPI.GetTickCount()
                Next
            Catch ex As System.Exception
                Me.errors.Add(ex)
            End Try
            ' Closing keystrokes run even after a stop or a failure; their own errors are recorded
            ' separately.
            Try
                Me.SendClosingKeyStrokes()
            Catch closingError As System.Exception
                Me.errors.Add(closingError)
            End Try
            ' Both fields are cleared only after the closing keystrokes, which still need the
            ' variables. Unhooking ignores errors, so cleanup cannot throw before Completed is
            ' raised.
            Me.variables = Nothing
            Me.instructions = Nothing
            Me.Unhook(True)
            RaiseEvent Completed(Me, System.EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Builds a keystroke command aimed at a window described by a decoded string and fills it
        ''' with decoded key text. It translates the command into player instructions at macro speed
        ''' value 2 and executes them with the current variables.
        ''' </summary>
        Private Sub SendClosingKeyStrokes()
            Dim builder As New VisualCron.KeyStrokes()
            CType(builder, VisualCron.WindowTargetingCommand).TargetWindow = New VisualCron.WindowDescriptor(StringDecoder.v("QQBjAHQAaQB2AGUAIABXAGkAbgBkAG8AdwA="))
            builder.ItemsFromText(StringDecoder.v("WwBDAFQAUgBMACAAVQBQAF0AWwBTAEgASQBGAFQAIABVAFAAXQBbAEEATABUACAAVQBQAF0AWwBXAEkATgAgAFUAUABdAA=="))

            Dim macroBuilder As New VisualCron.InstructionsBuilder()
            builder.TranslateToInstructions(macroBuilder, CType(2, VisualCron.TaskDesktopMacroClass.MacroSpeed))
            For Each p As VisualCron.PlayerInstruction In macroBuilder.GetResult()
                p.Execute(Me.variables)
            Next
        End Sub
    End Class
End Namespace
