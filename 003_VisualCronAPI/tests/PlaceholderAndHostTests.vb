' Placeholders (Server.GetVar) and the Windows host calls (impersonation, PDH) as they run here.
Public Class PlaceholderAndHostTests

    <Fact>
    Public Sub GetVar_leaves_tokens_no_label_names_and_function_calls_as_written()
        ' The token labels are hidden strings and the pass-through helper gives them back encoded,
        ' so no :WORD: found in the text meets a label; {Func(args)} calls are not evaluated.
        Dim s As New Server()
        Dim text As String = "at :ABC: run {Fn(:XY:|b)} ::"
        Assert.Equal(text, s.GetVar(text))
    End Sub

    <Fact>
    Public Sub Impersonate_without_advapi32_logs_a_warning_and_stays_logged_off()
        Dim logged As New List(Of String)
        Dim onLog As LogAPI.DelegateOnLog = Sub(t, m)
                                                 SyncLock logged
                                                     logged.Add(t.ToString() & "|" & m)
                                                 End SyncLock
                                             End Sub
        AddHandler LogAPI.EventOnLog, onLog
        Dim imp As New ImpersonationClass()
        Dim countAfterImpersonate As Integer
        Try
            imp.Impersonate("nobody-" & Guid.NewGuid().ToString("N"), "pw", "dom")
            countAfterImpersonate = logged.Count
            imp.UndoImpersonation()      ' nothing was set up, so nothing to undo or report
        Finally
            RemoveHandler LogAPI.EventOnLog, onLog
        End Try

        Assert.False(imp.IsLoggedOn)
        Assert.Contains(logged, Function(l) l.StartsWith("Warning|") AndAlso l.Contains("advapi32"))
        Assert.Equal(countAfterImpersonate, logged.Count)
    End Sub

    <Fact>
    Public Sub PdhCategory_GetCategories_fails_at_the_pdh_call()
        Assert.Throws(Of DllNotFoundException)(Function() PdhCategory.GetCategories())
    End Sub
End Class
